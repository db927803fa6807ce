/*
 * Builds a three-pane machine page: a tree grid on the left, a main grid under a search bar, and a
 * detail grid below it. LoadInitial configures each grid from the foundation module's settings,
 * attaches pipe-separated context toolbars, and routes search, command and drag events to handlers
 * on the main grid's module object. DataFromSource2UI loads the tree and main grid and links them
 * as a parent chain: tree, then main, then detail.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using ZalbeRex;
using ZalbeRex.Enum;
using System.Data.SqlClient;
using ZalbeRex.Static;

namespace ZalbeRex.Foundation.PageControls.Machine
{
	public class PMachineControl : ZalbeRex.PageControls.PageControlBase
	{
		#region
		private System.Windows.Forms.Panel PnlMachineTree;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Panel PnlMachineMain;
		private System.Windows.Forms.Splitter splitter2;
		/// <summary>
		/// The three grids are public and are also returned by SortedBaseGrid in parent-to-child
		/// order.
		/// </summary>
		public BaseTree m_Machine_Tree;
		public BaseGrid m_Machine_Main;
		public BaseGrid m_machine_Detail;
		private System.Windows.Forms.Panel pnlmachineDetail;
		private System.Windows.Forms.Panel pnlFind;
		private System.Windows.Forms.GroupBox groupBox1;
		/// <summary>
		/// Starts checked; its CheckedChanged event is routed to the main grid's module handler in
		/// LoadInitial.
		/// </summary>
		internal System.Windows.Forms.CheckBox CheckBoxSoSo;
		private System.Windows.Forms.TextBox txtResult;
		private System.Windows.Forms.Label lblfind;
		private System.Windows.Forms.Label lblmaterialprice;
		private System.Windows.Forms.Label label1;
		private System.ComponentModel.Container components = null;

		#endregion



		/// <summary>
		/// Only builds the designer layout; the grids get their settings, toolbars and events later
		/// in LoadInitial.
		/// </summary>
		public PMachineControl():base()
		{		    
			this.InitializeComponent();
		}


		 

		
		/// <summary>
		/// 重写的释放资源方法。
		/// </summary>
		/// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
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
		//==================================================
		//          警告 不能删除或修改以下代码！
		//         需要 IDE 将该段代码作为一个整体维护。
		//==================================================

		#region 由 Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.PnlMachineTree = new System.Windows.Forms.Panel();
            this.m_Machine_Tree = new BaseTree();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.PnlMachineMain = new System.Windows.Forms.Panel();
            this.m_Machine_Main = new BaseGrid();
            this.pnlFind = new System.Windows.Forms.Panel();
            this.lblmaterialprice = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
            this.txtResult = new System.Windows.Forms.TextBox();
            this.lblfind = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.m_machine_Detail = new BaseGrid();
            this.pnlmachineDetail = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.PnlMachineTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Machine_Tree)).BeginInit();
            this.PnlMachineMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Machine_Main)).BeginInit();
            this.pnlFind.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_machine_Detail)).BeginInit();
            this.pnlmachineDetail.SuspendLayout();
            this.SuspendLayout();
            // 
            // PnlMachineTree
            // 
            this.PnlMachineTree.Controls.Add(this.m_Machine_Tree);
            this.PnlMachineTree.Dock = System.Windows.Forms.DockStyle.Left;
            this.PnlMachineTree.Location = new System.Drawing.Point(0, 0);
            this.PnlMachineTree.Name = "PnlMachineTree";
            this.PnlMachineTree.Size = new System.Drawing.Size(200, 480);
            this.PnlMachineTree.TabIndex = 0;
            // 
            // m_Machine_Tree
            // 
            this.m_Machine_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Machine_Tree.AutoResize = false;
            this.m_Machine_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D;
            this.m_Machine_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
                "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
                "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Machine_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Machine_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Machine_Tree.ExtendLastCol = true;
            this.m_Machine_Tree.GridCaption = "";
            this.m_Machine_Tree.GridName = "";
            this.m_Machine_Tree.isFresh = false;
            this.m_Machine_Tree.Location = new System.Drawing.Point(0, 0);
            this.m_Machine_Tree.Name = "m_Machine_Tree";
            this.m_Machine_Tree.ParentGrid = null;
            this.m_Machine_Tree.PrimaryKeyName = "";
            this.m_Machine_Tree.Rows.DefaultSize = 18;
            this.m_Machine_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_Machine_Tree.ShowCursor = true;
            this.m_Machine_Tree.Size = new System.Drawing.Size(200, 480);
            this.m_Machine_Tree.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
            this.m_Machine_Tree.TabIndex = 3;
            this.m_Machine_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Machine_Tree.UIElement = null;
            this.m_Machine_Tree.UserData = null;
            this.m_Machine_Tree.UserData2 = null;
            this.m_Machine_Tree.UserData3 = null;
            this.m_Machine_Tree.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(200, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 480);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // PnlMachineMain
            // 
            this.PnlMachineMain.Controls.Add(this.m_Machine_Main);
            this.PnlMachineMain.Controls.Add(this.pnlFind);
            this.PnlMachineMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.PnlMachineMain.Location = new System.Drawing.Point(203, 0);
            this.PnlMachineMain.Name = "PnlMachineMain";
            this.PnlMachineMain.Size = new System.Drawing.Size(685, 200);
            this.PnlMachineMain.TabIndex = 2;
            // 
            // m_Machine_Main
            // 
            this.m_Machine_Main.AutoResize = false;
            this.m_Machine_Main.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
                "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
                "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Machine_Main.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Machine_Main.ExtendLastCol = true;
            this.m_Machine_Main.GridCaption = "";
            this.m_Machine_Main.GridName = "";
            this.m_Machine_Main.isFresh = false;
            this.m_Machine_Main.Location = new System.Drawing.Point(0, 64);
            this.m_Machine_Main.Name = "m_Machine_Main";
            this.m_Machine_Main.ParentGrid = null;
            this.m_Machine_Main.PrimaryKeyName = "";
            this.m_Machine_Main.Rows.DefaultSize = 18;
            this.m_Machine_Main.ShowCursor = true;
            this.m_Machine_Main.Size = new System.Drawing.Size(685, 136);
            this.m_Machine_Main.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
            this.m_Machine_Main.TabIndex = 4;
            this.m_Machine_Main.UIElement = null;
            this.m_Machine_Main.UserData = null;
            this.m_Machine_Main.UserData2 = null;
            this.m_Machine_Main.UserData3 = null;
            this.m_Machine_Main.UserData4 = null;
            // 
            // pnlFind
            // 
            this.pnlFind.Controls.Add(this.lblmaterialprice);
            this.pnlFind.Controls.Add(this.groupBox1);
            this.pnlFind.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlFind.Location = new System.Drawing.Point(0, 0);
            this.pnlFind.Name = "pnlFind";
            this.pnlFind.Size = new System.Drawing.Size(685, 64);
            this.pnlFind.TabIndex = 5;
            // 
            // lblmaterialprice
            // 
            this.lblmaterialprice.Location = new System.Drawing.Point(16, 23);
            this.lblmaterialprice.Name = "lblmaterialprice";
            this.lblmaterialprice.Size = new System.Drawing.Size(56, 24);
            this.lblmaterialprice.TabIndex = 5;
            this.lblmaterialprice.Text = "机械单价";
            this.lblmaterialprice.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.CheckBoxSoSo);
            this.groupBox1.Controls.Add(this.txtResult);
            this.groupBox1.Controls.Add(this.lblfind);
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.groupBox1.Location = new System.Drawing.Point(80, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(600, 48);
            this.groupBox1.TabIndex = 6;
            this.groupBox1.TabStop = false;
            // 
            // CheckBoxSoSo
            // 
            this.CheckBoxSoSo.Checked = true;
            this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxSoSo.Location = new System.Drawing.Point(248, 16);
            this.CheckBoxSoSo.Name = "CheckBoxSoSo";
            this.CheckBoxSoSo.Size = new System.Drawing.Size(72, 16);
            this.CheckBoxSoSo.TabIndex = 12;
            this.CheckBoxSoSo.Text = "模糊查询";
            // 
            // txtResult
            // 
            this.txtResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtResult.Location = new System.Drawing.Point(40, 14);
            this.txtResult.Name = "txtResult";
            this.txtResult.Size = new System.Drawing.Size(152, 21);
            this.txtResult.TabIndex = 5;
            this.txtResult.Text = "";
            // 
            // lblfind
            // 
            this.lblfind.Location = new System.Drawing.Point(8, 14);
            this.lblfind.Name = "lblfind";
            this.lblfind.Size = new System.Drawing.Size(40, 24);
            this.lblfind.TabIndex = 4;
            this.lblfind.Text = "查询";
            this.lblfind.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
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
            // m_machine_Detail
            // 
            this.m_machine_Detail.AutoResize = false;
            this.m_machine_Detail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
                "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
                "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_machine_Detail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_machine_Detail.ExtendLastCol = true;
            this.m_machine_Detail.GridCaption = "";
            this.m_machine_Detail.GridName = "";
            this.m_machine_Detail.isFresh = false;
            this.m_machine_Detail.Location = new System.Drawing.Point(0, 24);
            this.m_machine_Detail.Name = "m_machine_Detail";
            this.m_machine_Detail.ParentGrid = null;
            this.m_machine_Detail.PrimaryKeyName = "";
            this.m_machine_Detail.Rows.DefaultSize = 18;
            this.m_machine_Detail.ShowCursor = true;
            this.m_machine_Detail.Size = new System.Drawing.Size(685, 253);
            this.m_machine_Detail.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
            this.m_machine_Detail.TabIndex = 5;
            this.m_machine_Detail.UIElement = null;
            this.m_machine_Detail.UserData = null;
            this.m_machine_Detail.UserData2 = null;
            this.m_machine_Detail.UserData3 = null;
            this.m_machine_Detail.UserData4 = null;
            // 
            // pnlmachineDetail
            // 
            this.pnlmachineDetail.Controls.Add(this.m_machine_Detail);
            this.pnlmachineDetail.Controls.Add(this.label1);
            this.pnlmachineDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlmachineDetail.Location = new System.Drawing.Point(203, 203);
            this.pnlmachineDetail.Name = "pnlmachineDetail";
            this.pnlmachineDetail.Size = new System.Drawing.Size(685, 277);
            this.pnlmachineDetail.TabIndex = 6;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(685, 24);
            this.label1.TabIndex = 6;
            this.label1.Text = "机械组成:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // PMachineControl
            // 
            this.Controls.Add(this.pnlmachineDetail);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.PnlMachineMain);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.PnlMachineTree);
            this.Name = "PMachineControl";
            this.Size = new System.Drawing.Size(888, 480);
            this.PnlMachineTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Machine_Tree)).EndInit();
            this.PnlMachineMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Machine_Main)).EndInit();
            this.pnlFind.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_machine_Detail)).EndInit();
            this.pnlmachineDetail.ResumeLayout(false);
            this.ResumeLayout(false);
        }
		#endregion


		protected override void LoadInitial()
		{
            Cursor.Current = Cursors.WaitCursor;
			base.LoadInitial();
 
            m_Machine_Tree.InitialBaseTree(this.m_ItemFormFoundation.m_PrjTreeSetting,this.m_ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineSort);
            m_PageName = ZalbeRex.Foundation.Enum.EnumPageName.MachineCal;
            // GridName joins the page name and a suffix, for example MachineCal plus "_Sort" gives
            // "MachineCal_Sort"; main and detail use "_Main" and "_detail".
            m_Machine_Tree.GridName = m_PageName + "_Sort";
            m_Machine_Tree.UIElement = new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);
            // CustmerToolBar receives the menu entries as one string separated by '|'; the tlb
            // variable is reused for each grid.
            string stringMenu = "添加|删除|同级插入|下级插入|上移|下移|升级|降级";
            C1.Win.C1Command.C1ToolBar tlb = m_Machine_Tree.UIElement.CustmerToolBar(stringMenu);
            m_Machine_Tree.GridContextMenu =tlb;

            m_Machine_Main.InitialBaseGrid(ItemFormFoundation.m_PrjGridSetting, ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineMain);

            m_Machine_Main.UIElement = new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);
            stringMenu = "添加|删除|未分类|取消分类";

            tlb = m_Machine_Main.UIElement.CustmerToolBar(stringMenu);
            m_Machine_Main.GridContextMenu = tlb;

            // The main grid's toolbar is also placed inside PnlMachineMain, while the tree's
            // toolbar is only assigned as its context menu.
            this.PnlMachineMain.Controls.Add(tlb);

            m_Machine_Main.GridName = m_PageName+"_Main";

            m_machine_Detail.InitialBaseGrid(ItemFormFoundation.m_PrjGridSetting, ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineDetail);
            m_machine_Detail.UIElement = new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);
            stringMenu = "添加|删除|复制|粘贴";

            tlb = m_machine_Detail.UIElement.CustmerToolBar(stringMenu);
            m_machine_Detail.GridContextMenu = tlb;

            this.pnlmachineDetail.Controls.Add(tlb);

            m_machine_Detail.GridName = m_PageName + "_detail";
            // Sets the clipboard format the detail grid uses for its copy and paste entries.
            m_machine_Detail.TheClipFormatFormatEnum = ClipBoardFormatEnum.MachineDetailFoundation;

             
            // Hands the search text box and fuzzy-search checkbox to the main grid as UserData,
            // next to wiring their change events.
            m_Machine_Main.UserData = new Control[] { txtResult, CheckBoxSoSo };
            CheckBoxSoSo.CheckedChanged += new EventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineMain.CheckBoxSoSo_CheckedChanged);
            txtResult.TextChanged += new EventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineMain.txtResult_TextChanged);
 
            m_Machine_Main.UIElement.COMM_UNSort.Click += new C1.Win.C1Command.ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineMain.COMM_UNSort_Click);
 
             
            m_Machine_Main.UIElement.COMM_Drag.Click += new C1.Win.C1Command.ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineMain.COMM_Drag_Click);

            m_Machine_Main.UIElement.COMM_CancelSort.Click += new C1.Win.C1Command.ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineMain.COMM_CancelSort_Click);
             
            // After a row is dragged from the main grid onto the tree, the main module's DragGrid
            // callback runs; the DragBetweenGrids object is not kept in a field.
            VbLibrary.DragBetweenGrids.AfterDragDrop mydragdrop = new VbLibrary.DragBetweenGrids.AfterDragDrop(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMachineMain.DragGrid);
            VbLibrary.DragBetweenGrids mydrag = new VbLibrary.DragBetweenGrids(this.m_Machine_Main, this.m_Machine_Tree, mydragdrop);

            Cursor.Current = Cursors.Default; 
      
		}

        protected override void DataFromSource2UI()
        {

            Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();

            // The tree is filled first because the main grid takes it as ParentGrid before its own
            // load.
            m_Machine_Tree.UpdateData(true, m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort, null);

            m_Machine_Main.ParentGrid = m_Machine_Tree;
            m_Machine_Main.UpdateData(true, m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort, null);
            // The detail grid is only linked to the main grid here; nothing in this method loads
            // its rows.
            m_machine_Detail.ParentGrid = m_Machine_Main;
            Cursor.Current = Cursors.Default; 
             



        }
		/// <summary>
		/// A new array is built on each read, always ordered tree, main, detail to match the
		/// ParentGrid chain.
		/// </summary>
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				return new BaseGrid[]{m_Machine_Tree,m_Machine_Main,m_machine_Detail};
			}
		}
    }
}
