/*
 * Shows a project's money-flow tree with a detail grid bound beneath it, plus four level selectors
 * whose values are stored in a shared money-flow setup object. LoadInitial binds both grids, loads
 * the setup and sets IsFisrt before hooking every selector to one change handler.
 * DataFromSource2UI copies the stored levels into the selectors and reloads the tree. A later
 * level change saves through the setup, runs an insert procedure and reloads the tree. The
 * compute-all step runs a fixed series of stored procedures, and the row is saved before it and
 * restored after it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZalbeRex.Function;
using System.Data;

namespace ZalbeRex.PageControls.FinalGYS
{
    public class PrjMoneyMoveSL : PageControlBase
    {
        private System.Windows.Forms.Panel pnlMain;
        private BaseTree m_MoneyMove;
        private System.Windows.Forms.Panel pnldetail;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Label label1;
        private BaseGrid m_GridMoneyFlowDetail;
        private System.Windows.Forms.Label lblDetail;

        private System.ComponentModel.Container components = null;

        public PrjMoneyMoveSL()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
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

        private Button button1;
        /// <summary>
        /// Looked up through ItemForm on every access, so it always reads the setup object that the
        /// project module holds at that moment.
        /// </summary>
        private ZalbeRex.prjfinalGYSSL.PrjmoneyFlowSetUp m_moneyFlowSetUp
        {
            get { return this.ItemForm.m_PrjModule.m_PrjMoneyFlowSetUpSL; }
        }
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.NumericUpDown nupdepend;
        private System.Windows.Forms.NumericUpDown nupPeople;
        private System.Windows.Forms.NumericUpDown nupFoundation;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.NumericUpDown nupLevel;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblComputeCashFlow;
        /// <summary>
        /// Set in LoadInitial and cleared by the first ValueChanged that nupdepend_ValueChanged
        /// receives, or once DataFromSource2UI has loaded the levels.
        /// </summary>
        bool IsFisrt = false;
        #region 组件设计器生成的代码
        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_MoneyMove = new ZalbeRex.BaseTree();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lblComputeCashFlow = new System.Windows.Forms.Label();
            this.nupdepend = new System.Windows.Forms.NumericUpDown();
            this.nupPeople = new System.Windows.Forms.NumericUpDown();
            this.nupFoundation = new System.Windows.Forms.NumericUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.nupLevel = new System.Windows.Forms.NumericUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.pnldetail = new System.Windows.Forms.Panel();
            this.button1 = new System.Windows.Forms.Button();
            this.m_GridMoneyFlowDetail = new ZalbeRex.BaseGrid();
            this.lblDetail = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyMove)).BeginInit();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nupdepend)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupPeople)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).BeginInit();
            this.pnldetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMoneyFlowDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_MoneyMove);
            this.pnlMain.Controls.Add(this.panel1);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(888, 304);
            this.pnlMain.TabIndex = 7;
            // 
            // m_MoneyMove
            // 
            this.m_MoneyMove.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_MoneyMove.AutoResize = false;
            this.m_MoneyMove.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.m_MoneyMove.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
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
            this.m_MoneyMove.Size = new System.Drawing.Size(888, 264);
            this.m_MoneyMove.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
                "olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
                "Dark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEd" +
                "itor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:B" +
                "eige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark," +
                "Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:Control" +
                "DarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;" +
                "}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Cont" +
                "rolDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whi" +
                "te;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_MoneyMove.TabIndex = 4;
            this.m_MoneyMove.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_MoneyMove.UIElement = null;
            this.m_MoneyMove.UserData = null;
            this.m_MoneyMove.UserData2 = null;
            this.m_MoneyMove.UserData3 = null;
            this.m_MoneyMove.UserData4 = null;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.lblComputeCashFlow);
            this.panel1.Controls.Add(this.nupdepend);
            this.panel1.Controls.Add(this.nupPeople);
            this.panel1.Controls.Add(this.nupFoundation);
            this.panel1.Controls.Add(this.label4);
            this.panel1.Controls.Add(this.label3);
            this.panel1.Controls.Add(this.label5);
            this.panel1.Controls.Add(this.nupLevel);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(888, 40);
            this.panel1.TabIndex = 6;
            // 
            // lblComputeCashFlow
            // 
            this.lblComputeCashFlow.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblComputeCashFlow.ForeColor = System.Drawing.Color.Red;
            this.lblComputeCashFlow.Location = new System.Drawing.Point(576, 7);
            this.lblComputeCashFlow.Name = "lblComputeCashFlow";
            this.lblComputeCashFlow.Size = new System.Drawing.Size(312, 30);
            this.lblComputeCashFlow.TabIndex = 32;
            this.lblComputeCashFlow.Text = "注：如果在工程总概算中选中“项目不计算资金流”，则程序忽略资金流计算，总概算各项费用均以分年度为基础。";
            this.lblComputeCashFlow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nupdepend
            // 
            this.nupdepend.Location = new System.Drawing.Point(520, 7);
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
            this.nupdepend.TabIndex = 31;
            this.nupdepend.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            // 
            // nupPeople
            // 
            this.nupPeople.Location = new System.Drawing.Point(408, 7);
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
            this.nupPeople.TabIndex = 30;
            this.nupPeople.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // nupFoundation
            // 
            this.nupFoundation.Location = new System.Drawing.Point(192, 7);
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
            this.nupFoundation.TabIndex = 29;
            this.nupFoundation.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(464, 7);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(48, 26);
            this.label4.TabIndex = 28;
            this.label4.Text = "独立费用级别";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(352, 7);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(48, 26);
            this.label3.TabIndex = 27;
            this.label3.Text = "设备工程级别";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(136, 7);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(48, 26);
            this.label5.TabIndex = 26;
            this.label5.Text = "建筑工程级别";
            // 
            // nupLevel
            // 
            this.nupLevel.Location = new System.Drawing.Point(296, 7);
            this.nupLevel.Maximum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.nupLevel.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nupLevel.Name = "nupLevel";
            this.nupLevel.Size = new System.Drawing.Size(40, 21);
            this.nupLevel.TabIndex = 25;
            this.nupLevel.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(248, 7);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(48, 26);
            this.label2.TabIndex = 24;
            this.label2.Text = "安装工程级别:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(112, 23);
            this.label1.TabIndex = 5;
            this.label1.Text = "资金流计算项目:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnldetail
            // 
            this.pnldetail.Controls.Add(this.button1);
            this.pnldetail.Controls.Add(this.m_GridMoneyFlowDetail);
            this.pnldetail.Controls.Add(this.lblDetail);
            this.pnldetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnldetail.Location = new System.Drawing.Point(0, 307);
            this.pnldetail.Name = "pnldetail";
            this.pnldetail.Size = new System.Drawing.Size(888, 149);
            this.pnldetail.TabIndex = 8;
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
            this.m_GridMoneyFlowDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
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
            this.m_GridMoneyFlowDetail.Size = new System.Drawing.Size(888, 126);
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
            this.lblDetail.Size = new System.Drawing.Size(888, 23);
            this.lblDetail.TabIndex = 6;
            this.lblDetail.Text = "单项资金流详细";
            this.lblDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 304);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(888, 3);
            this.splitter1.TabIndex = 9;
            this.splitter1.TabStop = false;
            // 
            // PrjMoneyMoveSL
            // 
            this.Controls.Add(this.pnldetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlMain);
            this.Name = "PrjMoneyMoveSL";
            this.Size = new System.Drawing.Size(888, 456);
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyMove)).EndInit();
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nupdepend)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupPeople)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).EndInit();
            this.pnldetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMoneyFlowDetail)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        #region -- 重载PageControlBase虚方法 -- 2005-6-2 15:02 --
        /// <summary>
        /// The setup is loaded before the ValueChanged handlers are attached, so changes made
        /// before this point never reach the handler.
        /// </summary>
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();

            this.m_MoneyMove.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting,
                this.m_ItemForm.m_PrjModule.m_PrjmoneyFlowSL);
            m_PageName = ZalbeRex.Enum.EnumPageName.MoneyFlow + "SL";
            m_MoneyMove.GridName = m_PageName + "_MoneyMoveMain";
            this.m_GridMoneyFlowDetail.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,
                this.m_ItemForm.m_PrjModule.m_PrjMoneyFlowDetailSL);
            this.m_GridMoneyFlowDetail.GridName = m_PageName + "_MoneyMoveDetail";
            // Linking the detail grid to the tree as its parent and giving it lblDetail lets
            // BaseGrid drive the detail rows and caption from the tree.
            this.m_GridMoneyFlowDetail.ParentGrid = m_MoneyMove;
            this.m_GridMoneyFlowDetail.UserData = lblDetail;
            this.button1.Visible = false;

            this.m_moneyFlowSetUp.UpdateData(false, null, null);
            // The flag makes the handler swallow only the next ValueChanged event.
            // DataFromSource2UI clears it again once the stored levels are in place.
            IsFisrt = true;

            nupdepend.ValueChanged += new EventHandler(nupdepend_ValueChanged);
            nupFoundation.ValueChanged += new EventHandler(nupdepend_ValueChanged);
            nupPeople.ValueChanged += new EventHandler(nupdepend_ValueChanged);
            nupLevel.ValueChanged += new EventHandler(nupdepend_ValueChanged);

            Cursor.Current = Cursors.Default;
        }

    
        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            // NumericUpDown throws ArgumentOutOfRangeException for values outside its range. The
            // stored levels must be 1 to 8, except GYSlevel, which must be 1 to 5.
            nupFoundation.Value = m_moneyFlowSetUp.FoundationLevel;
            nupPeople.Value = m_moneyFlowSetUp.PeopleLevel;
            nupdepend.Value = m_moneyFlowSetUp.DependentLevel;
            nupLevel.Value = m_moneyFlowSetUp.GYSlevel;
            // Assigning a value that differs from the current one raises ValueChanged straight
            // away. Only the first such event in this method is swallowed by the flag; any later
            // ones run the full handler.
            IsFisrt = false;

           

            m_MoneyMove.UpdateData(true, null, null);

            Cursor.Current = Cursors.Default;
        }

        protected override void DataFromUI2Source()
        {
            try
            {
                // The decimal casts lose nothing because the selectors only hold whole numbers in
                // their min and max ranges.
                m_moneyFlowSetUp.FoundationLevel = (int)nupFoundation.Value;
                m_moneyFlowSetUp.PeopleLevel = (int)nupPeople.Value;
                m_moneyFlowSetUp.DependentLevel = (int)nupdepend.Value;
                m_moneyFlowSetUp.GYSlevel = (int)nupLevel.Value;
                

                // NewRow uses the schema of table 0 without adding the row to it. The row only
                // carries the four levels into UpdateData, which is told to treat it as Modified.
                DataRow NewEditRow = this.m_moneyFlowSetUp.m_DataSet.Tables[0].NewRow();
                NewEditRow["FoundationLevel"] = this.m_moneyFlowSetUp.FoundationLevel;
                NewEditRow["PeopleLevel"] = this.m_moneyFlowSetUp.PeopleLevel;
                NewEditRow["DependentLevel"] = this.m_moneyFlowSetUp.DependentLevel;
                // The column is NodeLevel, but it is filled from GYSlevel.
                NewEditRow["NodeLevel"] = this.m_moneyFlowSetUp.GYSlevel;

                m_moneyFlowSetUp.UpdateData(true, NewEditRow, DataRowState.Modified);
            }
            catch (Exception ex)
            {
                // Any failure while saving is passed to the shared handler and is not rethrown, so
                // callers cannot see whether the save succeeded.
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            finally
            {
            }
        }


        /// <summary>
        /// The tree row is saved before the reload and restored afterwards, so the user stays on
        /// the same row. For example, row 5 before the reload is row 5 after it.
        /// </summary>
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[dbo].[GS_MoneyFlow_BegineInsert]");
            int StartRow = m_MoneyMove.Row;
            m_MoneyMove.UpdateData(true, null, null);
            m_MoneyMove.Row = StartRow;
        }

        /// <summary>
        /// Holds the tree row across compute-all: it is set in BeforeFuncCalcluteAll and put back
        /// in AfterFuncCalcluteAll.
        /// </summary>
        int MYRow = 1;
        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll();
            this.MYRow = this.m_MoneyMove.Row;
        }

        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            this.m_MoneyMove.Row = MYRow;
        }

        /// <summary>
        /// The order matters: old level data is deleted and cleared first, then parts one to four
        /// are generated, then the optional part is added, and finally everything is rolled up to
        /// the top.
        /// </summary>
        protected override void FuncCalcluteAll()
        {
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[DeleteProjMoneyFlowByLevels]");
            // 清空工程数据
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[GS_MoneyFlow_clearData]");
            // 生成一至四部分分年度的数据
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[GS_MoneyFLow_ComputeOneToFour]");

            DataTable NotCompute = this.m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,
                "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_NotMoneyFLow]").Tables[0];
            // bool.Parse reads the first cell of the first row and throws if the result has no
            // rows or the text is not "True" or "False". A true value skips the part-five-to-six
            // step.
            if (!bool.Parse(NotCompute.Rows[0][0].ToString()))
                // 生成分年度的独立费部分
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                    "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture]");
            // 汇总到最后部分
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,
                "[DBO].[GS_MoneyFLow_ComputeToTopEND]");
        }

        #endregion


        private void button1_Click(object sender, EventArgs e)
        {
            // This copies the non-fixed rows from column Cols.Fixed+2 to Cols.Count-4. For
            // example, with 10 columns and 1 fixed column, it copies columns 3 through 6.
            Clipboard.SetDataObject(this.m_GridMoneyFlowDetail.GetCellRange(
                this.m_GridMoneyFlowDetail.Rows.Fixed,
                this.m_GridMoneyFlowDetail.Cols.Fixed + 2,
                this.m_GridMoneyFlowDetail.Rows.Count - 1,
                this.m_GridMoneyFlowDetail.Cols.Count - 4
                ).Clip);
        }

        #region -- 重载PageControlBase虚方法 -- 2005-6-2 15:02 --

        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            this.nupdepend.Enabled = true;
            this.nupPeople.Enabled = true;
            this.nupFoundation.Enabled = true;
            this.nupLevel.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.nupdepend.Enabled = false;
            this.nupPeople.Enabled = false;
            this.nupFoundation.Enabled = false;
            this.nupLevel.Enabled = false;
        }

        /// <summary>
        /// Only the tree is returned, so the detail grid is left out of whatever the base class
        /// does with this list.
        /// </summary>
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                BaseGrid[] _Grids = new BaseGrid[1];
                _Grids[0] = this.m_MoneyMove;
                return _Grids;
            }
        }

        #endregion

        /// <summary>
        /// Shared by all four selectors, so a change to any level saves the setup, reruns the
        /// insert procedure and reloads the tree.
        /// </summary>
        private void nupdepend_ValueChanged(object sender, EventArgs e)
        {
            if (IsFisrt)
            {
                IsFisrt = false;
                return;
            }

            this.UpdateData(false);
            this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[dbo].[GS_MoneyFlow_BegineInsert]");
            m_MoneyMove.UpdateData(true, null, null);
            // After the reload, the selection moves to the first data row below the fixed header
            // rows.
            this.m_MoneyMove.Row = this.m_MoneyMove.Rows.Fixed;
        }
    }
}
