/*
 * A page that pairs a category tree (left) with a detail grid (right) topped by a filter bar.
 * LoadInitial binds both grids to their settings and module objects on ItemFormFoundation. It
 * builds their toolbars and passes the filter controls to the detail grid. It routes filter
 * changes, toolbar commands and drag-and-drop to handlers on Fm_PrjMaterialDetail.
 * DataFromSource2UI loads the tree first, makes it the detail grid's ParentGrid, then loads the
 * detail grid.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Data.SqlClient;
using ZalbeRex.PageControls;
using System.ComponentModel;
using UI;
using ZalbeRex.Foundation.Enum;
using C1.Win.C1Command;
using VbLibrary;

using ZalbeRex;

namespace ZalbeRex.Foundation.PageControls.Material
{
	/// <summary>
	///大列表的一个basecontrol实例
	/// </summary>
	public class FPMaterialCalControl :PageControlBase
	{
		private System.Windows.Forms.Panel pnlTree;
		private System.Windows.Forms.Splitter splitter1;
		/// <summary>
		/// Category tree docked left; DataFromSource2UI sets it as the detail grid's ParentGrid.
		/// </summary>
		public BaseTree m_Grid_Tree;
		private System.Windows.Forms.Panel pnlfilter;
		private System.Windows.Forms.GroupBox groupBox1;
		internal System.Windows.Forms.CheckBox CheckBoxSoSo;
		private System.Windows.Forms.TextBox txtResult;
		private System.Windows.Forms.Label lblfind;
		private System.Windows.Forms.Label lblmaterialprice;
		private System.Windows.Forms.Panel pnlMaterial;
		/// <summary>
		/// Detail grid; LoadInitial puts the three filter controls in its UserData.
		/// </summary>
		public BaseGrid m_Grid_Material;
		internal System.Windows.Forms.CheckBox CheckBoxBig0;

		private System.ComponentModel.Container components = null;


		public FPMaterialCalControl()
		{
			//
			// Windows.Forms Designer support 
			//
			InitializeComponent();
		}
			/// <summary>
			/// 清理所有正在使用的资源。
			/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Designer components are released only on an explicit dispose; the base class is
			// called either way.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

				#region Windows.Forms Designer generated code
		/// <summary>
		/// 设计器支持所必需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>

		private void InitializeComponent()
		{
			this.pnlTree = new System.Windows.Forms.Panel();
			this.m_Grid_Tree = new BaseTree();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.pnlfilter = new System.Windows.Forms.Panel();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
			this.txtResult = new System.Windows.Forms.TextBox();
			this.lblfind = new System.Windows.Forms.Label();
			this.lblmaterialprice = new System.Windows.Forms.Label();
			this.pnlMaterial = new System.Windows.Forms.Panel();
			this.m_Grid_Material = new BaseGrid();
			this.CheckBoxBig0 = new System.Windows.Forms.CheckBox();
			this.pnlTree.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_Tree)).BeginInit();
			this.pnlfilter.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.pnlMaterial.SuspendLayout();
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
			this.m_Grid_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_Tree.Cursor = System.Windows.Forms.Cursors.Default;
			this.m_Grid_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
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
			this.m_Grid_Tree.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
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
			this.pnlfilter.Size = new System.Drawing.Size(661, 50);
			this.pnlfilter.TabIndex = 2;
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Controls.Add(this.CheckBoxBig0);
			this.groupBox1.Controls.Add(this.CheckBoxSoSo);
			this.groupBox1.Controls.Add(this.txtResult);
			this.groupBox1.Controls.Add(this.lblfind);
			this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.groupBox1.Location = new System.Drawing.Point(96, 0);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(552, 40);
			this.groupBox1.TabIndex = 4;
			this.groupBox1.TabStop = false;
			// 
			// CheckBoxSoSo
			// 
			this.CheckBoxSoSo.Checked = true;
			this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
			this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckBoxSoSo.Location = new System.Drawing.Point(296, 16);
			this.CheckBoxSoSo.Name = "CheckBoxSoSo";
			this.CheckBoxSoSo.Size = new System.Drawing.Size(72, 16);
			this.CheckBoxSoSo.TabIndex = 12;
			this.CheckBoxSoSo.Text = "模糊查询";
			// 
			// txtResult
			// 
			this.txtResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtResult.Location = new System.Drawing.Point(40, 13);
			this.txtResult.Name = "txtResult";
			this.txtResult.Size = new System.Drawing.Size(144, 21);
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
			// lblmaterialprice
			// 
			this.lblmaterialprice.Location = new System.Drawing.Point(8, 13);
			this.lblmaterialprice.Name = "lblmaterialprice";
			this.lblmaterialprice.Size = new System.Drawing.Size(72, 24);
			this.lblmaterialprice.TabIndex = 3;
			this.lblmaterialprice.Text = "材料列表";
			this.lblmaterialprice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnlMaterial
			// 
			this.pnlMaterial.Controls.Add(this.m_Grid_Material);
			this.pnlMaterial.Controls.Add(this.pnlfilter);
			this.pnlMaterial.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMaterial.Location = new System.Drawing.Point(235, 0);
			this.pnlMaterial.Name = "pnlMaterial";
			this.pnlMaterial.Size = new System.Drawing.Size(661, 552);
			this.pnlMaterial.TabIndex = 2;
			// 
			// m_Grid_Material
			// 
			this.m_Grid_Material.AutoResize = false;
			this.m_Grid_Material.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_Material.Dock = System.Windows.Forms.DockStyle.Fill;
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
			this.m_Grid_Material.Size = new System.Drawing.Size(661, 502);
			this.m_Grid_Material.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_Grid_Material.TabIndex = 1;
			this.m_Grid_Material.UIElement = null;
			this.m_Grid_Material.UserData = null;
			this.m_Grid_Material.UserData2 = null;
			this.m_Grid_Material.UserData3 = null;
			this.m_Grid_Material.UserData4 = null;
			// 
			// CheckBoxBig0
			// 
			this.CheckBoxBig0.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckBoxBig0.Location = new System.Drawing.Point(216, 16);
			this.CheckBoxBig0.Name = "CheckBoxBig0";
			this.CheckBoxBig0.Size = new System.Drawing.Size(80, 18);
			this.CheckBoxBig0.TabIndex = 13;
			this.CheckBoxBig0.Text = "单价>0";
			// 
			// FPMaterialCalControl
			// 
			this.Controls.Add(this.pnlMaterial);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.pnlTree);
			this.Name = "FPMaterialCalControl";
			this.Size = new System.Drawing.Size(896, 552);
			this.pnlTree.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_Tree)).EndInit();
			this.pnlfilter.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.pnlMaterial.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_Material)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			m_Grid_Tree.InitialBaseTree(this.ItemFormFoundation.m_PrjTreeSetting, this.ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialSort);
			    m_PageName = EnumPageName.MaterialCal;
			    // Adding an enum to a string uses the enum's name, so this gives
			    // "MaterialCal_Sort".
			    m_Grid_Tree.GridName = m_PageName + "_Sort";//树的gridname
                m_Grid_Tree.UIElement = new UIElement(this.ItemFormFoundation.c1CmdHolderItem); //绑定树的工具栏

                // Pipe-separated captions go to CustmerToolBar; the returned toolbar also serves
                // as the tree's context menu.
                string labeltext = "添加|删除|同级插入|下级插入|上移|下移|升级|降级";
                C1.Win.C1Command.C1ToolBar pnlLabelMenu = m_Grid_Tree.UIElement.CustmerToolBar(labeltext);
                m_Grid_Tree.GridContextMenu = pnlLabelMenu;
			

			m_Grid_Material.InitialBaseGrid(this.ItemFormFoundation.m_PrjGridSetting, this.ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail);
            m_Grid_Material.UIElement = new UIElement(this.ItemFormFoundation.c1CmdHolderItem);

              labeltext = "添加|删除|未分类|取消分类"; 
                 pnlLabelMenu = m_Grid_Material.UIElement.CustmerToolBar(labeltext);
            m_Grid_Material.GridContextMenu = pnlLabelMenu;
            // Only the detail toolbar is added to a panel, so it shows above the grid; the tree's
            // toolbar is used just as a context menu.
            this.pnlMaterial.Controls.Add(pnlLabelMenu);


			m_Grid_Material.GridName = m_PageName + "_Material";


           // Array order is search text box, fuzzy-search box, then price>0 box; any code that
           // indexes UserData depends on it.
           m_Grid_Material.UserData =  new System.Windows.Forms.Control[3]{ this.txtResult, this.CheckBoxSoSo, this.CheckBoxBig0};


            // Each filter change goes straight to the detail module's handlers, not to code in
            // this control.
            this.CheckBoxBig0.CheckedChanged += new EventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail.CheckBoxBig0_CheckedChanged);
            this.CheckBoxSoSo.CheckedChanged += new EventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail.CheckBoxSoSo_CheckedChanged);

            this.txtResult.TextChanged += (new EventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail.txtResult_TextChanged));

            this.m_Grid_Material.UIElement.COMM_UNSort.Click += new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail.COMM_UNSort_Click);

            this.m_Grid_Material.UIElement.COMM_Drag.Click += new C1.Win.C1Command.ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail.COMM_Drag_Click);
            this.m_Grid_Material.UIElement.COMM_CancelSort.Click += new C1.Win.C1Command.ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail.COMM_CancelSort_Click);

            // DragBetweenGrids joins the detail grid and the tree and calls DragGrid after a drop.
            DragBetweenGrids.AfterDragDrop d = new DragBetweenGrids.AfterDragDrop(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjMaterialDetail.DragGrid);
            DragBetweenGrids dragbetween = new DragBetweenGrids(this.m_Grid_Material, this.m_Grid_Tree, d);
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}


		protected  override void DataFromSource2UI()
		{
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
		  
		    // The tree loads first so it holds rows before the detail grid is linked to it.
		    m_Grid_Tree.UpdateData(true, null, null);
            // Rows.Fixed is the number of fixed rows, so with one fixed row this selects row 1.
            m_Grid_Tree.Row = m_Grid_Tree.Rows.Fixed; //树显示标题行
            // The link must exist before the detail grid's UpdateData below.
            m_Grid_Material.ParentGrid = m_Grid_Tree;
			// Shows the outline expanded to level 1.
			m_Grid_Tree.Tree.Show(1);
			m_Grid_Material.UpdateData(true, null, null);

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

		}

	}
}
