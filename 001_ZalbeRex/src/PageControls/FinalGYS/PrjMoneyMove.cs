/*
 * Shows a project's cash-flow items in a tree grid, with a detail grid beneath it and three level
 * spinners (1 to 8) that control how the flow is generated. LoadInitial binds both grids to the
 * module's tables, makes the tree the detail grid's parent and hooks one handler to all three
 * spinners. DataFromSource2UI then copies the stored levels into the spinners and refreshes the
 * tree. Changing a spinner saves the levels and reruns the insert procedure, while refresh and
 * calculate-all run chains of stored procedures. Every data call goes through
 * ItemForm.m_PrjModule, so that must be set before LoadInitial runs.
 */
#region App using
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;


using System.Data.OleDb;
using System.Data.SqlClient;

using ZalbeRex.Function;

using ZalbeRex.Enum;
using VersionControl;
using ZalbeRex.prjfinalGYS;
using ZalbeRex.Dialog;
using System.Data.Common;


#endregion

namespace ZalbeRex.PageControls.FinalGYS
{
    /// <summary>
    /// Page control that ties the cash-flow tree, its detail grid and the level settings to the
    /// base page's load, save, refresh and calculate hooks.
    /// </summary>
    public class PrjMoneyMove : PageControlBase
    {
        private Panel pnlMain;
        private BaseTree m_MoneyMove;
        private Panel pnldetail;
        private Splitter splitter1;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Read through ItemForm on every access rather than cached, so it always reflects the
        /// module's current setup object.
        /// </summary>
        private prjfinalGYS.PrjmoneyFlowSetUp m_moneyFlowSetUp
        {
            get
            {
                return this.ItemForm.m_PrjModule.m_PrjMoneyFlowSetUp;
            }
        }
        /// <summary>
        /// Detail grid whose ParentGrid is the main tree (set in LoadInitial).
        /// </summary>
        private BaseGrid m_GridMoneyFlowDetail;
        private Label lblDetail;
        private Button button1;
        private Panel pnlTitle;
        private Label label2;
        private Label label3;
        private Label label4;
        /// <summary>
        /// The three spinners accept 1 to 8; the designer defaults are 2, 1 and 2 for foundation,
        /// people and dependent.
        /// </summary>
        private NumericUpDown nupFoundation;
        private NumericUpDown nupPeople;
        private NumericUpDown nupdepend;
        private Button btnCreat;
        private Button btnSetEng;

        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Set to true just before stored levels are assigned to the spinners;
        /// nupdepend_ValueChanged reads it and clears it.
        /// </summary>
        bool IsFisrt = false;
        /// <summary>
        /// Holds the main tree's selected row across a calculate-all run; it starts at 1.
        /// </summary>
        int MYRow = 1;
        public PrjMoneyMove()
        {
            // 该调用是 Windows.Forms 窗体设计器所必需的。
            InitializeComponent();
        }

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_MoneyMove = new ZalbeRex.BaseTree();
            this.pnlTitle = new System.Windows.Forms.Panel();
            this.btnCreat = new System.Windows.Forms.Button();
            this.nupdepend = new System.Windows.Forms.NumericUpDown();
            this.nupPeople = new System.Windows.Forms.NumericUpDown();
            this.nupFoundation = new System.Windows.Forms.NumericUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.pnldetail = new System.Windows.Forms.Panel();
            this.btnSetEng = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.m_GridMoneyFlowDetail = new ZalbeRex.BaseGrid();
            this.lblDetail = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyMove)).BeginInit();
            this.pnlTitle.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nupdepend)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupPeople)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).BeginInit();
            this.pnldetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMoneyFlowDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_MoneyMove);
            this.pnlMain.Controls.Add(this.pnlTitle);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(784, 304);
            this.pnlMain.TabIndex = 7;
            // 
            // m_MoneyMove
            // 
            this.m_MoneyMove.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_MoneyMove.AutoResize = false;
            this.m_MoneyMove.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
            this.m_MoneyMove.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t" +
                "3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixe" +
                "d:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}" +
                "\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MoneyMove.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MoneyMove.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_MoneyMove.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_MoneyMove.ExtendLastCol = true;
            this.m_MoneyMove.GridCaption = "";
            this.m_MoneyMove.GridName = "";
            this.m_MoneyMove.isFresh = false;
            this.m_MoneyMove.Location = new System.Drawing.Point(0, 40);
            this.m_MoneyMove.Name = "m_MoneyMove";
            this.m_MoneyMove.ParentGrid = null;
            this.m_MoneyMove.PrimaryKeyName = "";
            this.m_MoneyMove.Rows.DefaultSize = 18;
            this.m_MoneyMove.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_MoneyMove.ShowCursor = true;
            this.m_MoneyMove.Size = new System.Drawing.Size(784, 264);
            this.m_MoneyMove.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\t" +
                "Highlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\t" +
                "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_MoneyMove.TabIndex = 4;
            this.m_MoneyMove.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_MoneyMove.UIElement = null;
            this.m_MoneyMove.UserData = null;
            this.m_MoneyMove.UserData2 = null;
            this.m_MoneyMove.UserData3 = null;
            this.m_MoneyMove.UserData4 = null;
            // 
            // pnlTitle
            // 
            this.pnlTitle.Controls.Add(this.btnCreat);
            this.pnlTitle.Controls.Add(this.nupdepend);
            this.pnlTitle.Controls.Add(this.nupPeople);
            this.pnlTitle.Controls.Add(this.nupFoundation);
            this.pnlTitle.Controls.Add(this.label4);
            this.pnlTitle.Controls.Add(this.label3);
            this.pnlTitle.Controls.Add(this.label2);
            this.pnlTitle.Controls.Add(this.label1);
            this.pnlTitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTitle.Location = new System.Drawing.Point(0, 0);
            this.pnlTitle.Name = "pnlTitle";
            this.pnlTitle.Size = new System.Drawing.Size(784, 40);
            this.pnlTitle.TabIndex = 6;
            this.pnlTitle.Paint += new System.Windows.Forms.PaintEventHandler(this.pnlTitle_Paint);
            // 
            // btnCreat
            // 
            this.btnCreat.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCreat.Location = new System.Drawing.Point(720, 8);
            this.btnCreat.Name = "btnCreat";
            this.btnCreat.Size = new System.Drawing.Size(56, 23);
            this.btnCreat.TabIndex = 12;
            this.btnCreat.Text = "生成";
            this.btnCreat.Visible = false;
            this.btnCreat.Click += new System.EventHandler(this.btnCreat_Click);
            // 
            // nupdepend
            // 
            this.nupdepend.Location = new System.Drawing.Point(488, 8);
            this.nupdepend.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
            this.nupdepend.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nupdepend.Name = "nupdepend";
            this.nupdepend.Size = new System.Drawing.Size(40, 21);
            this.nupdepend.TabIndex = 11;
            this.nupdepend.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            // 
            // nupPeople
            // 
            this.nupPeople.Location = new System.Drawing.Point(352, 8);
            this.nupPeople.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
            this.nupPeople.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nupPeople.Name = "nupPeople";
            this.nupPeople.Size = new System.Drawing.Size(40, 21);
            this.nupPeople.TabIndex = 10;
            this.nupPeople.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // nupFoundation
            // 
            this.nupFoundation.Location = new System.Drawing.Point(200, 8);
            this.nupFoundation.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
            this.nupFoundation.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nupFoundation.Name = "nupFoundation";
            this.nupFoundation.Size = new System.Drawing.Size(40, 21);
            this.nupFoundation.TabIndex = 9;
            this.nupFoundation.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(416, 8);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(56, 26);
            this.label4.TabIndex = 8;
            this.label4.Text = "独立费用级别";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(256, 8);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(88, 26);
            this.label3.TabIndex = 7;
            this.label3.Text = "建设征地和移民安置级别";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(128, 8);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(56, 26);
            this.label2.TabIndex = 6;
            this.label2.Text = "建筑工程级别";
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Left;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(112, 40);
            this.label1.TabIndex = 5;
            this.label1.Text = "资金流计算项目:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnldetail
            // 
            this.pnldetail.Controls.Add(this.btnSetEng);
            this.pnldetail.Controls.Add(this.button1);
            this.pnldetail.Controls.Add(this.m_GridMoneyFlowDetail);
            this.pnldetail.Controls.Add(this.lblDetail);
            this.pnldetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnldetail.Location = new System.Drawing.Point(0, 307);
            this.pnldetail.Name = "pnldetail";
            this.pnldetail.Size = new System.Drawing.Size(784, 101);
            this.pnldetail.TabIndex = 8;
            // 
            // btnSetEng
            // 
            this.btnSetEng.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetEng.Location = new System.Drawing.Point(336, 0);
            this.btnSetEng.Name = "btnSetEng";
            this.btnSetEng.Size = new System.Drawing.Size(144, 24);
            this.btnSetEng.TabIndex = 11;
            this.btnSetEng.Text = "工程预付款详细设置";
            this.btnSetEng.Click += new System.EventHandler(this.btnSetEng_Click);
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(336, 0);
            this.button1.Name = "button1";
            this.button1.TabIndex = 10;
            this.button1.Text = "复制到内存";
            this.button1.Visible = false;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // m_GridMoneyFlowDetail
            // 
            this.m_GridMoneyFlowDetail.AutoResize = false;
            this.m_GridMoneyFlowDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t" +
                "3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixe" +
                "d:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}" +
                "\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridMoneyFlowDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridMoneyFlowDetail.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridMoneyFlowDetail.ExtendLastCol = true;
            this.m_GridMoneyFlowDetail.GridCaption = "";
            this.m_GridMoneyFlowDetail.GridName = "";
            this.m_GridMoneyFlowDetail.isFresh = false;
            this.m_GridMoneyFlowDetail.Location = new System.Drawing.Point(0, 23);
            this.m_GridMoneyFlowDetail.Name = "m_GridMoneyFlowDetail";
            this.m_GridMoneyFlowDetail.ParentGrid = null;
            this.m_GridMoneyFlowDetail.PrimaryKeyName = "";
            this.m_GridMoneyFlowDetail.Rows.DefaultSize = 18;
            this.m_GridMoneyFlowDetail.ShowCursor = true;
            this.m_GridMoneyFlowDetail.Size = new System.Drawing.Size(784, 78);
            this.m_GridMoneyFlowDetail.TabIndex = 3;
            this.m_GridMoneyFlowDetail.UIElement = null;
            this.m_GridMoneyFlowDetail.UserData = null;
            this.m_GridMoneyFlowDetail.UserData2 = null;
            this.m_GridMoneyFlowDetail.UserData3 = null;
            this.m_GridMoneyFlowDetail.UserData4 = null;
            // 
            // lblDetail
            // 
            this.lblDetail.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblDetail.Location = new System.Drawing.Point(0, 0);
            this.lblDetail.Name = "lblDetail";
            this.lblDetail.Size = new System.Drawing.Size(784, 23);
            this.lblDetail.TabIndex = 6;
            this.lblDetail.Text = "单项资金流详细";
            this.lblDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 304);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(784, 3);
            this.splitter1.TabIndex = 9;
            this.splitter1.TabStop = false;
            // 
            // PrjMoneyMove
            // 
            this.Controls.Add(this.pnldetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlMain);
            this.Name = "PrjMoneyMove";
            this.Size = new System.Drawing.Size(784, 408);
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyMove)).EndInit();
            this.pnlTitle.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nupdepend)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupPeople)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).EndInit();
            this.pnldetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMoneyFlowDetail)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();

            // Both grids are bound here to tables owned by the project module; this must happen
            // before any UpdateData call on them.
            m_MoneyMove.InitialBaseGrid(this.m_ItemForm.m_PrjTreeSetting, this.m_ItemForm.m_PrjModule.m_PrjmoneyFlow);
            m_PageName = EnumPageName.MoneyFlow;
            // An enum plus a string gives its name text, e.g. MoneyFlow gives
            // "MoneyFlow_MoneyMoveMain".
            this.m_MoneyMove.GridName = m_PageName + "_MoneyMoveMain";
            /* 计算表明细*/
            this.m_GridMoneyFlowDetail.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, this.m_ItemForm.m_PrjModule.m_PrjMoneyFlowDetail);
            this.m_GridMoneyFlowDetail.GridName = m_PageName + "_MoneyMoveDetail";

            this.m_GridMoneyFlowDetail.ParentGrid = this.m_MoneyMove;
            this.m_GridMoneyFlowDetail.UserData = lblDetail;
            button1.Visible = false;
            // Runs before DataFromSource2UI reads FoundationLevel, PeopleLevel and DependentLevel
            // from the same setup object.
            m_moneyFlowSetUp.UpdateData(false, null, null);
            IsFisrt = true;

            // A single handler serves all three spinners. It is attached after IsFisrt is set, so
            // the guard is already in place when the first value is loaded.
            this.nupdepend.ValueChanged += new EventHandler(nupdepend_ValueChanged);
            this.nupFoundation.ValueChanged += new EventHandler(nupdepend_ValueChanged);
            this.nupPeople.ValueChanged += new EventHandler(nupdepend_ValueChanged);

            Cursor.Current = Cursors.Default;

        }

        protected override void DataFromSource2UI()
        {
            base.DataFromSource2UI();
            Cursor.Current = Cursors.WaitCursor;

            IsFisrt = true;
            // NumericUpDown throws ArgumentOutOfRangeException if a stored level is outside 1 to
            // 8.
            this.nupFoundation.Value = m_moneyFlowSetUp.FoundationLevel;
            this.nupPeople.Value = m_moneyFlowSetUp.PeopleLevel;
            this.nupdepend.Value = m_moneyFlowSetUp.DependentLevel;
            IsFisrt = false;
            this.m_MoneyMove.UpdateData(true, null, null);
            // Rows.Fixed is the count of header rows, so this index selects the first data row.
            this.m_MoneyMove.Row = this.m_MoneyMove.Rows.Fixed;

            Cursor.Current = Cursors.Default;

        }

        protected override void DataFromUI2Source()
        {
            try
            {
                m_moneyFlowSetUp.FoundationLevel = (int)nupFoundation.Value;
                m_moneyFlowSetUp.PeopleLevel = (int)nupPeople.Value;
                m_moneyFlowSetUp.DependentLevel = (int)nupdepend.Value;
                // NewRow creates a detached row that is never added to the table. It only carries
                // the three level values into UpdateData, marked as Modified.
                DataRow newrow = m_moneyFlowSetUp.m_DataSet.Tables[0].NewRow();
                newrow["FoundationLevel"] = m_moneyFlowSetUp.FoundationLevel;
                newrow["PeopleLevel"] = m_moneyFlowSetUp.PeopleLevel;
                newrow["DependentLevel"] = m_moneyFlowSetUp.DependentLevel;
                m_moneyFlowSetUp.UpdateData(true, newrow, DataRowState.Modified);
            }
            catch (Exception ex)
            {
                // Errors are passed to the shared handler and not rethrown, so the page carries
                // on.
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, null);
            }
            finally
            {


            }

        }
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            // RationSortID 200 selects the SD2013 variant of the insert procedure. The same branch
            // appears in btnCreat_Click and in the spinner handler.
            if (this.m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 200)
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[dbo].[GS_MoneyFlow_BegineInsert_SD2013]");
            else
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[dbo].[GS_MoneyFlow_BegineInsert]");
            /* 记录刷新前所在行,刷新后回到原所在行*/
            int iRow = m_MoneyMove.Row;
            int iDetailRow = m_GridMoneyFlowDetail.Row;
            m_MoneyMove.UpdateData(true, null, null);
            m_MoneyMove.Row = iRow;
            m_GridMoneyFlowDetail.Row = iDetailRow;
        }

        /// <summary>
        /// BeforeFuncCalcluteAll and AfterFuncCalcluteAll save and then restore the selected tree
        /// row around the calculation.
        /// </summary>
        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll();
            MYRow = this.m_MoneyMove.Row;
        }
        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            this.m_MoneyMove.Row = MYRow;
        }
        protected override void FuncCalcluteAll()
        {
            // Runs the steps in this fixed order: delete by levels, clear, compute parts one to
            // four, an optional step for parts five and six, then compute to the top.
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[DeleteProjMoneyFlowByLevels]");

            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[GS_MoneyFlow_clearData]");
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[GS_MoneyFLow_ComputeOneToFour]");
            // The procedure must return one row whose first cell parses as True or False; any
            // other text makes bool.Parse throw. The step that follows runs only when the result
            // is False.
            bool isExistMoneyFlow = bool.Parse(this.m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.StoredProcedure, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_XIAN_NotMoneyFLow]").Tables[0].Rows[0][0].ToString());
            if (!isExistMoneyFlow) 
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_XIAN]");
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[GS_MoneyFLow_ComputeToTopEND]");

        }

        private void button1_Click(object sender, EventArgs e)
        {
            // Copies every data row, from the third data column up to Cols.Count - 4, as
            // tab-delimited text. For example, 10 columns with 1 fixed copies columns 3 to 6.
            Clipboard.SetDataObject(this.m_GridMoneyFlowDetail.GetCellRange(this.m_GridMoneyFlowDetail.Rows.Fixed, this.m_GridMoneyFlowDetail.Cols.Fixed + 2, this.m_GridMoneyFlowDetail.Rows.Count - 1, this.m_GridMoneyFlowDetail.Cols.Count - 4).Clip);
        }

        private void pnlTitle_Paint(object sender, PaintEventArgs e)
        {

        }

        /// <summary>
        /// Reads the first row of ProjMoneyFlowSetup and compares it with the spinners. The prompt
        /// appears only if a level differs. The insert procedure and the tree refresh run whatever
        /// the answer.
        /// </summary>
        private void btnCreat_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            int foundationLevel = (int)(this.nupFoundation.Value);
            int peopleLevel = (int)(this.nupPeople.Value);
            int doependLevel = (int)(this.nupdepend.Value);
            string QUERY = "Select top 1 FoundationLevel,PeopleLevel,dependentlevel from ProjMoneyFlowSetup";
            DataTable dt = this.m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, QUERY).Tables[0];
            // The casts need at least one setup row with integer columns; an empty table throws
            // here.
            int foundationLevelOld = (int)dt.Rows[0].ItemArray[0];
            int peopleLevelOld = (int)dt.Rows[0].ItemArray[1];
            int doependLevelOld = (int)dt.Rows[0].ItemArray[2];
            
            if (foundationLevelOld!=foundationLevel||peopleLevelOld != peopleLevel || doependLevelOld != doependLevel)
            if (DialogResult.Yes == MessageBox.Show("是否重新生成？", "提示！", MessageBoxButtons.YesNo))
            {
                // Edits the setup object's own m_Row in place rather than a new row, then saves it
                // as Modified.
                DataRow newrow = this.m_ItemForm.m_PrjModule.m_PrjMoneyFlowSetUp.m_Row;
                newrow["FoundationLevel"] = foundationLevel;
                newrow["PeopleLevel"] = peopleLevel ;
                newrow["DependentLevel"] = doependLevel;
                this.m_ItemForm.m_PrjModule.m_PrjMoneyFlowSetUp.UpdateData(true, newrow, DataRowState.Modified) ;
               // Removes every detail row except those with sortid 4 or 6 before the insert
               // procedure below runs.
               string QUERY2="delete from dbo.ProjMoneyFlowDetail where sortid not in(4,6)";
               this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, QUERY2);
            }
            if (this.m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 200)
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[dbo].[GS_MoneyFlow_BegineInsert_SD2013]");
            else
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[dbo].[GS_MoneyFlow_BegineInsert]");
            int iDetailRow = m_MoneyMove.Row;
            m_MoneyMove.UpdateData(true, null, null);
            m_MoneyMove.Row = iDetailRow;
            Cursor.Current = Cursors.Default;

        }


        /// <summary>
        /// 返回当前页面上面的数据表格BaseGrid列表
        /// </summary>
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // Only the main tree is returned; the detail grid is not listed.
                return new BaseGrid[]{
                    m_MoneyMove};
            }
        }
        /// <summary>
        /// The spinners and btnCreat follow the base edit state; btnSetEng is left enabled in both
        /// modes.
        /// </summary>
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();

            // nupPeople is included here and in DisableAllowEdit.
            this.nupdepend.Enabled = true;
            this.nupPeople.Enabled = true;
            this.nupFoundation.Enabled = true;
            this.btnCreat.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.nupdepend.Enabled = false;
            this.nupPeople.Enabled = false;
            this.nupFoundation.Enabled = false;
            this.btnCreat.Enabled = false;
        }
        void nupdepend_ValueChanged(object sender, EventArgs e)
        {
            // Only the first ValueChanged raised while the stored levels are loaded into the
            // spinners is swallowed, whichever of the three raises it. After loading, every change
            // saves the settings and regenerates the cash flow straight away.
            if (IsFisrt)
            {
                IsFisrt = false;
            }
            else
            {
          
                // After saving through UpdateData(false), runs the insert procedure and then
                // DeleteProjMoneyFlowByLevels. This is the reverse of FuncCalcluteAll, where the
                // delete comes first. The selection then returns to the first data row.
                this.UpdateData(false);
                if (this.m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 200)
                    this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[dbo].[GS_MoneyFlow_BegineInsert_SD2013]");
                else
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[dbo].[GS_MoneyFlow_BegineInsert]");
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[DeleteProjMoneyFlowByLevels]");
                this.m_MoneyMove.UpdateData(true, null, null);
                this.m_MoneyMove.Row = this.m_MoneyMove.Rows.Fixed;
            }
        }

        private void btnSetEng_Click(object sender, EventArgs e)
        {
            // Opens modally with the project module. Nothing on this page is refreshed after the
            // dialog closes.
            dlgEngPreSet set = new dlgEngPreSet(this.m_ItemForm.m_PrjModule);
            set.ShowDialog();
        }



    }
}
