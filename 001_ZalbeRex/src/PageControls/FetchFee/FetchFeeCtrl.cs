/*
 * Shows fee categories in a grid on the left and the selected category's fee detail tree on the
 * right, with a splitter between them. LoadInitial binds both controls to project module data and
 * makes the grid the tree's ParentGrid. It also hooks the grid's selection change so the read-only
 * formula box follows the current row's calculation formula. The button handlers open dialogs that
 * do four jobs: edit that formula, push fee detail to other categories through a resource SQL
 * statement, set rates in bulk, or copy categories and their fees from the base database. Each
 * handler then refreshes the grid or tree it changed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

namespace ZalbeRex.PageControls.FetchFee
{
	public class FetchFeeCtrl : ZalbeRex.PageControls.PageControlBase
    {
        #region 设计器变量

		/// <summary>
		/// Detail tree; LoadInitial stores txtFormual in its UserData and sets m_GridFetchFee as
		/// its ParentGrid.
		/// </summary>
		private BaseTree m_FetchFeeTree;
		private System.Windows.Forms.Label lblFeeMain;
		private System.Windows.Forms.Label label1;
		/// <summary>
		/// Category grid; every handler reads its current Row, offset by the fixed columns, to find
		/// the category it acts on.
		/// </summary>
		private BaseGrid m_GridFetchFee;
		private System.Windows.Forms.Panel pnlFetchMain;
		private System.Windows.Forms.Splitter splitter1;
		/// <summary>
		/// Read-only display of the current row's formula, written on SelChange and after the
		/// formula dialog returns OK.
		/// </summary>
		private System.Windows.Forms.TextBox txtFormual;
		private System.Windows.Forms.Panel pnlFetchdetail;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnSetFormula;
		internal System.Windows.Forms.Button BtnSetAll;
		internal System.Windows.Forms.Button BtnMatch;
		/// <summary>
		/// Hidden both here and in LoadInitial; btnSetFrrSortNew sits almost on top of it in
		/// panel2.
		/// </summary>
		private Button btnMananageFeeSort;
		private Panel panel2;
        private Button btnSetFrrSortNew;
        /// <summary>
        /// InitializeComponent never assigns it, so it stays null unless something else sets it;
        /// Dispose checks it for that reason.
        /// </summary>
        private System.ComponentModel.Container components = null;

        #endregion ///:~
        #region 构造函数

        public FetchFeeCtrl()
		{
            InitializeComponent();

        }
		#endregion

        #region 释放资源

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

        #endregion ///:~

        # region 设计器生成的代码

		/// <summary>
		/// WinForms docks controls in reverse order of adding, so pnlFetchMain (added last) takes
		/// the left edge first, then splitter1, and pnlFetchdetail fills what is left.
		/// </summary>
		private void InitializeComponent()
		{
            this.lblFeeMain = new System.Windows.Forms.Label();
            this.m_FetchFeeTree = new BaseTree();
            this.label1 = new System.Windows.Forms.Label();
            this.m_GridFetchFee = new BaseGrid();
            this.pnlFetchMain = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnMananageFeeSort = new System.Windows.Forms.Button();
            this.btnSetFrrSortNew = new System.Windows.Forms.Button();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.txtFormual = new System.Windows.Forms.TextBox();
            this.btnSetFormula = new System.Windows.Forms.Button();
            this.pnlFetchdetail = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.BtnSetAll = new System.Windows.Forms.Button();
            this.BtnMatch = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.m_FetchFeeTree)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridFetchFee)).BeginInit();
            this.pnlFetchMain.SuspendLayout();
            this.panel2.SuspendLayout();
            this.pnlFetchdetail.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblFeeMain
            // 
            this.lblFeeMain.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblFeeMain.Location = new System.Drawing.Point(0, 0);
            this.lblFeeMain.Name = "lblFeeMain";
            this.lblFeeMain.Size = new System.Drawing.Size(104, 40);
            this.lblFeeMain.TabIndex = 3;
            this.lblFeeMain.Text = " 取费管理列表";
            this.lblFeeMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_FetchFeeTree
            // 
            this.m_FetchFeeTree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_FetchFeeTree.AutoResize = false;
            this.m_FetchFeeTree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.m_FetchFeeTree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
    "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
    "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
    "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
    "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_FetchFeeTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FetchFeeTree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_FetchFeeTree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_FetchFeeTree.ExtendLastCol = true;
            this.m_FetchFeeTree.GridCaption = "";
            this.m_FetchFeeTree.GridName = "";
            this.m_FetchFeeTree.isFresh = false;
            this.m_FetchFeeTree.Location = new System.Drawing.Point(0, 56);
            this.m_FetchFeeTree.Name = "m_FetchFeeTree";
            this.m_FetchFeeTree.ParentGrid = null;
            this.m_FetchFeeTree.PrimaryKeyName = "";
            this.m_FetchFeeTree.Rows.DefaultSize = 18;
            this.m_FetchFeeTree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_FetchFeeTree.ShowCursor = true;
            this.m_FetchFeeTree.Size = new System.Drawing.Size(517, 392);
            this.m_FetchFeeTree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_FetchFeeTree.TabIndex = 3;
            this.m_FetchFeeTree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_FetchFeeTree.UIElement = null;
            this.m_FetchFeeTree.UserData = null;
            this.m_FetchFeeTree.UserData2 = null;
            this.m_FetchFeeTree.UserData3 = null;
            this.m_FetchFeeTree.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(72, 32);
            this.label1.TabIndex = 6;
            this.label1.Text = "费用明细：";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_GridFetchFee
            // 
            this.m_GridFetchFee.AutoResize = false;
            this.m_GridFetchFee.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
    "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
    "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
    "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
    "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridFetchFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridFetchFee.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridFetchFee.ExtendLastCol = true;
            this.m_GridFetchFee.GridCaption = "";
            this.m_GridFetchFee.GridName = "";
            this.m_GridFetchFee.isFresh = false;
            this.m_GridFetchFee.Location = new System.Drawing.Point(0, 40);
            this.m_GridFetchFee.Name = "m_GridFetchFee";
            this.m_GridFetchFee.ParentGrid = null;
            this.m_GridFetchFee.PrimaryKeyName = "";
            this.m_GridFetchFee.Rows.DefaultSize = 18;
            this.m_GridFetchFee.ShowCursor = true;
            this.m_GridFetchFee.Size = new System.Drawing.Size(264, 408);
            this.m_GridFetchFee.TabIndex = 2;
            this.m_GridFetchFee.UIElement = null;
            this.m_GridFetchFee.UserData = null;
            this.m_GridFetchFee.UserData2 = null;
            this.m_GridFetchFee.UserData3 = null;
            this.m_GridFetchFee.UserData4 = null;
            // 
            // pnlFetchMain
            // 
            this.pnlFetchMain.Controls.Add(this.m_GridFetchFee);
            this.pnlFetchMain.Controls.Add(this.panel2);
            this.pnlFetchMain.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlFetchMain.Location = new System.Drawing.Point(0, 0);
            this.pnlFetchMain.Name = "pnlFetchMain";
            this.pnlFetchMain.Size = new System.Drawing.Size(264, 448);
            this.pnlFetchMain.TabIndex = 7;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.lblFeeMain);
            this.panel2.Controls.Add(this.btnMananageFeeSort);
            this.panel2.Controls.Add(this.btnSetFrrSortNew);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(264, 40);
            this.panel2.TabIndex = 10;
            // 
            // btnMananageFeeSort
            // 
            this.btnMananageFeeSort.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnMananageFeeSort.Location = new System.Drawing.Point(128, 8);
            this.btnMananageFeeSort.Name = "btnMananageFeeSort";
            this.btnMananageFeeSort.Size = new System.Drawing.Size(88, 24);
            this.btnMananageFeeSort.TabIndex = 9;
            this.btnMananageFeeSort.Text = "取费类别选择";
            this.btnMananageFeeSort.Visible = false;
            this.btnMananageFeeSort.Click += new System.EventHandler(this.btnMananageFeeSort_Click);
            // 
            // btnSetFrrSortNew
            // 
            this.btnSetFrrSortNew.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetFrrSortNew.Location = new System.Drawing.Point(112, 8);
            this.btnSetFrrSortNew.Name = "btnSetFrrSortNew";
            this.btnSetFrrSortNew.Size = new System.Drawing.Size(88, 24);
            this.btnSetFrrSortNew.TabIndex = 9;
            this.btnSetFrrSortNew.Text = "取费类别选择";
            this.btnSetFrrSortNew.Click += new System.EventHandler(this.btnSetFrrSortNew_Click);
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(264, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 448);
            this.splitter1.TabIndex = 8;
            this.splitter1.TabStop = false;
            // 
            // txtFormual
            // 
            this.txtFormual.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            this.txtFormual.BackColor = System.Drawing.Color.White;
            this.txtFormual.ForeColor = System.Drawing.Color.Red;
            this.txtFormual.Location = new System.Drawing.Point(232, 4);
            this.txtFormual.Name = "txtFormual";
            this.txtFormual.ReadOnly = true;
            this.txtFormual.Size = new System.Drawing.Size(280, 21);
            this.txtFormual.TabIndex = 7;
            this.txtFormual.Text = "";
            // 
            // btnSetFormula
            // 
            this.btnSetFormula.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetFormula.Location = new System.Drawing.Point(109, 3);
            this.btnSetFormula.Name = "btnSetFormula";
            this.btnSetFormula.Size = new System.Drawing.Size(111, 22);
            this.btnSetFormula.TabIndex = 8;
            this.btnSetFormula.Text = "设置单价计算公式";
            this.btnSetFormula.Click += new System.EventHandler(this.btnSetFormula_Click);
            // 
            // pnlFetchdetail
            // 
            this.pnlFetchdetail.Controls.Add(this.m_FetchFeeTree);
            this.pnlFetchdetail.Controls.Add(this.panel1);
            this.pnlFetchdetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlFetchdetail.Location = new System.Drawing.Point(267, 0);
            this.pnlFetchdetail.Name = "pnlFetchdetail";
            this.pnlFetchdetail.Size = new System.Drawing.Size(517, 448);
            this.pnlFetchdetail.TabIndex = 9;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.BtnSetAll);
            this.panel1.Controls.Add(this.BtnMatch);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.btnSetFormula);
            this.panel1.Controls.Add(this.txtFormual);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(517, 56);
            this.panel1.TabIndex = 9;
            // 
            // BtnSetAll
            // 
            this.BtnSetAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BtnSetAll.Location = new System.Drawing.Point(233, 29);
            this.BtnSetAll.Name = "BtnSetAll";
            this.BtnSetAll.Size = new System.Drawing.Size(111, 22);
            this.BtnSetAll.TabIndex = 10;
            this.BtnSetAll.Text = "统一设置费率";
            this.BtnSetAll.Click += new System.EventHandler(this.BtnSetAll_Click);
            // 
            // BtnMatch
            // 
            this.BtnMatch.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BtnMatch.Location = new System.Drawing.Point(109, 29);
            this.BtnMatch.Name = "BtnMatch";
            this.BtnMatch.Size = new System.Drawing.Size(111, 22);
            this.BtnMatch.TabIndex = 9;
            this.BtnMatch.Text = "同步更新费用明细";
            this.BtnMatch.Click += new System.EventHandler(this.BtnMatch_Click);
            // 
            // FetchFeeCtrl
            // 
            this.Controls.Add(this.pnlFetchdetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlFetchMain);
            this.Name = "FetchFeeCtrl";
            this.Size = new System.Drawing.Size(784, 448);
            ((System.ComponentModel.ISupportInitialize)(this.m_FetchFeeTree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridFetchFee)).EndInit();
            this.pnlFetchMain.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.pnlFetchdetail.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

		}

		# endregion ///:~

        #region 数据操作

        /// <summary>
        /// Wraps setup in a wait cursor and runs the base initialisation before any m_ItemForm
        /// member is used.
        /// </summary>
        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();

            //取费明细表
            this.m_GridFetchFee.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjFetchfee);
            // Must be set before the two GridName lines, which append to it; the enum's text gives
            // names such as "FetchFee_Main" and "FetchFee_detail".
            m_PageName = Enum.EnumPageName.FetchFee;
            this.m_GridFetchFee.GridName = m_PageName + "_Main";
            this.m_GridFetchFee.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
            // The UIElement has to be assigned just above, because the toolbar is read from it.
            this.pnlFetchMain.Controls.Add(this.m_GridFetchFee.UIElement.COMM_GRIDTOOLBAR);
            m_GridFetchFee.TheClipFormatFormatEnum = ZalbeRex.Static.ClipBoardFormatEnum.FetchFee;
            m_FetchFeeTree.UserData = txtFormual;

            // Keeps txtFormual in step with whichever category row is selected.
            m_GridFetchFee.SelChange += new EventHandler(m_GridFetchFee_SelChange);

            //取费明细
            this.m_FetchFeeTree.InitialBaseTree(this.m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjFetchFeeDetail);
            this.m_FetchFeeTree.GridName = m_PageName + "_detail";
            // Links the detail tree to the category grid, so the tree has a parent grid to refer
            // to.
            this.m_FetchFeeTree.ParentGrid = m_GridFetchFee;
            this.m_FetchFeeTree.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
            this.pnlFetchdetail.Controls.Add(this.m_FetchFeeTree.UIElement.COMM_TREETOOLBAR);
			this.btnMananageFeeSort.Visible = false;
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }


        /// <summary>
        /// 数据初始化
        /// </summary>
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();
            // Reloads the category grid after the base class has moved source data to the UI.
            m_GridFetchFee.UpdateData(true, null, null);
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        #endregion

        #region 事件

        private void btnSetFormula_Click(object sender, System.EventArgs e)
        {
            Dialog.DlgFormula.DlgFormula frmformula = new Dialog.DlgFormula.DlgFormula();
            // ColFixed plus the column constant gives the absolute column of the formula in the
            // current row.
            string calFormual = m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.ColFixed + ZalbeRex.FetchFee.PrjFetchFeeCols.ColCalFormula].ToString();
            // The dialog offers the names from the detail tree and starts from the current
            // formula; on OK both the text box and the grid cell get the new formula.
            if (frmformula.ShowDialog(m_ItemForm.m_PrjModule.m_PrjFetchFeeDetail.getNamelist(m_FetchFeeTree), calFormual, true, false) == DialogResult.OK)
            {
                this.txtFormual.Text = frmformula.m_Formula;
                m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.ColFixed + ZalbeRex.FetchFee.PrjFetchFeeCols.ColCalFormula, true] = frmformula.m_Formula;
            }
        }
        private void m_GridFetchFee_SelChange(object sender, System.EventArgs e)
        {
            try
            {
                // Convert.ToString turns a null cell into an empty string; any other failure goes
                // to the shared exception handler.
                object d = m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.ColFixed + ZalbeRex.FetchFee.PrjFetchFeeCols.ColCalFormula];
                txtFormual.Text = Convert.ToString(d);
            }
            catch (Exception ex)
            {
                Function.ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        #endregion

        #region 功能

        /// <summary>
        /// Beyond the base behaviour, edit mode enables only the formula button and text box.
        /// </summary>
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            this.btnSetFormula.Enabled = true;
            this.txtFormual.Enabled = true;
        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.btnSetFormula.Enabled = false;
            this.txtFormual.Enabled = false;
        }

        #endregion

        private void BtnMatch_Click(object sender, System.EventArgs e)
        {
            string allSortID = "";
            // The dialog gets every ItemFetchFeeSort row ordered by id, each with an isSel bit set
            // to 0, plus the project module; IDsel is read once the dialog has closed.
            ZalbeRex.Dialog.FetchFeeSetSelected d = new ZalbeRex.Dialog.FetchFeeSetSelected(ItemForm.m_PrjModule.ExecuteDataset(System.Data.CommandType.Text, "select cast (0 as bit)as  isSel, FeeSortid ,FeeSort   from ItemFetchFeeSort order by FeeSortid").Tables[0], ItemForm.m_PrjModule);
            d.ShowDialog();
            allSortID =d.IDsel;
            // An empty selection only shows a message and runs no SQL.
            if (allSortID == "")
                MessageBox.Show("没有选择需要同步的取费！");
            else
            {
                string mess = "SURE_MATCH_FEE";
                // Asks for confirmation with the resource message, passing the current row's
                // category name.
                if (VbLibrary.Resource.ShowYesNo(mess, m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.Cols.Fixed + ZalbeRex.FetchFee.PrjFetchFeeCols.ColFeeSort]))
                {
                    try
                    {
                        string sql = VbLibrary.Resource.Items["MATCH_ITEMFETCHFEE001"];
                        // {0} receives the selected ids and {1} the current row's FeeSortID.
                        sql = String.Format(sql, allSortID, m_GridFetchFee[m_GridFetchFee.Row, m_GridFetchFee.Cols.Fixed + ZalbeRex.FetchFee.PrjFetchFeeCols.ColFeeSortID]);
                        // These three replacements put the resource text on a single line before
                        // it runs.
                        sql = sql.Replace("\r", " ");
                        sql = sql.Replace("\n", " ");
                        sql = sql.Replace("\t", " ");
                        this.ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);
                    }
                    catch (Exception ex)
                    {
                        // A failed statement is reported with its message, and no grid is reloaded
                        // afterwards.
                        MessageBox.Show(ex.Message);
                    }
                }
            }
            
        }

        private void BtnSetAll_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Builds the dialog from the resource query result and the project's RationSortID;
                // the detail tree reloads after the dialog closes, whatever the user chose.
                ZalbeRex.Dialog.FetchFeeShowSpecial d = new ZalbeRex.Dialog.FetchFeeShowSpecial(this.ItemForm.m_PrjModule.ExecuteDataset
                    (System.Data.CommandType.Text, VbLibrary.Resource.Items["PR_FetchFee_Match_SHOW"]).Tables[0],
                    this.ItemForm.m_PrjModule, this.m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID);
                d.ShowDialog();
                this.m_FetchFeeTree.UpdateData(true, null, null);
            }
            catch (Exception ex)
            {
            }
        }

		private void btnMananageFeeSort_Click(object sender, EventArgs e)
		{
			// After the category dialog closes, the grid reloads to show any changes.
			LordaTor.ZalbeRex.Dialog.FecthFeeSortSet frm = new LordaTor.ZalbeRex.Dialog.FecthFeeSortSet(ItemForm.m_PrjModule);
			frm.ShowDialog();
			this.m_GridFetchFee.UpdateData(true, null, null);
		}

        private void btnSetFrrSortNew_Click(object sender, EventArgs e)
        {
            // A single batch returning two tables: the first has rows only if FetchFeeSort has an
            // EgType column, the second only if FetchFeeEgTypeDic exists as a user table.
            string sqlcheckfetchfeebaseSQL = @"Select * from  sdFoundation.dbo.syscolumns Where Name='EgType' And ID=OBject_ID('sdFoundation.dbo.FetchFeeSort') "
                                      + @" Select * from  sdFoundation.DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'sdFoundation.[dbo].[FetchFeeEgTypeDic]') and xtype = N'U'";

            DataSet checkdatadataset = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sqlcheckfetchfeebaseSQL);
            // If either table is empty the base database lacks these structures, so the import
            // stops after an information message.
            if ((checkdatadataset.Tables[0].Rows.Count <= 0) || (checkdatadataset.Tables[1].Rows.Count <= 0))
            {
                System.Windows.Forms.MessageBox.Show("基础库取费数据未更新，请升级基础库！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
                return;
            }

            // Builds a two-level list. Level 0 holds each EgType for the project's rationsort,
            // plus one row for each distinct SameType other than -1, labelled with a fixed name.
            // Level 1 holds each FetchFeeSort row whose EgType matches one of those parents.
            // Parents carry FeeSortID -1, so ordering by EgType then FeeSortID puts parent 3 (-1)
            // ahead of its children 12 and 15.
            string sqlbase = @"select cast(0 as bit) as isSel,EgType, EgTypeName,-1 as FeeSortID, '' as Feesort,0 as treelevel 
                        from  sdFoundation.dbo.FetchFeeEgTypeDic where rationsort={0}  
                            union  
                              select distinct cast(0 as bit) as isSel,SameType, '公用取费' as EgTypeName,-1 as FeeSortID, '' as Feesort,0 as treelevel 
                                from  sdFoundation.dbo.FetchFeeEgTypeDic where rationsort={0} and SameType<>-1
                              union 
                            select cast(0 as bit) as isSel, A.EgType,B.EgTypeName, A.FeeSortID,A.FeeSort, 1 as treelevel 
                             from sdFoundation.dbo.FetchFeeSort A ,  
                            (select cast(0 as bit) as isSel,EgType, EgTypeName,-1 as FeeSortID, 0 as type 
                                               from  sdFoundation.dbo.FetchFeeEgTypeDic where rationsort={0}  
                                                             union select distinct cast(0 as bit) as isSel,SameType, '公用取费' as EgTypeName,-1 as FeeSortID, 1 as type  
                                                            from  sdFoundation.dbo.FetchFeeEgTypeDic where rationsort={0} and SameType<>-1 ) B 
                                                            where A.rationsort={0}  and A.EgType =B.EgType order by  EgType,  FeeSortID";
            // Every {0} placeholder in the query receives the same RationSortID.
            string sql = string.Format(sqlbase, m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID);
            System.Data.DataTable dt = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            LordaTor.ZalbeRex.Dialog.FetchFeeSortChangeFromBase d = new LordaTor.ZalbeRex.Dialog.FetchFeeSortChangeFromBase(ItemForm.m_PrjModule, dt);
            d.ShowDialog();
            // StrFeeSortID is read after the dialog closes and placed inside the IN list, so only
            // the chosen base categories come back.
            DataTable sortRows = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, string.Format("select * from sdFoundation.dbo.FetchFeeSort where FeeSortID in ({0})", d.StrFeeSortID)).Tables[0];
            for (int i = 0; i <= sortRows.Rows.Count - 1; i++)
            {
                // Copies the category name and formula, sets ManualNum, MaterialNum and MachineNum
                // to 1, and in the same batch returns the new identity as an int.
                string sqlInsertSort = @"Insert into  ItemFetchFeeSort (  FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum) "
                                                  + @"select   FeeSort, CalFormula, 1,1,1 from sdfoundation..FetchFeeSort where rationsort={0} and FeeSortID = {1} select cast( @@identity  as int) as ID ";

                // Row 0, column 0 of the returned table holds the new project category id used
                // below.
                System.Data.DataTable sortidDataTable = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, string.Format(sqlInsertSort, m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID, sortRows.Rows[i]["FeesortID"])).Tables[0];
                string sqlInsertFee = @"Insert into  ItemFetchFee ( FeeSortID,  TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow) "
                                                  + @"select    {0},  TreeCode, UserCode, Name, unit, CalBase, Fee, IsShow from sdfoundation..FetchFee  where  FeeSortID  ={1}";


                // Copies every base fee row of the chosen category under the new id, so the detail
                // follows its category.
                ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, string.Format(sqlInsertFee, sortidDataTable.Rows[0][0], sortRows.Rows[i]["FeesortID"]));
            }


            // Reloads the grid so the imported categories appear.
            m_GridFetchFee.UpdateData(true, null, null);

        }


	}
}
