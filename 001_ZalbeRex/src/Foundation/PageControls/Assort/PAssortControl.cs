/*
 * Builds an assortment page with a tree on the left, a main grid at the top right and a detail
 * grid below it, separated by splitters. LoadInitial sets up each grid from the project settings
 * and attaches its toolbars and context menus. It also wires the main grid's extra commands to
 * handlers on the module's main object and lets rows be dragged between the main grid and the
 * tree. DataFromSource2UI fills the tree and main grid and chains the grids through ParentGrid:
 * tree, then main, then detail.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using UI;

namespace ZalbeRex.Foundation.PageControls.Assort
{
	public class PAssortControl : ZalbeRex.PageControls.PageControlBase
	{
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter2;
		public BaseTree m_Assort_Tree;
		public BaseGrid m_Assort_Main;
		public BaseGrid m_Assort_Detail;

		private System.Windows.Forms.Panel PnlAssortTree;
		private System.Windows.Forms.Panel PnlAssortMain;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Panel pnlAssortDetail;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public PAssortControl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();

		}

		/// <summary>
		/// Returns a new array on each read, in the order tree, main, detail; the tree can sit in a
		/// BaseGrid array only because BaseTree derives from BaseGrid.
		/// </summary>
		public override BaseGrid [] SortedBaseGrid
		{
			get{return new BaseGrid[]{m_Assort_Tree,m_Assort_Main,m_Assort_Detail};}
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			PnlAssortTree = new System.Windows.Forms.Panel();
			m_Assort_Tree = new BaseTree();
			splitter1 = new System.Windows.Forms.Splitter();
			PnlAssortMain = new System.Windows.Forms.Panel();
			m_Assort_Main = new BaseGrid();
			splitter2 = new System.Windows.Forms.Splitter();
			m_Assort_Detail = new BaseGrid();
			pnlAssortDetail = new System.Windows.Forms.Panel();
			label1 = new System.Windows.Forms.Label();
			PnlAssortTree.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(m_Assort_Tree)).BeginInit();
			PnlAssortMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(m_Assort_Main)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(m_Assort_Detail)).BeginInit();
			pnlAssortDetail.SuspendLayout();
			this.SuspendLayout();
			// 
			// PnlAssortTree
			// 
			this.PnlAssortTree.Controls.Add(this.m_Assort_Tree);
			this.PnlAssortTree.Dock = System.Windows.Forms.DockStyle.Left;
			this.PnlAssortTree.Location = new System.Drawing.Point(0, 0);
			this.PnlAssortTree.Name = "PnlAssortTree";
			this.PnlAssortTree.Size = new System.Drawing.Size(200, 480);
			this.PnlAssortTree.TabIndex = 0;
			// 
			// m_Assort_Tree
			// 
			this.m_Assort_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_Assort_Tree.AutoResize = false;
			this.m_Assort_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
			this.m_Assort_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Assort_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Assort_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_Assort_Tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_Assort_Tree.ExtendLastCol = true;
			this.m_Assort_Tree.GridCaption = "";
			this.m_Assort_Tree.GridName = "";
			this.m_Assort_Tree.isFresh = false;
			this.m_Assort_Tree.Location = new System.Drawing.Point(0, 0);
			this.m_Assort_Tree.Name = "m_Assort_Tree";
			this.m_Assort_Tree.ParentGrid = null;
			this.m_Assort_Tree.PrimaryKeyName = "";
			this.m_Assort_Tree.Rows.DefaultSize = 18;
			this.m_Assort_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_Assort_Tree.ShowCursor = true;
			this.m_Assort_Tree.Size = new System.Drawing.Size(200, 480);
			this.m_Assort_Tree.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_Assort_Tree.TabIndex = 3;
			this.m_Assort_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_Assort_Tree.UIElement = null;
			this.m_Assort_Tree.UserData = null;
			this.m_Assort_Tree.UserData2 = null;
			this.m_Assort_Tree.UserData3 = null;
			this.m_Assort_Tree.UserData4 = null;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(200, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 480);
			this.splitter1.TabIndex = 1;
			this.splitter1.TabStop = false;
			// 
			// PnlAssortMain
			// 
			this.PnlAssortMain.Controls.Add(this.m_Assort_Main);
			this.PnlAssortMain.Dock = System.Windows.Forms.DockStyle.Top;
			this.PnlAssortMain.Location = new System.Drawing.Point(203, 0);
			this.PnlAssortMain.Name = "PnlAssortMain";
			this.PnlAssortMain.Size = new System.Drawing.Size(685, 200);
			this.PnlAssortMain.TabIndex = 2;
			// 
			// m_Assort_Main
			// 
			this.m_Assort_Main.AutoResize = false;
			this.m_Assort_Main.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Assort_Main.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Assort_Main.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_Assort_Main.ExtendLastCol = true;
			this.m_Assort_Main.GridCaption = "";
			this.m_Assort_Main.GridName = "";
			this.m_Assort_Main.isFresh = false;
			this.m_Assort_Main.Location = new System.Drawing.Point(0, 0);
			this.m_Assort_Main.Name = "m_Assort_Main";
			this.m_Assort_Main.ParentGrid = null;
			this.m_Assort_Main.PrimaryKeyName = "";
			this.m_Assort_Main.Rows.DefaultSize = 18;
			this.m_Assort_Main.ShowCursor = true;
			this.m_Assort_Main.Size = new System.Drawing.Size(685, 200);
			this.m_Assort_Main.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_Assort_Main.TabIndex = 4;
			this.m_Assort_Main.UIElement = null;
			this.m_Assort_Main.UserData = null;
			this.m_Assort_Main.UserData2 = null;
			this.m_Assort_Main.UserData3 = null;
			this.m_Assort_Main.UserData4 = null;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter2.Location = new System.Drawing.Point(203, 200);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(685, 3);
			this.splitter2.TabIndex = 3;
			this.splitter2.TabStop = false;
			// 
			// m_Assort_Detail
			// 
			this.m_Assort_Detail.AutoResize = false;
			this.m_Assort_Detail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Assort_Detail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Assort_Detail.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_Assort_Detail.ExtendLastCol = true;
			this.m_Assort_Detail.GridCaption = "";
			this.m_Assort_Detail.GridName = "";
			this.m_Assort_Detail.isFresh = false;
			this.m_Assort_Detail.Location = new System.Drawing.Point(0, 24);
			this.m_Assort_Detail.Name = "m_Assort_Detail";
			this.m_Assort_Detail.ParentGrid = null;
			this.m_Assort_Detail.PrimaryKeyName = "";
			this.m_Assort_Detail.Rows.DefaultSize = 18;
			this.m_Assort_Detail.ShowCursor = true;
			this.m_Assort_Detail.Size = new System.Drawing.Size(685, 253);
			this.m_Assort_Detail.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_Assort_Detail.TabIndex = 5;
			this.m_Assort_Detail.UIElement = null;
			this.m_Assort_Detail.UserData = null;
			this.m_Assort_Detail.UserData2 = null;
			this.m_Assort_Detail.UserData3 = null;
			this.m_Assort_Detail.UserData4 = null;
			// 
			// pnlAssortDetail
			// 
			this.pnlAssortDetail.Controls.Add(this.m_Assort_Detail);
			this.pnlAssortDetail.Controls.Add(this.label1);
			this.pnlAssortDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlAssortDetail.Location = new System.Drawing.Point(203, 203);
			this.pnlAssortDetail.Name = "pnlAssortDetail";
			this.pnlAssortDetail.Size = new System.Drawing.Size(685, 277);
			this.pnlAssortDetail.TabIndex = 6;
			// 
			// label1
			// 
			this.label1.Dock = System.Windows.Forms.DockStyle.Top;
			this.label1.Location = new System.Drawing.Point(0, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(685, 24);
			this.label1.TabIndex = 6;
			this.label1.Text = "配合比组成:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// AssortControl
			// 
			this.Controls.Add(this.pnlAssortDetail);
			this.Controls.Add(this.splitter2);
			this.Controls.Add(this.PnlAssortMain);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.PnlAssortTree);
			this.Name = "PAssortControl";
			this.Size = new System.Drawing.Size(888, 480);
			this.PnlAssortTree.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(m_Assort_Tree)).EndInit();
			this.PnlAssortMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(m_Assort_Main)).EndInit();
			((System.ComponentModel.ISupportInitialize)(m_Assort_Detail)).EndInit();
			this.pnlAssortDetail.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			// The wait cursor is shown before the base call, so the base setup is covered too.
			Cursor.Current = Cursors.WaitCursor;
			base.LoadInitial ();
			#region  initial trees
			this.m_Assort_Tree.InitialBaseTree(m_ItemFormFoundation.m_PrjTreeSetting,m_ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjAssortSort);
			#endregion
			#region  initial base grids
			this.m_PageName = ZalbeRex.Foundation.Enum.EnumPageName.Assort;
			// The enum is turned into its name when joined with the string, so Assort gives the
			// grid name "Assort_Sort".
			this.m_Assort_Tree.GridName = this.m_PageName+"_Sort";
			this.m_Assort_Tree.UIElement = new UI.UIElement(this.ItemFormFoundation.c1CmdHolderItem);
			// One UIElement builds two toolbars: this nine-item image toolbar goes in the tree
			// panel, and the eight-item copy below, without the last item, becomes the context
			// menu.
			this.PnlAssortTree.Controls.Add(this.m_Assort_Tree.UIElement.CustmerToolBar("添加|删除|同级插入|下级插入|上移|下移|升级|降级|级别",ButtonLookFlags.Image));
			this.m_Assort_Tree.GridContextMenu = this.m_Assort_Tree.UIElement.CustmerToolBar("添加|删除|同级插入|下级插入|上移|下移|升级|降级");

			this.m_Assort_Main.InitialBaseGrid(ItemFormFoundation.m_PrjGridSetting,ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjAssortMain);
			this.m_Assort_Main.UIElement = new UI.UIElement(this.ItemFormFoundation.c1CmdHolderItem);
			this.m_Assort_Main.GridContextMenu = this.m_Assort_Main.UIElement.CustmerToolBar("添加|删除");
			// The panel toolbar has two commands that the context menu lacks; their Click handlers
			// are attached below.
			this.PnlAssortMain.Controls.Add(this.m_Assort_Main.UIElement.CustmerToolBar("添加|删除|未分类|取消分类"));
			this.m_Assort_Main.GridName = this.m_PageName+"_Main";

			this.m_Assort_Detail.InitialBaseGrid(ItemFormFoundation.m_PrjGridSetting,ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjAssortDetail);
			this.m_Assort_Detail.UIElement = new UI.UIElement(this.ItemFormFoundation.c1CmdHolderItem);
			// Unlike the tree and main grid, the detail grid uses one toolbar instance as both its
			// context menu and its panel toolbar.
			C1ToolBar detailToolBar = this.m_Assort_Detail.UIElement.CustmerToolBar("添加|删除|复制|粘贴");
			this.m_Assort_Detail.GridContextMenu = detailToolBar;
			this.pnlAssortDetail.Controls.Add(detailToolBar);
			this.m_Assort_Detail.GridName = this.m_PageName+"_detail";
			// Sets the clipboard format used by this grid's copy and paste commands.
			this.m_Assort_Detail.TheClipFormatFormatEnum = ClipBoardFormatEnum.AssortDetailFoundation;

			m_Assort_Main.UIElement.COMM_UNSort.Click +=new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjAssortMain.COMM_UNSort_Click);
			m_Assort_Main.UIElement.COMM_Drag.Click +=new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjAssortMain.COMM_Drag_Click);
			m_Assort_Main.UIElement.COMM_CancelSort.Click +=new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjAssortMain.COMM_CancelSort_Click);

			VbLibrary.DragBetweenGrids.AfterDragDrop delDragDrop = new VbLibrary.DragBetweenGrids.AfterDragDrop(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjAssortMain.DragGrid);
			// After a drop between the main grid and the tree, the helper calls the main object's
			// DragGrid.
			VbLibrary.DragBetweenGrids dbgMain = new VbLibrary.DragBetweenGrids((C1FlexGrid)m_Assort_Main,(C1FlexGrid) m_Assort_Tree, delDragDrop);

			#endregion

			Cursor.Current = Cursors.Default;

		}

		protected override void DataFromSource2UI()
		{
			Cursor.Current = Cursors.WaitCursor;
			base.DataFromSource2UI();
			#region  update trees
			m_Assort_Tree.UpdateData (true,m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort);
			#endregion
			#region  update base grids
			// The parent is set before the main grid is filled; detail is linked to main but not
			// filled here.
			m_Assort_Main.ParentGrid = this.m_Assort_Tree;
			m_Assort_Main.UpdateData (true,m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort);
			m_Assort_Detail.ParentGrid = this.m_Assort_Main;
			#endregion
			Cursor.Current = Cursors.Default;
		}
	}

}
