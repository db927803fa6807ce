/*
 * The control lays out a machine-price page with three linked grids: a sort tree on the left, a
 * machine list with a search bar on the top right, and below it a grid listing what the selected
 * machine is made of. LoadInitial binds each grid to its module object and chains them tree to
 * main to detail through ParentGrid. It also builds their toolbars with extra C1 commands and
 * routes filter and command events to handlers on the module's m_PrjMachineMain and
 * m_PrjMachineDetail objects. DataFromSource2UI loads the tree, and FuncRefreshDataForSelected
 * reloads the main and detail grids while keeping the selection and the row filter. Controls and
 * commands are handed to the grids through their UserData slots.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1Command;
using VbLibrary;
using UI;
using ZalbeRex;
using ZalbeRex.PrjMachine;
using ZalbeRex.Static;


namespace ZalbeRex.PageControls.Machine
{
    /// <summary>
    /// Page control whose protected overrides are hooks for PageControlBase; the constructor only
    /// builds controls, and binding to the item form waits for LoadInitial.
    /// </summary>
    public class PMachineControl : ZalbeRex.PageControls.PageControlBase
    {
        //==============================设计时 添加控件 Begin==============================
        private System.Windows.Forms.Panel PnlMachineTree;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Panel PnlMachineMain;
        private System.Windows.Forms.Splitter splitter2;
        //==============================设计时 添加控件 End==============================
        //==============================UI设计器 添加控件 Begin==============================
        public BaseTree m_Machine_Tree;
        public BaseGrid m_Machine_Main;
        public BaseGrid m_machine_Detail;
        private System.Windows.Forms.Panel pnlmachineDetail;
        private System.Windows.Forms.Panel pnlFind;
        private System.Windows.Forms.GroupBox groupBox1;
        /// <summary>
        /// These filter controls are internal and are packed into m_Machine_Main.UserData in a
        /// fixed order, so their events are handled by the main module object rather than by this
        /// class.
        /// </summary>
        internal System.Windows.Forms.CheckBox CheckBoxOnlyUsed;
        internal System.Windows.Forms.CheckBox CheckBoxSoSo;
        internal System.Windows.Forms.ComboBox ComboBoxType;
        internal System.Windows.Forms.Label LabelFilterType;
        /// <summary>
        /// The search text box; its TextChanged is routed to
        /// m_PrjMachineMain.txtResult_TextChanged.
        /// </summary>
        private System.Windows.Forms.TextBox txtResult;
        private System.Windows.Forms.Label lblfind;
        private System.Windows.Forms.Label lblmaterialprice;
        private System.Windows.Forms.Label label1;
        //==============================UI设计器 添加控件 End==============================
        //==============================设计器 添加控件 Begin==============================
        private System.Windows.Forms.CheckBox ckbFind;
        public VbLibrary.VEditBox txtfind;
        /// <summary>
        /// Also stored in m_Machine_Main.UserData4, and its Enabled state follows the
        /// edit-permission hooks.
        /// </summary>
        private System.Windows.Forms.Button btnOneNum;
         private System.Windows.Forms.Button btnSpecial;
        //==============================设计器 添加控件 End==============================

        // 必需的设计器变量。
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Only the designer layout runs here; m_ItemForm is not used until LoadInitial.
        /// </summary>
        public PMachineControl()
        {
            // 该调用是 Windows.Forms 窗体设计器所必需的。
            InitializeComponent();
        }

        /// 清理所有正在使用的资源。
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

        #region 组件设计器生成的代码
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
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
            this.btnOneNum = new System.Windows.Forms.Button();
            this.btnSpecial = new System.Windows.Forms.Button();
            this.ckbFind = new System.Windows.Forms.CheckBox();
            this.txtfind = new VbLibrary.VEditBox();
            this.CheckBoxOnlyUsed = new System.Windows.Forms.CheckBox();
            this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
            this.ComboBoxType = new System.Windows.Forms.ComboBox();
            this.LabelFilterType = new System.Windows.Forms.Label();
            this.txtResult = new System.Windows.Forms.TextBox();
            this.lblfind = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.m_machine_Detail = new BaseGrid();
            this.pnlmachineDetail = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.PnlMachineTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize) (this.m_Machine_Tree)).BeginInit();
            this.PnlMachineMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize) (this.m_Machine_Main)).BeginInit();
            this.pnlFind.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize) (this.m_machine_Detail)).BeginInit();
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
            this.m_Machine_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
            this.m_Machine_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Machine_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Machine_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Machine_Tree.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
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
            this.m_Machine_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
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
            this.PnlMachineMain.Size = new System.Drawing.Size(773, 200);
            this.PnlMachineMain.TabIndex = 2;
            // 
            // m_Machine_Main
            // 
            this.m_Machine_Main.AutoResize = false;
            this.m_Machine_Main.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Machine_Main.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Machine_Main.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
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
            this.m_Machine_Main.Size = new System.Drawing.Size(773, 136);
            this.m_Machine_Main.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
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
            this.pnlFind.Size = new System.Drawing.Size(773, 64);
            this.pnlFind.TabIndex = 5;
            // 
            // lblmaterialprice
            // 
            this.lblmaterialprice.Location = new System.Drawing.Point(16, 23);
            this.lblmaterialprice.Name = "lblmaterialprice";
            this.lblmaterialprice.Size = new System.Drawing.Size(56, 24);
            this.lblmaterialprice.TabIndex = 5;
            this.lblmaterialprice.Text = "机械单价";
            this.lblmaterialprice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles) ((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.btnOneNum);
            this.groupBox1.Controls.Add(this.btnSpecial);
            this.groupBox1.Controls.Add(this.ckbFind);
            this.groupBox1.Controls.Add(this.txtfind);
            this.groupBox1.Controls.Add(this.CheckBoxOnlyUsed);
            this.groupBox1.Controls.Add(this.CheckBoxSoSo);
            this.groupBox1.Controls.Add(this.ComboBoxType);
            this.groupBox1.Controls.Add(this.LabelFilterType);
            this.groupBox1.Controls.Add(this.txtResult);
            this.groupBox1.Controls.Add(this.lblfind);
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.groupBox1.Location = new System.Drawing.Point(80, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(688, 48);
            this.groupBox1.TabIndex = 6;
            this.groupBox1.TabStop = false;
            // 
            // btnOneNum
            // 
            this.btnOneNum.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOneNum.Location = new System.Drawing.Point(336, 16);
            this.btnOneNum.Name = "btnOneNum";
            this.btnOneNum.Size = new System.Drawing.Size(88, 23);
            this.btnOneNum.TabIndex = 18;
            this.btnOneNum.Text = "一类费用调整";
            this.btnOneNum.Click += new System.EventHandler(this.btnOneNum_Click);
            // 
            // btnSpecial
            // 
            this.btnSpecial.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSpecial.Location = new System.Drawing.Point(436, 16);
            this.btnSpecial.Name = "btnSpecial";
            this.btnSpecial.Size = new System.Drawing.Size(88, 23);
            this.btnSpecial.TabIndex = 18;
            this.btnSpecial.Text = "营改增调整";
            this.btnSpecial.Click += new System.EventHandler(this.btnSpecial_Click_1);
            // 
            // ckbFind
            // 
            this.ckbFind.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbFind.Location = new System.Drawing.Point(456, 16);
            this.ckbFind.Name = "ckbFind";
            this.ckbFind.Size = new System.Drawing.Size(128, 24);
            this.ckbFind.TabIndex = 17;
            this.ckbFind.Text = "显示使用该明细机械";
            this.ckbFind.Visible = false;
            // 
            // txtfind
            // 
            this.txtfind.BorderStyle = BorderStyle.FixedSingle;
            this.txtfind.Location = new System.Drawing.Point(440, 16);
            this.txtfind.Name = "txtfind";
            this.txtfind.Size = new System.Drawing.Size(120, 21);
            this.txtfind.TabIndex = 16;
            this.txtfind.Text = "";
            this.txtfind.XKey = "";
            this.txtfind.XRowIndex = 0;
            this.txtfind.Visible = false;
            // 
            // CheckBoxOnlyUsed
            // 
            this.CheckBoxOnlyUsed.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxOnlyUsed.Location = new System.Drawing.Point(144, 16);
            this.CheckBoxOnlyUsed.Name = "CheckBoxOnlyUsed";
            this.CheckBoxOnlyUsed.Size = new System.Drawing.Size(92, 16);
            this.CheckBoxOnlyUsed.TabIndex = 15;
            this.CheckBoxOnlyUsed.Text = "仅显示已使用";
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
            // ComboBoxType
            // 
            this.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboBoxType.Items.AddRange(new object[] {
                                                              "名称首字母",
                                                              "名称",
                                                              "代号"});
            this.ComboBoxType.Location = new System.Drawing.Point(456, 24);
            this.ComboBoxType.Name = "ComboBoxType";
            this.ComboBoxType.Size = new System.Drawing.Size(99, 20);
            this.ComboBoxType.TabIndex = 11;
            this.ComboBoxType.Visible = false;
            // 
            // LabelFilterType
            // 
            this.LabelFilterType.AutoSize = true;
            this.LabelFilterType.Location = new System.Drawing.Point(408, 8);
            this.LabelFilterType.Name = "LabelFilterType";
            this.LabelFilterType.Size = new System.Drawing.Size(35, 17);
            this.LabelFilterType.TabIndex = 10;
            this.LabelFilterType.Text = "方式:";
            this.LabelFilterType.Visible = false;
            // 
            // txtResult
            // 
            this.txtResult.Location = new System.Drawing.Point(40, 14);
            this.txtResult.Name = "txtResult";
            this.txtResult.Size = new System.Drawing.Size(88, 21);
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
            this.lblfind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(203, 200);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(773, 3);
            this.splitter2.TabIndex = 3;
            this.splitter2.TabStop = false;
            // 
            // m_machine_Detail
            // 
            this.m_machine_Detail.AutoResize = false;
            this.m_machine_Detail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_machine_Detail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_machine_Detail.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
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
            this.m_machine_Detail.Size = new System.Drawing.Size(773, 253);
            this.m_machine_Detail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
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
            this.pnlmachineDetail.Size = new System.Drawing.Size(773, 277);
            this.pnlmachineDetail.TabIndex = 6;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(773, 24);
            this.label1.TabIndex = 6;
            this.label1.Text = "机械组成:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // PMachineControl
            // 
            this.Controls.Add(this.pnlmachineDetail);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.PnlMachineMain);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.PnlMachineTree);
            this.Name = "PMachineControl";
            this.Size = new System.Drawing.Size(976, 480);
            this.PnlMachineTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize) (this.m_Machine_Tree)).EndInit();
            this.PnlMachineMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize) (this.m_Machine_Main)).EndInit();
            this.pnlFind.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize) (this.m_machine_Detail)).EndInit();
            this.pnlmachineDetail.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion



        protected override void LoadInitial()
        {
            // The wait cursor is reset to Default once the grids and toolbars are built, before
            // the event wiring at the end.
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();

            //数据来源
            this.m_Machine_Tree.InitialBaseTree(this.m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjMachineSort);
            //树结构显示设置
            this.m_PageName = Enum.EnumPageName.MachineCal;

            // The page name was set just above, so all three grid names share it as a prefix with
            // the suffixes _Sort, _Main and _Detail.
            this.m_Machine_Tree.GridName = m_PageName + "_Sort";
            this.m_Machine_Main.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjMachineMain);
            this.m_Machine_Main.GridName = m_PageName + "_Main";
            this.m_Machine_Main.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            // CustmerToolBar builds the toolbar from this pipe-separated command list, and the
            // import-coefficient command is appended as one more entry.
            string _sCmdName = "添加|删除|复制|粘贴|查看|导入|导出";
            _sCmdName += "|导入机械系数";
            C1.Win.C1Command.C1ToolBar pToolBar = this.m_Machine_Main.UIElement.CustmerToolBar(_sCmdName);
            m_Machine_Main.UIElement.COMM_GOTODETAIL.Text = "查看引用";
            m_Machine_Main.UIElement.COMM_GOTODETAIL.ToolTipText = "查看工料机引用";
            C1.Win.C1Command.C1CommandLink _objCmdLink = new C1.Win.C1Command.C1CommandLink();
            C1.Win.C1Command.C1Command ObjCmd = new C1.Win.C1Command.C1Command();
            ObjCmd.Text = "补充机械";
            ObjCmd.Name = "补充机械台时费";
            ObjCmd.ToolTipText = "补充机械台时费(内插外延)";
            ObjCmd.Image = (System.Drawing.Image) (UI.UIResource.ImageList.Images[(int) UI.UIResourceIndex.Insert]);
            _objCmdLink = new C1.Win.C1Command.C1CommandLink(ObjCmd);
            _objCmdLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
            // Delimiter draws a separator before this button on the toolbar.
            _objCmdLink.Delimiter = true;
            // Each extra command is registered in the form's command holder as well as linked on
            // the toolbar.
            this.m_ItemForm.c1CmdHolderItem.Commands.Add(ObjCmd);
            pToolBar.CommandLinks.Add(_objCmdLink);
            //补充机械一类费
            C1.Win.C1Command.C1CommandLink _objCmdLink1 = new C1.Win.C1Command.C1CommandLink();
            C1.Win.C1Command.C1Command ObjCmd1 = new C1.Win.C1Command.C1Command();
            ObjCmd1.Text = "补充机械一类费计算";
            ObjCmd1.Name = "补充机械一类费";
            ObjCmd1.ToolTipText = "补充机械台时费(一类费计算)";
            ObjCmd1.Image = (System.Drawing.Image) (UI.UIResource.ImageList.Images[(int) UI.UIResourceIndex.Insert]);
            _objCmdLink1 = new C1.Win.C1Command.C1CommandLink(ObjCmd1);
            _objCmdLink1.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
            _objCmdLink1.Delimiter = true;
            this.m_ItemForm.c1CmdHolderItem.Commands.Add(ObjCmd1);
            pToolBar.CommandLinks.Add(_objCmdLink1);
            // The two supplement commands ride on the main grid in UserData2 and UserData3, and
            // their clicks go straight to AddMachineInterup and AddMachineCompute on
            // m_PrjMachineMain.
            this.m_Machine_Main.UserData2 = ObjCmd; 
            this.m_Machine_Main.UserData3 = ObjCmd1; 
            ObjCmd.Click += new ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjMachineMain.AddMachineInterup);
            ObjCmd1.Click += new ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjMachineMain.AddMachineCompute);
            //将添加机械的方法结合到添加机械的事件里
            this.PnlMachineMain.Controls.Add(pToolBar);

            // The same toolbar object also serves as the grid's context menu.
            this.m_Machine_Main.GridContextMenu = pToolBar;
            this.m_Machine_Main.TheClipFormatFormatEnum = ClipBoardFormatEnum.MachineMain;
            this.m_Machine_Main.UIElement.COMM_IMPORT_MACHINE_NUM.Click += new ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjMachineMain.COMM_IMPORT_MACHINE_NUM_Click);
            this.m_machine_Detail.InitialBaseGrid(this.m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjMachineDetail);
            this.m_machine_Detail.GridName = m_PageName + "_Detail";
            this.m_machine_Detail.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
            // ParentGrid is set only after both grids are initialised, giving the chain tree, then
            // main, then detail.
            this.m_Machine_Main.ParentGrid = this.m_Machine_Tree;
            this.m_machine_Detail.ParentGrid = this.m_Machine_Main;
            _sCmdName = "添加|删除|查看";
            // pToolBar is reused for the detail toolbar; the main toolbar was already added to
            // PnlMachineMain, so reassigning the variable leaves it in place.
            pToolBar = this.m_machine_Detail.UIElement.CustmerToolBar(_sCmdName);
            C1.Win.C1Command.C1CommandLink _objCmdLink4 = new C1.Win.C1Command.C1CommandLink();
            C1.Win.C1Command.C1Command ObjCmd4 = new C1.Win.C1Command.C1Command();
            ObjCmd4.Text = "替换机械明细";
            ObjCmd4.Name = "替换机械明细";
            ObjCmd4.Image = (System.Drawing.Image)(UI.UIResource.ImageList.Images[(int)UI.UIResourceIndex.Replace]);
            _objCmdLink4 = new C1.Win.C1Command.C1CommandLink(ObjCmd4);
            _objCmdLink4.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
            _objCmdLink4.Delimiter = true;
            this.m_ItemForm.c1CmdHolderItem.Commands.Add(ObjCmd4);
            pToolBar.CommandLinks.Add(_objCmdLink4);
            // The detail grid receives this four-slot array in UserData: slot 0 holds the
            // replace-detail command and slot 1 the plain replace command, while slots 2 and 3
            // stay null.
            object[] obj = new object[4];
            obj[0] = ObjCmd4;
            // The handler is reached through the detail grid's own PrjDataAccess.TheModule rather
            // than through m_ItemForm.
            ObjCmd4.Click += new ClickEventHandler(this.m_machine_Detail.PrjDataAccess.TheModule.m_PrjMachineDetail.M2Detail_Click);

            C1.Win.C1Command.C1CommandLink _objCmdLink5 = new C1.Win.C1Command.C1CommandLink();
            C1.Win.C1Command.C1Command ObjCmd5 = new C1.Win.C1Command.C1Command();
            ObjCmd5.Text = "替换";
            ObjCmd5.Name = "替换";
            ObjCmd5.Image = (System.Drawing.Image)(UI.UIResource.ImageList.Images[(int)UI.UIResourceIndex.Replace]);
            _objCmdLink5 = new C1.Win.C1Command.C1CommandLink(ObjCmd5);
            _objCmdLink5.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
            _objCmdLink5.Delimiter = true;
            this.m_ItemForm.c1CmdHolderItem.Commands.Add(ObjCmd5);
            pToolBar.CommandLinks.Add(_objCmdLink5);
            obj[1] = ObjCmd5;
            ObjCmd5.Click += new ClickEventHandler(this.m_machine_Detail.PrjDataAccess.TheModule.m_PrjMachineDetail.Replace_Click);

            this.m_machine_Detail.UserData = obj;
            this.pnlmachineDetail.Controls.Add(pToolBar);
            this.m_machine_Detail.GridContextMenu = pToolBar;
            Cursor.Current = Cursors.Default;
            // The order matters to any reader of UserData by index: 0 ComboBoxType, 1
            // CheckBoxOnlyUsed, 2 txtResult, 3 CheckBoxSoSo.
            Control[]	arControl = new Control[4];
            arControl[0] = this.ComboBoxType;
            arControl[1] = this.CheckBoxOnlyUsed;
            arControl[2] = this.txtResult;
            arControl[3] = this.CheckBoxSoSo;
      		    this.m_Machine_Main.UserData = arControl;
            this.m_Machine_Main.UserData4 = this.btnOneNum;//添加一类费调整按钮

            //界面触发相关代码
            this.btnOneNum.Click += new System.EventHandler(this.m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.btnOneNum_Click);
            // btnSpecial already has btnSpecial_Click_1 attached by the designer; this adds the
            // empty btnSpecial_Click as a second handler.
            this.btnSpecial.Click += new System.EventHandler(this.btnSpecial_Click);
            ComboBoxType.SelectedIndexChanged += new System.EventHandler(this.m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.ComboBoxType_SelectedIndexChanged);
            CheckBoxSoSo.CheckedChanged += new System.EventHandler(this.m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.CheckBoxSoSo_CheckedChanged);
            txtResult.TextChanged += new System.EventHandler(this.m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.txtResult_TextChanged);
            CheckBoxOnlyUsed.CheckedChanged += new System.EventHandler(this.m_Machine_Main.PrjDataAccess.TheModule.m_PrjMachineMain.CheckBoxOnlyUsed_CheckedChanged);
            // ckbFind is the only filter control whose handler lives in this class.
            ckbFind.CheckedChanged += new System.EventHandler(this.ckbFind_CheckedChanged);
        }

        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();
            // Only the tree is loaded and bound here; the main and detail grids are filled in
            // other paths such as FuncRefreshDataForSelected.
            this.m_Machine_Tree.UpdateData(true, null, null);
            this.m_Machine_Tree.BindData(null);
            Cursor.Current = Cursors.Default;
        }

        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication();
            // After the base permission check, this page becomes the item form's active page.
            this.ItemForm.ActivePage = this;

        }

        protected override void FuncRefreshDataForSelected()
        {
            try
            {
            	base.FuncRefreshDataForSelected();

            	// On the first load only the base refresh runs, and no grid is reloaded.
            	if (this.TheFirstLoad)
            	{
            		return;
            	}

                // The row filter is saved before the reload and written back afterwards, so an
                // active search still applies to the refreshed rows.
                string sText = m_Machine_Main.PrjDataAccess.TheDataTable.DefaultView.RowFilter;
                int nMachineSortRow = this.m_Machine_Tree.Row;

                int nMachineMainRow = this.m_Machine_Main.Row;
                int nMachineDetailRow = this.m_machine_Detail.Row;

                // isFresh stays true on the detail grid for the whole reload and is cleared only
                // after the detail restore and the filter restore.
                this.m_machine_Detail.isFresh = true;

                // The main grid is reloaded first, and then the tree row is put back.
                this.m_Machine_Main.UpdateData(true, null, null);
                m_Machine_Tree.Row = nMachineSortRow;

                // The code of the restored main row is read back and used as the key for reloading
                // the detail grid. If the main grid now has fewer rows than before, or no row was
                // selected, the row and detail restore is skipped.
                if (nMachineMainRow >= this.m_Machine_Main.Rows.Fixed && nMachineMainRow < this.m_Machine_Main.Rows.Count)
                {
                    m_Machine_Main.Row = nMachineMainRow;
                    // The key column is offset by ColFixed; for example, with ColFixed 1 and
                    // ColGLjCode 2 the code is read from column 3.
                    object sGljCode = this.m_Machine_Main.Rows[nMachineMainRow][this.m_Machine_Main.ColFixed + PrjMachineMainCols.ColGLjCode];

                    m_machine_Detail.UpdateData(true, sGljCode, null);
                    m_machine_Detail.Row = nMachineDetailRow;
                }
                m_Machine_Main.PrjDataAccess.TheDataTable.DefaultView.RowFilter = sText;//刷新之后还原主控件的数据过滤器
                this.m_machine_Detail.isFresh = false;
                // The detail sums are recomputed on the detail module's grid even when the row
                // restore was skipped.
                m_machine_Detail.PrjDataAccess.TheModule.m_PrjMachineDetail.ComputeMachineSum(m_machine_Detail.PrjDataAccess.TheModule.m_PrjMachineDetail.TheGrid);

            }
            catch (Exception)
            {
            }
        }

        protected override void FuncCalcluteAll()
        {
            // A full recalculation on this page is delegated to GetMachineCode_DFSused on the main
            // module.
            this.m_ItemForm.m_PrjModule.m_PrjMachineMain.GetMachineCode_DFSused();
        }

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                return new BaseGrid[3] { m_Machine_Tree, m_Machine_Main, m_machine_Detail };
            }
        }

        /// <summary>
        /// Unchecking reloads the main grid, which brings back any rows removed by an earlier
        /// check.
        /// </summary>
        private void ckbFind_CheckedChanged(object sender, System.EventArgs e)
        {
            if (this.ckbFind.CheckState == System.Windows.Forms.CheckState.Unchecked)
            {
                m_Machine_Main.UpdateData(true, null, null);
            }
            else
            {
                string strfindgster = this.txtfind.Text.Trim();
                // Nothing is filtered when the search text is empty or the main grid has no valid
                // selection.
                if (strfindgster.Equals("")) return;
                if (!m_Machine_Main.IsSelectionValid()) return;
                // The query returns the machine codes that also appear among the codes of
                // material, machine or manual rows whose name or code equals the search text; the
                // same text fills all six {0} placeholders.
                string sql = "select distinct gljcode "+
                             " from dbo.PriceMachine where Gljcode in( "+
                             "select gljcode from dbo.PriceMaterial where name='{0}' or gljcode='{0}' "+
                             "union select gljcode from dbo.PriceMachine where name='{0}' or gljcode='{0}' "+
                             "union select gljcode from dbo.PriceManual where name='{0}' or gljcode='{0}')";
                // Single quotes in the search text are doubled before being formatted into the
                // literal.
                sql = string.Format(sql, strfindgster.Replace("'", "''"));
                DataTable dt = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
                // Walks rows bottom-up so RemoveItem does not shift indexes still to be visited.
                // The loop runs down to Rows.Fixed, so the first data row directly under the
                // header is tested as well.
                for (int rowindex = m_Machine_Main.Rows.Count - 1; rowindex >= m_Machine_Main.Rows.Fixed; rowindex--)
                {                    
                    // Each main row's code is trimmed and compared exactly with each returned
                    // code; for example, with results A and B, a row holding "A " stays and a row
                    // holding C is removed.
                    string strgljcode = m_Machine_Main[rowindex, m_Machine_Main.ColFixed + PrjMachineMainCols.ColGLjCode].ToString();
                    bool flag = true;
                    for (int i = 0; i < dt.Rows.Count; i++)
                    {
                        if (strgljcode.Trim().Equals(dt.Rows[i][0].ToString()))
                        {
                            flag = false;
                            break;
                        }
                    }
                    if (flag)
                    {                        
                        m_Machine_Main.RemoveItem(rowindex);
                    }
                }

            }
        }

        /// <summary>
        /// 权限验证成功后允许编辑，重写该函数(在父类页面控件中调用)
        /// 当未验证通过即这些控件将被Disable
        /// 界面控件在这里可以认为是Enable状态
        /// </summary>
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            // Edit permission also unlocks the one-class cost adjustment button, which sits
            // outside the grids the base class handles.
            this.btnOneNum.Enabled = true;//“一类费用调整”按钮设置为Enable
        }

        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            // When edit permission is missing, the same button is disabled again.
            this.btnOneNum.Enabled = false;//“一类费用调整”按钮设置为Disable
        }

        private void btnSpecial_Click(object sender, System.EventArgs e)
        {
        }

        private void btnOneNum_Click(object sender, System.EventArgs e)
        {

        }

        private void btnSpecial_Click_1(object sender, EventArgs e)
        {
            // The button forwards to the main module's special-adjustment handler and passes null
            // for both the sender and the event args.
            this.m_ItemForm.m_PrjModule.m_PrjMachineMain.COMM_MACHINESpecial_NUM_Click(null, null);
        }

    }
}
