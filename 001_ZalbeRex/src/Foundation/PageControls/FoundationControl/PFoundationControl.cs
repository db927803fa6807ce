/*
 * Builds a three-pane page: a tree on the left, a main grid across the top right and a detail grid
 * filling the rest, divided by two splitters. The designer code only lays out the controls.
 * LoadInitial then binds each grid to a module object from the item form, builds toolbars and
 * context menus on one shared command holder, and sets up dragging between the main grid and the
 * tree. DataFromSource2UI fills the tree and main grid, chains tree, main and detail through
 * ParentGrid, and assigns the hidden drop-down editor to two tree columns.
 */
namespace ZalbeRex.Foundation.PageControls.FoundationControl
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	using C1.Win.C1Command;

	using ZalbeRex.PageControls;

	public class PFoundationControl : PageControlBase
	{
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Splitter splitter2;
        public BaseTree m_Foundation_Tree;
        public BaseGrid m_Foundation_Main;
        public BaseGrid m_Foundation_Detail;
        private System.Windows.Forms.Panel PnlFoundationTree;
        private System.Windows.Forms.Panel PnlFoundationMain;
        private System.Windows.Forms.Panel pnlFoundationDetail;
		/// <summary>
		/// Hidden editor placed inside the tree panel; it serves only as the cell editor for the
		/// tree's range and content columns.
		/// </summary>
		private C1.Win.C1Input.C1DropDownControl C1EditControl;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public PFoundationControl()
		{
			// Must run first, because C1EditControl is created here and would still be null for
			// the DropDownForm assignment below.
			InitializeComponent();

            //对VBLibrary中C#不支持的控件，用对应的来创建
            C1EditControl.DropDownForm =(C1.Win.C1Input.DropDownForm) new VbLibrary.DropTextEditor();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Components are released only on the disposing path; base.Dispose runs in both cases.
			if( disposing )
			{
				if (components != null) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region 组件设计器生成的代码
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.PnlFoundationTree = new System.Windows.Forms.Panel();
            this.C1EditControl = new C1.Win.C1Input.C1DropDownControl();
            this.m_Foundation_Tree = new ZalbeRex.BaseTree();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.PnlFoundationMain = new System.Windows.Forms.Panel();
            this.m_Foundation_Main = new ZalbeRex.BaseGrid();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.m_Foundation_Detail = new ZalbeRex.BaseGrid();
            this.pnlFoundationDetail = new System.Windows.Forms.Panel();
            this.PnlFoundationTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.C1EditControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Foundation_Tree)).BeginInit();
            this.PnlFoundationMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Foundation_Main)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Foundation_Detail)).BeginInit();
            this.pnlFoundationDetail.SuspendLayout();
            this.SuspendLayout();
            // 
            // PnlFoundationTree
            // 
            this.PnlFoundationTree.Controls.Add(this.C1EditControl);
            this.PnlFoundationTree.Controls.Add(this.m_Foundation_Tree);
            this.PnlFoundationTree.Dock = System.Windows.Forms.DockStyle.Left;
            this.PnlFoundationTree.Location = new System.Drawing.Point(0, 0);
            this.PnlFoundationTree.Name = "PnlFoundationTree";
            this.PnlFoundationTree.Size = new System.Drawing.Size(500, 480);
            this.PnlFoundationTree.TabIndex = 0;
            // 
            // C1EditControl
            // 
            this.C1EditControl.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.C1EditControl.Location = new System.Drawing.Point(40, 160);
            this.C1EditControl.Name = "C1EditControl";
            this.C1EditControl.TabIndex = 4;
            this.C1EditControl.Tag = null;
            this.C1EditControl.Visible = false;
            this.C1EditControl.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown;
            // 
            // m_Foundation_Tree
            // 
            this.m_Foundation_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Foundation_Tree.AutoResize = false;
            this.m_Foundation_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
            this.m_Foundation_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Foundation_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Foundation_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Foundation_Tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Foundation_Tree.ExtendLastCol = true;
            this.m_Foundation_Tree.GridCaption = "";
            this.m_Foundation_Tree.GridName = "";
            this.m_Foundation_Tree.isFresh = false;
            this.m_Foundation_Tree.Location = new System.Drawing.Point(0, 0);
            this.m_Foundation_Tree.Name = "m_Foundation_Tree";
            this.m_Foundation_Tree.ParentGrid = null;
            this.m_Foundation_Tree.PrimaryKeyName = "";
            this.m_Foundation_Tree.Rows.DefaultSize = 18;
            this.m_Foundation_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_Foundation_Tree.ShowCursor = true;
            this.m_Foundation_Tree.Size = new System.Drawing.Size(500, 480);
            this.m_Foundation_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Foundation_Tree.TabIndex = 3;
            this.m_Foundation_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Foundation_Tree.UIElement = null;
            this.m_Foundation_Tree.UserData = null;
            this.m_Foundation_Tree.UserData2 = null;
            this.m_Foundation_Tree.UserData3 = null;
            this.m_Foundation_Tree.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(500, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 480);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // PnlFoundationMain
            // 
            this.PnlFoundationMain.Controls.Add(this.m_Foundation_Main);
            this.PnlFoundationMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.PnlFoundationMain.Location = new System.Drawing.Point(503, 0);
            this.PnlFoundationMain.Name = "PnlFoundationMain";
            this.PnlFoundationMain.Size = new System.Drawing.Size(385, 200);
            this.PnlFoundationMain.TabIndex = 2;
            // 
            // m_Foundation_Main
            // 
            this.m_Foundation_Main.AutoResize = false;
            this.m_Foundation_Main.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Foundation_Main.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Foundation_Main.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Foundation_Main.ExtendLastCol = true;
            this.m_Foundation_Main.GridCaption = "";
            this.m_Foundation_Main.GridName = "";
            this.m_Foundation_Main.isFresh = false;
            this.m_Foundation_Main.Location = new System.Drawing.Point(0, 0);
            this.m_Foundation_Main.Name = "m_Foundation_Main";
            this.m_Foundation_Main.ParentGrid = null;
            this.m_Foundation_Main.PrimaryKeyName = "";
            this.m_Foundation_Main.Rows.DefaultSize = 18;
            this.m_Foundation_Main.ShowCursor = true;
            this.m_Foundation_Main.Size = new System.Drawing.Size(385, 200);
            this.m_Foundation_Main.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Foundation_Main.TabIndex = 4;
            this.m_Foundation_Main.UIElement = null;
            this.m_Foundation_Main.UserData = null;
            this.m_Foundation_Main.UserData2 = null;
            this.m_Foundation_Main.UserData3 = null;
            this.m_Foundation_Main.UserData4 = null;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(503, 200);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(385, 3);
            this.splitter2.TabIndex = 3;
            this.splitter2.TabStop = false;
            // 
            // m_Foundation_Detail
            // 
            this.m_Foundation_Detail.AutoResize = false;
            this.m_Foundation_Detail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Foundation_Detail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Foundation_Detail.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Foundation_Detail.ExtendLastCol = true;
            this.m_Foundation_Detail.GridCaption = "";
            this.m_Foundation_Detail.GridName = "";
            this.m_Foundation_Detail.isFresh = false;
            this.m_Foundation_Detail.Location = new System.Drawing.Point(0, 0);
            this.m_Foundation_Detail.Name = "m_Foundation_Detail";
            this.m_Foundation_Detail.ParentGrid = null;
            this.m_Foundation_Detail.PrimaryKeyName = "";
            this.m_Foundation_Detail.Rows.DefaultSize = 18;
            this.m_Foundation_Detail.ShowCursor = true;
            this.m_Foundation_Detail.Size = new System.Drawing.Size(385, 277);
            this.m_Foundation_Detail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Foundation_Detail.TabIndex = 5;
            this.m_Foundation_Detail.UIElement = null;
            this.m_Foundation_Detail.UserData = null;
            this.m_Foundation_Detail.UserData2 = null;
            this.m_Foundation_Detail.UserData3 = null;
            this.m_Foundation_Detail.UserData4 = null;
            // 
            // pnlFoundationDetail
            // 
            this.pnlFoundationDetail.Controls.Add(this.m_Foundation_Detail);
            this.pnlFoundationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlFoundationDetail.Location = new System.Drawing.Point(503, 203);
            this.pnlFoundationDetail.Name = "pnlFoundationDetail";
            this.pnlFoundationDetail.Size = new System.Drawing.Size(385, 277);
            this.pnlFoundationDetail.TabIndex = 6;
            // 
            // PFoundationControl
            // 
            this.Controls.Add(this.pnlFoundationDetail);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.PnlFoundationMain);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.PnlFoundationTree);
            this.Name = "PFoundationControl";
            this.Size = new System.Drawing.Size(888, 480);
            this.PnlFoundationTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.C1EditControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Foundation_Tree)).EndInit();
            this.PnlFoundationMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Foundation_Main)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Foundation_Detail)).EndInit();
            this.pnlFoundationDetail.ResumeLayout(false);
            this.ResumeLayout(false);
		}
		#endregion


        /// <summary>
        /// Order matters: each grid is initialised with its settings and module object before its
        /// UIElement and toolbars are built, and m_PageName is assigned before it is used in the
        /// three GridName values.
        /// </summary>
        protected override void  LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            //初始化：注释1
            base.LoadInitial();

            //基础树目录
            this.m_Foundation_Tree.InitialBaseTree(
                m_ItemFormFoundation.m_PrjTreeSetting,
                m_ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationChapter);
            this.m_PageName =
                ZalbeRex.Foundation.Enum.EnumPageName.Foundation;
            // Each grid's name is the page name plus its own suffix, "_Sort", "_Main" or
            // "_detail", so the three names differ.
            this.m_Foundation_Tree.GridName =           
                this.m_PageName + "_Sort";
            // Every UIElement on this page wraps the same c1CmdHolderItem, so all commands created
            // here share one holder.
            this.m_Foundation_Tree.UIElement =
                new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);
            // Pipe-separated captions passed to CustmerToolBar; this visible-toolbar list has nine
            // entries, one more than the context-menu list assigned below.
            string strTreeButtons = "添加|删除|同级插入|下级插入|上移|下移|升级|降级|级别";

            C1.Win.C1Command.C1ToolBar tbSecondTreeToolbar =
                this.m_Foundation_Tree.UIElement.CustmerToolBar(strTreeButtons, C1.Win.C1Command.ButtonLookFlags.Image);

            // The returned toolbar is added to the tree panel next to the tree, which is docked
            // Fill.
            this.PnlFoundationTree.Controls.Add(tbSecondTreeToolbar);

            strTreeButtons = "添加|删除|同级插入|下级插入|上移|下移|升级|降级";
            // A second toolbar is built from the eight-entry list, so the context menu repeats the
            // first eight captions but is a separate instance.
            this.m_Foundation_Tree.GridContextMenu = 
                this.m_Foundation_Tree.UIElement.CustmerToolBar(strTreeButtons);
           

            //基础分类排序
            m_Foundation_Main.InitialBaseGrid(ItemFormFoundation.m_PrjGridSetting,
                ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRation);
            this.m_Foundation_Main.UIElement =
                new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);            

            strTreeButtons = "添加|删除";

            this.m_Foundation_Main.GridContextMenu =
                this.m_Foundation_Main.UIElement.CustmerToolBar(strTreeButtons);

            m_Foundation_Main.GridName = 
                this.m_PageName + "_Main";


            //拉拽分类排序的工具条
            strTreeButtons = "添加|删除|未分类|取消分类";

            // The main grid's visible toolbar has four captions; its context menu above uses only
            // the first two.
            C1.Win.C1Command.C1ToolBar tbFirstGridToolbar =
                this.m_Foundation_Main.UIElement.CustmerToolBar(strTreeButtons);
            //分类排序的编辑规格

            C1.Win.C1Command.C1Command c1CmdAddItemSetup = new C1.Win.C1Command.C1Command();
            // This command is built by hand, registered in the shared holder and routed to
            // setup_Click on the Fm_PrjFoundationRation module object.
            c1CmdAddItemSetup.Text = "编辑规格";

            c1CmdAddItemSetup.Image =
                UI.UIResource.ImageList.
                Images[UI.UIResourceIndex.EditGG];
            C1.Win.C1Command.C1CommandLink CmdLinkAdditionSetup =
                new C1.Win.C1Command.C1CommandLink(c1CmdAddItemSetup);

            CmdLinkAdditionSetup.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image |
                C1.Win.C1Command.ButtonLookFlags.Text;

            this.m_ItemFormFoundation.c1CmdHolderItem.Commands.Add(c1CmdAddItemSetup);
            c1CmdAddItemSetup.Click +=
                new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRation.setup_Click);

            // Delimiter draws a separator before the added button.
            CmdLinkAdditionSetup.Delimiter = true;
            tbFirstGridToolbar.CommandLinks.Add(CmdLinkAdditionSetup);
            //工具条加入到区域中去
            this.PnlFoundationMain.Controls.Add(tbFirstGridToolbar);

            // Keeps the setup command in the grid's UserData so it can be retrieved from the grid.
            m_Foundation_Main.UserData = c1CmdAddItemSetup;

            //--------------分类项目附加把控件

            m_Foundation_Detail.InitialBaseGrid(ItemFormFoundation.m_PrjGridSetting,
                ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRationDetail);
            this.m_Foundation_Detail.UIElement =
                new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);

            strTreeButtons = "添加|删除|复制|粘贴";

            C1.Win.C1Command.C1ToolBar tbDetailGridToolbar =
                this.m_Foundation_Detail.UIElement.CustmerToolBar(strTreeButtons);
            // Unlike the other two grids, the detail grid uses the same toolbar instance both on
            // screen and as its context menu.
            this.m_Foundation_Detail.GridContextMenu = tbDetailGridToolbar;

            // Follows the same steps as the main-grid setup command, but routes clicks to
            // setup_Click on Fm_PrjFoundationRationDetail.
            C1.Win.C1Command.C1Command c1CmdAddItemSetupChild = new C1.Win.C1Command.C1Command();
            c1CmdAddItemSetupChild.Text = "编辑分组";

            c1CmdAddItemSetupChild.Image =
                UI.UIResource.ImageList.
                Images[UI.UIResourceIndex.List];
            C1.Win.C1Command.C1CommandLink CmdLinkAdditionSetupChild =
                new C1.Win.C1Command.C1CommandLink(c1CmdAddItemSetupChild);

            CmdLinkAdditionSetupChild.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image |
                C1.Win.C1Command.ButtonLookFlags.Text;

            this.m_ItemFormFoundation.c1CmdHolderItem.Commands.Add(c1CmdAddItemSetupChild);
            c1CmdAddItemSetupChild.Click +=
                new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRationDetail.setup_Click);

            CmdLinkAdditionSetupChild.Delimiter = true;
            tbDetailGridToolbar.CommandLinks.Add(CmdLinkAdditionSetupChild);
            //工具条加入到区域中去
            this.PnlFoundationMain.Controls.Add(tbDetailGridToolbar);

            m_Foundation_Detail.UserData = c1CmdAddItemSetupChild;


            // A WinForms control has only one parent, so this removes the toolbar from
            // PnlFoundationMain, where it was just added, and places it in the detail panel.
            this.pnlFoundationDetail.Controls.Add(tbDetailGridToolbar);
            this.m_Foundation_Detail.GridName =
                this.m_PageName + "_detail";

            this.m_Foundation_Detail.TheClipFormatFormatEnum =
                ZalbeRex.Static.ClipBoardFormatEnum.RationDetailFoundation;

            // Three commands exposed by the main grid's UIElement are routed to handlers on
            // Fm_PrjFoundationRation.
            m_Foundation_Main.UIElement.COMM_UNSort.Click +=
                new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRation.COMM_UNSort_Click);

            m_Foundation_Main.UIElement.COMM_Drag.Click +=
                new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRation.COMM_Drag_Click);

            m_Foundation_Main.UIElement.COMM_CancelSort.Click +=
                new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRation.COMM_CancelSort_Click);

            // DragGrid is the callback that runs after a drop.
            VbLibrary.DragBetweenGrids.AfterDragDrop dragEvent =
                new VbLibrary.DragBetweenGrids.AfterDragDrop(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFoundationRation.DragGrid);

            // The main grid is passed as the first grid and the tree as the second; the object is
            // held only in this local variable.
            VbLibrary.DragBetweenGrids theDragDropClass =
                new VbLibrary.DragBetweenGrids(this.m_Foundation_Main, this.m_Foundation_Tree, dragEvent);

            // The wait cursor set at the start is restored only if execution reaches this line.
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        //第一步：在子类覆盖该函数
        //从界面绑定到item类，子类需要实现该函数，添加向界面绑定的内容：注释2
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();

            // The tree is filled first. The main grid gets its ParentGrid before its own
            // UpdateData, which reads the same WorldSelectRationsort source.
            this.m_Foundation_Tree.UpdateData(true,
                m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort, null);
            this.m_Foundation_Main.ParentGrid = this.m_Foundation_Tree;

            this.m_Foundation_Main.UpdateData(true,
                m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort, null);

            // The detail grid is linked to the main grid here but is not filled by this method.
            this.m_Foundation_Detail.ParentGrid = this.m_Foundation_Main;

            // Adding ColFixed skips the fixed columns; for example, with one fixed column, a
            // ColName value of 1 addresses Cols[2]. The widths are fixed at 200, 150 and 150.
            this.m_Foundation_Tree.Cols[ZalbeRex.Foundation.PrjFoundation.FPrjFoundationChapterCols.ColName
                + this.m_Foundation_Tree.ColFixed].Width = 200;
            this.m_Foundation_Tree.Cols[ZalbeRex.Foundation.PrjFoundation.FPrjFoundationChapterCols.ColRange
                + this.m_Foundation_Tree.ColFixed].Width = 150;
            this.m_Foundation_Tree.Cols[ZalbeRex.Foundation.PrjFoundation.FPrjFoundationChapterCols.ColContent
                + this.m_Foundation_Tree.ColFixed].Width = 150;

            // The range and content columns share the single hidden C1EditControl as their editor.
            this.m_Foundation_Tree.Cols[ZalbeRex.Foundation.PrjFoundation.FPrjFoundationChapterCols.ColRange
                + this.m_Foundation_Tree.ColFixed].Editor = this.C1EditControl;

            this.m_Foundation_Tree.Cols[ZalbeRex.Foundation.PrjFoundation.FPrjFoundationChapterCols.ColContent
                + this.m_Foundation_Tree.ColFixed].Editor = this.C1EditControl;
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        #region 属性

        public override ZalbeRex.BaseGrid[] SortedBaseGrid
        {
            get
            {
                // Builds a new array on every get, ordered tree, main, detail.
                ZalbeRex.BaseGrid[] theGrid =
                    new ZalbeRex.BaseGrid[3];

                theGrid[0] = this.m_Foundation_Tree;
                theGrid[1] = this.m_Foundation_Main;
                theGrid[2] = this.m_Foundation_Detail;

                return theGrid;
            }
        }

        #endregion

	}
}
