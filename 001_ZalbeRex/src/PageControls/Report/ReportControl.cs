/*
 * Runs the report page: a grid on the left lists the project's reports, and a spreadsheet control
 * on the right shows the chosen one. The grid is either a flat list sorted by stored order or a
 * tree grouped under category rows, and each report row carries its report object in UserData.
 * Double-clicking a row, toggling template mode, or a batch run goes through LoadReport. That
 * method reopens the project's saved data file or refills the template through the report object,
 * then shrinks fonts to fit, counts pages, stamps page numbers, and saves. Grid edits, row moves
 * and option toggles write back to ItemReports and ItemSetup through the project module, and the
 * context-menu ids added in MenuStart are the ones dispatched in MenuCommand.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Data.SqlClient; 
using C1.Win.C1FlexGrid;
using ZalbeRex.DataAccess.Print;
using ZalbeRex.Dialog;
using ZalbeRex.DataAccess.PrjReport;
using ZalbeRex.DataAccess.PrjReport.ReportClass;
using VbLibrary;  
using  UI;

namespace ZalbeRex.PageControls.Report
{
	/// <summary>
	/// Page control that pairs the report list grid (m_ReportSort) with the spreadsheet control
	/// (cell_Report); LoadInitial must run before any handler, because it creates BarUI and wires
	/// every grid, cell and toolbar event.
	/// </summary>
	public class ReportControl : ZalbeRex.PageControls.PageControlBase
	{		
		private System.Windows.Forms.Panel pnlReportSort;
		private System.Windows.Forms.Panel pnlReportdetail; 
		private System.Windows.Forms.Splitter splitter1;
		private BaseTree m_ReportSort; 
		private AxCELL50Lib.AxCell cell_Report; 
		/// <summary>
		/// Report that rebuild, save and the options command act on; set by a left click in the
		/// name column, by a double-click, and by LoadReport.
		/// </summary>
		private ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase  m_NowReport;
	    /// <summary>
	    /// Per-project data file path worked out by LoadReport from the template path; the save
	    /// command writes here when template mode is off.
	    /// </summary>
	    private string TempDataFile="";
		private System.Windows.Forms.Panel paneltop; 
		internal System.Windows.Forms.CheckBox ckbShowModule; 
		internal System.Windows.Forms.Button ButtonFind;
		internal System.Windows.Forms.Button ButtonReplace;
		private string TempDataFile_Module="";	//模板路径
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.Button btnExportbatch;
		internal System.Windows.Forms.Button BtnCreateBatch;
		internal System.Windows.Forms.CheckBox CkbShowAll;
		/// <summary>
		/// One past the highest sheet-switch menu id added by the last status-bar right-click in
		/// cell_Report_MenuStart.
		/// </summary>
		public int TotalMenu=0;
		/// <summary>
		/// Cleared by DisableAllowEdit; once false, grid loading, editing and row moves are
		/// refused.
		/// </summary>
		private bool iscando=true;
		private System.Windows.Forms.NumericUpDown VReportAllPages;
		internal System.Windows.Forms.Button btnBatchPrint;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Holder of the report toolbar and its commands; it is null until LoadInitial builds it.
		/// </summary>
		private UI.UIElement BarUI = null;
		public ReportControl()
		{
			InitializeComponent();
		}

		#region Disposed
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}	
		#endregion


		#region Windows Form Designer generated code
		/// <summary>
		/// Designer layout: a 400-pixel tree grid docked left, a splitter, and a detail panel that
		/// puts a 60-pixel button strip above the spreadsheet control, which fills the rest.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ReportControl));
			this.pnlReportSort = new System.Windows.Forms.Panel();
			this.m_ReportSort = new ZalbeRex.BaseTree();
			this.pnlReportdetail = new System.Windows.Forms.Panel();
			this.cell_Report = new AxCELL50Lib.AxCell();
			this.paneltop = new System.Windows.Forms.Panel();
			this.VReportAllPages = new System.Windows.Forms.NumericUpDown();
			this.Label2 = new System.Windows.Forms.Label();
			this.btnExportbatch = new System.Windows.Forms.Button();
			this.BtnCreateBatch = new System.Windows.Forms.Button();
			this.CkbShowAll = new System.Windows.Forms.CheckBox();
			this.ckbShowModule = new System.Windows.Forms.CheckBox();
			this.ButtonFind = new System.Windows.Forms.Button();
			this.ButtonReplace = new System.Windows.Forms.Button();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.btnBatchPrint = new System.Windows.Forms.Button();
			this.pnlReportSort.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_ReportSort)).BeginInit();
			this.pnlReportdetail.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.cell_Report)).BeginInit();
			this.paneltop.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.VReportAllPages)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlReportSort
			// 
			this.pnlReportSort.Controls.Add(this.m_ReportSort);
			this.pnlReportSort.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlReportSort.Location = new System.Drawing.Point(0, 0);
			this.pnlReportSort.Name = "pnlReportSort";
			this.pnlReportSort.Size = new System.Drawing.Size(400, 536);
			this.pnlReportSort.TabIndex = 0;
			// 
			// m_ReportSort
			// 
			this.m_ReportSort.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_ReportSort.AutoResize = false;
			this.m_ReportSort.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
			this.m_ReportSort.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_ReportSort.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_ReportSort.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_ReportSort.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_ReportSort.ExtendLastCol = true;
			this.m_ReportSort.GridCaption = "";
			this.m_ReportSort.GridName = "";
			this.m_ReportSort.isFresh = false;
			this.m_ReportSort.Location = new System.Drawing.Point(0, 0);
			this.m_ReportSort.Name = "m_ReportSort";
			this.m_ReportSort.ParentGrid = null;
			this.m_ReportSort.PrimaryKeyName = "";
			this.m_ReportSort.Rows.DefaultSize = 18;
			this.m_ReportSort.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_ReportSort.ShowCursor = true;
			this.m_ReportSort.Size = new System.Drawing.Size(400, 536);
			this.m_ReportSort.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCol" +
				"or:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\t" +
				"Highlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:" +
				"Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:" +
				"AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\t" +
				"Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\t" +
				"Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_ReportSort.TabIndex = 5;
			this.m_ReportSort.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_ReportSort.UIElement = null;
			this.m_ReportSort.UserData = null;
			this.m_ReportSort.UserData2 = null;
			this.m_ReportSort.UserData3 = null;
			this.m_ReportSort.UserData4 = null;
			// 
			// pnlReportdetail
			// 
			this.pnlReportdetail.Controls.Add(this.cell_Report);
			this.pnlReportdetail.Controls.Add(this.paneltop);
			this.pnlReportdetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlReportdetail.Location = new System.Drawing.Point(403, 0);
			this.pnlReportdetail.Name = "pnlReportdetail";
			this.pnlReportdetail.Size = new System.Drawing.Size(765, 536);
			this.pnlReportdetail.TabIndex = 1;
			// 
			// cell_Report
			// 
			this.cell_Report.ContainingControl = this;
			this.cell_Report.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cell_Report.Enabled = true;
			this.cell_Report.Location = new System.Drawing.Point(0, 60);
			this.cell_Report.Name = "cell_Report";
			this.cell_Report.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("cell_Report.OcxState")));
			this.cell_Report.Size = new System.Drawing.Size(765, 476);
			this.cell_Report.TabIndex = 0;
			// 
			// paneltop
			// 
			this.paneltop.Controls.Add(this.VReportAllPages);
			this.paneltop.Controls.Add(this.Label2);
			this.paneltop.Controls.Add(this.btnExportbatch);
			this.paneltop.Controls.Add(this.BtnCreateBatch);
			this.paneltop.Controls.Add(this.CkbShowAll);
			this.paneltop.Controls.Add(this.ckbShowModule);
			this.paneltop.Controls.Add(this.ButtonFind);
			this.paneltop.Controls.Add(this.ButtonReplace);
			this.paneltop.Controls.Add(this.btnBatchPrint);
			this.paneltop.Dock = System.Windows.Forms.DockStyle.Top;
			this.paneltop.Location = new System.Drawing.Point(0, 0);
			this.paneltop.Name = "paneltop";
			this.paneltop.Size = new System.Drawing.Size(765, 60);
			this.paneltop.TabIndex = 1;
			// 
			// VReportAllPages
			// 
			this.VReportAllPages.Location = new System.Drawing.Point(648, 28);
			this.VReportAllPages.Maximum = new System.Decimal(new int[] {
																			1000,
																			0,
																			0,
																			0});
			this.VReportAllPages.Name = "VReportAllPages";
			this.VReportAllPages.Size = new System.Drawing.Size(56, 21);
			this.VReportAllPages.TabIndex = 39;
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(592, 32);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(48, 16);
			this.Label2.TabIndex = 38;
			this.Label2.Text = "总页数";
			// 
			// btnExportbatch
			// 
			this.btnExportbatch.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnExportbatch.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnExportbatch.Location = new System.Drawing.Point(328, 27);
			this.btnExportbatch.Name = "btnExportbatch";
			this.btnExportbatch.Size = new System.Drawing.Size(72, 24);
			this.btnExportbatch.TabIndex = 36;
			this.btnExportbatch.Text = "批量导出";
			this.btnExportbatch.Click += new System.EventHandler(this.btnExportbatch_Click);
			// 
			// BtnCreateBatch
			// 
			this.BtnCreateBatch.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.BtnCreateBatch.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.BtnCreateBatch.Location = new System.Drawing.Point(168, 27);
			this.BtnCreateBatch.Name = "BtnCreateBatch";
			this.BtnCreateBatch.Size = new System.Drawing.Size(72, 24);
			this.BtnCreateBatch.TabIndex = 35;
			this.BtnCreateBatch.Text = "批量生成";
			this.BtnCreateBatch.Click += new System.EventHandler(this.BtnCreateBatch_Click);
			// 
			// CkbShowAll
			// 
			this.CkbShowAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CkbShowAll.Location = new System.Drawing.Point(408, 27);
			this.CkbShowAll.Name = "CkbShowAll";
			this.CkbShowAll.Size = new System.Drawing.Size(96, 24);
			this.CkbShowAll.TabIndex = 37;
			this.CkbShowAll.Text = "显示所有报表";
			this.CkbShowAll.CheckedChanged += new System.EventHandler(this.CkbShowAll_CheckedChanged);
			// 
			// ckbShowModule
			// 
			this.ckbShowModule.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.ckbShowModule.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ckbShowModule.Location = new System.Drawing.Point(504, 27);
			this.ckbShowModule.Name = "ckbShowModule";
			this.ckbShowModule.Size = new System.Drawing.Size(80, 24);
			this.ckbShowModule.TabIndex = 6;
			this.ckbShowModule.Text = "显示模板";
			this.ckbShowModule.CheckedChanged += new System.EventHandler(this.ckbShowModule_CheckedChanged);
			// 
			// ButtonFind
			// 
			this.ButtonFind.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.ButtonFind.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonFind.Location = new System.Drawing.Point(16, 27);
			this.ButtonFind.Name = "ButtonFind";
			this.ButtonFind.Size = new System.Drawing.Size(72, 24);
			this.ButtonFind.TabIndex = 3;
			this.ButtonFind.Text = "查找(&F)";
			this.ButtonFind.Click += new System.EventHandler(this.ButtonFind_Click);
			// 
			// ButtonReplace
			// 
			this.ButtonReplace.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.ButtonReplace.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonReplace.Location = new System.Drawing.Point(96, 27);
			this.ButtonReplace.Name = "ButtonReplace";
			this.ButtonReplace.Size = new System.Drawing.Size(64, 24);
			this.ButtonReplace.TabIndex = 4;
			this.ButtonReplace.Text = "替换(&H)";
			this.ButtonReplace.Click += new System.EventHandler(this.ButtonReplace_Click);
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(400, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 536);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			// 
			// btnBatchPrint
			// 
			this.btnBatchPrint.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnBatchPrint.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnBatchPrint.Location = new System.Drawing.Point(248, 27);
			this.btnBatchPrint.Name = "btnBatchPrint";
			this.btnBatchPrint.Size = new System.Drawing.Size(72, 24);
			this.btnBatchPrint.TabIndex = 35;
			this.btnBatchPrint.Text = "批量打印";
			this.btnBatchPrint.Click += new System.EventHandler(this.btnBatchPrint_Click);
			// 
			// ReportControl
			// 
			this.Controls.Add(this.pnlReportdetail);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.pnlReportSort);
			this.Name = "ReportControl";
			this.Size = new System.Drawing.Size(1168, 536);
			this.pnlReportSort.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_ReportSort)).EndInit();
			this.pnlReportdetail.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.cell_Report)).EndInit();
			this.paneltop.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.VReportAllPages)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// 初始化函数，将主窗体传递过来。
		/// </summary>
		/// 
		protected override void LoadInitial() 
		{   
			// Sets up the control, toolbar, grid columns and events, then fills the grid in the
			// mode stored in ItemSetup; the grid edit handlers are attached only at the end, after
			// the grid is filled.
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			base.LoadInitial();
            
            //加载报表控件
			cell_Report.Login("YOUR_CELL_USER","YOUR_CELL_SERIAL","YOUR_CELL_LICENSE_KEY");

			//工具栏
			BarUI= new UI.UIElement(ItemForm.c1CmdHolderItem);
			C1.Win.C1Command.C1ToolBar  ToolBar=new C1.Win.C1Command.C1ToolBar();
			ToolBar=BarUI.COMM_REPORTTOOLBAR;
			paneltop.Controls.Add(ToolBar); 

			//事件
			m_PageName = Enum.EnumPageName.Report;	
			// The grid name is the page name with "Sort" appended.
			m_ReportSort.GridName = m_PageName+"Sort";	
			BarUI.COMM_REPORTMODULE.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_REPORTMODULE_Click);
			BarUI.COMM_REPORTPREVIEW.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_REPORTPREVIEW_Click);
			BarUI.COMM_REPORTREBUILD.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_REPORTREBUILD_Click);
			BarUI.COMM_REPORTSAVE.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_REPORTSAVE_Click);
			BarUI.COMM_REPORTSELECTION.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_REPORTSELECTION_Click);
			BarUI.COMM_REPORTSETPAGE.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_REPORTSETPAGE_Click);
			BarUI.COMM_RPORTOUTPUT.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_RPORTOUTPUT_Click);
			

			//tree
			m_ReportSort.SetGridFace(ItemForm.m_PrjGridSetting);
            m_ReportSort.RowColChange +=new System.EventHandler(this.m_ReportSort_RowColChange);
			m_ReportSort.DoubleClick +=new System.EventHandler(this.m_ReportSort_DoubleClick);
			ZalbeRex.BaseGrid.ActiveGrid=m_ReportSort;
			// Selection changes go to the grid's own handler, so that the grid keeps its base
			// selection behavior.
			m_ReportSort.SelChange +=new System.EventHandler(this.m_ReportSort.BaseGrid_SelChange);

			// cell
			cell_Report.MenuStart +=new AxCELL50Lib._DCell2000Events_MenuStartEventHandler(this.cell_Report_MenuStart);
			cell_Report.MenuCommand +=new AxCELL50Lib._DCell2000Events_MenuCommandEventHandler(this.cell_Report_MenuCommand);

			//明细表上下文菜单
			C1.Win.C1Command.C1ToolBar  TmpToolBar=new C1.Win.C1Command.C1ToolBar();
			// The custom toolbar supplies five commands for the grid's context menu. Links are
			// taken from index 0 five times, and the first and the last one taken get new captions
			// before they are attached to the grid.
			TmpToolBar=BarUI.CustmerToolBar("取消分类|上移|下移|报表选项|未分类");
			C1.Win.C1Command.C1ContextMenu ModuleMenu=new  C1.Win.C1Command.C1ContextMenu();
			C1.Win.C1Command.C1CommandLink cl;
			
			cl=TmpToolBar.CommandLinks[0];
			cl.Command.Text="默认排序";
			ModuleMenu.CommandLinks.Add(cl);			
			ModuleMenu.CommandLinks.Add(TmpToolBar.CommandLinks[0]); 
			ModuleMenu.CommandLinks.Add(TmpToolBar.CommandLinks[0]); 
			ModuleMenu.CommandLinks.Add(TmpToolBar.CommandLinks[0]); 
			cl=TmpToolBar.CommandLinks[0];
			cl.Command.Text="引用同类项目报表列表";
			ModuleMenu.CommandLinks.Add(cl);			
			ItemForm.c1CmdHolderItem.SetC1ContextMenu(m_ReportSort,ModuleMenu);


			BarUI.COMM_TREE_MOVEDOWN.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_TREE_MOVEDOWN_Click); 
			BarUI.COMM_TREE_MOVEUP.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_TREE_MOVEUP_Click); 
			BarUI.COMM_CancelSort.Click +=new C1.Win.C1Command. ClickEventHandler(this.COMM_CancelSort_Click); 
			BarUI.COMM_UNSort.Click +=new C1.Win.C1Command.ClickEventHandler(this.COMM_UNSort_Click); 

			// If no row has SmallOrder different from reportid, every order still equals the id,
			// or the table is empty. In that case the order is renumbered alphabetically before
			// the grid is filled.
			string sql="select * from ItemReports where SmallOrder<>reportid";
			if(ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,sql).Tables[0].Rows.Count<=0)
				this.setorderModule();

			//grid无法修正列数出错 的bug
			m_ReportSort.Cols.Count=8;
			m_ReportSort.Rows.Count=1;
			m_ReportSort.ShowCursor = false;
			m_ReportSort.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.None;
			m_ReportSort[0,1] = "报表类型";	
			m_ReportSort[0,2] = "打印";
			m_ReportSort[0,3] = "页数";
			m_ReportSort[0,4] = "表前空页数";
			m_ReportSort[0,5] = "order";
			m_ReportSort[0,6] = "打印表页(,分隔)";
			m_ReportSort.Cols[0].Width = 20;            //按钮16+4
			m_ReportSort.Cols[1].Width = 250;		    //报表名
			m_ReportSort.Cols[2].Width = 40;		    //打印
			m_ReportSort.Cols[3].Width = 40;			//共
			m_ReportSort.Cols[4].Width = 40;			//表前空页数
			// Width 0 hides the order column and column 7. Column 5 is still used for sorting and
			// for reading the order during moves.
			m_ReportSort.Cols[5].Width = 0;			    //order
			m_ReportSort.Cols[6].Width = 60;			//打印
			m_ReportSort.Cols[7].Width = 0;
			
			//整理列格式
			m_ReportSort.Cols[2].DataType = System.Type.GetType("System.Boolean");		//是否打印
			// Typed columns let the handlers below cast cell values straight to bool, int and
			// string.
			m_ReportSort.Cols[3].DataType = System.Type.GetType("System.Int32");		//页数
			m_ReportSort.Cols[4].DataType = System.Type.GetType("System.Int32");		//页号
			m_ReportSort.Cols[5].DataType = System.Type.GetType("System.Int32");		//顺序号
			m_ReportSort.Cols[6].DataType = System.Type.GetType("System.String");		//打印页
			

			//只读
			m_ReportSort.Cols[1].AllowEditing=false;

			System.Data.DataTable dt;
			sql = "select isShowAllReport, PageCounts  from itemsetup";
			dt  = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
			
			bool isshow;
			// ItemSetup is read as a single row: its first row supplies the display mode and the
			// total page count.
			isshow = (bool)dt.Rows[0]["isShowAllReport"];
		    // If the checkbox already matches the stored mode, the grid is filled directly.
		    // Otherwise setting Checked raises CkbShowAll_CheckedChanged, which fills the grid and
		    // writes the flag back, so each path fills the grid once.
		    if(CkbShowAll.Checked == isshow)
			{
			   if(isshow)
				SpecialInitialWithTree();
		 	   else
 				SpecialInitialNoTree();
 			}
			else
                CkbShowAll.Checked = isshow;
		
			// Moving rows and restoring the default order only apply to the flat list, so these
			// commands are off in tree mode.
			BarUI.COMM_TREE_MOVEDOWN.Enabled = !isshow;
			BarUI.COMM_TREE_MOVEUP.Enabled = !isshow;
			BarUI.COMM_CancelSort.Enabled = !isshow;




			int ps;
			ps = (int)dt.Rows[0]["PageCounts"];		
			// The total page count is shown here; VReportAllPages_Leave writes it back, and
			// LoadReport reads it when it replaces *S* markers.
			this.VReportAllPages.Text = ps.ToString();
			
			this.m_ReportSort.AfterEdit +=new C1.Win.C1FlexGrid.RowColEventHandler(this.m_ReportSort_AfterEdit);
			this.m_ReportSort.BeforeEdit  +=new C1.Win.C1FlexGrid.RowColEventHandler(this.m_ReportSort_BeforeEdit);
			this.m_ReportSort.MouseUp += new System.Windows.Forms.MouseEventHandler(this.m_ReportSort_MouseUp);
			this.VReportAllPages.Leave += new System.EventHandler(this.VReportAllPages_Leave);
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}
		// 工程报表
		private void SpecialInitialNoTree()
		{
			// Keeps only the header row before rebuilding the flat list.
			m_ReportSort.Rows.Count=1;
			ReportCollection sorts
				 =null ;
			// The report folder under the startup path depends on ItemForm._type: 2 and 4 each
			// have their own folder, and all other values use the third.
			if ( ItemForm._type==2)			//监理
				sorts = ReportUtility.GetReportList(Application.StartupPath+"\\ReportsSl",ItemForm.m_PrjModule,false);
			else if(ItemForm._type==4)
				sorts = ReportUtility.GetReportList(Application.StartupPath+"\\ReportsSj",ItemForm.m_PrjModule,false);
			else				
				sorts = ReportUtility.GetReportList(Application.StartupPath+"\\ReportsSd",ItemForm.m_PrjModule,false);
			StringCollection dic = new StringCollection();
			for (int i=0;i<sorts.Count;i++)
			{
				Row r = m_ReportSort.Rows.Add();
				r.UserData = (object)sorts[i];
				// The report name goes in the first non-fixed column, which the tree and the
				// grid's name column also use.
				r[m_ReportSort.Cols.Fixed] = sorts[i].ToString();
				//获取表数据
				string sql = string.Format("select   Name, SmallOrder, IsPrint, PageSum, PageBeginID ,exportFileName from dbo.ItemReports  where Name='{0}'",sorts[i].ToString().Replace("'","''"));
				DataTable dt  = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
				r[2] = dt.Rows[0]["IsPrint"];
				r[3] = dt.Rows[0]["PageSum"];
				r[4] = dt.Rows[0]["PageBeginID"];
				r[5] = dt.Rows[0]["SmallOrder"]; 
				r[6]=dt.Rows[0]["exportFileName"];
				
			}
			m_ReportSort.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn;
			// Sorting ascending on the hidden order column puts the reports in stored print order;
			// for example, orders 3, 1, 2 display as 1, 2, 3.
			m_ReportSort.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 5);

		}
		private void SpecialInitialWithTree()
		{
			// Maps each category name to its level-0 node row, so the second pass can attach child
			// reports to it.
			System.Collections.Hashtable ht = new System.Collections.Hashtable();

			m_ReportSort.Rows.Count=1;
			ReportCollection sorts
				=null ;
			if ( ItemForm._type==2)			//监理
				sorts = ReportUtility.GetReportList(Application.StartupPath+"\\ReportsSl",ItemForm.m_PrjModule,true);
			else if(ItemForm._type==4)
				sorts = ReportUtility.GetReportList(Application.StartupPath+"\\ReportsSj",ItemForm.m_PrjModule,true);
			else
				sorts = ReportUtility.GetReportList(Application.StartupPath+"\\ReportsSd",ItemForm.m_PrjModule,true);
			StringCollection dic1 = new StringCollection();
			// Sorting is turned off so that the child rows stay under their group nodes.
			m_ReportSort.AllowSorting =C1.Win.C1FlexGrid.AllowSortingEnum.None; 

			m_ReportSort.Tree.Column = 1;
			m_ReportSort.Rows.Fixed = 1;
			for (int i=0;i<sorts.Count;i++)
			{
				// First pass: one node row per distinct ReportSortName, in the order the names
				// first appear in the report list.
				if (!dic1.Contains(sorts[i].ReportSortName))
				{
					dic1.Add(sorts[i].ReportSortName);
					Row r = m_ReportSort.Rows.Add();
					r[m_ReportSort.Cols.Fixed] = sorts[i].ReportSortName;
					r.IsNode = true;
					r.Node.Level = 0;
					ht[sorts[i].ReportSortName] = r;
				}	
		
			}

			for (int i=0;i<sorts.Count;i++)
			{
				int j = GetSortIndex(sorts[i].ReportSortName);
				// Second pass: each report becomes a child node of its category row and gets the
				// same per-report columns as in the flat list.
				Row r = ((Row)ht[sorts[i].ReportSortName]).Node.AddNode(C1.Win.C1FlexGrid.NodeTypeEnum.Child,null).Row; 
				r.UserData = (object)sorts[i];
				r[m_ReportSort.Cols.Fixed] = sorts[i].ToString();
				//获取表数据
				string sql = string.Format("select   Name, SmallOrder, IsPrint, PageSum, PageBeginID ,exportFileName from dbo.ItemReports  where Name='{0}'",sorts[i].ToString().Replace("'","''"));
				DataTable dt  = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
				r[2] = dt.Rows[0]["IsPrint"];
				r[3] = dt.Rows[0]["PageSum"];
				r[4] = dt.Rows[0]["PageBeginID"];
				r[5] = dt.Rows[0]["SmallOrder"]; 
				r[6]=dt.Rows[0]["exportFileName"];
				
			}

		}
		private int GetSortIndex(string sort)
		{
			int i=0;
			for (;i>0 && m_ReportSort.Rows[i].UserData==null;i=m_ReportSort.FindRow(sort,i,1,true,true,false)+1);
			return i;
		}
		/// <summary>
		/// 更新数据
		/// </summary>
		protected override void DataFromSource2UI()
		{  
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			m_ReportSort.UpdateData(true, null, null);
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
		}
  
		#region cell 的事件响应
		/// <summary>
		/// Fills the spreadsheet's right-click menu according to the area clicked. Sections 1, 2,
		/// 3, 5 and 6 each get their own id range, and cell_Report_MenuCommand dispatches on these
		/// ids.
		/// </summary>
		private void cell_Report_MenuStart(object sender, AxCELL50Lib._DCell2000Events_MenuStartEvent e)
		{
			int i;	
			if(e.section == 1)		// 在单元格区域右击
			{
				cell_Report.AddPopMenu(1000,"剪切(&T)",0);			
				cell_Report.AddPopMenu(1001,"复制(&C)",0);			
				cell_Report.AddPopMenu(1002,"粘贴(&P)",0);			
				cell_Report.AddPopMenu(10031,"",0);			
				cell_Report.AddPopMenu(10032,"撤消",0);			
				cell_Report.AddPopMenu(10033,"恢复",0);			
				cell_Report.AddPopMenu(1004,"",0);			
				cell_Report.AddPopMenu(5001,"合并",0);
				cell_Report.AddPopMenu(5002,"撤销合并",0);							 
				cell_Report.AddPopMenu(1004,"",0);	
				cell_Report.AddPopMenu(1005,"输入公式(&I)",0);		
				cell_Report.AddPopMenu(1006,"格式刷(&M)",0);		
				cell_Report.AddPopMenu(1007,"",0);				
				cell_Report.AddPopMenu(1008,"清除内容(&C) ",0);	
				cell_Report.AddPopMenu(1009,"清除公式(&L)",0);	
				cell_Report.AddPopMenu(1010,"清除全部(&A)",0);	
				cell_Report.AddPopMenu(1011,"",0);	
				cell_Report.AddPopMenu(1012,"单元格格式(&C)...",0);	
			}
			else if(e.section == 2)		// 在行标题处右击
			{
				cell_Report.AddPopMenu(1014,"剪切(&T)",0);			
				cell_Report.AddPopMenu(1015,"复制(&C)",0);			
				cell_Report.AddPopMenu(1016,"粘贴(&P)",0);			
				cell_Report.AddPopMenu(10161,"",0);			
				cell_Report.AddPopMenu(10162,"撤消",0);			
				cell_Report.AddPopMenu(10163,"恢复",0);			
				cell_Report.AddPopMenu(1018,"",1);
				cell_Report.AddPopMenu(1019,"插入表行(&I)",0);
				cell_Report.AddPopMenu(1020,"删除表行(&D)",0);
				cell_Report.AddPopMenu(1021,"追加表行(&A)",0);
				cell_Report.AddPopMenu(1022,"",0);
				cell_Report.AddPopMenu(1023,"行高(&H)...",0);
				cell_Report.AddPopMenu(9000,"",0);
				cell_Report.AddPopMenu(9001,"设置固定行",0);
				cell_Report.AddPopMenu(9003,"取消固定行",0);
			}
			else if(e.section == 3)		// 在列标题处右击
			{
				cell_Report.AddPopMenu(1027,"剪切(&T)",0);			
				cell_Report.AddPopMenu(1028,"复制(&C)",0);			
				cell_Report.AddPopMenu(1029,"粘贴(&P)",0);			
				cell_Report.AddPopMenu(10291,"",0);			
				cell_Report.AddPopMenu(10292,"撤消",0);			
				cell_Report.AddPopMenu(10293,"恢复",0);			
				cell_Report.AddPopMenu(1031,"",1);
				cell_Report.AddPopMenu(1032,"插入表列(&I)",0);
				cell_Report.AddPopMenu(1033,"删除表列(&D)",0);
				cell_Report.AddPopMenu(1034,"追加表列(&A)",0);
				cell_Report.AddPopMenu(1035,"",0);
				cell_Report.AddPopMenu(1036,"列宽(&W)",0);	
				cell_Report.AddPopMenu(9000,"",0);
				cell_Report.AddPopMenu(9002,"设置固定列",0);
				cell_Report.AddPopMenu(9004,"取消固定列",0);
			}
			else if(e.section == 5)		// 在标签标题处右击
			{
				cell_Report.AddPopMenu(1040,"插入表页(&I)...",0);
				cell_Report.AddPopMenu(1041,"删除表页(&D)...",0);
				cell_Report.AddPopMenu(1042,"追加表页(&A)...",0);
				cell_Report.AddPopMenu(1043,"",0);
				cell_Report.AddPopMenu(1045,"表页排序(&S)...",0);
			}
			else if(e.section == 6)		// 状态栏中的表页点右击,弹出表页切换菜单
			{
				// Each sheet gets id 1049 plus its 1-based number, and the current sheet is added
				// with flag 8 instead of 0. With 3 sheets the ids are 1050 to 1052.
				int count = cell_Report.GetTotalSheets();
				for (i = 1;i <= count;i++)
				{
					if(i-1 == cell_Report.GetCurSheet())
						cell_Report.AddPopMenu(1049+i,cell_Report.GetSheetLabel(i-1),8);	
					else
						cell_Report.AddPopMenu(1049+i,cell_Report.GetSheetLabel(i-1),0);	
				}
				// After the loop, i is one past the sheet count; with 3 sheets, TotalMenu becomes
				// 1053.
				TotalMenu = 1049 + i;	
			}// end if
		}
		
		/// <summary>
		/// Dispatches the ids built in MenuStart. Undo and redo ids are handled after the switch,
		/// and empty cases leave the id with no action.
		/// </summary>
		private void cell_Report_MenuCommand(object sender, AxCELL50Lib._DCell2000Events_MenuCommandEvent e)
		{
			int r1,c1,r2,c2;
			int menuid = e.itemid;
			switch (menuid)
			{  //明细表右击时会执行下面的程序段
				case 1000:
					this.mnuEditCut_Click();
					break;				
				case 1001:
					this.mnuEditCopy_Click();
					break;				
				case 1002:
					this.mnuEditPaste_Click();
					break;				
				case 1003:
					break;				
				case 1004:
					break;				
				case 1005:		// 输入公式
					this.mnuFormulaInput_Click();
					break;
				case 1006:		// 格式刷
					cell_Report.FormatPainter();
					break;
				case 1007:
					break;				
				case 1008:
					this.mnuEditClearContent_Click();
					break;				
				case 1009:
					this.mnuEditClearFormula_Click();
					break;				
				case 1010:
					this.mnuEditClearAll_Click();
					break;				
				case 1011:
					break;				
				case 1012:
					this.mnuFormatCell_Click();
					break;				
				case 1013:		// 超级链接(&L)...
					this.mnuEditHyperlink_Click();
					break;
				case 5002:
					this.unMergeCells();
					break;
				//在报表右击时执行的程序段			
				case 5001:
					this.MergeCells();
					break;						
				case 1014:				
					this.mnuEditCut_Click();
					break;				
				case 1015:				
					this.mnuEditCopy_Click();
					break;				
				case 1016:				
					this.mnuEditPaste_Click();
					break;				
				case 1017:				
					break;				
				case 1018:				
					break;				
				case 1019:		// 插入表行
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					// The four ref values are stored in call order. As the row calls use them, r2
					// and c2 are the first and last selected rows; selecting rows 3 to 5 gives
					// InsertRow(3, 3, sheet).
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					cell_Report.InsertRow(r2, c2-r2+1, cell_Report.GetCurSheet());
					break;				
				case 1020:		// 删除表行
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					cell_Report.DeleteRow(r2, c2-r2+1, cell_Report.GetCurSheet());
					break;				
				case 1021:		// 追加表行
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					// Appending inserts the same number of rows starting at the current row count
					// of the sheet, that is, after the last row.
					cell_Report.InsertRow(cell_Report.GetRows(cell_Report.GetCurSheet()), c2-r2+1, cell_Report.GetCurSheet());
					break;				
				case 1022:				
					break;				
				case 1023:				
					this.mnuFormatRowHeight_Click();
					break;				
				case 1024:				
					this.mnuFormatRowBestHeight_Click();
					break;				
				case 1025:				
					this.mnuFormatRowHidden_Click();
					break;				
				case 1026:				
					this.mnuFormatRowUnhidden_Click();
					break;				
				case 1027:				
					this.mnuEditCut_Click();
					break;				
				case 1028:				
					this.mnuEditCopy_Click();
					break;				
				case 1029:				
					this.mnuEditPaste_Click();
					break;				
				case 1030:				
					break;				
				case 1031:			
					break;				
				case 1032:		// 插入表列
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					// For the column calls, r1 and c1 are used as the first and last selected
					// columns; columns 2 to 4 give InsertCol(2, 3, sheet).
					cell_Report.InsertCol(r1, c1-r1+1, cell_Report.GetCurSheet());
					break;				
				case 1033:		// 删除表列
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					cell_Report.DeleteCol(r1, c1-r1+1, cell_Report.GetCurSheet());
					break;				
				case 1034:		// 追加表列
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					// Appending columns starts at the sheet's current column count.
					cell_Report.InsertCol(cell_Report.GetCols(cell_Report.GetCurSheet()), c1-r1+1, cell_Report.GetCurSheet());
					break;				
				case 1035:				
					break;				
				case 1036:				
					this.mnuFormatColWidth_Click();
					break;				
				case 1037:				
					this.mnuFormatColHidden_Click();
					break;				
				case 1038:				
					this.mnuFormatColUnhidden_Click();
					break;				
				case 1039:				
					break;				
				case 1040:		// 插入表页
					cell_Report.InsertSheet(cell_Report.GetCurSheet(), 1);
					break;				
				case 1041:		// 删除表页
					cell_Report.DeleteSheet(cell_Report.GetCurSheet(), 1);
					break;				
				case 1042:		// 追加表页
					cell_Report.InsertSheet(cell_Report.GetTotalSheets(), 1);
					break;				
				case 1043:				
					break;				
				case 1044:				
					this.mnuSheetRename_Click();
					break;				
				case 1045:				
					this.mnuSheetStyleSheetSort_Click();
					break;				
				case 1046:				
					break;				
				case 1047:				
					this.mnuFormatSheetSize_Click();
					break;				
				case 1048:				
					this.mnuFileSaveSheet_Click();
					break;	
			
				// 设置固定行
				case 9001:
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					// Uses the same r2 and c2 pair as the row insert and delete cases.
					cell_Report.SetFixedRow(r2,c2);
					break;
				// 设置固定列
				case 9002:
					r1=0;
					r2=0;
					c1=0;
					c2=0;
					cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
					cell_Report.SetFixedCol(r1,c1);
					break;
				// 取消固定行
				case 9003:
					// Cancelling passes -1 as the second argument in place of a selected row;
					// column cancel below does the same.
					cell_Report.SetFixedRow(1,-1);
					break;
					// 取消固定列
				case 9004:
					cell_Report.SetFixedCol(1,-1);
					break;
				default:
					break;
			}	
			// Undo and redo each appear in three menus under different ids, so they are matched
			// outside the switch.
			if (e.itemid == 10032||e.itemid == 10162||e.itemid == 10292)
				
				cell_Report.Undo();

			if (e.itemid == 10033||e.itemid == 10163||e.itemid == 10293)
				
				cell_Report.Redo();
		}
			

		private void mnuEditCut_Click()
		{
			int r1 = 0,c1 = 0,r2 = 0,c2 = 0;
			// Here the variables are passed in the order CutRange takes them back; copy, merge and
			// unmerge use the same order.
			cell_Report.GetSelectRange(ref r1,ref c1,ref r2,ref c2);
			cell_Report.CutRange(r1, c1, r2, c2);
		}

		private void mnuEditCopy_Click()
		{
			int r1 = 0,c1 = 0,r2 = 0,c2 = 0;
			cell_Report.GetSelectRange(ref r1,ref c1,ref r2,ref c2);
			cell_Report.CopyRange(r1, c1, r2, c2);
		}

		private void mnuEditPaste_Click()
		{
			// Paste targets the current column and row.
			cell_Report.Paste(cell_Report.GetCurrentCol(), cell_Report.GetCurrentRow(),0, 0, 0);
		}

		private void mnuFormulaInput_Click()
		{
			cell_Report.FormulaWizard(cell_Report.GetCurrentCol(), cell_Report.GetCurrentRow());
		}

		private void mnuEditClearContent_Click()
		{
			cell_Report.Clear(1);
		}

		private void mnuEditClearFormula_Click()
		{
			cell_Report.Clear(2);
		}

		private void mnuEditClearAll_Click()
		{
			cell_Report.Clear(32);
		}

		private void mnuFormatCell_Click()
		{
			cell_Report.CellPropertyDlg();
		}

		private void mnuEditHyperlink_Click()
		{
			cell_Report.HyperlinkDlg();
		}

		private void MergeCells()
		{
			int r1 =0,c1 = 0,r2 = 0,c2 = 0;
			cell_Report.GetSelectRange(ref r1,ref c1,ref r2,ref c2);	
			
			cell_Report.MergeCells(r1, c1, r2, c2);
		}

		private void unMergeCells()
		{
			
			int r1 =0,c1 = 0,r2 = 0,c2 = 0;
			cell_Report.GetSelectRange(ref r1,ref c1,ref r2,ref c2);	
			cell_Report.UnmergeCells(r1, c1, r2, c2);
		}

		private void mnuFormatRowUnhidden_Click()
		{
			int r1,c1,r2,c2;
			r1=0;
			r2=0;
			c1=0;
			c2=0;
			cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
			cell_Report.SetRowUnhidden(r2,c2);
		}

		private void mnuFormatRowHidden_Click()
		{
			int r1,c1,r2,c2;
			r1=0;
			r2=0;
			c1=0;
			c2=0;
			cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
			cell_Report.SetRowHidden(r2,c2);
		}

		private void mnuFormatRowBestHeight_Click()
		{
			int r1,c1,r2,c2;
			int h=0;
			int sid=0;
			sid=cell_Report.GetCurSheet();
			r1=0;
			r2=0;
			c1=0;
			c2=0;
			cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
			// Walks the selected rows (r2 to c2, as in the row menu cases) and applies each row's
			// best height, skipping rows whose best height is 0.
			for (int i=r2;i<=c2;i++)
			{
				h = cell_Report.GetRowBestHeight(i);
				if(h != 0){
					cell_Report.SetRowHeight(1,h,i,sid);
				}
			}
			cell_Report.Invalidate();            
		}

		private void mnuFormatRowHeight_Click()
		{
			
		}

		private void mnuFormatColWidth_Click()
		{
		}

		private void mnuFormatColUnhidden_Click()
		{
			int r1,c1,r2,c2;
			r1=0;
			r2=0;
			c1=0;
			c2=0;
			cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
			// Column unhide and hide use r1 and c1, as the column menu cases do.
			cell_Report.SetColUnhidden(r1,c1);
		}

		private void mnuSheetRename_Click()
		{
		}

		private void mnuSheetStyleSheetSort_Click()
		{
			cell_Report.SortStyleSheetDlg();
		}

		private void mnuFormatSheetSize_Click()
		{
		}

		private void mnuFormatColHidden_Click()
		{
			int r1,c1,r2,c2;
		     r1=0;
			r2=0;
			c1=0;
			c2=0;		

			cell_Report.GetSelectRange(ref r1 ,ref r2 ,ref c1,ref c2 );
			cell_Report.SetColHidden(r1,c1);
		}

		private void mnuFileSaveSheet_Click()
		{
			cell_Report.SaveSheet(cell_Report.GetCurSheet(), "");
		}

		#endregion
		#region 工具条相应函数
		//报表模
		private void COMM_REPORTMODULE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// Opens the template dialog for the project's type, with the project module and
			// command holder.
			ZalbeRex.PageControls.Report.cell.frmcellModel _frmcellModel=new ZalbeRex.PageControls.Report.cell.frmcellModel(ItemForm._type);
			_frmcellModel._theModule=ItemForm.m_PrjModule;
			_frmcellModel.m_Holder=m_ItemForm.c1CmdHolderItem;
			_frmcellModel.ShowDialog();
		}


		private void COMM_REPORTPREVIEW_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{   
			// The page is disabled while the preview runs and re-enabled afterwards.
			this.Enabled=false;
			cell_Report.PrintPreview( 1 , cell_Report.GetCurSheet());
			this.Enabled=true;
		}

		private void COMM_REPORTREBUILD_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// Rebuilds the current report from its template regardless of any saved data file.
			if (!LoadReport(m_NowReport , true,false))
				Resource.ShowMessage("REPORT_FAILED");		
		}

		private void COMM_REPORTSAVE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			this.Cursor=Cursors.WaitCursor;
			// Stays 0 if SaveFile throws, so the failure message still shows.
			int saved = 0;
			try
			{
				// Saves to the template when template mode is on, and otherwise to the project
				// data file. The file is then closed. A save that fails or throws is reported.
				if( ckbShowModule.Checked )
					saved = cell_Report.SaveFile(  m_NowReport.TempletFileFullName , 0 );
				else
					saved = cell_Report.SaveFile(  TempDataFile , 0 );
				cell_Report.closefile();
			} 
			catch (System.Exception ex)
			{
			}
			this.Cursor=Cursors.Default;  
			if (saved != 1)
				Resource.ShowMessage("REPORT_SAVE_FAILED");
		}

		private void COMM_REPORTSELECTION_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			try
			{
				// Only reports that need format options are handled. The user is asked before
				// rebuilding, and only when SetReportFormat returns true.
				if (m_NowReport != null && m_NowReport.NeedSetFormat &&
					m_NowReport.SetReportFormat())
						{
				System.Windows.Forms.DialogResult dlre;
				dlre = System.Windows.Forms.MessageBox.Show("是否重新设置报表选项？","提示！",MessageBoxButtons.OKCancel);
				if(dlre==DialogResult.OK)
							LoadReport(m_NowReport , true , false);
				}			
			}
			catch( System.Exception  ex )
			{
				// If anything above throws, the report is rebuilt anyway.
				LoadReport(m_NowReport , true , false);
			}
            
		}

		private void COMM_REPORTSETPAGE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			cell_Report.PrintPageSetup();
		}

		private void COMM_RPORTOUTPUT_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			System.Windows.Forms.SaveFileDialog sd = new SaveFileDialog();
			sd.DefaultExt = "cll";
			sd.Filter= "Excel文件|*.xls";
			string fn="";
			int m = m_ReportSort.Row;
			int l = m_ReportSort.Col;
			// Offers the selected grid row's report name as the default file name, then exports
			// the spreadsheet's contents to the chosen Excel file.
			if (m < m_ReportSort.Rows.Fixed || m > m_ReportSort.Rows.Count)
				fn = "";
			if (m_ReportSort.Rows[m].UserData == null)
				fn = "";
			
			
			
			ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase o = 
				(ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase)m_ReportSort.Rows[m].UserData;
			fn = o.ToString();
			sd.FileName = fn;
			if (sd.ShowDialog() == DialogResult.OK)
			{
				cell_Report.ExportExcelFile(sd.FileName);
				cell_Report.closefile();
			}
		}

		/// <summary>
		/// LoadFile
		/// </summary>
		/// <param name="r"></param>
		/// <param name="mustRecreate"></param>
		/// <param name="isBatch"></param>
		/// <returns></returns>
		private bool LoadReport(ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase r , bool mustRecreate,bool isBatch)
		{
			// In template mode the template is opened only so that it can be viewed or edited, and
			// the method returns true whether it opened or not.
			if( ckbShowModule.Checked )
			{
				try
				{
					if( cell_Report.OpenFile( r.TempletFileFullName , "" )== -1 )
						Resource.ShowMessage("REPORT_NO_MODEL","");
					else
						cell_Report.closefile();
				}
				catch (System.Exception ex)
				{ ;}
				return true;
			} 
			else
			{
				try{ 
					// Reading TempletFileFullName here also catches a null report, which returns
					// false.
					TempDataFile_Module=r.TempletFileFullName;//模板文件路径
					TempDataFile = r.TempletFileFullName + "_data";//数据文件路径
				}catch{ 	return false; }

				//取模板文件路径	
				string dirStr=TempDataFile.Substring(0,TempDataFile.LastIndexOf(@"\"));//膜板目录
				string fileStr=TempDataFile.Substring(TempDataFile.LastIndexOf(@"\")+1,TempDataFile.Length-TempDataFile.LastIndexOf(@"\")-1);
				// The path is stored in ItemReports for this report name, with quotes doubled.
				TempDataFile=dirStr+@"\"+ItemForm.DbName+"_"+fileStr;		

				//存modle文件路径到数据库
				ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,string.Format("update  dbo.ItemReports set TempDataFile='{0}' where Name='{1}'  ",TempDataFile.Replace("'","''"),r.ToString().Replace("'","''")));


				// Without a forced rebuild, an existing data file is reused when OpenFile returns
				// 1; any other result, or an exception, falls through to rebuilding.
				if (mustRecreate == false)
				{
					try{ 
						mustRecreate = !(cell_Report.OpenFile( TempDataFile , "" )==1);
					}
					catch( System.Exception  ex ){ }

				}
				// A reused data file only updates m_NowReport; no page counts or page numbers are
				// recalculated.
				if (mustRecreate == false)
				{
					m_NowReport = r;
					return true;
				}
				bool isOk=true;
				int r1 = 0;
				int sid = -1;
				try
				{
					base.Enabled =false;
					System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
					// Rebuilding starts from the template; a negative open result skips the fill
					// and marks the load as failed.
					isOk = (cell_Report.OpenFile( r.TempletFileFullName , "" ) >= 0);
					if (isOk)
					{
						// The report writes from row 0 into the last sheet of the template.
						sid = cell_Report.GetTotalSheets()-1;
						isOk = r.WriteWorkSheet(cell_Report , r1 , sid);
						// Fonts are fitted only after a successful fill. In batch mode the grid's
						// page count is left to BtnCreateBatch_Click, because the current grid row
						// need not be this report's row.
						if(isOk)																//设置单元格自适应宽度功能
							this.ReportSetCellAutoMatchWidth(ItemForm.m_PrjModule,cell_Report,0);	
						//更新页数
						if(!isBatch)
							m_ReportSort.Rows[m_ReportSort.Row][3]=UpdateSumPage(r.ToString());

						//是否设置页码
						if (r.ReportIsSetPage)
						{
							// Page numbering uses the project total from ItemSetup and this
							// report's start page from ItemReports.
							string ssql="select PageCounts from  ItemSetup  " ;
							string ssql1=string.Format("select PageBeginID from  dbo.ItemReports where Name='{0}'  ",r.ToString().Replace("'","''"));
							int PageCount = (int)ItemForm.m_PrjModule.ExecuteScalar(CommandType.Text,ssql);
							int PageId=(int)ItemForm.m_PrjModule.ExecuteScalar(CommandType.Text,ssql1);
							this.SetPage(PageCount,PageId);
						}
					}
					// Resets the view to the first sheet and top row after the file is closed.
					cell_Report.closefile();
					cell_Report.SetCurSheet(0);
					cell_Report.SetTopRow(0);

				}
				catch (System.Exception ex)
				{
					isOk = false;
				}
				finally
				{
					base.Enabled = true;
					System.Windows.Forms.Cursor.Current = Cursors.Default;
				} 

				// A successful build is saved through the save command, which writes to
				// TempDataFile because template mode is off here; a failure clears the control.
				m_NowReport = r;
				if(isOk)
					COMM_REPORTSAVE_Click(null , null);
				else
					cell_Report.ResetContent();

                // The batch flag is cleared on every rebuild path, whether the build succeeded or
                // not.
                r.ReportIsBatchCreate = false;
				return (isOk);
			}
		}
		#endregion 
		#region 行选择，双击调用；
		private void m_ReportSort_RowColChange(object sender, System.EventArgs e)
		{
			// The options command is enabled only for report rows whose report needs format
			// settings; header and group rows leave it unchanged.
			int row = m_ReportSort.Row;
			int col = m_ReportSort.Col;
			if (row < m_ReportSort.Rows.Fixed || row > m_ReportSort.Rows.Count)
				return;
			if (m_ReportSort.Rows[row].UserData == null)
				return;
			
            ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase m = 
				(ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase)m_ReportSort.Rows[row].UserData ;
			BarUI.COMM_REPORTSELECTION.Enabled = m.NeedSetFormat;	
		}

		private void m_ReportSort_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			
			// Only a non-right click in the name column on a report row selects the report; it
			// does not load it.
			if (e.Button == System.Windows.Forms.MouseButtons.Right)
				return;
			if (m_ReportSort.Col!=1)
				return;
			if (!iscando)
				return;
			int rr = m_ReportSort.Row;
			int col = m_ReportSort.Col;
			if (rr < m_ReportSort.Rows.Fixed || rr > m_ReportSort.Rows.Count)
				return;
			if (m_ReportSort.Rows[rr].UserData == null)
				return;
			ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase r = (ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase)m_ReportSort.Rows[rr].UserData ;
			m_NowReport=r;
		}

		private void m_ReportSort_DoubleClick(object sender, System.EventArgs e)
		{
			if (!iscando)
				return;
			int rr = m_ReportSort.Row;
			int col = m_ReportSort.Col;
			if (rr < m_ReportSort.Rows.Fixed || rr > m_ReportSort.Rows.Count)
				return;
			if (m_ReportSort.Rows[rr].UserData == null)
				return;
			ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase r = (ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase)m_ReportSort.Rows[rr].UserData ;
			m_NowReport=r;
		
		// A double-click always rebuilds from the template (mustRecreate true).
		if (!LoadReport(r , true , false))
				Resource.ShowMessage("REPORT_FAILED");		
		}
		#endregion
		#region 如果没有找到工程就将工程相关报表不可用

		protected override void DisableAllowEdit()
		{
			base.DisableAllowEdit();
			// Once set, grid edits, moves, loads and row selection are refused for the rest of the
			// control's life.
			iscando = false;
		}
		#endregion
		private void ButtonFind_Click(object sender, System.EventArgs e)
		{
			string strFind="";
			// The find and replace dialogs start with the current cell's text.
			strFind= cell_Report.GetCellString(cell_Report.GetCurrentCol(), cell_Report.GetCurrentRow(),cell_Report.GetCurSheet());
			cell_Report.FindDialogEx(0,strFind);
		}

		private void ButtonReplace_Click(object sender, System.EventArgs e)
		{
			string strReplace="";
			strReplace= cell_Report.GetCellString(cell_Report.GetCurrentCol(), cell_Report.GetCurrentRow(),cell_Report.GetCurSheet());
			cell_Report.ReplaceDialog(strReplace,"");
		}

		private void BtnCreateBatch_Click(object sender, System.EventArgs e)
		{
			// Rebuilds every report row whose print box is checked, in grid order, and writes each
			// new page count into that row.
			for( int i = m_ReportSort.Rows.Fixed;i<=m_ReportSort.Rows.Count-1;i++)
			{ 
				Row rr = m_ReportSort.Rows[i];
				if( rr.UserData == null )
					continue;
				if( true==(bool)rr[2])
				{
					ReportBase r = (ReportBase )rr.UserData ;
					r.ReportIsBatchCreate=true;
					LoadReport(r,true,true); 
					rr[3]=UpdateSumPage(r.ToString()); 
				}
			}			
		}

		private void btnExportbatch_Click(object sender, System.EventArgs e)
		{
			// Batch export and batch print are handed to their dialogs with the project module.
			frmCellBatchExport m=new frmCellBatchExport(ItemForm.m_PrjModule);
			m.ShowDialog();

		}

		private void CkbShowAll_CheckedChanged(object sender, System.EventArgs e)
		{
			int ShowAll=0;
			// Rebuilds the grid in the chosen mode, sets the move commands to match, and stores
			// the mode as 1 or 0 in ItemSetup.
			if( CkbShowAll.Checked )
			{
				ShowAll=1;
				this.SpecialInitialWithTree();
			}
			else
				this.SpecialInitialNoTree();

			BarUI.COMM_TREE_MOVEDOWN.Enabled = !CkbShowAll.Checked;
			BarUI.COMM_TREE_MOVEUP.Enabled = !CkbShowAll.Checked;
			BarUI.COMM_CancelSort.Enabled = !CkbShowAll.Checked;
 		
			string sql=string.Format("update ItemSetup set isShowAllReport ={0}",ShowAll);
			ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,sql) ;
 		

		}
		#region 升降排序
		//下移
		private void COMM_TREE_MOVEDOWN_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{            
			// Swaps the selected row with the one below it. The last row cannot move down, and the
			// move commands are off in tree mode.
			int iRow = m_ReportSort.Row;
			if (iRow == m_ReportSort.Rows.Count-1)
				return;
			if (!iscando)
				return;
			C1.Win.C1FlexGrid.Row r1 = m_ReportSort.Rows[iRow];
			C1.Win.C1FlexGrid.Row r2 = m_ReportSort.Rows[iRow+1];
		
			if (r1 == null || r2 == null)
				return;
			
			ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase d1 , d2;
			d1 = (ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase )r1.UserData;
			d2 = (ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase)r2.UserData;

			bool  printB1,printB2;		//是否打印
			int   totalPage1,totalPage2;   //共几页
			int   pageBegin1,pageBegin2;	//页码
			int  smallorder1,smallorder2;
			string printpage1, printpage2;
			// All five values of both rows are read before either row is written, so the swap does
			// not overwrite data it still needs.
			printB1 =(bool)r1[2];
			totalPage1=(int) r1[3];
			pageBegin1=(int)r1[4];
			smallorder1=(int)r1[5];
			printpage1=(string)r1[6];
			//
			printB2 =(bool)r2[2];
			totalPage2=(int) r2[3];
			pageBegin2=(int)r2[4];
			smallorder2=(int)r2[5];
			printpage2=(string)r2[6];
			try
			{
				// The two reports swap SmallOrder values, and the grid rows swap everything except
				// column 5. Each position keeps its order number, which now belongs to the report
				// moved into it: orders 4 and 5 stay in place while the two reports trade rows.
				int tmporder = smallorder1;

				d1.SetSmallOrder(smallorder2);
				d2.SetSmallOrder(tmporder);
				
				r1[m_ReportSort.Cols.Fixed] =  d2.ToString();	
				r1[2]=printB2;
				r1[3]=totalPage2;
				r1[4]=pageBegin2 ;
				r1[6]=printpage2;
				//
				r2[m_ReportSort.Cols.Fixed] =d1.ToString();
				r2[2]=printB1;
				r2[3]=totalPage1;
				r2[4]=pageBegin1;
				r2[6]=printpage1;
				
				r1.UserData = (object)d2;
				r2.UserData = (object)d1;
				// Selection follows the moved report.
				m_ReportSort.Row = iRow+1;
			}
			catch (System.Exception ex)
			{	
			
			}	
		}
		//默认排序
		private void COMM_CancelSort_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			// Renumbers all reports alphabetically, then rebuilds the grid in the current mode.
			this.setorderModule();
			this.CkbShowAll_CheckedChanged(null,null);
		}
		//引用报表
		private void COMM_UNSort_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			ReportItemManager r=new ReportItemManager();
			r.ShowDialog();

			//执行变更
			if(r.DialogResult==DialogResult.OK)
			{
				 // The chosen database name is bracketed, with ] doubled, and used as the source
				 // of the copy.
				 string itemname="["+(r.DBName+"").Replace("]","]]")+"]";
				 // Copies print order by report name from the other project; print flags are
				 // copied only onto local reports whose isPrint is 0.
				 string ExcSql="UPDATE A set A.SmallOrder=B.SmallOrder from  dbo.ItemReports A , {0} .dbo.ItemReports B where A.Name=B.Name ";
				 string ExcSql2="UPDATE A set A.isPrint=B.isPrint from  dbo.ItemReports A , {0} .dbo.ItemReports B where A.Name=B.Name and A.isPrint=0 ";
				ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,string.Format(ExcSql,itemname));
				ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,string.Format(ExcSql2,itemname));

				// Switches to the flat list. The explicit call rebuilds the grid even when the box
				// was already clear and no event fired.
				this.CkbShowAll.Checked=false;						//改为标准模式
				this.CkbShowAll_CheckedChanged(null,null);
			}
			 
		}
		// 上移
		private void COMM_TREE_MOVEUP_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			int iRow = m_ReportSort.Row;
			// Mirror of the move-down handler; a row at or above the first data row cannot move
			// up.
			if (iRow <= m_ReportSort.Rows.Fixed)
				return;
			if (!iscando)
				return;
			C1.Win.C1FlexGrid.Row r1 = m_ReportSort.Rows[iRow];
			C1.Win.C1FlexGrid.Row r2 = m_ReportSort.Rows[iRow-1];
		
			if (r1 == null || r2 == null)
				return;
			
			ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase d1 , d2;
			d1 = (ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase )r1.UserData;
			d2 = (ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase)r2.UserData;

			bool  printB1,printB2;		//是否打印
			int   totalPage1,totalPage2;   //共几页
			int   pageBegin1,pageBegin2;	//页码
			int  smallorder1,smallorder2;
			string printpage1, printpage2;
			printB1 =(bool)r1[2];
			totalPage1=(int) r1[3];
			pageBegin1=(int)r1[4];
			smallorder1=(int)r1[5];
			printpage1=(string)r1[6];
			//
			printB2 =(bool)r2[2];
			totalPage2=(int) r2[3];
			pageBegin2=(int)r2[4];
			smallorder2=(int)r2[5];
			printpage2=(string)r2[6];
			try
			{
				int tmporder = smallorder1;
				d1.SetSmallOrder(smallorder2);
				d2.SetSmallOrder(tmporder);
				
				r1[m_ReportSort.Cols.Fixed] =  d2.ToString();	
				r1[2]=printB2;
				r1[3]=totalPage2;
				r1[4]=pageBegin2 ;
				r1[6]=printpage2;
				//
				r2[m_ReportSort.Cols.Fixed] =d1.ToString();
				r2[2]=printB1;
				r2[3]=totalPage1;
				r2[4]=pageBegin1;
				r2[6]=printpage1;
				
				//
				r1.UserData = (object)d2;
				r2.UserData = (object)d1;
				m_ReportSort.Row = iRow-1;
			}
			catch (System.Exception ex)
			{	
			
			}	
		}
		#endregion
		// 计算并保存报表页数
		private int UpdateSumPage(string Name)
		{
			// Counts the printed pages of the loaded report and stores the count as PageSum. An
			// empty export list counts only sheet 0.
			string ssql=string.Format("select exportFilename from  dbo.ItemReports  where Name='{0}' ",(Name+"").Replace("'","''"));
			string s=ItemForm.m_PrjModule.ExecuteScalar(CommandType.Text,ssql)+"";	//导出页
			int PageSum=0;//共页数
			string s2=s;	//输出报表页码
			if(s2=="")
				PageSum+=cell_Report.PrintGetPages(0); 
			else
			{
				// Otherwise the export list holds 1-based sheet numbers. For example, "1,3" with 4
				// sheets counts sheets 0 and 2.
				string[] sa=s2.Split(',');
				for(int i=0;i<=cell_Report.GetTotalSheets()-1;i++)
				{
					int PageId=i+1;		//页码中为-1
					bool CanUsed=false;
					for(int k=0;k<=sa.Length-1;k++)
						if(sa[k]==PageId.ToString())
							CanUsed=true;
					if(CanUsed)
						PageSum+=cell_Report.PrintGetPages(i); 
				}
			}


			//影响数据表
			string sql=string.Format("update  dbo.ItemReports set  PageSum ={0} where Name='{1}' ",PageSum,(Name+"").Replace("'","''"));			
			// The count is also returned, so callers can show it in grid column 3.
			ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,sql);
			return PageSum;
		}
		//排序
		private void setorderModule()
		{
			// Order numbers are assigned 1, 2, 3 and so on in name order.
			string ssql="select * from ItemReports order by Name ";
			System.Data.DataTable dt=ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,ssql).Tables[0];
			for(int i=0;i<dt.Rows.Count;i++)
				ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,string.Format("update ItemReports set smallorder={0} where reportid={1}",i+1,dt.Rows[i]["reportid"].ToString()));
		}
		// 设置页码
		private void SetPage(int PageCount ,int PageId)
		{
			try
			{

				int sid=cell_Report.GetCurSheet();
				for(int i=0;i<=cell_Report.GetRows(sid);i++)
				{
					for(int j=0;j<=cell_Report.GetCols(sid);j++)
					{
						//获取单元格原始值
						string cellvalue=cell_Report.GetCellString(j,i,sid)+"";
						string t=cellvalue;
						if(cellvalue.IndexOf("*P*")>=0)
							cellvalue=cellvalue.Replace("*P*",PageId+"");
						if(cellvalue.IndexOf("*S*")>=0)
							cellvalue=cellvalue.Replace("*S*",PageCount+"");
						if(t!=cellvalue)		//值更改后：替换
						{
							cell_Report.SetCellString(j,i,sid,cellvalue);
							// The counter advances once for each changed cell, including a cell
							// that held only *S*.
							PageId++;
						}
					}
				}
				}
			catch(System.Exception e)
			{
				// 有可能为一个表拷贝多次，所以使用的*P*不在此表中

			}
		}
		//Grid更改事件 
		private void m_ReportSort_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			
			// Saves the edited row's print flag, page count, start page and export pages through
			// the report object; order and name are not changed here.
			int rr = m_ReportSort.Row;
			 
			if (rr < m_ReportSort.Rows.Fixed || rr > m_ReportSort.Rows.Count)
				return;
			if (!iscando)
				return;
			
			C1.Win.C1FlexGrid.Row r = m_ReportSort.Rows[rr];
			if(r==null)
				return;
			ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase d=(ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase)r.UserData;

			bool  printB1;		//是否打印
			int   totalPage1;   //共几页
			int   pageBegin1;	//页码
			int  smallorder1;
			string printpage1;
			printB1 =(bool)r[2];
			totalPage1=(int) r[3];
			pageBegin1=(int)r[4];
			smallorder1=(int)r[5];
			printpage1=(string)r[6];
			//保存
			d.SetReportInform(  printpage1,totalPage1, pageBegin1 ,printB1);

		}
		private void m_ReportSort_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// Editing starts cancelled and is allowed only for rows that carry a report while
			// editing is enabled.
			e.Cancel=true;
			if (!iscando)
				return;
			if (m_ReportSort.Rows[e.Row].UserData == null)
				return;
			e.Cancel=false;			

		}
		private void ckbShowModule_CheckedChanged(object sender, System.EventArgs e)
		{
			// Toggling template mode reloads the selected report through the double-click path, so
			// the control switches between the template and rebuilt data.
			this.m_ReportSort_DoubleClick(null,null);	
		}

		private void VReportAllPages_Leave(object sender, System.EventArgs e)
		{
			// Writes the total page count that *S* markers use.
			int ps=(int)this.VReportAllPages.Value;
			string sql=string.Format("update ItemSetup set PageCounts   ={0}",ps);
			ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text,sql) ;
		}

		private void btnBatchPrint_Click(object sender, System.EventArgs e)
		{
		 	frmBatchPrint dlg = new frmBatchPrint(ItemForm.m_PrjModule);
			dlg.ShowDialog( );
		}
		#region 设置列自动匹配宽度
		private void ReportSetCellAutoMatchWidth(PrjModule _module, AxCELL50Lib.AxCell cell , int curSheet)
		{
			try
			{
				// Shrinks fonts in text and numeric cells whose merged width is smaller than the
				// best width in the foundation table, for columns narrower than their best width.
				// Any error stops the fitting silently.
				System.Data.DataTable _dt=VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection,CommandType.Text,"select * from sdfoundation..matchColWith order by CharNum,fontSize,Bestwidth").Tables[0];

				try
				{
					// Columns are scanned from 1 and rows from 0 up to the counts the control
					// returns.
					for(int i=1 ; i<=cell.GetCols(curSheet) ; i++)
					{
						int PreferCellWidth = cell.GetColBestWidth(i);
						if (cell.GetColWidth(1,i,curSheet) < PreferCellWidth)
						{
							for(int j = 0 ; j <= cell.GetRows(curSheet) ; j ++)
							{
								int tt;
								switch(cell.GetCellDataType(i,j,curSheet))
								{
									case 2://汉字
										tt=cell.GetCellString(i,j,curSheet).Length;
										double fontSizeCurrent=cell.GetCellFontSize(i,j,curSheet);

										// Looks up the best width for this font size and character
										// count; with no entry, the cell is left alone.
										_dt.DefaultView.RowFilter=string.Format("fontsize={0} and charNum ={1}",fontSizeCurrent,tt);
										if(_dt.DefaultView.Count >0) 
										{
											int width=(int)_dt.DefaultView[0]["Bestwidth"];
											//计算当前的单元格所跨列的宽度
											int s1=0,s2=0,s3=0,s4=0;
											cell.GetMergeRange(i,j,ref s1,ref s2,ref s3,ref s4);
											int mergeWidth=0;
											for(int k=s1;k<=s3;k++)
												 mergeWidth+=cell.GetColWidth(1,k,curSheet);											
											if(mergeWidth<width)
											{
												// When the merged width is too small, it looks for
												// entries with the same character count that fit.
												// The view keeps the query's order by CharNum,
												// fontSize and Bestwidth, and the last match gives
												// the font size to use.
												_dt.DefaultView.RowFilter=string.Format("charNum ={0} and BestWidth <={1}",tt,mergeWidth);
												if(_dt.DefaultView.Count >0) 
												{
													float curFontSize=float.Parse(_dt.DefaultView[_dt.DefaultView.Count-1]["fontsize"].ToString());
													cell.SetCellFontSize(i,j,curSheet,curFontSize);
												}
											}
										}
										break;
									case 1://数字
										tt=cell.GetCellString(i,j,curSheet).Length;
										// Numeric cells are fitted only if the text is all digits
										// once dots are removed; otherwise continue moves on to
										// the next row.
										if(CommonCSharp.Function.IsDigit(cell.GetCellString(i,j,curSheet).Replace(".","")))
										{
										fontSizeCurrent=cell.GetCellFontSize(i,j,curSheet);
									
										_dt.DefaultView.RowFilter=string.Format("fontsize={0} and charNum ={1}",fontSizeCurrent,tt);
											if(_dt.DefaultView.Count >0) 
											{
												int width=(int)_dt.DefaultView[0]["Bestwidth"];
												//计算当前的单元格所跨列的宽度
												int s1=0,s2=0,s3=0,s4=0;
												cell.GetMergeRange(i,j,ref s1,ref s2,ref s3,ref s4);
												int mergeWidth=0;
												for(int k=s1;k<=s3;k++)
													mergeWidth+=cell.GetColWidth(1,k,curSheet);											
												if(mergeWidth<width)
												{
														_dt.DefaultView.RowFilter=string.Format("charNum ={0} and BestWidth <={1}",tt,mergeWidth);
														if(_dt.DefaultView.Count >0) 
														{
															float curFontSize=float.Parse(_dt.DefaultView[_dt.DefaultView.Count-1]["fontsize"].ToString());
															cell.SetCellFontSize(i,j,curSheet,curFontSize);
														}
												 }
										   }
										   break;
										}
									   continue;

									default:break;
								}

							}
						}
					}
				}
				catch{}


			}
			catch{}
		}
		#endregion


	}
}
