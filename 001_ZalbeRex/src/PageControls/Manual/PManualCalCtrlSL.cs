/*
 * Shows a project's unit price list in m_GridManual, filled from m_PrjManualSL, and below it
 * either the m_Tree detail tree or a settings panel of region checkboxes, value boxes and three
 * radio buttons. LoadInitial binds both grids, extends the toolbar, and picks the lower panel from
 * RationSortID, is2014 and ItemForm._type; ConstructionInitial makes the same panel choice without
 * attaching handlers. In panel mode, Show2014Manual, ShowManualHn or ShowSunManual copy
 * PriceManual and PriceManulPer2014 into the controls. The change handlers then write each edit
 * back by row ID, run Update2014manual0Nofresh and reload the grid. FuncCalcluteAll uses the same
 * settings to pick the recalculation routine.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1Command;
using ZalbeRex.Static;
using UI;
using VbLibrary;

using System.Data;

namespace ZalbeRex.PageControls.Manual
{
	/// <summary>
	/// 介绍：设置单价的页面
	/// </summary>
	public class PManualCalCtrlSL : PageControlBase
	{
		/// <summary>
		/// Detail tree, bound to m_PrjManualCalSL; DataFromSource2UI gives it m_GridManual as
		/// ParentGrid. It sits inside pnlmandetail, so it is seen only when that panel is visible.
		/// </summary>
		public BaseTree m_Tree;

		/// <summary>
		/// Main price grid bound to m_PrjManualSL; the change handlers and setup_Click reload it
		/// with UpdateData(true, null, null) after each recalculation.
		/// </summary>
		private BaseGrid m_GridManual;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Label lblmanPrice;

		/// <summary>
		/// Top-docked panel holding the price grid and its caption; the splitter sits below it.
		/// </summary>
		private System.Windows.Forms.Panel pnlmanprice;
		/// <summary>
		/// Holds the detail tree; LoadInitial and ConstructionInitial swap it with pnlVal2014.
		/// </summary>
		private System.Windows.Forms.Panel pnlmandetail;
        private Label label1;
        internal GroupBox grop2014;
        internal Label label2;
        /// <summary>
        /// ckb01 to ckb08 each stand for the PriceManulPer2014 row with the same number as ID
        /// (ckb05 → ID 5). ckbByhand is loaded from the ninth row, but it stays hidden and has no
        /// handler.
        /// </summary>
        internal CheckBox ckb08;
        internal CheckBox ckb04;
        internal CheckBox ckb05;
        internal CheckBox ckb06;
        internal CheckBox ckb03;
        internal CheckBox ckb01;
        /// <summary>
        /// R01, R02 and R03 stand for Engineetype 1, 2 and 3 in PriceManual; the designer starts
        /// with R01 checked.
        /// </summary>
        internal RadioButton R01;
        internal RadioButton R02;
        internal RadioButton R03;
        internal CheckBox ckb02;
        internal  CheckBox ckb07;
        internal CheckBox ckbByhand;
        /// <summary>
        /// Hosts grop2014 and is used in place of pnlmandetail in the settings-panel modes.
        /// </summary>
        private Panel pnlVal2014;
        /// <summary>
        /// V01 to V08 show the Value column of PriceManulPer2014 rows 1 to 8; a stored 0 is shown
        /// as an empty box.
        /// </summary>
        private VEditBox V01;
        private VEditBox V02;
        private VEditBox V03;
        private VEditBox V04;
        private VEditBox V05;
        private VEditBox V06;
        private VEditBox V07;
        private VEditBox V08;
        /// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Builds the controls only. Data binding, toolbar commands and handlers are set up in
		/// LoadInitial, which needs ItemForm.
		/// </summary>
		public PManualCalCtrlSL()
		{
			InitializeComponent();
		}


		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Designer components are released only on an explicit dispose; the base call runs
			// either way.
			if( disposing )
			{
				if(components != null)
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
            this.m_Tree = new BaseTree();
            this.m_GridManual = new BaseGrid();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.lblmanPrice = new System.Windows.Forms.Label();
            this.pnlmanprice = new System.Windows.Forms.Panel();
            this.pnlmandetail = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.grop2014 = new System.Windows.Forms.GroupBox();
            this.V08 = new VbLibrary.VEditBox();
            this.V07 = new VbLibrary.VEditBox();
            this.V06 = new VbLibrary.VEditBox();
            this.V05 = new VbLibrary.VEditBox();
            this.V04 = new VbLibrary.VEditBox();
            this.V03 = new VbLibrary.VEditBox();
            this.V02 = new VbLibrary.VEditBox();
            this.V01 = new VbLibrary.VEditBox();
            this.label2 = new System.Windows.Forms.Label();
            this.ckb08 = new System.Windows.Forms.CheckBox();
            this.ckb04 = new System.Windows.Forms.CheckBox();
            this.ckb05 = new System.Windows.Forms.CheckBox();
            this.ckb06 = new System.Windows.Forms.CheckBox();
            this.ckb03 = new System.Windows.Forms.CheckBox();
            this.ckb01 = new System.Windows.Forms.CheckBox();
            this.R01 = new System.Windows.Forms.RadioButton();
            this.R02 = new System.Windows.Forms.RadioButton();
            this.R03 = new System.Windows.Forms.RadioButton();
            this.ckb02 = new System.Windows.Forms.CheckBox();
            this.ckb07 = new System.Windows.Forms.CheckBox();
            this.ckbByhand = new System.Windows.Forms.CheckBox();
            this.pnlVal2014 = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.m_Tree)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).BeginInit();
            this.pnlmanprice.SuspendLayout();
            this.pnlmandetail.SuspendLayout();
            this.grop2014.SuspendLayout();
            this.pnlVal2014.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_Tree
            // 
            this.m_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Tree.AutoResize = false;
            this.m_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Inset;
            this.m_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
    "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
    "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
    "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
    "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Tree.ExtendLastCol = true;
            this.m_Tree.GridCaption = "";
            this.m_Tree.GridName = "";
            this.m_Tree.isFresh = false;
            this.m_Tree.Location = new System.Drawing.Point(0, 23);
            this.m_Tree.Name = "m_Tree";
            this.m_Tree.ParentGrid = null;
            this.m_Tree.PrimaryKeyName = "ID";
            this.m_Tree.Rows.DefaultSize = 18;
            this.m_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_Tree.ShowCursor = true;
            this.m_Tree.Size = new System.Drawing.Size(600, 177);
            this.m_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColo" +
    "r:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDar" +
    "k,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor" +
    "{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;" +
    "}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
    "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark" +
    ";ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
    "al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
    "ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubt" +
    "otal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Tree.TabIndex = 0;
            this.m_Tree.Tree.Column = 1;
            this.m_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Tree.UIElement = null;
            this.m_Tree.UserData = null;
            this.m_Tree.UserData2 = null;
            this.m_Tree.UserData3 = null;
            this.m_Tree.UserData4 = null;
            // 
            // m_GridManual
            // 
            this.m_GridManual.AutoResize = false;
            this.m_GridManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
    "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
    "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
    "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
    "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridManual.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridManual.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridManual.ExtendLastCol = true;
            this.m_GridManual.GridCaption = "";
            this.m_GridManual.GridName = "";
            this.m_GridManual.isFresh = false;
            this.m_GridManual.Location = new System.Drawing.Point(0, 23);
            this.m_GridManual.Name = "m_GridManual";
            this.m_GridManual.ParentGrid = null;
            this.m_GridManual.PrimaryKeyName = "";
            this.m_GridManual.Rows.DefaultSize = 18;
            this.m_GridManual.ShowCursor = true;
            this.m_GridManual.Size = new System.Drawing.Size(752, 233);
            this.m_GridManual.TabIndex = 1;
            this.m_GridManual.UIElement = null;
            this.m_GridManual.UserData = null;
            this.m_GridManual.UserData2 = null;
            this.m_GridManual.UserData3 = null;
            this.m_GridManual.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 256);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(752, 3);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // lblmanPrice
            // 
            this.lblmanPrice.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblmanPrice.Location = new System.Drawing.Point(0, 0);
            this.lblmanPrice.Name = "lblmanPrice";
            this.lblmanPrice.Size = new System.Drawing.Size(752, 23);
            this.lblmanPrice.TabIndex = 3;
            this.lblmanPrice.Text = "人工单价列表";
            this.lblmanPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlmanprice
            // 
            this.pnlmanprice.Controls.Add(this.m_GridManual);
            this.pnlmanprice.Controls.Add(this.lblmanPrice);
            this.pnlmanprice.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlmanprice.Location = new System.Drawing.Point(0, 0);
            this.pnlmanprice.Name = "pnlmanprice";
            this.pnlmanprice.Size = new System.Drawing.Size(752, 256);
            this.pnlmanprice.TabIndex = 4;
            // 
            // pnlmandetail
            // 
            this.pnlmandetail.Controls.Add(this.m_Tree);
            this.pnlmandetail.Controls.Add(this.label1);
            this.pnlmandetail.Location = new System.Drawing.Point(0, 296);
            this.pnlmandetail.Name = "pnlmandetail";
            this.pnlmandetail.Size = new System.Drawing.Size(600, 200);
            this.pnlmandetail.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(600, 23);
            this.label1.TabIndex = 4;
            this.label1.Text = "人工单价明细";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // grop2014
            // 
            this.grop2014.Controls.Add(this.V08);
            this.grop2014.Controls.Add(this.V07);
            this.grop2014.Controls.Add(this.V06);
            this.grop2014.Controls.Add(this.V05);
            this.grop2014.Controls.Add(this.V04);
            this.grop2014.Controls.Add(this.V03);
            this.grop2014.Controls.Add(this.V02);
            this.grop2014.Controls.Add(this.V01);
            this.grop2014.Controls.Add(this.label2);
            this.grop2014.Controls.Add(this.ckb08);
            this.grop2014.Controls.Add(this.ckb04);
            this.grop2014.Controls.Add(this.ckb05);
            this.grop2014.Controls.Add(this.ckb06);
            this.grop2014.Controls.Add(this.ckb03);
            this.grop2014.Controls.Add(this.ckb01);
            this.grop2014.Controls.Add(this.R01);
            this.grop2014.Controls.Add(this.R02);
            this.grop2014.Controls.Add(this.R03);
            this.grop2014.Controls.Add(this.ckb02);
            this.grop2014.Controls.Add(this.ckb07);
            this.grop2014.Controls.Add(this.ckbByhand);
            this.grop2014.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grop2014.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.grop2014.Location = new System.Drawing.Point(0, 0);
            this.grop2014.Name = "grop2014";
            this.grop2014.Size = new System.Drawing.Size(680, 208);
            this.grop2014.TabIndex = 16;
            this.grop2014.TabStop = false;
            this.grop2014.Text = "参数设置";
            // 
            // V08
            // 
            this.V08.Location = new System.Drawing.Point(600, 136);
            this.V08.Name = "V08";
            this.V08.Size = new System.Drawing.Size(56, 21);
            this.V08.TabIndex = 54;
            this.V08.Text = "";
            this.V08.XKey = "";
            this.V08.XRowIndex = 0;
            // 
            // V07
            // 
            this.V07.Location = new System.Drawing.Point(440, 136);
            this.V07.Name = "V07";
            this.V07.Size = new System.Drawing.Size(56, 21);
            this.V07.TabIndex = 53;
            this.V07.Text = "";
            this.V07.XKey = "";
            this.V07.XRowIndex = 0;
            // 
            // V06
            // 
            this.V06.Location = new System.Drawing.Point(272, 136);
            this.V06.Name = "V06";
            this.V06.Size = new System.Drawing.Size(56, 21);
            this.V06.TabIndex = 52;
            this.V06.Text = "";
            this.V06.XKey = "";
            this.V06.XRowIndex = 0;
            // 
            // V05
            // 
            this.V05.Location = new System.Drawing.Point(120, 136);
            this.V05.Name = "V05";
            this.V05.Size = new System.Drawing.Size(56, 21);
            this.V05.TabIndex = 51;
            this.V05.Text = "";
            this.V05.XKey = "";
            this.V05.XRowIndex = 0;
            // 
            // V04
            // 
            this.V04.Location = new System.Drawing.Point(600, 104);
            this.V04.Name = "V04";
            this.V04.Size = new System.Drawing.Size(56, 21);
            this.V04.TabIndex = 50;
            this.V04.Text = "";
            this.V04.XKey = "";
            this.V04.XRowIndex = 0;
            // 
            // V03
            // 
            this.V03.Location = new System.Drawing.Point(440, 104);
            this.V03.Name = "V03";
            this.V03.Size = new System.Drawing.Size(56, 21);
            this.V03.TabIndex = 49;
            this.V03.Text = "";
            this.V03.XKey = "";
            this.V03.XRowIndex = 0;
            // 
            // V02
            // 
            this.V02.Location = new System.Drawing.Point(272, 104);
            this.V02.Name = "V02";
            this.V02.Size = new System.Drawing.Size(56, 21);
            this.V02.TabIndex = 48;
            this.V02.Text = "";
            this.V02.XKey = "";
            this.V02.XRowIndex = 0;
            // 
            // V01
            // 
            this.V01.Location = new System.Drawing.Point(120, 104);
            this.V01.Name = "V01";
            this.V01.Size = new System.Drawing.Size(56, 21);
            this.V01.TabIndex = 47;
            this.V01.Text = "";
            this.V01.XKey = "";
            this.V01.XRowIndex = 0;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(24, 72);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(136, 23);
            this.label2.TabIndex = 46;
            this.label2.Text = "地区选择及比例设置：";
            // 
            // ckb08
            // 
            this.ckb08.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb08.Location = new System.Drawing.Point(520, 136);
            this.ckb08.Name = "ckb08";
            this.ckb08.Size = new System.Drawing.Size(72, 24);
            this.ckb08.TabIndex = 44;
            this.ckb08.Text = "西藏四类";
            // 
            // ckb04
            // 
            this.ckb04.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb04.Location = new System.Drawing.Point(520, 104);
            this.ckb04.Name = "ckb04";
            this.ckb04.Size = new System.Drawing.Size(88, 24);
            this.ckb04.TabIndex = 42;
            this.ckb04.Text = "三类区";
            // 
            // ckb05
            // 
            this.ckb05.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb05.Location = new System.Drawing.Point(40, 136);
            this.ckb05.Name = "ckb05";
            this.ckb05.Size = new System.Drawing.Size(72, 24);
            this.ckb05.TabIndex = 40;
            this.ckb05.Text = "四类区";
            // 
            // ckb06
            // 
            this.ckb06.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb06.Location = new System.Drawing.Point(192, 136);
            this.ckb06.Name = "ckb06";
            this.ckb06.Size = new System.Drawing.Size(72, 24);
            this.ckb06.TabIndex = 38;
            this.ckb06.Text = "五类区";
            // 
            // ckb03
            // 
            this.ckb03.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb03.Location = new System.Drawing.Point(360, 104);
            this.ckb03.Name = "ckb03";
            this.ckb03.Size = new System.Drawing.Size(88, 24);
            this.ckb03.TabIndex = 36;
            this.ckb03.Text = "二类区";
            // 
            // ckb01
            // 
            this.ckb01.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb01.Location = new System.Drawing.Point(40, 104);
            this.ckb01.Name = "ckb01";
            this.ckb01.Size = new System.Drawing.Size(80, 24);
            this.ckb01.TabIndex = 1;
            this.ckb01.Text = "一般地区";
            // 
            // R01
            // 
            this.R01.Checked = true;
            this.R01.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.R01.Location = new System.Drawing.Point(24, 32);
            this.R01.Name = "R01";
            this.R01.Size = new System.Drawing.Size(80, 24);
            this.R01.TabIndex = 0;
            this.R01.TabStop = true;
            this.R01.Text = "枢纽工程";
            // 
            // R02
            // 
            this.R02.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.R02.Location = new System.Drawing.Point(112, 32);
            this.R02.Name = "R02";
            this.R02.Size = new System.Drawing.Size(80, 24);
            this.R02.TabIndex = 0;
            this.R02.Text = "引水工程";
            // 
            // R03
            // 
            this.R03.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.R03.Location = new System.Drawing.Point(200, 32);
            this.R03.Name = "R03";
            this.R03.Size = new System.Drawing.Size(80, 24);
            this.R03.TabIndex = 0;
            this.R03.Text = "河道工程";
            // 
            // ckb02
            // 
            this.ckb02.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb02.Location = new System.Drawing.Point(192, 104);
            this.ckb02.Name = "ckb02";
            this.ckb02.Size = new System.Drawing.Size(80, 24);
            this.ckb02.TabIndex = 40;
            this.ckb02.Text = "一类区";
            // 
            // ckb07
            // 
            this.ckb07.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckb07.Location = new System.Drawing.Point(360, 136);
            this.ckb07.Name = "ckb07";
            this.ckb07.Size = new System.Drawing.Size(72, 24);
            this.ckb07.TabIndex = 40;
            this.ckb07.Text = "六类区";
            // 
            // ckbByhand
            // 
            this.ckbByhand.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.ckbByhand.Location = new System.Drawing.Point(40, 184);
            this.ckbByhand.Name = "ckbByhand";
            this.ckbByhand.Size = new System.Drawing.Size(112, 24);
            this.ckbByhand.TabIndex = 1;
            this.ckbByhand.Text = "手填人工单价";
            this.ckbByhand.Visible = false;
            // 
            // pnlVal2014
            // 
            this.pnlVal2014.Controls.Add(this.grop2014);
            this.pnlVal2014.Location = new System.Drawing.Point(48, 264);
            this.pnlVal2014.Name = "pnlVal2014";
            this.pnlVal2014.Size = new System.Drawing.Size(680, 208);
            this.pnlVal2014.TabIndex = 17;
            // 
            // PManualCalCtrlSL
            // 
            this.Controls.Add(this.pnlVal2014);
            this.Controls.Add(this.pnlmandetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlmanprice);
            this.Name = "PManualCalCtrlSL";
            this.Size = new System.Drawing.Size(752, 504);
            ((System.ComponentModel.ISupportInitialize)(this.m_Tree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).EndInit();
            this.pnlmanprice.ResumeLayout(false);
            this.pnlmandetail.ResumeLayout(false);
            this.grop2014.ResumeLayout(false);
            this.pnlVal2014.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// 介绍：加载窗体的时候只进来一次而已。
		/// </summary>
		protected override void LoadInitial()
		{
			// A wait cursor is shown for the whole set-up and reset to the default at the end.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			
			base.LoadInitial();

			// Binds each grid to its project data source with the shared grid or tree settings;
			// this happens before the names and menus below are set.
			m_GridManual.InitialBaseGrid(ItemForm.m_PrjGridSetting,ItemForm.m_PrjModule.m_PrjManualSL);
			m_Tree.InitialBaseTree(ItemForm.m_PrjTreeSetting,ItemForm.m_PrjModule.m_PrjManualCalSL);

			// Page name is ManualCal by default. _type 4 changes it to ManualCalFD, or to
			// ManualCalGF when RationSortID is also 90022.
			m_PageName = ZalbeRex.Enum.EnumPageName.ManualCal;
            if (ItemForm._type == 4)
            {
                m_PageName = ZalbeRex.Enum.EnumPageName.ManualCalFD;
                if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90022)
                    m_PageName = ZalbeRex.Enum.EnumPageName.ManualCalGF;
            }
			
			m_Tree.GridName = m_PageName;
			// Replaces the m_PageName assigned just above, so the tree keeps the fixed ManualCal +
			// "_DetailSL" name.
			m_Tree.GridName = ZalbeRex.Enum.EnumPageName.ManualCal+"_DetailSL";
			

			m_Tree.UIElement = new UIElement(ItemForm.c1CmdHolderItem);
			// Builds the tree's context menu from the pipe-separated command list: add, delete,
			// insert at same or lower level, move up or down, promote and demote.
			m_Tree.GridContextMenu = m_Tree.UIElement.CustmerToolBar("添加|删除|同级插入|下级插入|上移|下移|升级|降级");

			// The tree and the main grid get different clipboard formats, ManualDetail and
			// ManualMain.
			m_Tree.TheClipFormatFormatEnum = ClipBoardFormatEnum.ManualDetail;



			m_GridManual.GridName = ZalbeRex.Enum.EnumPageName.ManualCal+"_MainSL";
			m_GridManual.UIElement = new UIElement(ItemForm.c1CmdHolderItem);
			// The main grid's UIElement becomes the page's m_PrjUIElement, so its toolbar is the
			// one added to the page and extended below.
			m_PrjUIElement = m_GridManual.UIElement;
			m_GridManual.TheClipFormatFormatEnum = ClipBoardFormatEnum.ManualMain;

			if (m_PrjUIElement != null)
				this.Controls.Add(m_PrjUIElement.COMM_GRIDTOOLBAR);
			// Copy and paste are hidden from that toolbar.
			m_PrjUIElement.COMM_COPY.Visible = false;
			m_PrjUIElement.COMM_PASTE.Visible = false;

            // Image-only button that opens the ManualConst dialog through setup_Click; Delimiter
            // puts a separator on its link.
            C1Command setup = new C1Command();
            setup.Text = "设置人工系数";
            setup.Image = (Image)UIResource.ImageList.Images[UIResourceIndex.Option];
            C1CommandLink comsetup = new C1CommandLink(setup);
            comsetup.ButtonLook = ButtonLookFlags.Image;
            m_PrjUIElement.COMM_GRIDTOOLBAR.CommandLinks.Add(comsetup);
            setup.Click += new ClickEventHandler(setup_Click);
            comsetup.Delimiter = true;


            // Second image-only button; its Click goes straight to m_PrjManualSL.setTypArea_Click
            // rather than to a handler on this page.
            C1Command comm_typarea = new C1Command();
            comm_typarea.Text = "统一选择系数";
            comm_typarea.Image = (Image)UIResource.ImageList.Images[UIResourceIndex.EditCell];
            C1CommandLink typarea = new C1CommandLink(comm_typarea);
            typarea.ButtonLook = ButtonLookFlags.Image;
            m_PrjUIElement.COMM_GRIDTOOLBAR.CommandLinks.Add(typarea);
            comm_typarea.Click += new ClickEventHandler(ItemForm.m_PrjModule.m_PrjManualSL.setTypArea_Click);
            // Hides that button for RationSortID 85000, 86001, 90017 and 90023.
            if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 85000
                || ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 86001
                || ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90017
                || ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90023
               )
                comm_typarea.Visible = false;
            // Eight-row panel mode: hides the tree, fills the area with pnlVal2014 and hides both
            // custom buttons. Handlers are attached only after Show2014Manual, so loading values
            // into Checked and Text doesn't write them back to the database or start a
            // recalculation.
            if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 500
                && ItemForm.m_PrjModule.m_PrjProperty.is2014)
            {
                pnlmandetail.Visible = false;
                pnlVal2014.Visible = true;
                pnlVal2014.Dock = DockStyle.Fill;

                comm_typarea.Visible = false;
                setup.Visible = false;

                Show2014Manual();

                // The three radio buttons share one handler, which takes the Engineetype from the
                // sender's name.
                R01.CheckedChanged += new EventHandler(R01_CheckedChanged);
                R02.CheckedChanged += new EventHandler(R01_CheckedChanged);
                R03.CheckedChanged += new EventHandler(R01_CheckedChanged);
                // All checkboxes share one handler and all value boxes share another; in each, the
                // sender's name picks the row ID.
                ckb01.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb02.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb03.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb04.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb05.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb06.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb07.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb08.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);

                V01.TextChanged += new EventHandler(V01_TextChanged);
                V02.TextChanged += new EventHandler(V01_TextChanged);
                V03.TextChanged += new EventHandler(V01_TextChanged);
                V04.TextChanged += new EventHandler(V01_TextChanged);
                V05.TextChanged += new EventHandler(V01_TextChanged);
                V06.TextChanged += new EventHandler(V01_TextChanged);
                V07.TextChanged += new EventHandler(V01_TextChanged);
                V08.TextChanged += new EventHandler(V01_TextChanged);
            }
            else if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90023)
            {
                pnlmandetail.Visible = false;
                pnlVal2014.Visible = true;
                pnlVal2014.Dock = DockStyle.Fill;

                comm_typarea.Visible = false;
                setup.Visible = false;
                ShowManualHn();

                ckb01.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb02.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                ckb03.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);

                V01.TextChanged += new EventHandler(V01_TextChanged);
                V02.TextChanged += new EventHandler(V01_TextChanged);
                V03.TextChanged += new EventHandler(V01_TextChanged);
            }
            else
            {
                // With any other settings, the detail tree fills the lower area.
                pnlmandetail.Visible = true;
                pnlVal2014.Visible = false;
                pnlmandetail.Dock = DockStyle.Fill;
            }
            // Runs after the chain above and overrides its panel layout when ItemForm._type is 4.
            // With RationSortID 90022 it shows all eight rows through ShowSunManual without the
            // radio buttons; otherwise both lower panels are hidden and the price grid fills the
            // page.
            if (ItemForm._type == 4)
                if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90022)
                {
                    pnlmandetail.Visible = false;
                    pnlVal2014.Visible = true;
                    pnlVal2014.Dock = DockStyle.Fill;

                    comm_typarea.Visible = false;
                    setup.Visible = false;
                    ShowSunManual();
                    // The radio buttons are hidden here, even though ShowSunManual has already set
                    // one of them from Engineetype.
                    R01.Visible = false;
                R02.Visible = false;
                R03.Visible = false;
                    ckb01.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                    ckb02.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                    ckb03.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                    ckb04.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                    ckb05.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                    ckb06.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                    ckb07.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);
                    ckb08.CheckedChanged += new System.EventHandler(ckb01_CheckedChanged);

                    V01.TextChanged += new EventHandler(V01_TextChanged);
                    V02.TextChanged += new EventHandler(V01_TextChanged);
                    V03.TextChanged += new EventHandler(V01_TextChanged);
                    V04.TextChanged += new EventHandler(V01_TextChanged);
                    V05.TextChanged += new EventHandler(V01_TextChanged);
                    V06.TextChanged += new EventHandler(V01_TextChanged);
                    V07.TextChanged += new EventHandler(V01_TextChanged);
                    V08.TextChanged += new EventHandler(V01_TextChanged);
                }
                else
                {
                    // No lower panel and no custom button in this mode; pnlmanprice docks to fill.
                    pnlmandetail.Visible = false;
                    pnlVal2014.Visible = false;

                    comm_typarea.Visible = false;
                    setup.Visible = false;
                    pnlmanprice.Dock = DockStyle.Fill;
                }
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		/// <summary>
		/// 介绍：加载单价分析窗体的时候只进来一次而已。
		/// </summary>
		protected override void ConstructionInitial()
		{
			// Repeats LoadInitial's panel choice for the same settings without attaching handlers.
			// Every branch that keeps a lower panel fixes pnlmanprice at 200 pixels high.
			base.ConstructionInitial();
            if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 500
                && ItemForm.m_PrjModule.m_PrjProperty.is2014)
            {
                pnlmandetail.Visible = false;
                pnlVal2014.Visible = true;
                pnlVal2014.Dock = DockStyle.Fill;

                Show2014Manual();

                pnlmanprice.Height = 200;
            }
            else if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90023)
            {
                pnlmandetail.Visible = false;
                pnlVal2014.Visible = true;
                pnlVal2014.Dock = DockStyle.Fill;
                ShowManualHn();
                pnlmanprice.Height = 200;
            }
            else
            {
                pnlmandetail.Visible = true;
                pnlVal2014.Visible = false;
                pnlmandetail.Dock = DockStyle.Fill;

                pnlmanprice.Height = 200;
            }
            // As in LoadInitial, the _type 4 block runs last and overrides the layout set above.
            if (ItemForm._type == 4)
                if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90022)
                {
                    pnlmandetail.Visible = false;
                    pnlVal2014.Visible = true;
                    pnlVal2014.Dock = DockStyle.Fill;
                    ShowSunManual();
                    R01.Visible = false;
                R02.Visible = false;
                R03.Visible = false;
                pnlmanprice.Height = 200;
                }
                else
                {
                    pnlmandetail.Visible = false;
                    pnlVal2014.Visible = false;
                    pnlmanprice.Dock = DockStyle.Fill;
                }
		}

        /// <summary>
        /// 介绍：更新数据源中所有需要显示到所有界面/窗口中的数据
        /// </summary>
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.DataFromSource2UI();

            // Reloads the main grid before the tree is given m_GridManual as its ParentGrid.
            m_GridManual.UpdateData(true, null, null);

            //设置Tree控件的初始父模板
            m_Tree.ParentGrid = m_GridManual;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        /// <summary>
        /// 介绍：关闭前保存之类的，如局部文件、中间参数、临时变量
        /// </summary>
        protected override void DoSomeWhenClosing()
        {

        }

        /// <summary>
        /// Fills the eight-row panel for the _type 4 / 90022 mode. The batch runs two SELECTs:
        /// Tables[0] holds the first PriceManual row and Tables[1] holds the PriceManulPer2014 rows
        /// sorted by ID. Row index i feeds V0(i+1) and ckb0(i+1), which matches the IDs 1 to 8 the
        /// handlers write when those IDs are the first rows.
        /// </summary>
        private void ShowSunManual()
        {
            DataSet ds = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,
                "Select top 1 Areakind,Engineetype,grade from dbo.PriceManual select id,ischeck ,value from dbo.PriceManulPer2014 order by ID");
            // Engineetype 1, 2 or 3 checks R01, R02 or R03; any other value, or no PriceManual
            // row, leaves the radio buttons as they are.
            if (ds.Tables[0].Rows.Count > 0)
                if ((int)ds.Tables[0].Rows[0]["Engineetype"] == 1)
                    R01.Checked = true;
                else if ((int)ds.Tables[0].Rows[0]["Engineetype"] == 2)
                    R02.Checked = true;
                else if ((int)ds.Tables[0].Rows[0]["Engineetype"] == 3)
                    R03.Checked = true;

            // Rows are read by fixed index. With fewer than nine rows the indexer throws and the
            // catch ends the load; controls set before the failing row keep their new values and
            // the later ones are left unchanged.
            if (ds.Tables[1].Rows.Count > 0)
            {
                //数值
                try
                {
                    // A stored 0 becomes an empty box and any other value is shown as its ToString
                    // text; the V01_TextChanged rule stores an empty box back as 0.
                    if ((decimal)ds.Tables[1].Rows[0]["Value"] == 0)
                        V01.Text = "";
                    else
                        V01.Text = ds.Tables[1].Rows[0]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[1]["Value"] == 0)
                        V02.Text = "";
                    else
                        V02.Text = ds.Tables[1].Rows[1]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[2]["Value"] == 0)
                        V03.Text = "";
                    else
                        V03.Text = ds.Tables[1].Rows[2]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[3]["Value"] == 0)
                        V04.Text = "";
                    else
                        V04.Text = ds.Tables[1].Rows[3]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[4]["Value"] == 0)
                        V05.Text = "";
                    else
                        V05.Text = ds.Tables[1].Rows[4]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[5]["Value"] == 0)
                        V06.Text = "";
                    else
                        V06.Text = ds.Tables[1].Rows[5]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[6]["Value"] == 0)
                        V07.Text = "";
                    else
                        V07.Text = ds.Tables[1].Rows[6]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[7]["Value"] == 0)
                        V08.Text = "";
                    else
                        V08.Text = ds.Tables[1].Rows[7]["Value"].ToString();
                    //选项
                    if ((bool)ds.Tables[1].Rows[0]["ischeck"])
                        ckb01.Checked = true;
                    else
                        ckb01.Checked = false;
                    if ((bool)ds.Tables[1].Rows[1]["ischeck"])
                        ckb02.Checked = true;
                    else
                        ckb02.Checked = false;
                    if ((bool)ds.Tables[1].Rows[2]["ischeck"])
                        ckb03.Checked = true;
                    else
                        ckb03.Checked = false;
                    if ((bool)ds.Tables[1].Rows[3]["ischeck"])
                        ckb04.Checked = true;
                    else
                        ckb04.Checked = false;
                    if ((bool)ds.Tables[1].Rows[4]["ischeck"])
                        ckb05.Checked = true;
                    else
                        ckb05.Checked = false;
                    if ((bool)ds.Tables[1].Rows[5]["ischeck"])
                        ckb06.Checked = true;
                    else
                        ckb06.Checked = false;
                    if ((bool)ds.Tables[1].Rows[6]["ischeck"])
                        ckb07.Checked = true;
                    else
                        ckb07.Checked = false;
                    if ((bool)ds.Tables[1].Rows[7]["ischeck"])
                        ckb08.Checked = true;
                    else
                        ckb08.Checked = false;
                    // The ninth row drives ckbByhand, which stays hidden on this page.
                    if ((bool)ds.Tables[1].Rows[8]["ischeck"])
                        ckbByhand.Checked = true;
                    else
                        ckbByhand.Checked = false;
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Writes the engineering type to every PriceManual row, since the UPDATE has no WHERE,
        /// then recomputes with Update2014manual0Nofresh and reloads the grid. It runs whenever a
        /// button's Checked changes, on or off, and takes the value from that button's name alone:
        /// R01 → 1, R02 → 2, R03 → 3.
        /// </summary>
        private void R01_CheckedChanged(object sender, EventArgs e)
        {
            // Any exception from the update, the recalculation or the reload is swallowed, and the
            // steps after it are skipped.
            try
            {
                string sqlUpdata = "update dbo.PriceManual set Engineetype={0}";
                int ID = 1;
                RadioButton ckb = (RadioButton)sender;
                if (ckb.Name == "R01")
                    ID = 1;
                if (ckb.Name == "R02")
                    ID = 2;
                if (ckb.Name == "R03")
                    ID = 3;

                ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, string.Format(sqlUpdata, ID));
                //重新计算calData
                ItemForm.m_PrjModule.m_PrjManualSL.Update2014manual0Nofresh();
                m_GridManual.UpdateData(true, null, null);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Stores a checkbox state as ischeck 1 or 0 on the row whose ID matches the box number,
        /// then recalculates and reloads. For example, unchecking ckb05 runs "update
        /// dbo.PriceManulPer2014 set ischeck=0 where ID=5".
        /// </summary>
        private void ckb01_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                string sqlUpdata = "update dbo.PriceManulPer2014 set ischeck={0} where ID={1}";
                // ID stays 1 for any sender name not listed below.
                int ID = 1;
                CheckBox ckb = (CheckBox)sender;
                if (ckb.Name == "ckb01")
                    ID = 1;
                if (ckb.Name == "ckb02")
                    ID = 2;
                if (ckb.Name == "ckb03")
                    ID = 3;
                if (ckb.Name == "ckb04")
                    ID = 4;
                if (ckb.Name == "ckb05")
                    ID = 5;
                if (ckb.Name == "ckb06")
                    ID = 6;
                if (ckb.Name == "ckb07")
                    ID = 7;
                if (ckb.Name == "ckb08")
                    ID = 8;

                int check = 0;
                if (ckb.Checked)
                    check = 1;

                ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, string.Format(sqlUpdata, check, ID));
                //重新计算calData
                ItemForm.m_PrjModule.m_PrjManualSL.Update2014manual0Nofresh();
                m_GridManual.UpdateData(true, null, null);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Runs on every text change and stores the box's text in Value on the row with the
        /// matching ID, then recalculates and reloads. Typing "1.2" in V03 writes Value=1.2 where
        /// ID=3. Text that doesn't parse, such as a lone "-", throws in decimal.Parse; the catch
        /// skips the write and the row keeps its last stored number.
        /// </summary>
        private void V01_TextChanged(object sender, EventArgs e)
        {
            try
            {
                string sqlUpdata = "update dbo.PriceManulPer2014 set Value={0} where ID={1}";
                int ID = 1;
                VEditBox ckb = (VEditBox)sender;
                if (ckb.Name == "V01")
                    ID = 1;
                if (ckb.Name == "V02")
                    ID = 2;
                if (ckb.Name == "V03")
                    ID = 3;
                if (ckb.Name == "V04")
                    ID = 4;
                if (ckb.Name == "V05")
                    ID = 5;
                if (ckb.Name == "V06")
                    ID = 6;
                if (ckb.Name == "V07")
                    ID = 7;
                if (ckb.Name == "V08")
                    ID = 8;

                // An empty box is stored as 0, matching the load rule that shows 0 as empty.
                // The box itself is left empty so the user can keep typing.
                decimal val = 0;
                if (ckb.Text != "")
                    val = decimal.Parse(ckb.Text + "");

                ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, string.Format(sqlUpdata, val, ID));
                //重新计算calData
                ItemForm.m_PrjModule.m_PrjManualSL.Update2014manual0Nofresh();
                m_GridManual.UpdateData(true, null, null);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Same query and control fill as ShowSunManual, used for the RationSortID 500 with is2014
        /// mode; it changes no control's visibility.
        /// </summary>
        private void Show2014Manual()
        {
            DataSet ds = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,
                "Select top 1 Areakind,Engineetype,grade from dbo.PriceManual select id,ischeck ,value from dbo.PriceManulPer2014 order by ID");
            if (ds.Tables[0].Rows.Count > 0)
                if ((int)ds.Tables[0].Rows[0]["Engineetype"] == 1)
                    R01.Checked = true;
                else if ((int)ds.Tables[0].Rows[0]["Engineetype"] == 2)
                    R02.Checked = true;
                else if ((int)ds.Tables[0].Rows[0]["Engineetype"] == 3)
                    R03.Checked = true;

            if (ds.Tables[1].Rows.Count > 0)
            {
                //数值
                try
                {
                    if ((decimal)ds.Tables[1].Rows[0]["Value"] == 0)
                        V01.Text = "";
                    else
                        V01.Text = ds.Tables[1].Rows[0]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[1]["Value"] == 0)
                        V02.Text = "";
                    else
                        V02.Text = ds.Tables[1].Rows[1]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[2]["Value"] == 0)
                        V03.Text = "";
                    else
                        V03.Text = ds.Tables[1].Rows[2]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[3]["Value"] == 0)
                        V04.Text = "";
                    else
                        V04.Text = ds.Tables[1].Rows[3]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[4]["Value"] == 0)
                        V05.Text = "";
                    else
                        V05.Text = ds.Tables[1].Rows[4]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[5]["Value"] == 0)
                        V06.Text = "";
                    else
                        V06.Text = ds.Tables[1].Rows[5]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[6]["Value"] == 0)
                        V07.Text = "";
                    else
                        V07.Text = ds.Tables[1].Rows[6]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[7]["Value"] == 0)
                        V08.Text = "";
                    else
                        V08.Text = ds.Tables[1].Rows[7]["Value"].ToString();
                    //选项
                    if ((bool)ds.Tables[1].Rows[0]["ischeck"])
                        ckb01.Checked = true;
                    else
                        ckb01.Checked = false;
                    if ((bool)ds.Tables[1].Rows[1]["ischeck"])
                        ckb02.Checked = true;
                    else
                        ckb02.Checked = false;
                    if ((bool)ds.Tables[1].Rows[2]["ischeck"])
                        ckb03.Checked = true;
                    else
                        ckb03.Checked = false;
                    if ((bool)ds.Tables[1].Rows[3]["ischeck"])
                        ckb04.Checked = true;
                    else
                        ckb04.Checked = false;
                    if ((bool)ds.Tables[1].Rows[4]["ischeck"])
                        ckb05.Checked = true;
                    else
                        ckb05.Checked = false;
                    if ((bool)ds.Tables[1].Rows[5]["ischeck"])
                        ckb06.Checked = true;
                    else
                        ckb06.Checked = false;
                    if ((bool)ds.Tables[1].Rows[6]["ischeck"])
                        ckb07.Checked = true;
                    else
                        ckb07.Checked = false;
                    if ((bool)ds.Tables[1].Rows[7]["ischeck"])
                        ckb08.Checked = true;
                    else
                        ckb08.Checked = false;
                    if ((bool)ds.Tables[1].Rows[8]["ischeck"])
                        ckbByhand.Checked = true;
                    else
                        ckbByhand.Checked = false;
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Three-row variant: hides boxes 4 to 8, their checkboxes and the radio buttons, then
        /// fills V01 to V03 and ckb01 to ckb03 from the first three PriceManulPer2014 rows.
        /// </summary>
        private void ShowManualHn()
        {
            V04.Visible = false; V05.Visible = false; V06.Visible = false; V07.Visible = false; V08.Visible = false;
        ckb04.Visible = false; ckb05.Visible = false; ckb06.Visible = false; ckb07.Visible = false; ckb08.Visible = false;
        R01.Visible = false; R02.Visible = false; R03.Visible = false; 
        
        DataSet ds = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,
                "Select top 1 Areakind,Engineetype,grade from dbo.PriceManual select id,ischeck ,value from dbo.PriceManulPer2014 order by ID");
            
            // Only indexes 0 to 2 are read here, so a table of three or more rows loads fully;
            // with fewer, the catch stops the load partway.
            if (ds.Tables[1].Rows.Count > 0)
            {
                //数值
                try
                {
                    if ((decimal)ds.Tables[1].Rows[0]["Value"] == 0)
                        V01.Text = "";
                    else
                        V01.Text = ds.Tables[1].Rows[0]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[1]["Value"] == 0)
                        V02.Text = "";
                    else
                        V02.Text = ds.Tables[1].Rows[1]["Value"].ToString();
                    if ((decimal)ds.Tables[1].Rows[2]["Value"] == 0)
                        V03.Text = "";
                    else
                        V03.Text = ds.Tables[1].Rows[2]["Value"].ToString();
                    //选项
                    if ((bool)ds.Tables[1].Rows[0]["ischeck"])
                        ckb01.Checked = true;
                    else
                        ckb01.Checked = false;
                    if ((bool)ds.Tables[1].Rows[1]["ischeck"])
                        ckb02.Checked = true;
                    else
                        ckb02.Checked = false;
                    if ((bool)ds.Tables[1].Rows[2]["ischeck"])
                        ckb03.Checked = true;
                    else
                        ckb03.Checked = false;
                }
                catch (Exception)
                {
                }
            }
        }

        
        /// <summary>
        /// Saves both cursor rows before the base refresh and grid reload, then restores them so
        /// the user's place is kept after the reload.
        /// </summary>
        protected override void FuncRefreshDataForSelected()
        {
            int rowindex = m_GridManual.Row;
            int rowindex1 = m_Tree.Row;
            base.FuncRefreshDataForSelected();

            m_GridManual.UpdateData(true, null, null);
            m_GridManual.Row = rowindex;
            m_Tree.Row = rowindex1;
        }


        /// <summary>
        /// Picks the recalculation: Update2014manual0Nofresh for RationSortID 500 with is2014, for
        /// 90023, and for _type 4 with 90022; UpdateFdCGCmanual plus a grid reload for other _type
        /// 4 projects; CalaclateAllPrice otherwise. The settings are checked before _type here, so
        /// a _type 4 project with RationSortID 90023 takes the 90023 branch.
        /// </summary>
        protected override void FuncCalcluteAll()
        {
            if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 500
                && ItemForm.m_PrjModule.m_PrjProperty.is2014)
                ItemForm.m_PrjModule.m_PrjManualSL.Update2014manual0Nofresh();
            else if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90023)
        ItemForm.m_PrjModule.m_PrjManualSL.Update2014manual0Nofresh();
            else if (ItemForm._type == 4)
                if (ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 90022)
                    ItemForm.m_PrjModule.m_PrjManualSL.Update2014manual0Nofresh();
                else
                {
            // Only this branch reloads m_GridManual itself.
            ItemForm.m_PrjModule.m_PrjManualSL.UpdateFdCGCmanual();

                    m_GridManual.UpdateData(true, null, null);
                }
            else
            ItemForm.m_PrjModule.m_PrjManualSL.CalaclateAllPrice();
        }

        /// <summary>
        /// Opens the ManualConst dialog modally on the project module. Once it closes, the grid is
        /// reloaded and CalaclateAllPrice runs, whatever the dialog result.
        /// </summary>
        private void setup_Click(object sender, ClickEventArgs e)
        {
            ZalbeRex.Dialog.ManualConst.ManualConst dlg = new ZalbeRex.Dialog.ManualConst.ManualConst();
            dlg.TheModule = ItemForm.m_PrjModule;
            dlg.ShowDialog();
            m_GridManual.UpdateData(true, null, null);
            ItemForm.m_PrjModule.m_PrjManualSL.CalaclateAllPrice();
        }

		/// <summary>
		/// Each read builds a new two-element array, with m_GridManual at index 0 and m_Tree at
		/// index 1.
		/// </summary>
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				BaseGrid[] bGrid = new BaseGrid[2]; 
				bGrid[0]=m_GridManual;
				bGrid[1]=m_Tree;
				return bGrid;
			}
		}
	}

}
