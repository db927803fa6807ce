/*
 * A Windows Forms page for viewing and editing material prices. It has a category tree on the
 * left, a material detail grid with a filter bar on the upper right, and a composite-material grid
 * below that. LoadInitial binds the three grids to the project module's data and grid settings,
 * adds toolbars and routes the filter controls' events to the material-detail module.
 * DataFromSource2UI then loads the tree and makes it the detail grid's parent. Later refreshes
 * reload the detail grid while keeping its row filter and current row. The coefficient button is
 * enabled or disabled by grid clicks, tree selection changes and an idle-time check.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using ZalbeRex.PageControls;
using ZalbeRex.Static;
using ZalbeRex.Function;
using ZalbeRex.Enum;

namespace ZalbeRex.PageControls.Material
{
	/// <summary>
	/// Holds the three grids and the filter controls; the data logic sits in the project module
	/// objects reached through ItemForm.
	/// </summary>
	public class PMaterialCalControl : PageControlBase
	{
		private System.Windows.Forms.Panel pnlTree;
		private System.Windows.Forms.Splitter splitter1;
		public ZalbeRex.BaseTree m_Grid_Tree;
		private System.Windows.Forms.Panel pnlfilter;
		private System.Windows.Forms.GroupBox groupBox1;
		/// <summary>
		/// These five filter controls are handed to the detail grid as UserData in LoadInitial, and
		/// their events are wired to the detail module there.
		/// </summary>
		internal System.Windows.Forms.CheckBox CheckBoxOnlyUsed;
		internal System.Windows.Forms.CheckBox CheckBoxBig0;
		internal System.Windows.Forms.CheckBox CheckBoxSoSo;
		internal System.Windows.Forms.ComboBox ComboBoxType;
		internal System.Windows.Forms.Label LabelFilterType;
		private System.Windows.Forms.TextBox txtResult;
		private System.Windows.Forms.Label lblfind;
		private System.Windows.Forms.Label lblmaterialprice;
		private System.Windows.Forms.Panel pnlMaterial;
		public ZalbeRex.BaseGrid m_Grid_Material;
		private System.ComponentModel.Container components = null;
        private System.Threading.Thread threadRefresh = null;
		private System.Windows.Forms.Button btnSetupXs;
        private Splitter splitter2;
        private Label label1;
        public ZalbeRex.BaseGrid m_ComMataerial;
        private Panel pnlComp;
        private Button btnYZG;

		public PMaterialCalControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// Application.Idle is static, so without this removal it would keep a reference to
				// this control after disposal.
				System.Windows.Forms.Application.Idle -= new EventHandler(Application_Idle);
				if( components != null )
					components.Dispose();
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
            this.pnlTree = new System.Windows.Forms.Panel();
            this.m_Grid_Tree = new ZalbeRex.BaseTree();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlfilter = new System.Windows.Forms.Panel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnSetupXs = new System.Windows.Forms.Button();
            this.CheckBoxOnlyUsed = new System.Windows.Forms.CheckBox();
            this.CheckBoxBig0 = new System.Windows.Forms.CheckBox();
            this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
            this.ComboBoxType = new System.Windows.Forms.ComboBox();
            this.LabelFilterType = new System.Windows.Forms.Label();
            this.txtResult = new System.Windows.Forms.TextBox();
            this.lblfind = new System.Windows.Forms.Label();
            this.btnYZG = new System.Windows.Forms.Button();
            this.lblmaterialprice = new System.Windows.Forms.Label();
            this.pnlMaterial = new System.Windows.Forms.Panel();
            this.pnlComp = new System.Windows.Forms.Panel();
            this.m_ComMataerial = new ZalbeRex.BaseGrid();
            this.label1 = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.m_Grid_Material = new ZalbeRex.BaseGrid();
            this.pnlTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_Tree)).BeginInit();
            this.pnlfilter.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.pnlMaterial.SuspendLayout();
            this.pnlComp.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_ComMataerial)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_Material)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlTree
            // 
            this.pnlTree.Controls.Add(this.m_Grid_Tree);
            this.pnlTree.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlTree.Location = new System.Drawing.Point(0, 0);
            this.pnlTree.Name = "pnlTree";
            this.pnlTree.Size = new System.Drawing.Size(232, 552);
            this.pnlTree.TabIndex = 0;
            // 
            // m_Grid_Tree
            // 
            this.m_Grid_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Grid_Tree.AutoResize = false;
            this.m_Grid_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
            this.m_Grid_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Grid_Tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_Tree.ExtendLastCol = true;
            this.m_Grid_Tree.GridCaption = "";
            this.m_Grid_Tree.GridName = "";
            this.m_Grid_Tree.isFresh = false;
            this.m_Grid_Tree.Location = new System.Drawing.Point(0, 0);
            this.m_Grid_Tree.Name = "m_Grid_Tree";
            this.m_Grid_Tree.ParentGrid = null;
            this.m_Grid_Tree.PrimaryKeyName = "";
            this.m_Grid_Tree.Rows.DefaultSize = 18;
            this.m_Grid_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_Grid_Tree.ShowCursor = true;
            this.m_Grid_Tree.Size = new System.Drawing.Size(232, 552);
            this.m_Grid_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_Tree.TabIndex = 0;
            this.m_Grid_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Grid_Tree.UIElement = null;
            this.m_Grid_Tree.UserData = null;
            this.m_Grid_Tree.UserData2 = null;
            this.m_Grid_Tree.UserData3 = null;
            this.m_Grid_Tree.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(232, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 552);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // pnlfilter
            // 
            this.pnlfilter.Controls.Add(this.groupBox1);
            this.pnlfilter.Controls.Add(this.lblmaterialprice);
            this.pnlfilter.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlfilter.Location = new System.Drawing.Point(0, 0);
            this.pnlfilter.Name = "pnlfilter";
            this.pnlfilter.Size = new System.Drawing.Size(829, 50);
            this.pnlfilter.TabIndex = 2;
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.btnSetupXs);
            this.groupBox1.Controls.Add(this.CheckBoxOnlyUsed);
            this.groupBox1.Controls.Add(this.CheckBoxBig0);
            this.groupBox1.Controls.Add(this.CheckBoxSoSo);
            this.groupBox1.Controls.Add(this.ComboBoxType);
            this.groupBox1.Controls.Add(this.LabelFilterType);
            this.groupBox1.Controls.Add(this.txtResult);
            this.groupBox1.Controls.Add(this.lblfind);
            this.groupBox1.Controls.Add(this.btnYZG);
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.groupBox1.Location = new System.Drawing.Point(72, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(749, 40);
            this.groupBox1.TabIndex = 4;
            this.groupBox1.TabStop = false;
            // 
            // btnSetupXs
            // 
            this.btnSetupXs.Enabled = false;
            this.btnSetupXs.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetupXs.Location = new System.Drawing.Point(416, 11);
            this.btnSetupXs.Name = "btnSetupXs";
            this.btnSetupXs.TabIndex = 16;
            this.btnSetupXs.Text = "设置系数";
            this.btnSetupXs.Click += new System.EventHandler(this.btnSetupXs_Click);
            // 
            // CheckBoxOnlyUsed
            // 
            this.CheckBoxOnlyUsed.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxOnlyUsed.Location = new System.Drawing.Point(224, 16);
            this.CheckBoxOnlyUsed.Name = "CheckBoxOnlyUsed";
            this.CheckBoxOnlyUsed.Size = new System.Drawing.Size(92, 16);
            this.CheckBoxOnlyUsed.TabIndex = 15;
            this.CheckBoxOnlyUsed.Text = "仅显示已使用";
            // 
            // CheckBoxBig0
            // 
            this.CheckBoxBig0.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxBig0.Location = new System.Drawing.Point(144, 15);
            this.CheckBoxBig0.Name = "CheckBoxBig0";
            this.CheckBoxBig0.Size = new System.Drawing.Size(80, 18);
            this.CheckBoxBig0.TabIndex = 13;
            this.CheckBoxBig0.Text = "单价>0";
            // 
            // CheckBoxSoSo
            // 
            this.CheckBoxSoSo.Checked = true;
            this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxSoSo.Location = new System.Drawing.Point(336, 16);
            this.CheckBoxSoSo.Name = "CheckBoxSoSo";
            this.CheckBoxSoSo.Size = new System.Drawing.Size(72, 16);
            this.CheckBoxSoSo.TabIndex = 12;
            this.CheckBoxSoSo.Text = "模糊查询";
            // 
            // ComboBoxType
            // 
            this.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboBoxType.ItemHeight = 12;
            this.ComboBoxType.Items.AddRange(new object[] {
            "名称首字母",
            "名称",
            "代号"});
            this.ComboBoxType.Location = new System.Drawing.Point(504, 16);
            this.ComboBoxType.Name = "ComboBoxType";
            this.ComboBoxType.Size = new System.Drawing.Size(32, 20);
            this.ComboBoxType.TabIndex = 11;
            this.ComboBoxType.Visible = false;
            // 
            // LabelFilterType
            // 
            this.LabelFilterType.AutoSize = true;
            this.LabelFilterType.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LabelFilterType.Location = new System.Drawing.Point(544, 17);
            this.LabelFilterType.Name = "LabelFilterType";
            this.LabelFilterType.Size = new System.Drawing.Size(35, 17);
            this.LabelFilterType.TabIndex = 10;
            this.LabelFilterType.Text = "方式:";
            this.LabelFilterType.Visible = false;
            // 
            // txtResult
            // 
            this.txtResult.Location = new System.Drawing.Point(40, 13);
            this.txtResult.Name = "txtResult";
            this.txtResult.Size = new System.Drawing.Size(88, 21);
            this.txtResult.TabIndex = 5;
            this.txtResult.Text = "";
            // 
            // lblfind
            // 
            this.lblfind.Location = new System.Drawing.Point(8, 13);
            this.lblfind.Name = "lblfind";
            this.lblfind.Size = new System.Drawing.Size(40, 24);
            this.lblfind.TabIndex = 4;
            this.lblfind.Text = "查询";
            this.lblfind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnYZG
            // 
            this.btnYZG.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnYZG.Location = new System.Drawing.Point(584, 11);
            this.btnYZG.Name = "btnYZG";
            this.btnYZG.Size = new System.Drawing.Size(104, 23);
            this.btnYZG.TabIndex = 16;
            this.btnYZG.Text = "营改增调整";
            this.btnYZG.Visible = false;
            this.btnYZG.Click += new System.EventHandler(this.btnYZG_Click);
            // 
            // lblmaterialprice
            // 
            this.lblmaterialprice.Location = new System.Drawing.Point(8, 11);
            this.lblmaterialprice.Name = "lblmaterialprice";
            this.lblmaterialprice.Size = new System.Drawing.Size(72, 24);
            this.lblmaterialprice.TabIndex = 3;
            this.lblmaterialprice.Text = "材料单价";
            this.lblmaterialprice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlMaterial
            // 
            this.pnlMaterial.Controls.Add(this.pnlComp);
            this.pnlMaterial.Controls.Add(this.splitter2);
            this.pnlMaterial.Controls.Add(this.m_Grid_Material);
            this.pnlMaterial.Controls.Add(this.pnlfilter);
            this.pnlMaterial.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMaterial.Location = new System.Drawing.Point(235, 0);
            this.pnlMaterial.Name = "pnlMaterial";
            this.pnlMaterial.Size = new System.Drawing.Size(829, 552);
            this.pnlMaterial.TabIndex = 2;
            // 
            // pnlComp
            // 
            this.pnlComp.Controls.Add(this.m_ComMataerial);
            this.pnlComp.Controls.Add(this.label1);
            this.pnlComp.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlComp.Location = new System.Drawing.Point(0, 427);
            this.pnlComp.Name = "pnlComp";
            this.pnlComp.Size = new System.Drawing.Size(829, 125);
            this.pnlComp.TabIndex = 5;
            // 
            // m_ComMataerial
            // 
            this.m_ComMataerial.AutoResize = false;
            this.m_ComMataerial.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_ComMataerial.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_ComMataerial.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_ComMataerial.ExtendLastCol = true;
            this.m_ComMataerial.GridCaption = "";
            this.m_ComMataerial.GridName = "";
            this.m_ComMataerial.isFresh = false;
            this.m_ComMataerial.Location = new System.Drawing.Point(0, 29);
            this.m_ComMataerial.Name = "m_ComMataerial";
            this.m_ComMataerial.ParentGrid = null;
            this.m_ComMataerial.PrimaryKeyName = "";
            this.m_ComMataerial.Rows.DefaultSize = 18;
            this.m_ComMataerial.ShowCursor = true;
            this.m_ComMataerial.Size = new System.Drawing.Size(829, 96);
            this.m_ComMataerial.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_ComMataerial.TabIndex = 4;
            this.m_ComMataerial.UIElement = null;
            this.m_ComMataerial.UserData = null;
            this.m_ComMataerial.UserData2 = null;
            this.m_ComMataerial.UserData3 = null;
            this.m_ComMataerial.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(829, 29);
            this.label1.TabIndex = 1;
            this.label1.Text = " 设置组合材料";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(0, 424);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(829, 3);
            this.splitter2.TabIndex = 3;
            this.splitter2.TabStop = false;
            // 
            // m_Grid_Material
            // 
            this.m_Grid_Material.AutoResize = false;
            this.m_Grid_Material.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_Material.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Grid_Material.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_Material.ExtendLastCol = true;
            this.m_Grid_Material.GridCaption = "";
            this.m_Grid_Material.GridName = "";
            this.m_Grid_Material.isFresh = false;
            this.m_Grid_Material.Location = new System.Drawing.Point(0, 50);
            this.m_Grid_Material.Name = "m_Grid_Material";
            this.m_Grid_Material.ParentGrid = null;
            this.m_Grid_Material.PrimaryKeyName = "";
            this.m_Grid_Material.Rows.DefaultSize = 18;
            this.m_Grid_Material.ShowCursor = true;
            this.m_Grid_Material.Size = new System.Drawing.Size(829, 374);
            this.m_Grid_Material.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_Material.TabIndex = 1;
            this.m_Grid_Material.UIElement = null;
            this.m_Grid_Material.UserData = null;
            this.m_Grid_Material.UserData2 = null;
            this.m_Grid_Material.UserData3 = null;
            this.m_Grid_Material.UserData4 = null;
            // 
            // PMaterialCalControl
            // 
            this.Controls.Add(this.pnlMaterial);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlTree);
            this.Name = "PMaterialCalControl";
            this.Size = new System.Drawing.Size(1064, 552);
            this.pnlTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_Tree)).EndInit();
            this.pnlfilter.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.pnlMaterial.ResumeLayout(false);
            this.pnlComp.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_ComMataerial)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_Material)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			Cursor.Current=Cursors.WaitCursor;
			//1．初始化左侧材料分类树列表
			m_Grid_Tree.InitialBaseTree(this.ItemForm.m_PrjTreeSetting,
				ItemForm.m_PrjModule.m_PrjMaterialSort);
			// m_PageName must be set before the GridName assignments below, because each grid name
			// is built from it plus a suffix.
			m_PageName = Enum.EnumPageName.MaterialCal;
			m_Grid_Tree.GridName = this.m_PageName + "_Sort";

			//2．初始化右侧材料明细
			m_Grid_Material.InitialBaseGrid(this.ItemForm.m_PrjGridSetting,
				ItemForm.m_PrjModule.m_PrjMaterialDetail);
			m_Grid_Material.GridName = this.m_PageName + "_Detail";
            this.m_Grid_Material.TheClipFormatFormatEnum = ClipBoardFormatEnum.MaterialDetail;

			m_Grid_Material.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            // The toolbar is built from a pipe-separated list of command names; the same toolbar
            // is added to the panel and used as the grid's context menu.
            C1.Win.C1Command.C1ToolBar ctoolbar = m_Grid_Material.UIElement.CustmerToolBar("添加|删除|复制|粘贴|查看|导入|导出");
			m_Grid_Material.UIElement.COMM_GOTODETAIL.Text = "查看引用";
			m_Grid_Material.UIElement.COMM_GOTODETAIL.ToolTipText = "查看工料机引用";
			this.pnlMaterial.Controls.Add(ctoolbar);
			m_Grid_Material.GridContextMenu = ctoolbar;

            m_ComMataerial.InitialBaseGrid(this.ItemForm.m_PrjGridSetting, ItemForm.m_PrjModule.m_prjMaterialComp);
            m_ComMataerial.GridName = this.m_PageName + "_Comp";
            // Making the detail grid the parent ties the composite grid to it, just as
            // DataFromSource2UI ties the detail grid to the tree.
            m_ComMataerial.ParentGrid = m_Grid_Material;
            m_ComMataerial.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            ctoolbar = m_ComMataerial.UIElement.CustmerToolBar("添加|删除");
            this.pnlComp.Controls.Add(ctoolbar);
            m_ComMataerial.GridContextMenu = ctoolbar;

            Cursor.Current = Cursors.Default;

			// The array order fixes which control sits at each index of the detail grid's
			// UserData.
			System.Windows.Forms.Control[] m_UserData = 
				new System.Windows.Forms.Control[5] {this.ComboBoxType, this.CheckBoxOnlyUsed,
														this.txtResult, this.CheckBoxSoSo,
														this.CheckBoxBig0};
			this.m_Grid_Material.UserData=m_UserData;

			//Filter Events
			this.CheckBoxBig0.CheckedChanged +=  new EventHandler(this.m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.CheckBoxBig0_CheckedChanged);
			this.ComboBoxType.SelectedIndexChanged += new EventHandler(this.m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.ComboBoxType_SelectedIndexChanged);
			this.CheckBoxSoSo.CheckedChanged += new EventHandler(this.m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.CheckBoxSoSo_CheckedChanged);
			this.txtResult.TextChanged += new EventHandler(this.m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.txtResult_TextChanged);
			this.CheckBoxOnlyUsed.CheckedChanged +=new EventHandler(this.m_Grid_Material.PrjDataAccess.TheModule.m_PrjMaterialDetail.CheckBoxOnlyUsed_CheckedChanged);

            this.m_Grid_Material.Click += new EventHandler(m_Grid_Material_Click);
            this.m_Grid_Tree.SelChange += new EventHandler(m_Grid_Tree_SelChange);

            // Both this line and btnYZG_Click check the same two RationSortID values.
            if (this.ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 85000 || this.ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 80000)
                btnYZG.Visible = true;

            // This is a static event; the handler is removed in Dispose.
            System.Windows.Forms.Application.Idle += new EventHandler(Application_Idle);
        }

		/// <summary>
		/// The tree's data is loaded first, then the detail grid's parent is set to the tree, and
		/// finally the tree is shown with Show(1).
		/// </summary>
		protected override void DataFromSource2UI()
		{
			Cursor.Current=Cursors.WaitCursor;
			//设置左侧tree数据源
			
			//基本表bindingSource设置
			this.m_Grid_Tree.UpdateData(true,null,null);


			//3、设置分析表格Grid
			this.m_Grid_Material.ParentGrid = m_Grid_Tree;
		
			//4. 显示材料分类树
			m_Grid_Tree.Tree.Show(1);
			Cursor.Current=Cursors.Default;
		}

		/// <summary>
		/// The current detail row is kept as an index, so after the reload it points to whatever
		/// row now has that position. On the first load the method returns right after the base
		/// call. Otherwise it sets the shared static NeedRefresh flag before reloading.
		/// </summary>
		protected override void FuncRefreshDataForSelected()
		{
            int row = m_Grid_Material.Row;
			base.FuncRefreshDataForSelected ();
			if (TheFirstLoad)
				return;
			ZalbeRex.PrjMaterialCal.PrjMaterialDetailCols.NeedRefresh = true ;
            RefreshMaterialFunc();
            m_Grid_Material.Row = row;
		}

        /// <summary>
        /// UpdateData rebuilds the grid's data, so the current RowFilter is read first and written
        /// back afterwards. If reading it throws, s stays empty and the view ends up unfiltered.
        /// </summary>
        private void RefreshMaterialFunc() 
        {
            string s = "";
            try
            {
                s = m_Grid_Material.PrjDataAccess.TheDataTable.DefaultView.RowFilter;
            }
            catch (System.Exception) 
            {
            }
            m_Grid_Material.UpdateData(true, null, null);
            m_Grid_Material.PrjDataAccess.TheDataTable.DefaultView.RowFilter = s;
        }

        protected override void FuncCalcluteAll()
        {
            try 
            {
                // masterGive2016 is set to zero for every material code that appears in
                // PriceMaterialComp, and this runs before the stored procedure call. Any exception
                // from either statement goes to HandleOtherExption.
                ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, "update dbo.PriceMaterial set masterGive2016=0 where Gljcode in( select distinct Gljcode from dbo.PriceMaterialComp  )");
                ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, "[DBO].[GS_Material_Compute]");
            }
            catch (System.Exception ex) 
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, this);
            }
           
        }	
   
		/// <summary>
		/// Returns a new two-element array each time: the tree at index 0 and the detail grid at
		/// index 1. The composite grid is not included.
		/// </summary>
		public override ZalbeRex.BaseGrid[] SortedBaseGrid
		{
			get
			{
				BaseGrid []	gs= new ZalbeRex.BaseGrid[2];
				gs[0]=m_Grid_Tree;
				gs[1]=m_Grid_Material;
				return gs;
			}
		}

        private void btnSetupXs_Click(object sender, System.EventArgs e)
        {
            // The selection is narrowed to its first column, so only one field is set. For
            // example, rows 3–7 by columns 5–8 becomes rows 3–7 in column 5.
            C1.Win.C1FlexGrid.CellRange cr = m_Grid_Material.Selection;	//获取当前选择区域
            cr.c2 = cr.c1;
            m_Grid_Material.Select(cr);

            Dialog.Common.ImputValue dlg = new ZalbeRex.Dialog.Common.ImputValue();
            string fieldTag = m_Grid_Material.Cols[m_Grid_Material.Col].Caption.ToString();
            dlg.labelMessage.Text = fieldTag;
            dlg.checkBoxOption.Visible = false;
            dlg.ShowDialog();
            if (System.Windows.Forms.DialogResult.OK == dlg.DialogResult)
            {
                // Text that does not parse gives NaN, and the method returns without changing
                // anything.
                double value = CommonCSharp.Function.ToDouble(dlg.textBoxValue.Text, double.NaN, false); //通过控件获取需要设置值
                if (double.IsNaN(value))
                    return;

                //对单元格区域各单元格赋值
                if (!dlg.checkBoxOption.Checked)
                {
                    for (int i = cr.r1; i <= cr.r2; i++)
                    {
                        // Each row gets the value first, then calcluteItemFormula recomputes that
                        // row's dependent cells from it.
                        m_Grid_Material[i, cr.c1, true] = value; //根据需要表示单元格中需要设置的值

                        //调用计算函数，根据设置值重新获取单元格数据
                        m_ItemForm.m_PrjModule.m_PrjMaterialDetail.calcluteItemFormula(i);
                    }
                }
                else 
                {
                    int currentRow = this.m_Grid_Tree.Row;
                    int currentChildRow = this.m_Grid_Material.Row;

                    // The tree is moved to its first data row before the loop walks the detail
                    // rows, and both grids' rows are restored afterwards.
                    this.m_Grid_Tree.Row = this.m_Grid_Tree.Rows.Fixed;
                    //更新下级表 
                    for (int i = this.m_Grid_Material.Rows.Fixed; i < this.m_Grid_Material.Rows.Count; i++)
                    {
                        m_Grid_Material[i, cr.c1, true] = value; //根据需要表示单元格中需要设置的值

                        //调用计算函数，根据设置值重新获取单元格数据
                        m_ItemForm.m_PrjModule.m_PrjMaterialDetail.calcluteItemFormula(i);
                    }
                    this.m_Grid_Tree.Row = currentRow;
                    this.m_Grid_Material.Row = currentChildRow;
                }
            }
        }

        private void m_Grid_Material_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The button is enabled only for columns strictly between ColFixed+ColUnit and
                // ColFixed+ColDriveSortID. For example, with ColFixed 1, ColUnit 3 and
                // ColDriveSortID 8, that is columns 5 to 8. Such a column also switches the grid
                // to cell-range selection.
                if (this.m_Grid_Material.MouseCol > (this.m_Grid_Material.ColFixed + ZalbeRex.PrjMaterialCal.PrjMaterialDetailCols.ColUnit)
                  && this.m_Grid_Material.MouseCol < (this.m_Grid_Material.ColFixed + ZalbeRex.PrjMaterialCal.PrjMaterialDetailCols.ColDriveSortID))
                {
                    this.btnSetupXs.Enabled = true;
                    this.m_Grid_Material.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.CellRange;

                }
                else
                {
                    this.btnSetupXs.Enabled = false;
                    this.m_Grid_Material.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;

                }

                string tDetailFun = this.m_ItemForm.m_PrjModule.m_PrjProperty.MaterialCalFormula;
                // MaterialCalFormula is comma-separated. Each entry after the first is
                // name=expression, and a clicked column whose Name matches a name disables the
                // button. With "x,A=B*2", column A cannot be set.
                string[] tmpAry = tDetailFun.Split(',');
                if (tmpAry.Length > 1)
                {
                    for (int i = 1; i < tmpAry.Length; i++)
                    {
                        string[] values = tmpAry[i].Split('=');
                        if (this.m_Grid_Material.Cols[this.m_Grid_Material.MouseCol].Name.Equals(values[0]))
                            this.btnSetupXs.Enabled = false;
                    }
                }
                // This check runs last, so isDFS() overrides the column rules above.
                if (ItemForm.m_PrjModule.m_PrjMaterialDetail.isDFS()) this.btnSetupXs.Enabled = false;
            }
            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// Changing the tree selection resets to row selection and disables the button until a
        /// valid column is clicked again.
        /// </summary>
        private void m_Grid_Tree_SelChange(object sender, System.EventArgs e)
        {
            this.btnSetupXs.Enabled = false;
            this.m_Grid_Material.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
        }

        /// <summary>
        /// This runs whenever the message queue goes idle. It can only disable the button; enabling
        /// happens only in m_Grid_Material_Click.
        /// </summary>
        private void Application_Idle(object sender, EventArgs e)
        {
            //定额调整不能改单价
            if (!CanDo)
                this.btnSetupXs.Enabled = false;
        }

        private void btnYZG_Click(object sender, EventArgs e)
        {
            if (this.ItemForm.m_PrjModule.m_PrjProperty.RationSortID== 85000 || this.ItemForm.m_PrjModule.m_PrjProperty.RationSortID== 80000)
            {
                LordaTor.ZalbeRex.Dialog.dlgMaterial.YZGMaterialChange dlg = new LordaTor.ZalbeRex.Dialog.dlgMaterial.YZGMaterialChange(ItemForm.m_PrjModule);
                dlg.ShowDialog();

                // The grid is reloaded after the dialog closes, whatever result the dialog
                // returns.
                RefreshMaterialFunc();
            }
        }
	}
}
