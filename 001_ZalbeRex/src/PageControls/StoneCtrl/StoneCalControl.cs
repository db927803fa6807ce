/*
 * Shows a price list grid on top and a detail tree grid below, with a draggable splitter between
 * them. LoadInitial loads each grid from its own project source, names both after the page and
 * attaches their toolbars. DataFromSource2UI then loads the list and makes it the tree's parent
 * grid. A full recalculation runs a database routine, and a refresh restores both grids' selected
 * rows.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Command;
using System.Data;
using ZalbeRex.Static;
using ZalbeRex.Enum;
using ZalbeRex.Function;

namespace ZalbeRex.PageControls.StoneCtrl
{
	/// <summary>
	/// StoneCalControl 的摘要说明。
	/// </summary>
	public class StoneCalControl : PageControlBase
	{
		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.Label lblSSLSort;
		public BaseGrid m_Stone_maingrid;
		private System.Windows.Forms.Panel pnlStoneTree;
		private System.Windows.Forms.Label lblStoneDetail;
		public BaseTree m_Stone_tree;
		private Splitter splitter1;
		private Panel pnlSSLDetailToolBar;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public StoneCalControl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
		
		}

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region 组件设计器生成的代码
		/// <summary> 
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.pnlMain = new System.Windows.Forms.Panel();
			this.m_Stone_maingrid = new ZalbeRex.BaseGrid();
			this.lblSSLSort = new System.Windows.Forms.Label();
			this.pnlStoneTree = new System.Windows.Forms.Panel();
			this.m_Stone_tree = new ZalbeRex.BaseTree();
			this.lblStoneDetail = new System.Windows.Forms.Label();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.pnlSSLDetailToolBar = new System.Windows.Forms.Panel();
			this.pnlMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Stone_maingrid)).BeginInit();
			this.pnlStoneTree.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Stone_tree)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.m_Stone_maingrid);
			this.pnlMain.Controls.Add(this.lblSSLSort);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlMain.Location = new System.Drawing.Point(0, 0);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(512, 216);
			this.pnlMain.TabIndex = 0;
			// 
			// m_Stone_maingrid
			// 
			this.m_Stone_maingrid.AutoResize = false;
			this.m_Stone_maingrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Stone_maingrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Stone_maingrid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_Stone_maingrid.ExtendLastCol = true;
			this.m_Stone_maingrid.GridCaption = "";
			this.m_Stone_maingrid.GridName = "";
			this.m_Stone_maingrid.isFresh = false;
			this.m_Stone_maingrid.Location = new System.Drawing.Point(0, 23);
			this.m_Stone_maingrid.Name = "m_Stone_maingrid";
			this.m_Stone_maingrid.ParentGrid = null;
			this.m_Stone_maingrid.PrimaryKeyName = "";
			this.m_Stone_maingrid.Rows.DefaultSize = 18;
			this.m_Stone_maingrid.ShowCursor = true;
			this.m_Stone_maingrid.Size = new System.Drawing.Size(512, 193);
			this.m_Stone_maingrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
				"or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
				"e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;" +
				"}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDar" +
				"k;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
				"al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
				"ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubt" +
				"otal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Stone_maingrid.TabIndex = 1;
			this.m_Stone_maingrid.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_Stone_maingrid.UIElement = null;
			this.m_Stone_maingrid.UserData = null;
			this.m_Stone_maingrid.UserData2 = null;
			this.m_Stone_maingrid.UserData3 = null;
			this.m_Stone_maingrid.UserData4 = null;
			// 
			// lblSSLSort
			// 
			this.lblSSLSort.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblSSLSort.Location = new System.Drawing.Point(0, 0);
			this.lblSSLSort.Name = "lblSSLSort";
			this.lblSSLSort.Size = new System.Drawing.Size(512, 23);
			this.lblSSLSort.TabIndex = 0;
			this.lblSSLSort.Text = "砂石料单价列表";
			this.lblSSLSort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnlStoneTree
			// 
			this.pnlStoneTree.Controls.Add(this.m_Stone_tree);
			this.pnlStoneTree.Controls.Add(this.lblStoneDetail);
			this.pnlStoneTree.Controls.Add(this.pnlSSLDetailToolBar);
			this.pnlStoneTree.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlStoneTree.Location = new System.Drawing.Point(0, 216);
			this.pnlStoneTree.Name = "pnlStoneTree";
			this.pnlStoneTree.Size = new System.Drawing.Size(512, 224);
			this.pnlStoneTree.TabIndex = 2;
			// 
			// m_Stone_tree
			// 
			this.m_Stone_tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_Stone_tree.AutoResize = false;
			this.m_Stone_tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
			this.m_Stone_tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Stone_tree.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Stone_tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_Stone_tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_Stone_tree.ExtendLastCol = true;
			this.m_Stone_tree.GridCaption = "";
			this.m_Stone_tree.GridName = "";
			this.m_Stone_tree.isFresh = false;
			this.m_Stone_tree.Location = new System.Drawing.Point(0, 51);
			this.m_Stone_tree.Name = "m_Stone_tree";
			this.m_Stone_tree.ParentGrid = null;
			this.m_Stone_tree.PrimaryKeyName = "";
			this.m_Stone_tree.Rows.DefaultSize = 18;
			this.m_Stone_tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_Stone_tree.ShowCursor = true;
			this.m_Stone_tree.Size = new System.Drawing.Size(512, 173);
			this.m_Stone_tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
				"lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
				"or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
				"e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;" +
				"}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDar" +
				"k;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
				"al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
				"ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubt" +
				"otal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Stone_tree.TabIndex = 2;
			this.m_Stone_tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_Stone_tree.UIElement = null;
			this.m_Stone_tree.UserData = null;
			this.m_Stone_tree.UserData2 = null;
			this.m_Stone_tree.UserData3 = null;
			this.m_Stone_tree.UserData4 = null;
			// 
			// lblStoneDetail
			// 
			this.lblStoneDetail.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblStoneDetail.Location = new System.Drawing.Point(0, 28);
			this.lblStoneDetail.Name = "lblStoneDetail";
			this.lblStoneDetail.Size = new System.Drawing.Size(512, 23);
			this.lblStoneDetail.TabIndex = 1;
			this.lblStoneDetail.Text = "砂石料单价明细";
			this.lblStoneDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// splitter1
			// 
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter1.Location = new System.Drawing.Point(0, 216);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(512, 3);
			this.splitter1.TabIndex = 3;
			this.splitter1.TabStop = false;
			// 
			// pnlSSLDetailToolBar
			// 
			this.pnlSSLDetailToolBar.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlSSLDetailToolBar.Location = new System.Drawing.Point(0, 0);
			this.pnlSSLDetailToolBar.Name = "pnlSSLDetailToolBar";
			this.pnlSSLDetailToolBar.Size = new System.Drawing.Size(512, 28);
			this.pnlSSLDetailToolBar.TabIndex = 15;
			// 
			// StoneCalControl
			// 
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.pnlStoneTree);
			this.Controls.Add(this.pnlMain);
			this.Name = "StoneCalControl";
			this.Size = new System.Drawing.Size(512, 440);
			this.pnlMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Stone_maingrid)).EndInit();
			this.pnlStoneTree.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Stone_tree)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		protected override void LoadInitial()
		{
			// The wait cursor covers the setup of both grids and is reset to the default at the
			// end.
			Cursor.Current=Cursors.WaitCursor;
			

			m_Stone_maingrid.InitialBaseGrid(ItemForm.m_PrjGridSetting,ItemForm.m_PrjModule.m_PrjStoneMain);
			m_PageName=ZalbeRex.Enum.EnumPageName.SSL;

			m_Stone_maingrid.GridName=m_PageName+"main";
			m_Stone_maingrid.UIElement=new UI.UIElement(this.ItemForm.c1CmdHolderItem); 
			// The list grid uses the UIElement's common grid toolbar, which is placed in pnlMain
			// with the grid.
			this.pnlMain.Controls.Add(this.m_Stone_maingrid.UIElement.COMM_GRIDTOOLBAR);
			m_Stone_maingrid.TheClipFormatFormatEnum=ClipBoardFormatEnum.Stone;

			//***************************************砂石料详细表
			 m_Stone_tree.InitialBaseTree(m_ItemForm.m_PrjTreeSetting,m_ItemForm.m_PrjModule.m_PrjStoneTree);
			m_Stone_tree.GridName=m_PageName+"_detail";
			m_Stone_tree.UIElement=new UI.UIElement(this.ItemForm.c1CmdHolderItem); 
			C1ToolBar _tbr2=m_Stone_tree.UIElement.CustmerToolBar("添加|删除|复制|粘贴|同级插入|下级插入|上移|下移");
			// Docked to the bottom of pnlSSLDetailToolBar, which sits above the tree inside
			// pnlStoneTree.
			_tbr2.Dock=DockStyle.Bottom;
			this.pnlSSLDetailToolBar.Controls.Add(_tbr2);
			//工具栏与自定栏菜单绑定
			m_Stone_tree.GridContextMenu=_tbr2;
			m_Stone_tree.TheClipFormatFormatEnum=ClipBoardFormatEnum.StoneTree;
			// Overrides the designer's RowRange setting, so only one row can be selected at a
			// time.
			m_Stone_tree.SelectionMode=C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			Cursor.Current=Cursors.Default;
			 
		}
		protected override void DataFromSource2UI()
		{
			Cursor.Current=Cursors.WaitCursor;

			m_Stone_maingrid.UpdateData(true,null,null);
			// The tree is tied to the list grid as its parent only here, after the list has been
			// loaded.
			m_Stone_tree.ParentGrid=m_Stone_maingrid;
			Cursor.Current=Cursors.WaitCursor;
		}

		protected override void FuncRefreshDataForSelected()
		{
			// The rows are read after the base refresh and restored after the list reloads, so
			// both the list and tree selections survive.
			base.FuncRefreshDataForSelected();
			int selected=m_Stone_maingrid.Row;
			int selected1=m_Stone_tree.Row;
			m_Stone_maingrid.UpdateData(true,null,null);
			m_Stone_maingrid.Row=selected;
			m_Stone_tree.Row=selected1;
		}

		/// <summary>
		/// 系统重新计算
		/// </summary>
		protected override void FuncCalcluteAll()
		{
			try
			{
				// With CommandType.Text, SQL Server runs a batch that starts with a procedure name
				// as a call to that procedure, so this executes it with no parameters.
				ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text,"[DBO].[GS_SSL_Compute]");

			}
			catch(Exception ex)
			{
				// Failures go to the shared handler along with this control and are not rethrown.
				ExceptionFinction.HandleOtherExption(ex,this);
			}

		}


		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// The list grid comes first, then the tree; a BaseTree is accepted here as a
				// BaseGrid.
				BaseGrid[] grids =new BaseGrid[2];
				grids[0]=m_Stone_maingrid;
				grids[1]=m_Stone_tree;
				return grids;
			}

		}
	}
}
