/*
 * A WinForms dialog for picking items from lists of labour, material, machine and other prices
 * into one result table. The caller gets an instance from TheDialog and sets SelectFlag, m_Filter,
 * PageVisible, gljtype and gljcode_Like. It then sets TheModule, which loads the lists and builds
 * the result columns, and finally calls ShowDialog. Double-clicking a list row copies it into
 * selectedTable and hides that source row; removing the pick shows the row again. OK swaps each
 * pick's UserData for the source row's payload before closing. The caller then reads
 * TheSelectedTable.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex;
using ZalbeRex.Function;
using ZalbeRex.Static;
using ZalbeRex.Dialog.DlgInsertDetail;
using System.Collections.Generic;

namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    public class DlgInsertDetail : BaseForm
    {
        private string _unitCode = "";
        public string unitCode
        {
            get
            {
                return _unitCode;
            }
            set
            {
                _unitCode = value;
            }
        
        }
        /// <summary>
        /// 页面类型：-1=不切换
        /// </summary>
        private int _gljtype = -1;
        /// <summary>
        /// Read by ShowDialog as an index into the tabs that PageVisible left visible. The values 1
        /// and 2 also decide whether gljcode_Like is searched in the material grid or the machine
        /// grid.
        /// </summary>
        public int gljtype
        {
            get
            {
                return _gljtype;
            }
            set
            {
                _gljtype = value;
            }
        }

        /// <summary>
        /// 定义页面后，指定的搜索对象
        /// </summary>
        private string _gljcode_Like = "";
        /// <summary>
        /// An empty value skips the search. Otherwise ShowDialog looks for it in the code column of
        /// the material or machine grid, depending on gljtype.
        /// </summary>
        public string gljcode_Like
        {
            get
            {
                return _gljcode_Like;
            }
            set
            {
                _gljcode_Like = value;
            }
        }

        public bool _isComp = false;
        public bool _isMachine = false;

        /// <summary>
        /// Only Connection reads this, once, when TheModule is set. Changes made after that do not
        /// reach the material view.
        /// </summary>
        private System.Text.StringBuilder _Filter = new System.Text.StringBuilder();
        public System.Text.StringBuilder m_Filter
        {
            get
            {
                return _Filter;
            }
            set
            {
                _Filter = value;
            }
        }

        private decimal _OldAmount = new decimal(1);

        /// <summary>
        /// Built once, when the class is first used. It is a separate instance from every dialog
        /// that TheDialog returns.
        /// </summary>
        public static DlgInsertDetail _TheDialog = new DlgInsertDetail();

        public static DlgInsertDetail TheDialog
        {
            get
            {
                // Each read builds a new dialog, so settings made on one read don't carry over to
                // the next or to _TheDialog.
                return new DlgInsertDetail();
            }
        }

        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Panel PanelBottom;
        internal System.Windows.Forms.Button ButtonUnSel;

        internal System.Windows.Forms.Button ButtonOk;
        internal System.Windows.Forms.Button ButtonCancel;
        /// <summary>
        /// Shows selectedTable. The fixed column 0 shifts the table's column indexes by one, which
        /// SelectedColsFilter depends on.
        /// </summary>
        BaseGrid m_SelectedGrid;
        private System.Windows.Forms.Panel panel1;

        internal System.Windows.Forms.Button ButtonSel;
        internal Crownwood.Magic.Controls.TabControl MagicTab;
        private Crownwood.Magic.Controls.TabPage pageFoundationRation;
        private Crownwood.Magic.Controls.TabPage PageManual;
        private Crownwood.Magic.Controls.TabPage PageMaterial;
        private Crownwood.Magic.Controls.TabPage PageMachine;
        private Crownwood.Magic.Controls.TabPage PageAssort;
        private Crownwood.Magic.Controls.TabPage pageSubPrice;
        private Crownwood.Magic.Controls.TabPage PageSemi;


        private System.Windows.Forms.Panel PanelTop;
        private System.Windows.Forms.Panel panel2;

        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel5;
        private Crownwood.Magic.Controls.TabPage pageAppendRation;

        // 创建参数查询控件...
        internal System.Windows.Forms.Label LabelFind;
        private System.Windows.Forms.GroupBox groupBox1;
        internal System.Windows.Forms.TextBox txtResult;
        internal System.Windows.Forms.CheckBox CheckBoxSoSo;
        internal System.Windows.Forms.CheckBox CheckBoxBig0;
        private Crownwood.Magic.Controls.TabPage PageOther;
        private System.Windows.Forms.TextBox TxtContext;

        /// <summary>
        /// Created with the dialog and reused on every showing. Connection docks them on the
        /// manual, material, machine and 中间单价 pages.
        /// </summary>
        private ManualSelect manualCtrl = new ManualSelect();
        private MaterialSelect materialCtrl = new MaterialSelect();
        private MachineSelect machineCtrl = new MachineSelect();
        private SemiInsertSelect semiinsertPriceSelect = new SemiInsertSelect();

        private System.ComponentModel.Container components = null;

        /// <summary>
        /// The constructor is private, so instances come only from TheDialog or _TheDialog.
        /// </summary>
        private DlgInsertDetail()
        {
            // The width is set after InitializeComponent because the grid exists only once that
            // has run.
            InitializeComponent();
            // Column 0 is fixed at 16 pixels after the designer layout has been applied.
            m_SelectedGrid.Cols[0].Width = 16;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a top panel and a bottom panel with a splitter between them. The top panel
        /// holds the tab control and a search panel on the right; the bottom panel holds the
        /// picked-items grid and the OK and Cancel buttons. The keyword box and both check boxes
        /// all feed FilterChanged, so any change refilters the current tab at once. ButtonSel
        /// starts hidden.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DlgInsertDetail));
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.PanelBottom = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.m_SelectedGrid = new ZalbeRex.BaseGrid();
            this.ButtonUnSel = new System.Windows.Forms.Button();
            this.panel5 = new System.Windows.Forms.Panel();
            this.ButtonOk = new System.Windows.Forms.Button();
            this.ButtonCancel = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.TxtContext = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.LabelFind = new System.Windows.Forms.Label();
            this.txtResult = new System.Windows.Forms.TextBox();
            this.CheckBoxBig0 = new System.Windows.Forms.CheckBox();
            this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
            this.ButtonSel = new System.Windows.Forms.Button();
            this.MagicTab = new Crownwood.Magic.Controls.TabControl();
            this.PageManual = new Crownwood.Magic.Controls.TabPage();
            this.PageMaterial = new Crownwood.Magic.Controls.TabPage();
            this.PageMachine = new Crownwood.Magic.Controls.TabPage();
            this.PageAssort = new Crownwood.Magic.Controls.TabPage();
            this.PageSemi = new Crownwood.Magic.Controls.TabPage();
            this.pageFoundationRation = new Crownwood.Magic.Controls.TabPage();
            this.pageAppendRation = new Crownwood.Magic.Controls.TabPage();
            this.pageSubPrice = new Crownwood.Magic.Controls.TabPage();
            this.PageOther = new Crownwood.Magic.Controls.TabPage();
            this.PanelTop = new System.Windows.Forms.Panel();
            this.PanelBottom.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_SelectedGrid)).BeginInit();
            this.panel5.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.PanelTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 408);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(896, 4);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // PanelBottom
            // 
            this.PanelBottom.Controls.Add(this.panel2);
            this.PanelBottom.Controls.Add(this.panel5);
            this.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PanelBottom.Location = new System.Drawing.Point(0, 412);
            this.PanelBottom.Name = "PanelBottom";
            this.PanelBottom.Size = new System.Drawing.Size(896, 154);
            this.PanelBottom.TabIndex = 3;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panel4);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(896, 122);
            this.panel2.TabIndex = 14;
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.m_SelectedGrid);
            this.panel4.Controls.Add(this.ButtonUnSel);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(896, 122);
            this.panel4.TabIndex = 15;
            // 
            // m_SelectedGrid
            // 
            this.m_SelectedGrid.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.m_SelectedGrid.AutoResize = false;
            this.m_SelectedGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
                "1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t" +
                "6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
                ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_SelectedGrid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_SelectedGrid.ExtendLastCol = true;
            this.m_SelectedGrid.GridCaption = "";
            this.m_SelectedGrid.GridName = "";
            this.m_SelectedGrid.isFresh = false;
            this.m_SelectedGrid.Location = new System.Drawing.Point(0, 0);
            this.m_SelectedGrid.Name = "m_SelectedGrid";
            this.m_SelectedGrid.ParentGrid = null;
            this.m_SelectedGrid.PrimaryKeyName = "";
            this.m_SelectedGrid.Rows.DefaultSize = 18;
            this.m_SelectedGrid.ShowCursor = true;
            this.m_SelectedGrid.Size = new System.Drawing.Size(768, 116);
            this.m_SelectedGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
                "olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
                "ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
                "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
                "e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both" +
                ";}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkD" +
                "ark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
                "total2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDa" +
                "rkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_SelectedGrid.TabIndex = 13;
            this.m_SelectedGrid.UIElement = null;
            this.m_SelectedGrid.UserData = null;
            this.m_SelectedGrid.UserData2 = null;
            this.m_SelectedGrid.UserData3 = null;
            this.m_SelectedGrid.UserData4 = null;
            // 
            // ButtonUnSel
            // 
            this.ButtonUnSel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonUnSel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonUnSel.Location = new System.Drawing.Point(792, 32);
            this.ButtonUnSel.Name = "ButtonUnSel";
            this.ButtonUnSel.Size = new System.Drawing.Size(90, 23);
            this.ButtonUnSel.TabIndex = 6;
            this.ButtonUnSel.Text = "移除(&U)";
            this.ButtonUnSel.Click += new System.EventHandler(this.ButtonRemove_Click);
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.ButtonOk);
            this.panel5.Controls.Add(this.ButtonCancel);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel5.Location = new System.Drawing.Point(0, 122);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(896, 32);
            this.panel5.TabIndex = 15;
            // 
            // ButtonOk
            // 
            this.ButtonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonOk.Location = new System.Drawing.Point(584, 7);
            this.ButtonOk.Name = "ButtonOk";
            this.ButtonOk.Size = new System.Drawing.Size(94, 23);
            this.ButtonOk.TabIndex = 10;
            this.ButtonOk.Text = "确定(&O)";
            this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
            // 
            // ButtonCancel
            // 
            this.ButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonCancel.Location = new System.Drawing.Point(720, 7);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(90, 23);
            this.ButtonCancel.TabIndex = 11;
            this.ButtonCancel.Text = "取消(&C)";
            this.ButtonCancel.Click += new System.EventHandler(this.ButtonCancel_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.TxtContext);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Controls.Add(this.ButtonSel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel1.Location = new System.Drawing.Point(768, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(128, 408);
            this.panel1.TabIndex = 16;
            // 
            // TxtContext
            // 
            this.TxtContext.BackColor = System.Drawing.SystemColors.Control;
            this.TxtContext.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TxtContext.Location = new System.Drawing.Point(24, 184);
            this.TxtContext.Multiline = true;
            this.TxtContext.Name = "TxtContext";
            this.TxtContext.ReadOnly = true;
            this.TxtContext.Size = new System.Drawing.Size(96, 160);
            this.TxtContext.TabIndex = 21;
            this.TxtContext.Text = "";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.LabelFind);
            this.groupBox1.Controls.Add(this.txtResult);
            this.groupBox1.Controls.Add(this.CheckBoxBig0);
            this.groupBox1.Controls.Add(this.CheckBoxSoSo);
            this.groupBox1.Location = new System.Drawing.Point(8, 16);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(112, 160);
            this.groupBox1.TabIndex = 19;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "查询";
            // 
            // LabelFind
            // 
            this.LabelFind.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.LabelFind.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LabelFind.Location = new System.Drawing.Point(16, 24);
            this.LabelFind.Name = "LabelFind";
            this.LabelFind.Size = new System.Drawing.Size(54, 12);
            this.LabelFind.TabIndex = 16;
            this.LabelFind.Text = "关键字:";
            this.LabelFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtResult
            // 
            this.txtResult.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtResult.Location = new System.Drawing.Point(16, 48);
            this.txtResult.Name = "txtResult";
            this.txtResult.Size = new System.Drawing.Size(83, 21);
            this.txtResult.TabIndex = 17;
            this.txtResult.Text = "";
            this.txtResult.TextChanged += new System.EventHandler(this.FilterChanged);
            // 
            // CheckBoxBig0
            // 
            this.CheckBoxBig0.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.CheckBoxBig0.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxBig0.Location = new System.Drawing.Point(16, 88);
            this.CheckBoxBig0.Name = "CheckBoxBig0";
            this.CheckBoxBig0.Size = new System.Drawing.Size(93, 19);
            this.CheckBoxBig0.TabIndex = 15;
            this.CheckBoxBig0.Text = "只显示单价>0";
            this.CheckBoxBig0.CheckedChanged += new System.EventHandler(this.FilterChanged);
            // 
            // CheckBoxSoSo
            // 
            this.CheckBoxSoSo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.CheckBoxSoSo.Checked = true;
            this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxSoSo.Location = new System.Drawing.Point(16, 120);
            this.CheckBoxSoSo.Name = "CheckBoxSoSo";
            this.CheckBoxSoSo.Size = new System.Drawing.Size(75, 19);
            this.CheckBoxSoSo.TabIndex = 18;
            this.CheckBoxSoSo.Text = "模糊查询";
            this.CheckBoxSoSo.CheckedChanged += new System.EventHandler(this.FilterChanged);
            // 
            // ButtonSel
            // 
            this.ButtonSel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonSel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonSel.Location = new System.Drawing.Point(24, 376);
            this.ButtonSel.Name = "ButtonSel";
            this.ButtonSel.Size = new System.Drawing.Size(90, 23);
            this.ButtonSel.TabIndex = 13;
            this.ButtonSel.Text = "选择(&E)";
            this.ButtonSel.Visible = false;
            this.ButtonSel.Click += new System.EventHandler(this.ButtonSel_Click);
            // 
            // MagicTab
            // 
            this.MagicTab.BoldSelectedPage = true;
            this.MagicTab.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MagicTab.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.MagicTab.Location = new System.Drawing.Point(0, 0);
            this.MagicTab.Name = "MagicTab";
            this.MagicTab.PositionTop = true;
            this.MagicTab.SelectedIndex = 0;
            this.MagicTab.SelectedTab = this.PageManual;
            this.MagicTab.Size = new System.Drawing.Size(768, 408);
            this.MagicTab.TabIndex = 11;
            this.MagicTab.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
																					   this.PageManual,
																					   this.PageMaterial,
																					   this.PageMachine,
																					   this.PageAssort,
																					   this.PageSemi,
																					   this.pageFoundationRation,
																					   this.pageAppendRation,
																					   this.pageSubPrice,
																					   this.PageOther});
            // 
            // PageManual
            // 
            this.PageManual.Location = new System.Drawing.Point(0, 0);
            this.PageManual.Name = "PageManual";
            this.PageManual.Size = new System.Drawing.Size(768, 383);
            this.PageManual.TabIndex = 0;
            this.PageManual.Title = "人工列表";
            // 
            // PageMaterial
            // 
            this.PageMaterial.Location = new System.Drawing.Point(0, 0);
            this.PageMaterial.Name = "PageMaterial";
            this.PageMaterial.Selected = false;
            this.PageMaterial.Size = new System.Drawing.Size(768, 383);
            this.PageMaterial.TabIndex = 1;
            this.PageMaterial.Title = "材料列表";
            // 
            // PageMachine
            // 
            this.PageMachine.Location = new System.Drawing.Point(0, 0);
            this.PageMachine.Name = "PageMachine";
            this.PageMachine.Selected = false;
            this.PageMachine.Size = new System.Drawing.Size(768, 383);
            this.PageMachine.TabIndex = 3;
            this.PageMachine.Title = "机械列表";
            // 
            // PageAssort
            // 
            this.PageAssort.Location = new System.Drawing.Point(0, 0);
            this.PageAssort.Name = "PageAssort";
            this.PageAssort.Selected = false;
            this.PageAssort.Size = new System.Drawing.Size(768, 383);
            this.PageAssort.TabIndex = 2;
            this.PageAssort.Title = "配合比";
            // 
            // PageSemi
            // 
            this.PageSemi.Location = new System.Drawing.Point(0, 0);
            this.PageSemi.Name = "PageSemi";
            this.PageSemi.Selected = false;
            this.PageSemi.Size = new System.Drawing.Size(768, 383);
            this.PageSemi.TabIndex = 4;
            this.PageSemi.Title = "其他项";
            // 
            // pageFoundationRation
            // 
            this.pageFoundationRation.Location = new System.Drawing.Point(0, 0);
            this.pageFoundationRation.Name = "pageFoundationRation";
            this.pageFoundationRation.Selected = false;
            this.pageFoundationRation.Size = new System.Drawing.Size(768, 383);
            this.pageFoundationRation.TabIndex = 6;
            this.pageFoundationRation.Title = "基础定额";
            // 
            // pageAppendRation
            // 
            this.pageAppendRation.Location = new System.Drawing.Point(0, 0);
            this.pageAppendRation.Name = "pageAppendRation";
            this.pageAppendRation.Selected = false;
            this.pageAppendRation.Size = new System.Drawing.Size(768, 383);
            this.pageAppendRation.TabIndex = 7;
            this.pageAppendRation.Title = "补充定额";
            // 
            // pageSubPrice
            // 
            this.pageSubPrice.Location = new System.Drawing.Point(0, 0);
            this.pageSubPrice.Name = "pageSubPrice";
            this.pageSubPrice.Selected = false;
            this.pageSubPrice.Size = new System.Drawing.Size(768, 383);
            this.pageSubPrice.TabIndex = 8;
            this.pageSubPrice.Title = "子单价";
            // 
            // PageOther
            // 
            this.PageOther.Location = new System.Drawing.Point(0, 0);
            this.PageOther.Name = "PageOther";
            this.PageOther.Selected = false;
            this.PageOther.Size = new System.Drawing.Size(768, 383);
            this.PageOther.TabIndex = 5;
            this.PageOther.Title = "中间单价(定额)";
            // 
            // PanelTop
            // 
            this.PanelTop.Controls.Add(this.MagicTab);
            this.PanelTop.Controls.Add(this.panel1);
            this.PanelTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelTop.Location = new System.Drawing.Point(0, 0);
            this.PanelTop.Name = "PanelTop";
            this.PanelTop.Size = new System.Drawing.Size(896, 408);
            this.PanelTop.TabIndex = 0;
            // 
            // DlgInsertDetail
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(896, 566);
            this.Controls.Add(this.PanelBottom);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.PanelTop);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "DlgInsertDetail";
            this.ShowInTaskbar = false;
            this.Text = "选择组成";
            this.PanelBottom.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_SelectedGrid)).EndInit();
            this.panel5.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.PanelTop.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #region 公共方法/属性
        /// <summary>
        /// Data-access objects for the four lists. Connection replaces them with new ones each time
        /// it runs, and each is bound to the current module.
        /// </summary>
        PrjManual manualAcc = null;
        PrjMaterialDetail material = null;
        PrjMachineMain machine = null;
        PrjSemiInsertPrice semiInsert = null;
        /// <summary>
        /// Has no columns until TheModule is set. Every pick handler writes into it, and ShowDialog
        /// empties it at the start of each showing.
        /// </summary>
        DataTable selectedTable = new DataTable();
        /// <summary>
        /// 最后形成的结果集
        /// </summary>
        public DataTable TheSelectedTable
        {
            // This is the same table the dialog fills, not a copy. The next ShowDialog clears it,
            // so the caller must read it before showing the dialog again.
            get
            {
                return selectedTable;
            }
        }

        public int PageVisible
        {
            set
            {
                // -1 leaves the current tabs as they are. Any other value first restores all nine
                // pages in their fixed order, then drops each page whose flag bit is clear, so
                // visible tabs keep that order and repeated sets don't accumulate.
                if (-1 == value)
                {
                    return;
                }
                MagicTab.TabPages.Clear();
                MagicTab.TabPages.Add(PageManual);
                MagicTab.TabPages.Add(PageMaterial);
                MagicTab.TabPages.Add(PageMachine);
                MagicTab.TabPages.Add(PageAssort);
                MagicTab.TabPages.Add(PageSemi);
                MagicTab.TabPages.Add(pageFoundationRation);
                MagicTab.TabPages.Add(pageAppendRation);
                MagicTab.TabPages.Add(pageSubPrice);
                MagicTab.TabPages.Add(PageOther);
                // The value is a ShowPageFlag bit mask. If only the Manual and Machine bits are
                // set, two tabs remain, the machine tab lands at index 1, and a gljtype of 1 then
                // selects the machine tab.
                if ((value & ShowPageFlag.Manual) == 0)
                {
                    MagicTab.TabPages.Remove(PageManual);
                }
                if ((value & ShowPageFlag.Meterial) == 0)
                {
                    MagicTab.TabPages.Remove(PageMaterial);
                }
                if ((value & ShowPageFlag.Machine) == 0)
                {
                    MagicTab.TabPages.Remove(PageMachine);
                }
                if ((value & ShowPageFlag.Assort) == 0)
                {
                    MagicTab.TabPages.Remove(PageAssort);
                }
                if ((value & ShowPageFlag.Semi) == 0)
                {
                    MagicTab.TabPages.Remove(PageSemi);
                }

                if ((value & ShowPageFlag.FoundationRation) == 0)
                {
                    MagicTab.TabPages.Remove(pageFoundationRation);
                }

                if ((value & ShowPageFlag.AppendRation) == 0)
                {
                    MagicTab.TabPages.Remove(pageAppendRation);
                }

                if ((value & ShowPageFlag.SubPrice) == 0)
                {
                    MagicTab.TabPages.Remove(pageSubPrice);
                }

                if ((value & ShowPageFlag.Other) == 0)
                {
                    MagicTab.TabPages.Remove(PageOther);
                }
            }
        }

        /// <summary>
        /// Passed to UpdateData on each list grid when Connection runs. Its gljCode is copied into
        /// parentGljCode on every pick.
        /// </summary>
        StructForSelect _StructForSelect;
        /// <summary>
        /// _StructForSelect属性，主要控制主材以及组织的过滤，
        /// 隐藏相关的列，默认值不显示分包，非组合。
        /// </summary>
        public StructForSelect SelectFlag
        {
            get
            {
                return _StructForSelect;
            }
            set
            {
                _StructForSelect = value;
            }
        }

        /// <summary>
        /// 已选择的结果集，隐藏哪些列。默认全部显示
        /// </summary>
        public StructSelectedColsFilter SelectedColsFilter
        {
            set
            {
                // Indexes 2 to 9 follow the column order built in Connection, shifted by the fixed
                // column 0. Columns are hidden by width 0, and passing true later does not widen
                // them again.
                if (!value.ShowID) m_SelectedGrid.Cols[2].Width = 0;
                if (!value.ShowName) m_SelectedGrid.Cols[3].Width = 0;
                if (!value.ShowUnit) m_SelectedGrid.Cols[4].Width = 0;
                if (!value.ShowPrice) m_SelectedGrid.Cols[5].Width = 0;
                if (!value.ShowAmount) m_SelectedGrid.Cols[7].Width = 0;
                if (!value.ShowType) m_SelectedGrid.Cols[8].Width = 0;
                if (!value.ShowEdrl) m_SelectedGrid.Cols[9].Width = 0;
            }
        }



        System.Data.SqlClient.SqlConnection _conn = null;

        private PrjModuleFoundation _TheModule = null;

        public PrjModuleFoundation TheModule
        {
            get
            {
                return _TheModule;
            }
            set
            {
                _TheModule = value;
                // Setting the module rebuilds every list and adds the result columns through
                // Connection. SelectFlag and m_Filter are read there, so they must be set first. A
                // second set adds the same column names again, and DataTable rejects that with an
                // exception.
                Connection = value.FConnection;
            }
        }






        /// <summary>
        /// Runs only from the TheModule setter. For each of the four lists it follows the same
        /// steps: a new access object, the captions, the module, then InitialBaseGrid, UpdateData
        /// with SelectFlag, BindData, read-only columns and docking onto the page. After that it
        /// hooks the double-click handlers and builds the schema of the result table.
        /// </summary>
        private System.Data.SqlClient.SqlConnection Connection
        {
            get
            {
                return _conn;
            }
            set
            {
                _conn = value;
                manualAcc = new PrjManual();
                manualAcc.GridCaption = "编号|名称|Spell|单位|备注";
                manualAcc.TheModuleFoundation = _TheModule;
                manualCtrl.GridManual.InitialBaseGrid(null, manualAcc);
                manualCtrl.GridManual.UpdateData(true, SelectFlag,null);
                manualCtrl.GridManual.GridName = this.Name + "_选择人工_foundation";
                manualCtrl.GridManual.BindData(null);
                manualCtrl.Dock = System.Windows.Forms.DockStyle.Fill;

                // Every list column is made read-only, so a double-click always adds a pick and
                // never starts an edit.
                for (int i = 0; i < manualCtrl.GridManual.Cols.Count; ++i) manualCtrl.GridManual.Cols[i].AllowEditing = false;
                PageManual.Controls.Add(manualCtrl);

                material = new PrjMaterialDetail();
                material.GridCaption = "代号|名称|材料类别|型号|Spell|单位|价格|备注";
                material.TheModuleFoundation = _TheModule;
                materialCtrl.MaterialGrid.InitialBaseGrid(null, material);
                materialCtrl.MaterialGrid.UpdateData(true, SelectFlag,null);
                materialCtrl.MaterialGrid.GridName = this.Name + "_选择材料_foundation";
                materialCtrl.MaterialGrid.BindData(null);
                // The list is filtered through its DataTable's default view, so the rows the grid
                // shows come from that view.
                System.Data.DataTable tb = (System.Data.DataTable)materialCtrl.MaterialGrid.DataSource;
                // The filter is a DataView RowFilter expression, and it applies only to the
                // material list's default view.
                if (m_Filter.Length > 0)
                    tb.DefaultView.RowFilter = m_Filter.ToString();
                materialCtrl.Dock = System.Windows.Forms.DockStyle.Fill;

                for (int i = 0; i < materialCtrl.MaterialGrid.Cols.Count; ++i) materialCtrl.MaterialGrid.Cols[i].AllowEditing = false;
                PageMaterial.Controls.Add(materialCtrl);

                machine = new PrjMachineMain();
                machine.GridCaption = "代号|名称|Spell|单位|规格名称|规格|备注";
                machine.TheModuleFoundation = _TheModule;
                machineCtrl.MachineGrid.InitialBaseGrid(null, machine);
                machineCtrl.MachineGrid.UpdateData(true, SelectFlag,null);
                machineCtrl.MachineGrid.GridName = this.Name + "选择机械_foundation";
                machineCtrl.MachineGrid.BindData(null);
                machineCtrl.Dock = System.Windows.Forms.DockStyle.Fill;


                for (int i = 0; i < machineCtrl.MachineGrid.Cols.Count; ++i) machineCtrl.MachineGrid.Cols[i].AllowEditing = false;
                PageMachine.Controls.Add(machineCtrl);

                semiInsert = new PrjSemiInsertPrice();
                semiInsert.TheModuleFoundation = _TheModule;
                semiinsertPriceSelect.SemiInsertGrid.InitialBaseGrid(null, semiInsert);
                semiinsertPriceSelect.SemiInsertGrid.UpdateData(true, SelectFlag,null);
                semiinsertPriceSelect.SemiInsertGrid.BindData(null);
                semiinsertPriceSelect.SemiInsertGrid.GridName = this.Name + "SemiPrice_foundation";
                // This grid is made read-only as a whole, instead of column by column like the
                // other three lists.
                semiinsertPriceSelect.SemiInsertGrid.AllowEditing = false;
                semiinsertPriceSelect.Dock = System.Windows.Forms.DockStyle.Fill;
                PageOther.Controls.Add(semiinsertPriceSelect);

                // A double-click on any list adds its current row to the result. Double-clicking
                // the result grid removes a pick, and BeforeEdit decides which result rows may be
                // edited.
                manualCtrl.GridManual.DoubleClick += new EventHandler(GridManual_DoubleClick);
                materialCtrl.MaterialGrid.DoubleClick += new EventHandler(MaterialGrid_DoubleClick);
                machineCtrl.MachineGrid.DoubleClick += new EventHandler(MachineGrid_DoubleClick);
                semiinsertPriceSelect.SemiInsertGrid.DoubleClick += new EventHandler(SemiInsertGrid_DoubleClick);
                m_SelectedGrid.BeforeEdit += new C1.Win.C1FlexGrid.RowColEventHandler(m_SelectedGrid_BeforeEdit);
                m_SelectedGrid.DoubleClick += new EventHandler(m_SelectedGrid_DoubleClick);
                #region 设置对话框中除了各个种类计价之外的其他计价结果显示列表
                DataColumn dcParentGljCode = new DataColumn("parentGljCode", System.Type.GetType("System.String"), "");
                selectedTable.Columns.Add(dcParentGljCode);
                //代号
                DataColumn dc1 = new DataColumn("代号", System.Type.GetType("System.String"), "");
                selectedTable.Columns.Add(dc1);
                //名称
                DataColumn dc2 = new DataColumn("名称", System.Type.GetType("System.String"), "");
                selectedTable.Columns.Add(dc2);
                //单位
                DataColumn dc3 = new DataColumn("单位", System.Type.GetType("System.String"), "");
                selectedTable.Columns.Add(dc3);
                //预算单价
                DataColumn dc4 = new DataColumn("预算单价", System.Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(dc4);
                //基价
                DataColumn dc5 = new DataColumn("基价", System.Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(dc5);
                //数量
                DataColumn dc6 = new DataColumn("数量", System.Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(dc6);
                //类型
                DataColumn dc7 = new DataColumn("类型", System.Type.GetType("System.Int32"), "");
                selectedTable.Columns.Add(dc7);
                DataColumn dc8 = new DataColumn("额定容量", System.Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(dc8);
                DataColumn _GljType = new DataColumn("GljType", System.Type.GetType("System.Int32"), "");
                selectedTable.Columns.Add(_GljType);
                DataColumn dcUserData = new DataColumn("UserData", System.Type.GetType("System.Object"), "");
                selectedTable.Columns.Add(dcUserData);
                // The eleven captions pair with the eleven columns added above, in the same order.
                m_SelectedGrid.GridCaption = "parentGljCode|代号|名称|单位|price|limitprice|数量|Type|EDRL|GljType|UserData";
                m_SelectedGrid.GridName = this.Name + "已选表格";
                m_SelectedGrid.BindData(selectedTable);
                m_SelectedGrid.Cols["代号"].AllowEditing = false;
                m_SelectedGrid.Cols["名称"].AllowEditing = false;
                m_SelectedGrid.Cols["单位"].AllowEditing = false;
                m_SelectedGrid.Cols["预算单价"].AllowEditing = false;
                m_SelectedGrid.Cols["基价"].AllowEditing = false;
                // 类型 stays editable and shows names from the fee-kind dictionary in place of the
                // stored integer codes.
                m_SelectedGrid.Cols["类型"].DataMap = ZalbeRex.Static.FetchFeeSort.TheFeeKindDefine.dic;
                m_SelectedGrid.Cols["额定容量"].AllowEditing = false;
                m_SelectedGrid.Cols["GljType"].AllowEditing = false;
                // These three columns hold bookkeeping values and are hidden with width 0 rather
                // than removed, so the handlers can still read and write them.
                m_SelectedGrid.Cols["parentGljCode"].Width = 0;
                m_SelectedGrid.Cols["UserData"].Width = 0;
                m_SelectedGrid.Cols["GljType"].Width = 0;
                #endregion
            }
        }





        /// <summary>
        /// Copies the list's current row into a new result row. The Prj…Cols constants count from
        /// the first data column, so ColFixed is added to each one to get the grid column index.
        /// </summary>
        private void GridManual_DoubleClick(object sender, EventArgs e)
        {
            int iFlex = manualCtrl.GridManual.ColFixed;
            int r = manualCtrl.GridManual.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = SelectFlag.gljCode;
            // The source grid Row object itself is stored, so the pick can later show that row
            // again.
            row["UserData"] = manualCtrl.GridManual.Rows[manualCtrl.GridManual.Row];
            row["GljType"] = ZalbeRex.Static.GljType.Manual;
            row["代号"] = manualCtrl.GridManual[r, iFlex + PrjManualCols.GljCode];
            row["名称"] = manualCtrl.GridManual[r, iFlex + PrjManualCols.Name];
            row["单位"] = manualCtrl.GridManual[r, iFlex + PrjManualCols.Unit];
            // Every pick starts with quantity 1. 类型 and GljType get the same code per list:
            // material 2, machine 4, other prices 64.
            row["数量"] = 1;
            row["类型"] = 1;
            selectedTable.Rows.Add(row);
            ((C1.Win.C1FlexGrid.Row)row["UserData"]).Visible = false;
            m_SelectedGrid.BindData(selectedTable);
        }


        /// <summary>
        /// Same steps as the manual handler, but the GljType is the literal 2 instead of an enum
        /// member, and the price column is copied as well.
        /// </summary>
        private void MaterialGrid_DoubleClick(object sender, EventArgs e)
        {
            int iFlex = materialCtrl.MaterialGrid.ColFixed;
            int r = materialCtrl.MaterialGrid.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = SelectFlag.gljCode;
            row["UserData"] = materialCtrl.MaterialGrid.Rows[materialCtrl.MaterialGrid.Row];
            row["代号"] = materialCtrl.MaterialGrid[r, iFlex + PrjMaterialDetailCols.ColGLjCode];
            row["GljType"] = 2;
            row["名称"] = materialCtrl.MaterialGrid[r, iFlex + PrjMaterialDetailCols.ColName];
            row["单位"] = materialCtrl.MaterialGrid[r, iFlex + PrjMaterialDetailCols.ColUnit];
            // Only material picks copy a price. The other lists leave 预算单价 null.
            row["预算单价"] = materialCtrl.MaterialGrid[r, iFlex + PrjMaterialDetailCols.ColPrice];
            row["数量"] = 1;
            row["类型"] = 2;

            selectedTable.Rows.Add(row);
            ((C1.Win.C1FlexGrid.Row)row["UserData"]).Visible = false;
            m_SelectedGrid.BindData(selectedTable);
        }


        /// <summary>
        /// Same steps as the manual handler, with GljType and 类型 both set to 4.
        /// </summary>
        private void MachineGrid_DoubleClick(object sender, EventArgs e)
        {
            int iFlex = machineCtrl.MachineGrid.ColFixed;
            int r = machineCtrl.MachineGrid.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = SelectFlag.gljCode;
            row["UserData"] = machineCtrl.MachineGrid.Rows[machineCtrl.MachineGrid.Row];
            row["GljType"] = 4;
            row["代号"] = machineCtrl.MachineGrid[r, iFlex + PrjMachineMainCols.GLJCode];
            row["名称"] = machineCtrl.MachineGrid[r, iFlex + PrjMachineMainCols.Name];
            row["单位"] = machineCtrl.MachineGrid[r, iFlex + PrjMachineMainCols.Unit];
            row["数量"] = 1;
            row["类型"] = 4;
            selectedTable.Rows.Add(row);
            ((C1.Win.C1FlexGrid.Row)row["UserData"]).Visible = false;
            m_SelectedGrid.BindData(selectedTable);
        }

        /// <summary>
        /// Takes 代号 from the PriceCode column of the other-price list and tags the pick with 64.
        /// </summary>
        private void SemiInsertGrid_DoubleClick(object sender, EventArgs e)
        {
            int iFlex = semiinsertPriceSelect.SemiInsertGrid.ColFixed;
            int r = semiinsertPriceSelect.SemiInsertGrid.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = SelectFlag.gljCode;
            row["UserData"] = semiinsertPriceSelect.SemiInsertGrid.Rows[semiinsertPriceSelect.SemiInsertGrid.Row];
            row["GljType"] = 64;
            row["代号"] = semiinsertPriceSelect.SemiInsertGrid[r, iFlex + PrjSemiInsertPriceCols.PriceCode];
            row["名称"] = semiinsertPriceSelect.SemiInsertGrid[r, iFlex + PrjSemiInsertPriceCols.Name];
            row["数量"] = 1;
            row["单位"] = semiinsertPriceSelect.SemiInsertGrid[r, iFlex + PrjSemiInsertPriceCols.Unit];
            row["类型"] = 64;
            selectedTable.Rows.Add(row);
            ((C1.Win.C1FlexGrid.Row)row["UserData"]).Visible = false;
            m_SelectedGrid.BindData(selectedTable);
        }

        #endregion

        #region 定额类型选择按钮
        private void ButtonSel_Click(object sender, System.EventArgs e)
        {
            
        }

        #endregion

        #region 已选结果集操作方法
        /// <summary>
        /// Shared by the remove button, the result-grid double-click and the clearing loop in
        /// ShowDialog, so every path that drops a pick also shows its source row again.
        /// </summary>
        private void RemoveSelectedRows(DataRow _row)
        {
            try
            {
                // The source row is shown again before the pick is dropped. If that fails, the row
                // is still removed from selectedTable.
                if (_row["UserData"] != System.DBNull.Value)
                    ((C1.Win.C1FlexGrid.Row)_row["UserData"]).Visible = true;
            }
            catch (System.Exception _e)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(_e, null);
            }
            selectedTable.Rows.Remove(_row);
        }

        private void m_SelectedGrid_DoubleClick(object sender, EventArgs e)
        {
            try
            {
                // Double-click removes a pick only on read-only columns, so double-clicking into
                // 数量 or 类型 to edit doesn't delete the row.
                if (m_SelectedGrid.Cols[m_SelectedGrid.Col].AllowEditing) return;
                // A grid row maps to a table row by subtracting the fixed rows. With one fixed
                // row, grid row 2 is table row 1. This holds only while the grid shows
                // selectedTable in its own row order.
                System.Data.DataRow row =
                    selectedTable.Rows[m_SelectedGrid.Row - m_SelectedGrid.Rows.Fixed];
                RemoveSelectedRows(row);
            }
            catch (System.Exception _e)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(_e, null);
            }
        }

        private void ButtonRemove_Click(object sender, System.EventArgs e)
        {
            try
            {
                // With no valid selection the last row is taken. With one fixed row and three
                // picks, Rows.Count is 4, so Row becomes 3 and the table index 2. With nothing
                // picked the index is -1, and the exception goes to the handler.
                if (!this.m_SelectedGrid.IsSelectionValid()) m_SelectedGrid.Row = this.m_SelectedGrid.Rows.Count - this.m_SelectedGrid.Rows.Fixed;
                System.Data.DataRow row =
                    selectedTable.Rows[this.m_SelectedGrid.Row - this.m_SelectedGrid.Rows.Fixed];
                RemoveSelectedRows(row);
            }
            catch (System.Exception _e)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(_e, null);
            }
        }

        /// <summary>
        /// Runs before any cell of the result grid is edited.
        /// </summary>
        private void m_SelectedGrid_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            try
            {
                // The edit is blocked only when the row's GljType value parses to 0. A null or
                // non-numeric value throws, the exception goes to the handler, and the edit goes
                // ahead.
                int _GljType = int.Parse(m_SelectedGrid[e.Row, "GljType"].ToString());
                if (_GljType == 0) e.Cancel = true;
            }
            catch (System.Exception _e)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(_e, null);
            }
        }


        /// <summary>
        /// 选择，
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonOk_Click(object sender, System.EventArgs e)
        {
            // DialogResult is set before Close so the caller sees OK.
            DialogResult = DialogResult.OK;
            // Rows whose UserData is already DBNull are skipped, so a pick with no source row is
            // left as it is.
            foreach (System.Data.DataRow dr in selectedTable.Rows)
            {
                if (dr["UserData"] == System.DBNull.Value) continue;
                C1.Win.C1FlexGrid.Row _OldRow = (C1.Win.C1FlexGrid.Row)dr["UserData"];
                // Rows hidden on pick are shown again here, because confirming ends the selection
                // and the lists stay loaded for the next showing.
                _OldRow.Visible = true;
                // On confirm, each result row's UserData stops holding the source grid row and
                // takes that row's own UserData, or DBNull when it has none. The source row's
                // UserData is then cleared, so callers get the payload object and not the grid
                // row.
                dr["UserData"] = (_OldRow.UserData == null) ? System.DBNull.Value : _OldRow.UserData;
                _OldRow.UserData = null;
            }
            // Close ends the modal loop. DoEvents then processes the messages that are still
            // queued.
            Close();
            System.Windows.Forms.Application.DoEvents();
        }
        #endregion

        #region 禁用窗体控制
        /// <summary>
        /// 模态化显示窗口
        /// </summary>
        public void ShowDialog()
        {
            // Only lists on visible tabs are reloaded each time the dialog is shown.
            if (MagicTab.TabPages.Contains(PageManual))
                manualCtrl.UpdateData(true);

            if (MagicTab.TabPages.Contains(PageMaterial))
                materialCtrl.UpdateData(true);

            if (MagicTab.TabPages.Contains(PageMachine))
                machineCtrl.UpdateData(true);

            // gljtype selects the tab first, so the search below runs in a grid on a tab that is
            // already showing.
            if (_gljtype != -1)  //如果有指定，设置他的类型
            {
                // The index counts only the tabs left by PageVisible. So 1 means the material list
                // and 2 the machine list only while the manual, material and machine tabs are all
                // shown in that order.
                MagicTab.SelectedIndex = _gljtype;
                if (!_gljcode_Like.Equals(""))   //如果设置了搜索对象
                {
                    if (_gljtype == 1)   //材料
                    {
                        int iFlex = materialCtrl.MaterialGrid.ColFixed;
                        // The search starts at the first data row in the code column, and the row
                        // it finds becomes the current row.
                        int r = materialCtrl.MaterialGrid.FindRow(_gljcode_Like, materialCtrl.MaterialGrid.Rows.Fixed, iFlex + PrjMaterialDetailCols.ColGLjCode, false);
                        materialCtrl.MaterialGrid.Row = r;
                    }
                    if (_gljtype == 2)  //机械
                    {
                        int iFlex = machineCtrl.MachineGrid.ColFixed;
                        int r = machineCtrl.MachineGrid.FindRow(_gljcode_Like, machineCtrl.MachineGrid.Rows.Fixed, iFlex + PrjMachineMainCols.GLJCode, false);
                        machineCtrl.MachineGrid.Row = r;
                    }
                }
            }

            // Earlier picks are cleared in reverse so that removing a row doesn't shift the
            // indexes still to be visited. A row that throws is skipped so the rest are still
            // cleared and their source rows shown again.
            for (int i = selectedTable.Rows.Count - 1; i >= 0; --i)
            {
                try
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
                catch (System.Exception)
                {
                }
            }
            // This method hides Form.ShowDialog rather than overriding it. A call through a Form
            // reference skips the reloading and clearing above.
            base.ShowDialog();
        }
        #endregion

        #region 过滤查询
        private void FilterChanged(object sender, System.EventArgs e)
        {
            // The keyword is trimmed. The two check boxes pass the price-above-zero flag and the
            // fuzzy-match flag.
            ZalbeRex.Dialog.DlgInsertDetail.PageBaseWithFilter CurrentPage = GetCurrentPage();
            // The filter reaches only the selected tab's PageBaseWithFilter control. Tabs without
            // one ignore keyword and price changes.
            if (CurrentPage == null) return;
            CurrentPage.FilterGrid(txtResult.Text.Trim(), CheckBoxBig0.Checked, CheckBoxSoSo.Checked);
        }

        /// <summary>
        /// Returns the first PageBaseWithFilter control on the selected tab, or null when that tab
        /// has none.
        /// </summary>
        public ZalbeRex.Dialog.DlgInsertDetail.PageBaseWithFilter GetCurrentPage()
        {
            Crownwood.Magic.Controls.TabPage _properties = MagicTab.SelectedTab;
            foreach (System.Windows.Forms.UserControl pe in _properties.Controls)
                if (pe is ZalbeRex.Dialog.DlgInsertDetail.PageBaseWithFilter)
                    return (pe as ZalbeRex.Dialog.DlgInsertDetail.PageBaseWithFilter);
            return null;
        }
        #endregion

        /// <summary>
        /// ButtonCancel has DialogResult.Cancel, so clicking it closes the modal form by itself;
        /// this handler only processes pending messages. The picks and their hidden source rows
        /// stay as they are until the next ShowDialog clears them.
        /// </summary>
        private void ButtonCancel_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.Application.DoEvents();
        }
    }
}
