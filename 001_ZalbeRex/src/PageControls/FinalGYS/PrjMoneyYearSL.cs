/*
 * Shows a per-year investment tree grid for one project module, with a header row of level and
 * construction-year spinners. LoadInitial binds the grid to the module's tree settings and table,
 * hands the header controls to the grid, and loads the info object. DataFromSource2UI fills the
 * spinners from that object and then refreshes the grid, while DataFromUI2Source writes the
 * spinner values back as a modified row. Full recalculation deletes year rows for tree ids marked
 * ISSUM=1 and then runs a stored procedure, keeping the grid's current row across it. The check
 * button sums each leaf row's yearly percentages and colours its name cell by the result.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;
using ZalbeRex.Enum;
using ZalbeRex.PrjMoneyYyear;
using System.Data;



using System.Drawing.Imaging;

namespace ZalbeRex.PageControls.FinalGYS
{
    public class PrjMoneyYearSL : ZalbeRex.PageControls.PageControlBase
    {

        #region member

        BaseTree m_MoneyYear;
        private System.Windows.Forms.Panel pnltitle;
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.NumericUpDown nupYear;
        private System.Windows.Forms.NumericUpDown nupLevel;

        private System.Windows.Forms.Label lblMoneyYear;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button btnBuild;
        private System.Windows.Forms.CheckBox ckbShowWhat;
        private System.Windows.Forms.NumericUpDown nupdepend;
        private System.Windows.Forms.NumericUpDown nupPeople;
        private System.Windows.Forms.NumericUpDown nupFoundation;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.CheckBox ckbShowDelete;
        private System.Windows.Forms.Button ckbCheck;

        /// <summary>
        /// Resolved through ItemForm on every access, so the spinner reads and the DataRow written
        /// in DataFromUI2Source always go to the module's current info object.
        /// </summary>
        private ZalbeRex.prjfinalGYS.PrjmoneyinformSL m_prjMoneyYearInforSL
        {
            get { return ItemForm.m_PrjModule.m_PrjMoneyYearInfoSL; }
        }
        private System.ComponentModel.Container components = null;


        #endregion

        #region initial


        /// <summary>
        /// Holds the grid row index from BeforeFuncCalcluteAll until AfterFuncCalcluteAll puts it
        /// back.
        /// </summary>
        int MYRow = 1;
        public PrjMoneyYearSL()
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
        private void InitializeComponent()
        {
            this.m_MoneyYear = new BaseTree();
            this.pnltitle = new System.Windows.Forms.Panel();
            this.ckbCheck = new System.Windows.Forms.Button();
            this.ckbShowDelete = new System.Windows.Forms.CheckBox();
            this.nupdepend = new System.Windows.Forms.NumericUpDown();
            this.nupPeople = new System.Windows.Forms.NumericUpDown();
            this.nupFoundation = new System.Windows.Forms.NumericUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.btnBuild = new System.Windows.Forms.Button();
            this.nupLevel = new System.Windows.Forms.NumericUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.nupYear = new System.Windows.Forms.NumericUpDown();
            this.label1 = new System.Windows.Forms.Label();
            this.lblMoneyYear = new System.Windows.Forms.Label();
            this.ckbShowWhat = new System.Windows.Forms.CheckBox();
            this.pnlMain = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyYear)).BeginInit();
            this.pnltitle.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nupdepend)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupPeople)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupYear)).BeginInit();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_MoneyYear
            // 
            this.m_MoneyYear.AllowDragging = ((C1.Win.C1FlexGrid.AllowDraggingEnum)(C1.Win.C1FlexGrid.AllowDraggingEnum.None));
            this.m_MoneyYear.AutoResize = false;
            this.m_MoneyYear.BorderStyle = ((C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum)(C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Flat));
            this.m_MoneyYear.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MoneyYear.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MoneyYear.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_MoneyYear.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_MoneyYear.ExtendLastCol = true;
            this.m_MoneyYear.GridCaption = "";
            this.m_MoneyYear.GridName = "";
            this.m_MoneyYear.isFresh = false;
            this.m_MoneyYear.Location = new System.Drawing.Point(0, 0);
            this.m_MoneyYear.Name = "m_MoneyYear";
            this.m_MoneyYear.ParentGrid = null;
            this.m_MoneyYear.PrimaryKeyName = "";
            this.m_MoneyYear.Rows.DefaultSize = 18;
            this.m_MoneyYear.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_MoneyYear.ShowCursor = true;
            this.m_MoneyYear.Size = new System.Drawing.Size(904, 432);
            this.m_MoneyYear.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\t" +
                "Alternate{BackColor:Window;}\t" +
                "Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat" +
                ",1,ControlDark,Both;}\t" +
                "Highlight{BackColor:Highlight;ForeColor:HighlightText;}\t" +
                "Focus{}\t" +
                "Editor{}\t" +
                "Search{BackColor:Highlight;ForeColor:HighlightText;}\t" +
                "Frozen{BackColor:Beige;}\t" +
                "NewRow{}\t" +
                "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\t" +
                "GrandTotal{BackColor:Black;ForeColor:White;}\t" +
                "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_MoneyYear.TabIndex = 4;
            this.m_MoneyYear.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_MoneyYear.UIElement = null;
            this.m_MoneyYear.UserData = null;
            this.m_MoneyYear.UserData2 = null;
            this.m_MoneyYear.UserData3 = null;
            this.m_MoneyYear.UserData4 = null;
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.ckbCheck);
            this.pnltitle.Controls.Add(this.ckbShowDelete);
            this.pnltitle.Controls.Add(this.nupdepend);
            this.pnltitle.Controls.Add(this.nupPeople);
            this.pnltitle.Controls.Add(this.nupFoundation);
            this.pnltitle.Controls.Add(this.label4);
            this.pnltitle.Controls.Add(this.label3);
            this.pnltitle.Controls.Add(this.label5);
            this.pnltitle.Controls.Add(this.btnBuild);
            this.pnltitle.Controls.Add(this.nupLevel);
            this.pnltitle.Controls.Add(this.label2);
            this.pnltitle.Controls.Add(this.nupYear);
            this.pnltitle.Controls.Add(this.label1);
            this.pnltitle.Controls.Add(this.lblMoneyYear);
            this.pnltitle.Controls.Add(this.ckbShowWhat);
            this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltitle.Location = new System.Drawing.Point(0, 0);
            this.pnltitle.Name = "pnltitle";
            this.pnltitle.Size = new System.Drawing.Size(904, 32);
            this.pnltitle.TabIndex = 5;
            // 
            // ckbCheck
            // 
            this.ckbCheck.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbCheck.Location = new System.Drawing.Point(696, 3);
            this.ckbCheck.Name = "ckbCheck";
            this.ckbCheck.Size = new System.Drawing.Size(40, 25);
            this.ckbCheck.TabIndex = 25;
            this.ckbCheck.Text = "检查";
            this.ckbCheck.Click += new System.EventHandler(this.ckbCheck_Click);
            // 
            // ckbShowDelete
            // 
            this.ckbShowDelete.Checked = true;
            this.ckbShowDelete.CheckState = System.Windows.Forms.CheckState.Checked;
            this.ckbShowDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbShowDelete.Location = new System.Drawing.Point(816, 8);
            this.ckbShowDelete.Name = "ckbShowDelete";
            this.ckbShowDelete.Size = new System.Drawing.Size(80, 16);
            this.ckbShowDelete.TabIndex = 24;
            this.ckbShowDelete.Text = "显示已删除";
            this.ckbShowDelete.Visible = false;
            // 
            // nupdepend
            // 
            this.nupdepend.Location = new System.Drawing.Point(592, 3);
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
            this.nupdepend.TabIndex = 23;
            this.nupdepend.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            // 
            // nupPeople
            // 
            this.nupPeople.Location = new System.Drawing.Point(480, 3);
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
            this.nupPeople.TabIndex = 22;
            this.nupPeople.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // nupFoundation
            // 
            this.nupFoundation.Location = new System.Drawing.Point(264, 3);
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
            this.nupFoundation.TabIndex = 21;
            this.nupFoundation.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(536, 3);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(48, 26);
            this.label4.TabIndex = 20;
            this.label4.Text = "独立费用级别";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(424, 3);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(48, 26);
            this.label3.TabIndex = 19;
            this.label3.Text = "设备工程级别";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(208, 3);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(48, 26);
            this.label5.TabIndex = 18;
            this.label5.Text = "建筑工程级别";
            // 
            // btnBuild
            // 
            this.btnBuild.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnBuild.Location = new System.Drawing.Point(640, 3);
            this.btnBuild.Name = "btnBuild";
            this.btnBuild.Size = new System.Drawing.Size(40, 25);
            this.btnBuild.TabIndex = 10;
            this.btnBuild.Text = "生成";
            // 
            // nupLevel
            // 
            this.nupLevel.Location = new System.Drawing.Point(368, 3);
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
            this.nupLevel.TabIndex = 9;
            this.nupLevel.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nupLevel.ValueChanged += new System.EventHandler(this.nupLevel_ValueChanged);
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(320, 3);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(48, 26);
            this.label2.TabIndex = 8;
            this.label2.Text = "安装工程级别:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nupYear
            // 
            this.nupYear.Location = new System.Drawing.Point(160, 3);
            this.nupYear.Maximum = new decimal(new int[] {
            25,
            0,
            0,
            0});
            this.nupYear.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nupYear.Name = "nupYear";
            this.nupYear.Size = new System.Drawing.Size(40, 21);
            this.nupYear.TabIndex = 7;
            this.nupYear.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(104, 3);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(48, 26);
            this.label1.TabIndex = 6;
            this.label1.Text = "建设工期(年)";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblMoneyYear
            // 
            this.lblMoneyYear.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblMoneyYear.Location = new System.Drawing.Point(0, 0);
            this.lblMoneyYear.Name = "lblMoneyYear";
            this.lblMoneyYear.Size = new System.Drawing.Size(80, 32);
            this.lblMoneyYear.TabIndex = 0;
            this.lblMoneyYear.Text = "分年度投资:";
            this.lblMoneyYear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ckbShowWhat
            // 
            this.ckbShowWhat.Checked = true;
            this.ckbShowWhat.CheckState = System.Windows.Forms.CheckState.Checked;
            this.ckbShowWhat.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbShowWhat.Location = new System.Drawing.Point(744, 8);
            this.ckbShowWhat.Name = "ckbShowWhat";
            this.ckbShowWhat.Size = new System.Drawing.Size(72, 16);
            this.ckbShowWhat.TabIndex = 7;
            this.ckbShowWhat.Text = "显示比例";
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_MoneyYear);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 32);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(904, 432);
            this.pnlMain.TabIndex = 6;
            // 
            // PrjMoneyYearSL
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjMoneyYearSL";
            this.Size = new System.Drawing.Size(904, 464);
            ((System.ComponentModel.ISupportInitialize)(this.m_MoneyYear)).EndInit();
            this.pnltitle.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nupdepend)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupPeople)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nupYear)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        protected override void LoadInitial()
        {

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            base.LoadInitial();
            // The grid must be initialised before GridName is built from m_PageName, because the
            // rest of this method configures the already-bound grid.
            m_MoneyYear.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjMoneyYyearSL);

            this.m_PageName = ZalbeRex.Enum.EnumPageName.MoneyYear + "SL";
            this.m_MoneyYear.GridName = this.m_PageName + "_MoneyYear";

            // Passes eight header controls to the grid through UserData, in this fixed order, so
            // the grid can reach them without referencing the page.
            Control[] myControl = { btnBuild, nupLevel, nupYear, ckbShowWhat, this.ckbShowDelete, nupdepend, this.nupFoundation, this.nupPeople };
            m_MoneyYear.UserData = myControl;

            this.m_prjMoneyYearInforSL.UpdateData(false, null, null);

            // The handler is attached here rather than in InitializeComponent, so toggling
            // ckbShowWhat only rebinds once the grid has been initialised.
            this.ckbShowWhat.CheckedChanged += new EventHandler(ckbShowWhat_CheckedChanged);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

        }
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // Assigning a NumericUpDown value outside its Minimum and Maximum throws
            // ArgumentOutOfRangeException, so stored values must stay in the designer ranges:
            // level 1–5, year 1–25, and the other three levels 1–8.
            nupLevel.Value = m_prjMoneyYearInforSL.GYSlevel;
            nupYear.Value = m_prjMoneyYearInforSL.GYSyear;
            nupFoundation.Value = m_prjMoneyYearInforSL.FoundationLevel;
            nupPeople.Value = m_prjMoneyYearInforSL.PeopleLevel;
            nupdepend.Value = m_prjMoneyYearInforSL.DependentLevel;

            base.DataFromSource2UI();
            // The grid is reloaded only after the spinners are set, so it is refreshed with the
            // header values already in place.
            m_MoneyYear.UpdateData(true, null, null);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        protected override void DataFromUI2Source()
        {

            try
            {
                // The spinners have no decimal places, so each cast to int yields the whole value
                // shown.
                m_prjMoneyYearInforSL.GYSlevel = (int)this.nupLevel.Value;
                m_prjMoneyYearInforSL.GYSyear = (int)this.nupYear.Value;
                m_prjMoneyYearInforSL.FoundationLevel = (int)this.nupFoundation.Value;
                m_prjMoneyYearInforSL.PeopleLevel = (int)this.nupPeople.Value;
                m_prjMoneyYearInforSL.DependentLevel = (int)this.nupdepend.Value;
                // NewRow only builds a detached row with the table's schema; it is not added to
                // the table but handed to UpdateData flagged as Modified.
                DataRow dr = m_prjMoneyYearInforSL.m_DataSet.Tables[0].NewRow();
                dr["yearsum"] = m_prjMoneyYearInforSL.GYSyear;
                dr["nodelevel"] = m_prjMoneyYearInforSL.GYSlevel;
                dr["FoundationLevel"] = m_prjMoneyYearInforSL.FoundationLevel;
                dr["PeopleLevel"] = m_prjMoneyYearInforSL.PeopleLevel;
                dr["DependentLevel"] = m_prjMoneyYearInforSL.DependentLevel;
                m_prjMoneyYearInforSL.UpdateData(true, dr, DataRowState.Modified);
            }
            catch (System.Exception myException)
            {
                // Failures are passed to the shared handler and not rethrown, so the caller
                // continues as if the save finished.
                ExceptionFinction.HandleOtherExption(myException, null);
            }
            finally
            {

            }

        }
        private void ckbShowWhat_CheckedChanged(object sender, EventArgs e)
        {
            // BindData rebuilds the grid, so the row index is captured first and reassigned
            // afterwards to keep the cursor on the same position.
            int m_intRow = this.m_MoneyYear.Row;
            this.m_MoneyYear.BindData(null);
            this.m_MoneyYear.Row = m_intRow;

        }
        #endregion

        #region 刷新
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            // Same save-and-restore of the row index as the show-ratio toggle, around a full data
            // reload.
            int m_intRow = this.m_MoneyYear.Row;
            m_MoneyYear.UpdateData(true, null, null);
            this.m_MoneyYear.Row = m_intRow;
        }



        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll();
            MYRow = this.m_MoneyYear.Row;
        }
        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            this.m_MoneyYear.Row = MYRow;
        }
        protected override void FuncCalcluteAll()
        {
            try
            {
                // The delete runs before the stored procedure, which then recomputes the year
                // table.
                string sql = "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
                m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);
                m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
            }
            catch (System.Exception myException)
            {
                // Errors are shown to the user and not rethrown.
                MessageBox.Show(myException.Message);
            }
        }
        private void nupLevel_ValueChanged(object sender, EventArgs e)
        {
            if (nupLevel.Value >= 5)
                nupLevel.Value = 5;
        }
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            this.nupdepend.Enabled = true;
            this.nupFoundation.Enabled = true;
            this.nupLevel.Enabled = true;
            this.nupYear.Enabled = true;
            this.btnBuild.Enabled = true;
        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.nupdepend.Enabled = false;
            this.nupFoundation.Enabled = false;
            this.nupLevel.Enabled = false;
            this.nupYear.Enabled = false;
            this.btnBuild.Enabled = false;
        }
        #endregion

        private void ckbCheck_Click(object sender, EventArgs e)
        {
            string sqlTreeidStr = "";
            string ErrorStr = "";
            string sql1 = "Select Y1+Y2+Y3+Y4+Y5+Y6+Y7+Y8+Y9+Y10+Y11+Y12+Y13+Y14+Y15+Y16+Y17+Y18+Y19+Y20+Y21+Y22+Y23+Y24+Y25 from dbo.ProjTableYear WHERE treeid={0}";
            // Only leaf rows are checked; any row whose node has a first child is skipped.
            for (int i = m_MoneyYear.Rows.Fixed; i < m_MoneyYear.Rows.Count; i++)
            {
                Node n = m_MoneyYear.Rows[i].Node.GetNode(NodeTypeEnum.FirstChild);
                if (n != null)
                    continue;
                // A tree id that cannot be converted becomes -999; both -999 and -900 are coloured
                // but never added to either id list.
                Int32 Treeid = CommonCSharp.Function.ToInt(m_MoneyYear[i, ZalbeRex.PrjMoneyYyear.PrjMoneyYyearSLCols.colTreeID + this.m_MoneyYear.ColFixed], -999, false);
                // Adds Y1 through Y25 for this tree id; a null or non-numeric result becomes 0
                // below.
                object obj = m_ItemForm.m_PrjModule.ExecuteScalar(CommandType.Text, string.Format(sql1, Treeid));
                // The total-money cell's display colour is captured so that a valid row's name
                // cell can be reset to it, clearing any earlier highlight.
                Color backcolor = m_MoneyYear.GetCellRange(i, ZalbeRex.PrjMoneyYyear.PrjMoneyYyearSLCols.coltotalMoney + this.m_MoneyYear.ColFixed).StyleDisplay.BackColor;
                // A sum within 0.0001 of zero means no percentages are set, e.g. all years 0: the
                // name turns YellowGreen and the id is queued. A sum of 80, or even 99.99, fails
                // the exact 100 test and turns red. Y1=60 plus Y2=40 gives 100 and restores the
                // normal colour.
                if (Math.Abs(CommonCSharp.Function.ToDouble(obj, 0, false)) <= 0.0001)
                {
                    m_MoneyYear.GetCellRange(i, ZalbeRex.PrjMoneyYyear.PrjMoneyYyearSLCols.colname + this.m_MoneyYear.ColFixed).StyleNew.BackColor = Color.YellowGreen;
                    if (Treeid != -900 && Treeid != -999)
                        sqlTreeidStr += Treeid.ToString() + ",";
                }
                else if (Math.Abs(CommonCSharp.Function.ToDouble(obj, 0, false) - 100) > 0)
                {
                    m_MoneyYear.GetCellRange(i, ZalbeRex.PrjMoneyYyear.PrjMoneyYyearSLCols.colname + this.m_MoneyYear.ColFixed).StyleNew.BackColor = Color.Red;
                    if (Treeid != -900 && Treeid != -999)
                        ErrorStr += Treeid.ToString() + ",";
                }
                else
                    m_MoneyYear.GetCellRange(i, ZalbeRex.PrjMoneyYyear.PrjMoneyYyearSLCols.colname + this.m_MoneyYear.ColFixed).StyleNew.BackColor = backcolor;
            }
            // Cancel is the default button, so the bulk update only runs on an explicit OK;
            // choosing Cancel leaves the highlights visible.
            if (sqlTreeidStr != "" && MessageBox.Show("分年度中存在没有设置投资比例的行,是否设置其全部投资在第一年? \n 选择【确定】完成设置,【取消】查看这些数据", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) == DialogResult.OK)
            {
                // The id list ends with a comma, so appending -999 closes it: "12,15," becomes
                // in(12,15,-999). Y1 is set to 100 and the grid is reloaded.
                string sql = "Update ProjTableYear set Y1 =100 where treeid in(" + sqlTreeidStr + "-999)";
                this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);
                this.m_MoneyYear.UpdateData(true, null, null);


            }
            // Shortfalls are reported after any bulk update, and the dialog's result is ignored.
            if (ErrorStr != "")
                MessageBox.Show("分年度中存在投资比例之和不足100%的项，请检查设置。", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2);
        }
        #region PageSetting

        /// <summary>
        /// This page exposes a single grid, m_MoneyYear.
        /// </summary>
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                BaseGrid[] myBaseGrid = { this.m_MoneyYear, };
                return myBaseGrid;
            }
        }

        #endregion
    }
}
