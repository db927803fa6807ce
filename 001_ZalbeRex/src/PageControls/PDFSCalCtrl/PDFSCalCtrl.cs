/*
 * Builds a three-tab page for electricity, water and wind price calculation, binding grids and
 * trees to the tables held by the form's project module. LoadInitial must run first: it attaches
 * each grid or tree to its module table, names it, adds toolbars and makes each tree the
 * ParentGrid of its parameter and machine grids. DataFromSource2UI then reloads and rebinds the
 * electricity grids and both trees. DataFromUI2Source writes the manual total, the manual flag and
 * the memo back to the electricity table reached through _PrjDtree. When the form's _type is 4,
 * the wind tab is removed entirely.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Drawing.Printing;
using C1.Win.C1FlexGrid;
using VbLibrary;
using ZalbeRex.Function;
using ZalbeRex.Static ;
using ZalbeRex.PrjDfShui;

using TreeDataRow = System.Windows.Forms.TreeNode;

using ZalbeRex.PageControls; using ZalbeRex.Enum;
namespace ZalbeRex.PageControls.PDFSCalCtrl
{
    public class PDFSCalCtrl : PageControlBase
    {
        // Tab标签组件
    
        public Crownwood.Magic.Controls.TabControl CrownWoodMain;
        /// <summary>
        /// The three tab pages are added in the order D, S, F, so the electricity tab is first and
        /// selected by default.
        /// </summary>
        private Crownwood.Magic.Controls.TabPage CrownWood_D;
        private Crownwood.Magic.Controls.TabPage CrownWood_F;
        private Crownwood.Magic.Controls.TabPage CrownWood_S;
        private Panel pnlDFS_DPar;
        // 水 风 电价计算 标准用法参数
        public BaseGrid m_DPar_grid;
        // 柴油机俄组件
        public BaseGrid m_DMachine_grid;
        // 风价树形图
        private Panel pnlF;
        public BaseTree m_FCal_tree;
        private Splitter splitter2;
        private Panel pnlFpar;
        public BaseGrid m_FPar_grid;
        private Splitter splitter3;
        private Panel pnlF_MachineKYJ;
        public BaseGrid m_FMachineKYJ_grid;
        private Splitter splitter4;
        // 风价水泵
        public BaseGrid m_FMachineSB_grid;
        private Splitter splitter5;
        // 水价计算树形图部分
        private Panel pnlSTree;
        // 吨水风价计算
        public BaseTree m_SCal_tree;
        // 水价计算
        private Panel pnlSPar;
        public BaseGrid m_SPar_grid;
        // 水价计算 水泵
        private Splitter splitter6;
        // 电价水泵
        public BaseGrid m_SMachine_grid;
        private Panel pnlDMachine;
        private Panel pnlFSB;
        private Label label1;
        private Panel pnltopD;
        private Label label2;
        /// <summary>
        /// When checked, the total electricity fee is typed by hand in txtEndDnum; when unchecked,
        /// that box is disabled and filled from the computed _DFeeAll row.
        /// </summary>
        private CheckBox ckbIsbyhand;
        private Splitter splitter1;
        private Label label3;
        private Label lblFtree;
        private Label lblFpar;
        private Label lblWindmachine;
        private Label lblWatermachine;
        private Label label4;
        private Label label6;
        private Panel pnlSSB;
        /// <summary>
        /// Holds the total electricity fee that DataFromUI2Source parses into _PrjDtree.TotolDfee;
        /// editable only while ckbIsbyhand is checked.
        /// </summary>
        private VEditBox txtEndDnum;
        private Button btnComuptebasePrice;
        private Label label7;
        private Panel panel1;
        private Splitter splitter7;
        /// <summary>
        /// Electricity memo; besides being saved through _PrjDtree, every text change is also
        /// written straight to the database by RtxtMemoD_TextChanged.
        /// </summary>
        private RichTextBox RtxtMemoD;
        private Label lblSmemo;
        private Panel pnlSMemo;
        private RichTextBox RtxtSMemo;
        private Panel pnlFmemo;
        private RichTextBox rtxFmemo;
        private Panel pnlDMachineToolBar;
        //***************************************************************************************
        private ZalbeRex.PrjDfShui.PrjDnotgrid _PrjDtree
        {
            get
            {
                // Nothing is cached: each access goes through ItemForm, so it follows whatever
                // module the form currently holds.
                return ItemForm.m_PrjModule.m_PrjDTree;
            }
        }
        //***************************************************************************************
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        //***************************************************************************************
        public PDFSCalCtrl()
        {
            InitializeComponent();


            // Runs after InitializeComponent so the control tree already exists when it is handed
            // to ChangeUserControlUI.
            SpecialInitial();

        }
//***************************************************************************************
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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
//***************************************************************************************
        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        this.CrownWoodMain = new Crownwood.Magic.Controls.TabControl();
        this.CrownWood_D = new Crownwood.Magic.Controls.TabPage();
        this.splitter1 = new System.Windows.Forms.Splitter();
        this.pnlDMachine = new System.Windows.Forms.Panel();
        this.m_DMachine_grid = new ZalbeRex.BaseGrid();
        this.label3 = new System.Windows.Forms.Label();
        this.pnlDMachineToolBar = new System.Windows.Forms.Panel();
        this.pnlDFS_DPar = new System.Windows.Forms.Panel();
        this.RtxtMemoD = new System.Windows.Forms.RichTextBox();
        this.label7 = new System.Windows.Forms.Label();
        this.splitter7 = new System.Windows.Forms.Splitter();
        this.panel1 = new System.Windows.Forms.Panel();
        this.m_DPar_grid = new ZalbeRex.BaseGrid();
        this.pnltopD = new System.Windows.Forms.Panel();
        this.btnComuptebasePrice = new System.Windows.Forms.Button();
        this.txtEndDnum = new VbLibrary.VEditBox();
        this.ckbIsbyhand = new System.Windows.Forms.CheckBox();
        this.label2 = new System.Windows.Forms.Label();
        this.label1 = new System.Windows.Forms.Label();
        this.CrownWood_S = new Crownwood.Magic.Controls.TabPage();
        this.pnlSSB = new System.Windows.Forms.Panel();
        this.m_SMachine_grid = new ZalbeRex.BaseGrid();
        this.label6 = new System.Windows.Forms.Label();
        this.splitter6 = new System.Windows.Forms.Splitter();
        this.pnlSPar = new System.Windows.Forms.Panel();
        this.pnlSMemo = new System.Windows.Forms.Panel();
        this.RtxtSMemo = new System.Windows.Forms.RichTextBox();
        this.m_SPar_grid = new ZalbeRex.BaseGrid();
        this.lblSmemo = new System.Windows.Forms.Label();
        this.splitter5 = new System.Windows.Forms.Splitter();
        this.pnlSTree = new System.Windows.Forms.Panel();
        this.m_SCal_tree = new ZalbeRex.BaseTree();
        this.label4 = new System.Windows.Forms.Label();
        this.CrownWood_F = new Crownwood.Magic.Controls.TabPage();
        this.pnlFSB = new System.Windows.Forms.Panel();
        this.m_FMachineSB_grid = new ZalbeRex.BaseGrid();
        this.lblWatermachine = new System.Windows.Forms.Label();
        this.splitter4 = new System.Windows.Forms.Splitter();
        this.pnlF_MachineKYJ = new System.Windows.Forms.Panel();
        this.m_FMachineKYJ_grid = new ZalbeRex.BaseGrid();
        this.lblWindmachine = new System.Windows.Forms.Label();
        this.splitter3 = new System.Windows.Forms.Splitter();
        this.pnlFpar = new System.Windows.Forms.Panel();
        this.pnlFmemo = new System.Windows.Forms.Panel();
        this.rtxFmemo = new System.Windows.Forms.RichTextBox();
        this.m_FPar_grid = new ZalbeRex.BaseGrid();
        this.lblFpar = new System.Windows.Forms.Label();
        this.splitter2 = new System.Windows.Forms.Splitter();
        this.pnlF = new System.Windows.Forms.Panel();
        this.m_FCal_tree = new ZalbeRex.BaseTree();
        this.lblFtree = new System.Windows.Forms.Label();
        this.CrownWood_D.SuspendLayout();
        this.pnlDMachine.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_DMachine_grid)).BeginInit();
        this.pnlDFS_DPar.SuspendLayout();
        this.panel1.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_DPar_grid)).BeginInit();
        this.pnltopD.SuspendLayout();
        this.CrownWood_S.SuspendLayout();
        this.pnlSSB.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_SMachine_grid)).BeginInit();
        this.pnlSPar.SuspendLayout();
        this.pnlSMemo.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_SPar_grid)).BeginInit();
        this.pnlSTree.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_SCal_tree)).BeginInit();
        this.CrownWood_F.SuspendLayout();
        this.pnlFSB.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_FMachineSB_grid)).BeginInit();
        this.pnlF_MachineKYJ.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_FMachineKYJ_grid)).BeginInit();
        this.pnlFpar.SuspendLayout();
        this.pnlFmemo.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_FPar_grid)).BeginInit();
        this.pnlF.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.m_FCal_tree)).BeginInit();
        this.SuspendLayout();
        // 
        // CrownWoodMain
        // 
        this.CrownWoodMain.Dock = System.Windows.Forms.DockStyle.Fill;
        this.CrownWoodMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
        this.CrownWoodMain.Location = new System.Drawing.Point(0, 0);
        this.CrownWoodMain.Name = "CrownWoodMain";
        this.CrownWoodMain.PositionTop = true;
        this.CrownWoodMain.SelectedIndex = 0;
        this.CrownWoodMain.SelectedTab = this.CrownWood_D;
        this.CrownWoodMain.Size = new System.Drawing.Size(696, 480);
        this.CrownWoodMain.TabIndex = 0;
        this.CrownWoodMain.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.CrownWood_D,
            this.CrownWood_S,
            this.CrownWood_F});
        this.CrownWoodMain.SelectionChanged += new System.EventHandler(this.CrownWoodMain_SelectionChanged);
        // 
        // CrownWood_D
        // 
        this.CrownWood_D.Controls.Add(this.splitter1);
        this.CrownWood_D.Controls.Add(this.pnlDMachine);
        this.CrownWood_D.Controls.Add(this.pnlDFS_DPar);
        this.CrownWood_D.Location = new System.Drawing.Point(0, 0);
        this.CrownWood_D.Name = "CrownWood_D";
        this.CrownWood_D.Size = new System.Drawing.Size(696, 455);
        this.CrownWood_D.TabIndex = 0;
        this.CrownWood_D.Title = "电价计算";
        // 
        // splitter1
        // 
        this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
        this.splitter1.Location = new System.Drawing.Point(0, 320);
        this.splitter1.Name = "splitter1";
        this.splitter1.Size = new System.Drawing.Size(696, 3);
        this.splitter1.TabIndex = 11;
        this.splitter1.TabStop = false;
        // 
        // pnlDMachine
        // 
        this.pnlDMachine.Controls.Add(this.m_DMachine_grid);
        this.pnlDMachine.Controls.Add(this.label3);
        this.pnlDMachine.Controls.Add(this.pnlDMachineToolBar);
        this.pnlDMachine.Dock = System.Windows.Forms.DockStyle.Fill;
        this.pnlDMachine.Location = new System.Drawing.Point(0, 320);
        this.pnlDMachine.Name = "pnlDMachine";
        this.pnlDMachine.Size = new System.Drawing.Size(696, 135);
        this.pnlDMachine.TabIndex = 8;
        // 
        // m_DMachine_grid
        // 
        this.m_DMachine_grid.AutoResize = false;
        this.m_DMachine_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_DMachine_grid.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_DMachine_grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_DMachine_grid.ExtendLastCol = true;
        this.m_DMachine_grid.GridCaption = "";
        this.m_DMachine_grid.GridName = "";
        this.m_DMachine_grid.isFresh = false;
        this.m_DMachine_grid.Location = new System.Drawing.Point(0, 51);
        this.m_DMachine_grid.Name = "m_DMachine_grid";
        this.m_DMachine_grid.ParentGrid = null;
        this.m_DMachine_grid.PrimaryKeyName = "";
        this.m_DMachine_grid.Rows.DefaultSize = 18;
        this.m_DMachine_grid.ShowCursor = true;
        this.m_DMachine_grid.Size = new System.Drawing.Size(696, 84);
        this.m_DMachine_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_DMachine_grid.TabIndex = 7;
        this.m_DMachine_grid.UIElement = null;
        this.m_DMachine_grid.UserData = null;
        this.m_DMachine_grid.UserData2 = null;
        this.m_DMachine_grid.UserData3 = null;
        this.m_DMachine_grid.UserData4 = null;
        // 
        // label3
        // 
        this.label3.Dock = System.Windows.Forms.DockStyle.Top;
        this.label3.Location = new System.Drawing.Point(0, 28);
        this.label3.Name = "label3";
        this.label3.Size = new System.Drawing.Size(696, 23);
        this.label3.TabIndex = 13;
        this.label3.Text = "电价计算柴油机列表";
        this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // pnlDMachineToolBar
        // 
        this.pnlDMachineToolBar.Dock = System.Windows.Forms.DockStyle.Top;
        this.pnlDMachineToolBar.Location = new System.Drawing.Point(0, 0);
        this.pnlDMachineToolBar.Name = "pnlDMachineToolBar";
        this.pnlDMachineToolBar.Size = new System.Drawing.Size(696, 28);
        this.pnlDMachineToolBar.TabIndex = 14;
        // 
        // pnlDFS_DPar
        // 
        this.pnlDFS_DPar.Controls.Add(this.RtxtMemoD);
        this.pnlDFS_DPar.Controls.Add(this.label7);
        this.pnlDFS_DPar.Controls.Add(this.splitter7);
        this.pnlDFS_DPar.Controls.Add(this.panel1);
        this.pnlDFS_DPar.Dock = System.Windows.Forms.DockStyle.Top;
        this.pnlDFS_DPar.Location = new System.Drawing.Point(0, 0);
        this.pnlDFS_DPar.Name = "pnlDFS_DPar";
        this.pnlDFS_DPar.Size = new System.Drawing.Size(696, 320);
        this.pnlDFS_DPar.TabIndex = 5;
        // 
        // RtxtMemoD
        // 
        this.RtxtMemoD.Dock = System.Windows.Forms.DockStyle.Fill;
        this.RtxtMemoD.HideSelection = false;
        this.RtxtMemoD.Location = new System.Drawing.Point(515, 24);
        this.RtxtMemoD.Name = "RtxtMemoD";
        this.RtxtMemoD.Size = new System.Drawing.Size(181, 296);
        this.RtxtMemoD.TabIndex = 13;
        this.RtxtMemoD.Text = "";
        // 
        // label7
        // 
        this.label7.Dock = System.Windows.Forms.DockStyle.Top;
        this.label7.Location = new System.Drawing.Point(515, 0);
        this.label7.Name = "label7";
        this.label7.Size = new System.Drawing.Size(181, 24);
        this.label7.TabIndex = 1;
        this.label7.Text = "备注";
        this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // splitter7
        // 
        this.splitter7.Location = new System.Drawing.Point(512, 0);
        this.splitter7.Name = "splitter7";
        this.splitter7.Size = new System.Drawing.Size(3, 320);
        this.splitter7.TabIndex = 12;
        this.splitter7.TabStop = false;
        // 
        // panel1
        // 
        this.panel1.Controls.Add(this.m_DPar_grid);
        this.panel1.Controls.Add(this.pnltopD);
        this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
        this.panel1.Location = new System.Drawing.Point(0, 0);
        this.panel1.Name = "panel1";
        this.panel1.Size = new System.Drawing.Size(512, 320);
        this.panel1.TabIndex = 11;
        // 
        // m_DPar_grid
        // 
        this.m_DPar_grid.AutoResize = false;
        this.m_DPar_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_DPar_grid.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_DPar_grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_DPar_grid.ExtendLastCol = true;
        this.m_DPar_grid.GridCaption = "";
        this.m_DPar_grid.GridName = "";
        this.m_DPar_grid.isFresh = false;
        this.m_DPar_grid.Location = new System.Drawing.Point(0, 24);
        this.m_DPar_grid.Name = "m_DPar_grid";
        this.m_DPar_grid.ParentGrid = null;
        this.m_DPar_grid.PrimaryKeyName = "";
        this.m_DPar_grid.Rows.DefaultSize = 18;
        this.m_DPar_grid.ShowCursor = true;
        this.m_DPar_grid.Size = new System.Drawing.Size(512, 296);
        this.m_DPar_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_DPar_grid.TabIndex = 0;
        this.m_DPar_grid.UIElement = null;
        this.m_DPar_grid.UserData = null;
        this.m_DPar_grid.UserData2 = null;
        this.m_DPar_grid.UserData3 = null;
        this.m_DPar_grid.UserData4 = null;
        // 
        // pnltopD
        // 
        this.pnltopD.Controls.Add(this.btnComuptebasePrice);
        this.pnltopD.Controls.Add(this.txtEndDnum);
        this.pnltopD.Controls.Add(this.ckbIsbyhand);
        this.pnltopD.Controls.Add(this.label2);
        this.pnltopD.Controls.Add(this.label1);
        this.pnltopD.Dock = System.Windows.Forms.DockStyle.Top;
        this.pnltopD.Location = new System.Drawing.Point(0, 0);
        this.pnltopD.Name = "pnltopD";
        this.pnltopD.Size = new System.Drawing.Size(512, 24);
        this.pnltopD.TabIndex = 10;
        // 
        // btnComuptebasePrice
        // 
        this.btnComuptebasePrice.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.btnComuptebasePrice.Location = new System.Drawing.Point(344, 0);
        this.btnComuptebasePrice.Name = "btnComuptebasePrice";
        this.btnComuptebasePrice.Size = new System.Drawing.Size(88, 23);
        this.btnComuptebasePrice.TabIndex = 14;
        this.btnComuptebasePrice.Text = "基本电价计算";
        // 
        // txtEndDnum
        // 
        this.txtEndDnum.Dock = System.Windows.Forms.DockStyle.Left;
        this.txtEndDnum.Location = new System.Drawing.Point(200, 0);
        this.txtEndDnum.Name = "txtEndDnum";
        this.txtEndDnum.Size = new System.Drawing.Size(80, 21);
        this.txtEndDnum.TabIndex = 13;
        this.txtEndDnum.Text = "";
        this.txtEndDnum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtEndDnum.XKey = "";
        this.txtEndDnum.XRowIndex = 0;
        // 
        // ckbIsbyhand
        // 
        this.ckbIsbyhand.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.ckbIsbyhand.Location = new System.Drawing.Point(288, 0);
        this.ckbIsbyhand.Name = "ckbIsbyhand";
        this.ckbIsbyhand.Size = new System.Drawing.Size(48, 24);
        this.ckbIsbyhand.TabIndex = 11;
        this.ckbIsbyhand.Text = "手算";
        // 
        // label2
        // 
        this.label2.Dock = System.Windows.Forms.DockStyle.Left;
        this.label2.Location = new System.Drawing.Point(128, 0);
        this.label2.Name = "label2";
        this.label2.Size = new System.Drawing.Size(72, 24);
        this.label2.TabIndex = 10;
        this.label2.Text = "综合电价：";
        this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // label1
        // 
        this.label1.Dock = System.Windows.Forms.DockStyle.Left;
        this.label1.Location = new System.Drawing.Point(0, 0);
        this.label1.Name = "label1";
        this.label1.Size = new System.Drawing.Size(128, 24);
        this.label1.TabIndex = 9;
        this.label1.Text = "电价计算参数详细列表";
        this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // CrownWood_S
        // 
        this.CrownWood_S.Controls.Add(this.pnlSSB);
        this.CrownWood_S.Controls.Add(this.splitter6);
        this.CrownWood_S.Controls.Add(this.pnlSPar);
        this.CrownWood_S.Controls.Add(this.splitter5);
        this.CrownWood_S.Controls.Add(this.pnlSTree);
        this.CrownWood_S.Location = new System.Drawing.Point(0, 0);
        this.CrownWood_S.Name = "CrownWood_S";
        this.CrownWood_S.Selected = false;
        this.CrownWood_S.Size = new System.Drawing.Size(696, 455);
        this.CrownWood_S.TabIndex = 2;
        this.CrownWood_S.Title = "水价计算";
        // 
        // pnlSSB
        // 
        this.pnlSSB.Controls.Add(this.m_SMachine_grid);
        this.pnlSSB.Controls.Add(this.label6);
        this.pnlSSB.Dock = System.Windows.Forms.DockStyle.Fill;
        this.pnlSSB.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
        this.pnlSSB.Location = new System.Drawing.Point(451, 203);
        this.pnlSSB.Name = "pnlSSB";
        this.pnlSSB.Size = new System.Drawing.Size(245, 252);
        this.pnlSSB.TabIndex = 12;
        // 
        // m_SMachine_grid
        // 
        this.m_SMachine_grid.AutoResize = false;
        this.m_SMachine_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_SMachine_grid.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_SMachine_grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_SMachine_grid.ExtendLastCol = true;
        this.m_SMachine_grid.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
        this.m_SMachine_grid.GridCaption = "";
        this.m_SMachine_grid.GridName = "";
        this.m_SMachine_grid.isFresh = false;
        this.m_SMachine_grid.Location = new System.Drawing.Point(0, 23);
        this.m_SMachine_grid.Name = "m_SMachine_grid";
        this.m_SMachine_grid.ParentGrid = null;
        this.m_SMachine_grid.PrimaryKeyName = "";
        this.m_SMachine_grid.Rows.DefaultSize = 18;
        this.m_SMachine_grid.ShowCursor = true;
        this.m_SMachine_grid.Size = new System.Drawing.Size(245, 229);
        this.m_SMachine_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_SMachine_grid.TabIndex = 11;
        this.m_SMachine_grid.UIElement = null;
        this.m_SMachine_grid.UserData = null;
        this.m_SMachine_grid.UserData2 = null;
        this.m_SMachine_grid.UserData3 = null;
        this.m_SMachine_grid.UserData4 = null;
        // 
        // label6
        // 
        this.label6.Dock = System.Windows.Forms.DockStyle.Top;
        this.label6.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
        this.label6.Location = new System.Drawing.Point(0, 0);
        this.label6.Name = "label6";
        this.label6.Size = new System.Drawing.Size(245, 23);
        this.label6.TabIndex = 12;
        this.label6.Text = "水价水泵机械列表";
        this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // splitter6
        // 
        this.splitter6.Dock = System.Windows.Forms.DockStyle.Top;
        this.splitter6.Location = new System.Drawing.Point(451, 200);
        this.splitter6.Name = "splitter6";
        this.splitter6.Size = new System.Drawing.Size(245, 3);
        this.splitter6.TabIndex = 10;
        this.splitter6.TabStop = false;
        // 
        // pnlSPar
        // 
        this.pnlSPar.Controls.Add(this.pnlSMemo);
        this.pnlSPar.Controls.Add(this.m_SPar_grid);
        this.pnlSPar.Controls.Add(this.lblSmemo);
        this.pnlSPar.Dock = System.Windows.Forms.DockStyle.Top;
        this.pnlSPar.Location = new System.Drawing.Point(451, 0);
        this.pnlSPar.Name = "pnlSPar";
        this.pnlSPar.Size = new System.Drawing.Size(245, 200);
        this.pnlSPar.TabIndex = 9;
        // 
        // pnlSMemo
        // 
        this.pnlSMemo.Controls.Add(this.RtxtSMemo);
        this.pnlSMemo.Dock = System.Windows.Forms.DockStyle.Fill;
        this.pnlSMemo.Location = new System.Drawing.Point(0, 23);
        this.pnlSMemo.Name = "pnlSMemo";
        this.pnlSMemo.Size = new System.Drawing.Size(245, 177);
        this.pnlSMemo.TabIndex = 11;
        // 
        // RtxtSMemo
        // 
        this.RtxtSMemo.Dock = System.Windows.Forms.DockStyle.Fill;
        this.RtxtSMemo.Location = new System.Drawing.Point(0, 0);
        this.RtxtSMemo.Name = "RtxtSMemo";
        this.RtxtSMemo.Size = new System.Drawing.Size(245, 177);
        this.RtxtSMemo.TabIndex = 14;
        this.RtxtSMemo.Text = "";
        // 
        // m_SPar_grid
        // 
        this.m_SPar_grid.AutoResize = false;
        this.m_SPar_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_SPar_grid.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_SPar_grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_SPar_grid.ExtendLastCol = true;
        this.m_SPar_grid.GridCaption = "";
        this.m_SPar_grid.GridName = "";
        this.m_SPar_grid.isFresh = false;
        this.m_SPar_grid.Location = new System.Drawing.Point(0, 23);
        this.m_SPar_grid.Name = "m_SPar_grid";
        this.m_SPar_grid.ParentGrid = null;
        this.m_SPar_grid.PrimaryKeyName = "";
        this.m_SPar_grid.Rows.DefaultSize = 18;
        this.m_SPar_grid.ShowCursor = true;
        this.m_SPar_grid.Size = new System.Drawing.Size(245, 177);
        this.m_SPar_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_SPar_grid.TabIndex = 7;
        this.m_SPar_grid.UIElement = null;
        this.m_SPar_grid.UserData = null;
        this.m_SPar_grid.UserData2 = null;
        this.m_SPar_grid.UserData3 = null;
        this.m_SPar_grid.UserData4 = null;
        // 
        // lblSmemo
        // 
        this.lblSmemo.Dock = System.Windows.Forms.DockStyle.Top;
        this.lblSmemo.Location = new System.Drawing.Point(0, 0);
        this.lblSmemo.Name = "lblSmemo";
        this.lblSmemo.Size = new System.Drawing.Size(245, 23);
        this.lblSmemo.TabIndex = 10;
        this.lblSmemo.Text = "水价计算参数列表";
        this.lblSmemo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // splitter5
        // 
        this.splitter5.Location = new System.Drawing.Point(448, 0);
        this.splitter5.Name = "splitter5";
        this.splitter5.Size = new System.Drawing.Size(3, 455);
        this.splitter5.TabIndex = 8;
        this.splitter5.TabStop = false;
        // 
        // pnlSTree
        // 
        this.pnlSTree.Controls.Add(this.m_SCal_tree);
        this.pnlSTree.Controls.Add(this.label4);
        this.pnlSTree.Dock = System.Windows.Forms.DockStyle.Left;
        this.pnlSTree.Location = new System.Drawing.Point(0, 0);
        this.pnlSTree.Name = "pnlSTree";
        this.pnlSTree.Size = new System.Drawing.Size(448, 455);
        this.pnlSTree.TabIndex = 6;
        // 
        // m_SCal_tree
        // 
        this.m_SCal_tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
        this.m_SCal_tree.AutoResize = false;
        this.m_SCal_tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
        this.m_SCal_tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_SCal_tree.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_SCal_tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
        this.m_SCal_tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_SCal_tree.ExtendLastCol = true;
        this.m_SCal_tree.GridCaption = "";
        this.m_SCal_tree.GridName = "";
        this.m_SCal_tree.isFresh = false;
        this.m_SCal_tree.Location = new System.Drawing.Point(0, 23);
        this.m_SCal_tree.Name = "m_SCal_tree";
        this.m_SCal_tree.ParentGrid = null;
        this.m_SCal_tree.PrimaryKeyName = "";
        this.m_SCal_tree.Rows.DefaultSize = 18;
        this.m_SCal_tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
        this.m_SCal_tree.ShowCursor = true;
        this.m_SCal_tree.Size = new System.Drawing.Size(448, 432);
        this.m_SCal_tree.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_SCal_tree.TabIndex = 7;
        this.m_SCal_tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
        this.m_SCal_tree.UIElement = null;
        this.m_SCal_tree.UserData = null;
        this.m_SCal_tree.UserData2 = null;
        this.m_SCal_tree.UserData3 = null;
        this.m_SCal_tree.UserData4 = null;
        // 
        // label4
        // 
        this.label4.Dock = System.Windows.Forms.DockStyle.Top;
        this.label4.Location = new System.Drawing.Point(0, 0);
        this.label4.Name = "label4";
        this.label4.Size = new System.Drawing.Size(448, 23);
        this.label4.TabIndex = 9;
        this.label4.Text = "水价分类列表";
        this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // CrownWood_F
        // 
        this.CrownWood_F.Controls.Add(this.pnlFSB);
        this.CrownWood_F.Controls.Add(this.splitter4);
        this.CrownWood_F.Controls.Add(this.pnlF_MachineKYJ);
        this.CrownWood_F.Controls.Add(this.splitter3);
        this.CrownWood_F.Controls.Add(this.pnlFpar);
        this.CrownWood_F.Controls.Add(this.splitter2);
        this.CrownWood_F.Controls.Add(this.pnlF);
        this.CrownWood_F.Location = new System.Drawing.Point(0, 0);
        this.CrownWood_F.Name = "CrownWood_F";
        this.CrownWood_F.Selected = false;
        this.CrownWood_F.Size = new System.Drawing.Size(696, 455);
        this.CrownWood_F.TabIndex = 1;
        this.CrownWood_F.Title = "风价计算";
        // 
        // pnlFSB
        // 
        this.pnlFSB.Controls.Add(this.m_FMachineSB_grid);
        this.pnlFSB.Controls.Add(this.lblWatermachine);
        this.pnlFSB.Dock = System.Windows.Forms.DockStyle.Fill;
        this.pnlFSB.Location = new System.Drawing.Point(323, 411);
        this.pnlFSB.Name = "pnlFSB";
        this.pnlFSB.Size = new System.Drawing.Size(373, 44);
        this.pnlFSB.TabIndex = 13;
        // 
        // m_FMachineSB_grid
        // 
        this.m_FMachineSB_grid.AutoResize = false;
        this.m_FMachineSB_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_FMachineSB_grid.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_FMachineSB_grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_FMachineSB_grid.ExtendLastCol = true;
        this.m_FMachineSB_grid.GridCaption = "";
        this.m_FMachineSB_grid.GridName = "";
        this.m_FMachineSB_grid.isFresh = false;
        this.m_FMachineSB_grid.Location = new System.Drawing.Point(0, 23);
        this.m_FMachineSB_grid.Name = "m_FMachineSB_grid";
        this.m_FMachineSB_grid.ParentGrid = null;
        this.m_FMachineSB_grid.PrimaryKeyName = "";
        this.m_FMachineSB_grid.Rows.DefaultSize = 18;
        this.m_FMachineSB_grid.ShowCursor = true;
        this.m_FMachineSB_grid.Size = new System.Drawing.Size(373, 21);
        this.m_FMachineSB_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_FMachineSB_grid.TabIndex = 12;
        this.m_FMachineSB_grid.UIElement = null;
        this.m_FMachineSB_grid.UserData = null;
        this.m_FMachineSB_grid.UserData2 = null;
        this.m_FMachineSB_grid.UserData3 = null;
        this.m_FMachineSB_grid.UserData4 = null;
        // 
        // lblWatermachine
        // 
        this.lblWatermachine.Dock = System.Windows.Forms.DockStyle.Top;
        this.lblWatermachine.Location = new System.Drawing.Point(0, 0);
        this.lblWatermachine.Name = "lblWatermachine";
        this.lblWatermachine.Size = new System.Drawing.Size(373, 23);
        this.lblWatermachine.TabIndex = 13;
        this.lblWatermachine.Text = "风价水泵列表";
        this.lblWatermachine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // splitter4
        // 
        this.splitter4.Dock = System.Windows.Forms.DockStyle.Top;
        this.splitter4.Location = new System.Drawing.Point(323, 408);
        this.splitter4.Name = "splitter4";
        this.splitter4.Size = new System.Drawing.Size(373, 3);
        this.splitter4.TabIndex = 11;
        this.splitter4.TabStop = false;
        // 
        // pnlF_MachineKYJ
        // 
        this.pnlF_MachineKYJ.Controls.Add(this.m_FMachineKYJ_grid);
        this.pnlF_MachineKYJ.Controls.Add(this.lblWindmachine);
        this.pnlF_MachineKYJ.Dock = System.Windows.Forms.DockStyle.Top;
        this.pnlF_MachineKYJ.Location = new System.Drawing.Point(323, 203);
        this.pnlF_MachineKYJ.Name = "pnlF_MachineKYJ";
        this.pnlF_MachineKYJ.Size = new System.Drawing.Size(373, 205);
        this.pnlF_MachineKYJ.TabIndex = 10;
        // 
        // m_FMachineKYJ_grid
        // 
        this.m_FMachineKYJ_grid.AutoResize = false;
        this.m_FMachineKYJ_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_FMachineKYJ_grid.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_FMachineKYJ_grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_FMachineKYJ_grid.ExtendLastCol = true;
        this.m_FMachineKYJ_grid.GridCaption = "";
        this.m_FMachineKYJ_grid.GridName = "";
        this.m_FMachineKYJ_grid.isFresh = false;
        this.m_FMachineKYJ_grid.Location = new System.Drawing.Point(0, 23);
        this.m_FMachineKYJ_grid.Name = "m_FMachineKYJ_grid";
        this.m_FMachineKYJ_grid.ParentGrid = null;
        this.m_FMachineKYJ_grid.PrimaryKeyName = "";
        this.m_FMachineKYJ_grid.Rows.DefaultSize = 18;
        this.m_FMachineKYJ_grid.ShowCursor = true;
        this.m_FMachineKYJ_grid.Size = new System.Drawing.Size(373, 182);
        this.m_FMachineKYJ_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_FMachineKYJ_grid.TabIndex = 7;
        this.m_FMachineKYJ_grid.UIElement = null;
        this.m_FMachineKYJ_grid.UserData = null;
        this.m_FMachineKYJ_grid.UserData2 = null;
        this.m_FMachineKYJ_grid.UserData3 = null;
        this.m_FMachineKYJ_grid.UserData4 = null;
        // 
        // lblWindmachine
        // 
        this.lblWindmachine.Dock = System.Windows.Forms.DockStyle.Top;
        this.lblWindmachine.Location = new System.Drawing.Point(0, 0);
        this.lblWindmachine.Name = "lblWindmachine";
        this.lblWindmachine.Size = new System.Drawing.Size(373, 23);
        this.lblWindmachine.TabIndex = 10;
        this.lblWindmachine.Text = "风价空压机列表";
        this.lblWindmachine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // splitter3
        // 
        this.splitter3.Dock = System.Windows.Forms.DockStyle.Top;
        this.splitter3.Location = new System.Drawing.Point(323, 200);
        this.splitter3.Name = "splitter3";
        this.splitter3.Size = new System.Drawing.Size(373, 3);
        this.splitter3.TabIndex = 9;
        this.splitter3.TabStop = false;
        // 
        // pnlFpar
        // 
        this.pnlFpar.Controls.Add(this.pnlFmemo);
        this.pnlFpar.Controls.Add(this.m_FPar_grid);
        this.pnlFpar.Controls.Add(this.lblFpar);
        this.pnlFpar.Dock = System.Windows.Forms.DockStyle.Top;
        this.pnlFpar.Location = new System.Drawing.Point(323, 0);
        this.pnlFpar.Name = "pnlFpar";
        this.pnlFpar.Size = new System.Drawing.Size(373, 200);
        this.pnlFpar.TabIndex = 8;
        // 
        // pnlFmemo
        // 
        this.pnlFmemo.Controls.Add(this.rtxFmemo);
        this.pnlFmemo.Dock = System.Windows.Forms.DockStyle.Fill;
        this.pnlFmemo.Location = new System.Drawing.Point(0, 23);
        this.pnlFmemo.Name = "pnlFmemo";
        this.pnlFmemo.Size = new System.Drawing.Size(373, 177);
        this.pnlFmemo.TabIndex = 10;
        // 
        // rtxFmemo
        // 
        this.rtxFmemo.Dock = System.Windows.Forms.DockStyle.Fill;
        this.rtxFmemo.Location = new System.Drawing.Point(0, 0);
        this.rtxFmemo.Name = "rtxFmemo";
        this.rtxFmemo.Size = new System.Drawing.Size(373, 177);
        this.rtxFmemo.TabIndex = 15;
        this.rtxFmemo.Text = "";
        // 
        // m_FPar_grid
        // 
        this.m_FPar_grid.AutoResize = false;
        this.m_FPar_grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_FPar_grid.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_FPar_grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_FPar_grid.ExtendLastCol = true;
        this.m_FPar_grid.GridCaption = "";
        this.m_FPar_grid.GridName = "";
        this.m_FPar_grid.isFresh = false;
        this.m_FPar_grid.Location = new System.Drawing.Point(0, 23);
        this.m_FPar_grid.Name = "m_FPar_grid";
        this.m_FPar_grid.ParentGrid = null;
        this.m_FPar_grid.PrimaryKeyName = "";
        this.m_FPar_grid.Rows.DefaultSize = 18;
        this.m_FPar_grid.ShowCursor = true;
        this.m_FPar_grid.Size = new System.Drawing.Size(373, 177);
        this.m_FPar_grid.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_FPar_grid.TabIndex = 7;
        this.m_FPar_grid.UIElement = null;
        this.m_FPar_grid.UserData = null;
        this.m_FPar_grid.UserData2 = null;
        this.m_FPar_grid.UserData3 = null;
        this.m_FPar_grid.UserData4 = null;
        // 
        // lblFpar
        // 
        this.lblFpar.Dock = System.Windows.Forms.DockStyle.Top;
        this.lblFpar.Location = new System.Drawing.Point(0, 0);
        this.lblFpar.Name = "lblFpar";
        this.lblFpar.Size = new System.Drawing.Size(373, 23);
        this.lblFpar.TabIndex = 9;
        this.lblFpar.Text = "风价计算参数列表";
        this.lblFpar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // splitter2
        // 
        this.splitter2.Location = new System.Drawing.Point(320, 0);
        this.splitter2.Name = "splitter2";
        this.splitter2.Size = new System.Drawing.Size(3, 455);
        this.splitter2.TabIndex = 7;
        this.splitter2.TabStop = false;
        // 
        // pnlF
        // 
        this.pnlF.Controls.Add(this.m_FCal_tree);
        this.pnlF.Controls.Add(this.lblFtree);
        this.pnlF.Dock = System.Windows.Forms.DockStyle.Left;
        this.pnlF.Location = new System.Drawing.Point(0, 0);
        this.pnlF.Name = "pnlF";
        this.pnlF.Size = new System.Drawing.Size(320, 455);
        this.pnlF.TabIndex = 5;
        // 
        // m_FCal_tree
        // 
        this.m_FCal_tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
        this.m_FCal_tree.AutoResize = false;
        this.m_FCal_tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
        this.m_FCal_tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
            "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
            "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
            "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
            "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
        this.m_FCal_tree.Dock = System.Windows.Forms.DockStyle.Fill;
        this.m_FCal_tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
        this.m_FCal_tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
        this.m_FCal_tree.ExtendLastCol = true;
        this.m_FCal_tree.GridCaption = "";
        this.m_FCal_tree.GridName = "";
        this.m_FCal_tree.isFresh = false;
        this.m_FCal_tree.Location = new System.Drawing.Point(0, 23);
        this.m_FCal_tree.Name = "m_FCal_tree";
        this.m_FCal_tree.ParentGrid = null;
        this.m_FCal_tree.PrimaryKeyName = "";
        this.m_FCal_tree.Rows.DefaultSize = 18;
        this.m_FCal_tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
        this.m_FCal_tree.ShowCursor = true;
        this.m_FCal_tree.Size = new System.Drawing.Size(320, 432);
        this.m_FCal_tree.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
        this.m_FCal_tree.TabIndex = 7;
        this.m_FCal_tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
        this.m_FCal_tree.UIElement = null;
        this.m_FCal_tree.UserData = null;
        this.m_FCal_tree.UserData2 = null;
        this.m_FCal_tree.UserData3 = null;
        this.m_FCal_tree.UserData4 = null;
        // 
        // lblFtree
        // 
        this.lblFtree.Dock = System.Windows.Forms.DockStyle.Top;
        this.lblFtree.Location = new System.Drawing.Point(0, 0);
        this.lblFtree.Name = "lblFtree";
        this.lblFtree.Size = new System.Drawing.Size(320, 23);
        this.lblFtree.TabIndex = 8;
        this.lblFtree.Text = "风价分类列表";
        this.lblFtree.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // PDFSCalCtrl
        // 
        this.Controls.Add(this.CrownWoodMain);
        this.Name = "PDFSCalCtrl";
        this.Size = new System.Drawing.Size(696, 480);
        this.CrownWood_D.ResumeLayout(false);
        this.pnlDMachine.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_DMachine_grid)).EndInit();
        this.pnlDFS_DPar.ResumeLayout(false);
        this.panel1.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_DPar_grid)).EndInit();
        this.pnltopD.ResumeLayout(false);
        this.CrownWood_S.ResumeLayout(false);
        this.pnlSSB.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_SMachine_grid)).EndInit();
        this.pnlSPar.ResumeLayout(false);
        this.pnlSMemo.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_SPar_grid)).EndInit();
        this.pnlSTree.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_SCal_tree)).EndInit();
        this.CrownWood_F.ResumeLayout(false);
        this.pnlFSB.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_FMachineSB_grid)).EndInit();
        this.pnlF_MachineKYJ.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_FMachineKYJ_grid)).EndInit();
        this.pnlFpar.ResumeLayout(false);
        this.pnlFmemo.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_FPar_grid)).EndInit();
        this.pnlF.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.m_FCal_tree)).EndInit();
        this.ResumeLayout(false);
        }
//***************************************************************************************
        #endregion

        //***************************************************************************************
        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            base.LoadInitial();

            // 电价
            m_DPar_grid.InitialBaseGrid(        m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjDPar);
            m_PageName = EnumPageName.DFSCal ;
            // GridName is built from the page name set just above: the enum converts with
            // ToString, so DFSCal yields "DFSCal_Dpar". The same prefix is used for every grid on
            // the page.
            m_DPar_grid.GridName = m_PageName + "_Dpar";


            m_DPar_grid.AllowSorting       = AllowSortingEnum.None;



            // 手工 
            // 手输电价总费用
            m_DPar_grid.UserData = this.txtEndDnum;
            // The electricity parameter grid carries the manual-total text box and the check box
            // in its UserData slots, so BaseGrid code can reach them.
            m_DPar_grid.UserData2 = this.ckbIsbyhand;
            // The electricity table is loaded before its total, flag and memo are copied into the
            // controls.
            _PrjDtree.UpdateData(false, null, null);
            this.txtEndDnum.Text = _PrjDtree.TotolDfee.ToString();
            this.ckbIsbyhand.Checked = _PrjDtree.isbyhand;
            this.RtxtMemoD.Text = _PrjDtree.Dmemo;
            // The handlers are attached only after the initial values are set. Otherwise filling
            // the controls would already call UpdateData and run the memo SQL update.
            ckbIsbyhand.CheckedChanged += new System.EventHandler(ckbIsbyhand_CheckedChanged);
            txtEndDnum.TextChanged += new System.EventHandler(this.txtEndDnum_TextChanged);
            this.RtxtMemoD.TextChanged += new System.EventHandler(this.RtxtMemoD_TextChanged);
            // 柴油机
            m_DMachine_grid.InitialBaseGrid(    m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjDMachine);
            m_DMachine_grid.GridName = m_PageName + "_DMachine";

            m_DMachine_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);

            // The pipe-separated captions (add, delete, view) become the toolbar buttons. The same
            // toolbar is docked in pnlDMachineToolBar and also used as the grid's context menu.
            C1.Win.C1Command.C1ToolBar toolBar = m_DMachine_grid.UIElement.CustmerToolBar("添加|删除|查看");

            toolBar.Dock = DockStyle.Bottom;
            this.pnlDMachineToolBar.Controls.Add(toolBar);
            m_DMachine_grid.GridContextMenu = toolBar;
            // Links the diesel-machine grid to the electricity parameter grid through its UserData
            // slot.
            m_DMachine_grid.UserData = m_DPar_grid;



            // 风价 树形
            m_FCal_tree.InitialBaseTree(        m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjFTree);
            m_FCal_tree.GridName = m_PageName + "_FTree";
            m_FCal_tree.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            
            string commandDesc = "删除|同级插入|下级插入|复制|粘贴";
            
            // The wind tree uses clipboard format MaterialDFS_F, while the water tree uses
            // MaterialDFS_S.
            m_FCal_tree.TheClipFormatFormatEnum = ClipBoardFormatEnum.MaterialDFS_F;


            C1.Win.C1Command.C1ToolBar toolBar1 = m_FCal_tree.UIElement.CustmerToolBar(commandDesc);
            

            this.pnlF.Controls.Add(toolBar1);
            
            m_FCal_tree.GridContextMenu = toolBar1;

            
            // The memo panel, memo box and label are passed to the tree in that order. The water
            // tree receives its own three controls in the same order.
            m_FCal_tree.UserData = new System.Windows.Forms.Control[]
              {
                this.pnlFmemo,  
                this.rtxFmemo,   
                this.lblFpar
            };
            
            
            


            // 风价计算参数
            m_FPar_grid.InitialBaseGrid(        m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjFpar);
            m_FPar_grid.GridName = m_PageName + "_Fpar";

            // 风价计算参数的父亲应该是 风价计算树
            m_FPar_grid.ParentGrid  = m_FCal_tree;

            //按照树计算要求，不允许参数网格重新排列
            m_FPar_grid.AllowSorting = AllowSortingEnum.None;



            // 风价计算参数空压机设备
            m_FMachineKYJ_grid.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjFMachineKYJ);
            m_FMachineKYJ_grid.GridName = m_PageName + "_FKYJ";
            // The air-compressor and pump grids of the wind tab, like its parameter grid, take the
            // wind tree as ParentGrid.
            m_FMachineKYJ_grid.ParentGrid = m_FCal_tree;

            m_FMachineKYJ_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);

            C1.Win.C1Command.C1ToolBar toolBar2 = m_FMachineKYJ_grid.UIElement.CustmerToolBar("添加|删除|查看");

            this.pnlF_MachineKYJ.Controls.Add(toolBar2);

            m_FMachineKYJ_grid.GridContextMenu = toolBar2;




            // 风价计算参数水泵设备
            m_FMachineSB_grid.InitialBaseGrid(  m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjFMachineSB);
            m_FMachineSB_grid.GridName = m_PageName + "_FSB";
            m_FMachineSB_grid.ParentGrid = m_FCal_tree;

            m_FMachineSB_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);

            C1.Win.C1Command.C1ToolBar toolBar3 = m_FMachineSB_grid.UIElement.CustmerToolBar("添加|删除|查看");

            this.pnlFSB.Controls.Add(toolBar3);

            m_FMachineSB_grid.GridContextMenu = toolBar3;



            m_SCal_tree.InitialBaseTree(        m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjSTree);
            // With no underscore in the suffix, this name comes out as "DFSCalSTree".
            m_SCal_tree.GridName = m_PageName + "STree";
            m_SCal_tree.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            string commandDesc2 = "删除|同级插入|下级插入|复制|粘贴";
            m_SCal_tree.TheClipFormatFormatEnum = ClipBoardFormatEnum.MaterialDFS_S;

            C1.Win.C1Command.C1ToolBar toolBar4 = m_SCal_tree.UIElement.CustmerToolBar(commandDesc2);

            this.pnlSTree.Controls.Add(toolBar4);
            m_SCal_tree.GridContextMenu = toolBar4;

            m_SCal_tree.UserData = new System.Windows.Forms.Control[]
              {
                this.pnlSMemo,   
                this.RtxtSMemo,  
                this.lblSmemo,
            };



            m_SPar_grid.InitialBaseGrid(        m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjSpar);
            m_SPar_grid.GridName = m_PageName + "_Spar";

            // 水价计算参数的父亲应该是 水价计算树
            m_SPar_grid.ParentGrid  = m_SCal_tree;

            //按照树计算要求，不允许参数网格重新排列
            m_SPar_grid.AllowSorting = AllowSortingEnum.None;



            m_SMachine_grid.InitialBaseGrid(    m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjSMachineSB);
            m_SMachine_grid.GridName = m_PageName + "_SMachine";
            // The water pump grid hangs under the water tree, as the water parameter grid does.
            m_SMachine_grid.ParentGrid = m_SCal_tree;

            m_SMachine_grid.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);

            C1.Win.C1Command.C1ToolBar toolBar5 = m_SMachine_grid.UIElement.CustmerToolBar("添加|删除|查看");

            this.pnlSSB.Controls.Add(toolBar5);

            m_SMachine_grid.GridContextMenu = toolBar5;

            btnComuptebasePrice.Click  += new System.EventHandler(btnComuptebasePrice_Click);

            if (ItemForm._type == 4)  //选矿不需要计算风价
            {
                CrownWood_F.Visible = false ;
                // The wind tab is removed from TabPages rather than only hidden, so it cannot be
                // selected. Its grids are still built above and still listed in SortedBaseGrid.
                CrownWoodMain.TabPages.Remove(CrownWood_F);
            }
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        //***************************************************************************************
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();

            // 首先参数  电 水 风
            m_DPar_grid.UpdateData(true,     null, null);
            // Only the two electricity grids and the two trees are refreshed and bound here. The
            // parameter and machine grids under each tree are not bound directly in this method.
            m_DPar_grid.BindData(null);
            // 柴油机
            m_DMachine_grid.UpdateData(true,     null, null);
            m_DMachine_grid.BindData(null);
            // 风
            m_FCal_tree.UpdateData(true,     null, null);
            m_FCal_tree.BindData(null);

            // 水
            m_SCal_tree.UpdateData(true,     null, null);
            m_SCal_tree.BindData(null);

            // After rebinding, each tree's cursor is put on row 3. FuncRefreshDataForSelected
            // afterwards restores the earlier rows.
            m_FCal_tree.Row = 3;
            m_SCal_tree.Row = 3;

            //水风电计算的界面初始化不需要循环计算，因为其计算参数表的取值是从其去表格中直接取得的
            PDFSCalCtr_first();

            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        //***************************************************************************************
        //在 vs 下进行界面显示就会在此子中抛出异常，书写代码时注释，
        private void SpecialInitial()
        {
            // 简易界面
            VbLibrary.WinUtility.ChangeUserControlUI(this);
        }

        //***************************************************************************************
        protected override void DataFromUI2Source()
        {
            try
            {
                // 用户输入的电价总费用
                _PrjDtree.isbyhand = ckbIsbyhand.Checked;
                _PrjDtree.Dmemo = RtxtMemoD.Text;
                try
                {
                    // Without a placeholder in the text, string.Format returns it unchanged, so
                    // "12.5" parses to 12.5. Empty or non-numeric text throws; the error is
                    // reported and the total falls back to 0.
                    _PrjDtree.TotolDfee = decimal.Parse(string.Format(this.txtEndDnum.Text, "0.000"));
                }
                catch (Exception finallyException)
                {
                    ExceptionFinction.HandleOtherExption(finallyException, this);
                    _PrjDtree.TotolDfee = 0;
                }
                // Writes back the first row of the first table. If that table has no rows, the
                // index throws and the outer handler reports it.
                _PrjDtree.UpdateData(true, _PrjDtree.m_DataSet.Tables[0].Rows[0], null);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            finally
            {
            }
        }
        //***************************************************************************************
        private void ckbIsbyhand_CheckedChanged(object sender, System.EventArgs e)
        {
            UpdateData(false);

            // 置为不可用的
            bool state = this.ckbIsbyhand.Checked;
            // In automatic mode the box is filled from the Ele_Num column of the _DFeeAll row,
            // rounded to three places. For example, 1234.56789 shows as "1234.568". If the cell is
            // missing or unparsable, it shows 0. Setting Text also fires txtEndDnum_TextChanged.
            if (!state)
            {
                this.txtEndDnum.Enabled = false;
                double sumCost=0;
                try
                {
                    sumCost = double.Parse(this.m_DPar_grid[m_ItemForm.m_PrjModule.m_PrjDPar.getRow("_DFeeAll", this.m_DPar_grid), this.m_DPar_grid.ColFixed+ PrjDParCalCols.ColFldEle_Num].ToString());
                }
                catch (Exception)
                {
                    sumCost = 0;
                }
                this.txtEndDnum.Text = Math.Round(sumCost, 3).ToString();
            }
            txtEndDnum.Enabled = state;
        }
        //***************************************************************************************
        private void txtEndDnum_TextChanged(object sender, EventArgs e)
        {
            // Runs on every keystroke as well as when ckbIsbyhand_CheckedChanged fills the box.
            this.UpdateData(false);
        }
        //***************************************************************************************
        private void RtxtMemoD_TextChanged(object sender, EventArgs e)
        {
            // Runs on every change of the memo text. Single quotes are doubled so the text stays
            // inside the SQL string literal.
            string sql = "update PriceMaterialDFS set memo='{0}' where gljcode='C110010'";
            sql = string.Format(sql, RtxtMemoD.Text.Replace("'", "''"));
            m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);
        }
        //****************************************************************************************
        private void PDFSCalCtr_first()
        {
            // Syncs the total box's enabled state with the bound flag after each rebind, because
            // the CheckedChanged handler does not run while data is loaded.
            this.txtEndDnum.Enabled = ckbIsbyhand.Checked;
        }
        //***************************************************************************************
        private void CrownWoodMain_SelectionChanged(object sender, System.EventArgs e)
        {
        }
        //***************************************************************************************
        protected override void FuncCalcluteAll()
        {
        }

        //***************************************************************************************
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();
            // 保存选中行数据

            int dparRow = m_DPar_grid.Row;
            int dmachineRow = m_DMachine_grid.Row;

            int ftreeRow = m_FCal_tree.Row;
            int streeRow = m_SCal_tree.Row;
            
            // 重新UI数据绑定
            DataFromSource2UI();
            
            // 回复选中行数据
            m_DPar_grid.Row = dparRow;
            m_DMachine_grid.Row = dmachineRow;
            
            m_FCal_tree.Row = ftreeRow;
            m_SCal_tree.Row = streeRow;
            
        }
        //***************************************************************************************
        public override ZalbeRex.BaseGrid[] SortedBaseGrid
        {
            get
            {
                // A new array is built on each get: the electricity grids first, then the wind
                // tree with its three grids, then the water tree with its two grids.
                BaseGrid[] ani = { m_DPar_grid,              
                                        m_DMachine_grid,

                                        m_FCal_tree,
                                        m_FPar_grid,
                                        m_FMachineKYJ_grid,
                                        m_FMachineSB_grid,

                                        m_SCal_tree,
                                        m_SPar_grid,
                                        m_SMachine_grid,
                                 };
                return ani;
            }
        }
        //***************************************************************************************
        void btnComuptebasePrice_Click(object sender, System.EventArgs e)
        {

            //开界面计算电价
            Dialog.DlgBaseDPrice.DBasePrice dBasePrice = new ZalbeRex.Dialog.DlgBaseDPrice.DBasePrice();
            dBasePrice.holder = this.ItemForm.c1CmdHolderItem;
            // The dialog receives the command holder, the page's CanDo state and the project
            // module.
            dBasePrice.isCando = this.CanDo;
            dBasePrice.TheModule = this.m_ItemForm.m_PrjModule;
            dBasePrice.ShowDialog();
            // A null baseD, for example after cancelling, leaves the grid unchanged. Otherwise the
            // value goes into the Ele_Num column of the _baseDFee row, and ComputeDfee
            // recalculates from the grid.
            if (dBasePrice.baseD != null)
            {
                m_DPar_grid[this.m_ItemForm.m_PrjModule.m_PrjDPar.getRow("_baseDFee",this.m_DPar_grid),m_DPar_grid.ColFixed+PrjDParCalCols.ColFldEle_Num, true] = dBasePrice.baseD;
               m_ItemForm. m_PrjModule.m_PrjDPar.ComputeDfee(m_DPar_grid);
            }
        }
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();

            // Besides the base edit state, the manual check box and all three memo boxes are
            // toggled. txtEndDnum is not set here; its state follows the check box.
            this.ckbIsbyhand.Enabled = true;
            this.rtxFmemo.Enabled = true;
            this.RtxtMemoD.Enabled = true;
            this.RtxtSMemo.Enabled = true;
        }
        //***************************************************************************************
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();

            // Mirror of EnableAllowEdit: the same four controls are disabled after the base call.
            this.ckbIsbyhand.Enabled = false;
            this.rtxFmemo.Enabled = false;
            this.RtxtMemoD.Enabled = false;
            this.RtxtSMemo.Enabled = false;
        }
    }
}
