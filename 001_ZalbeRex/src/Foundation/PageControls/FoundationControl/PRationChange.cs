/*
 * Builds a ration-adjustment page with four linked grids: the adjustment schemes with their number
 * ranges below them on the left, and the adjustment methods above their details on the right.
 * InitializeComponent only lays out the panels, splitters, labels and grids. LoadInitial binds
 * each grid to the shared grid settings and its own module object, and gives each grid a toolbar
 * that also serves as its context menu. The detail grid's toolbar gets an extra command for
 * selecting labour, materials and machinery. DataFromSource2UI loads the scheme grid first, then
 * sets each other grid's ParentGrid and moves the scheme grid to row 1.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using UI;
using ZalbeRex;
using ZalbeRex.Function;
using ZalbeRex.Foundation;
using ZalbeRex.Foundation.Enum;
using ZalbeRex.PageControls;
using C1.Win.C1Command;

namespace ZalbeRex.Foundation.PageControls.FoundationControl
{
    /// <summary>
    /// 定额调整页面控件
    /// </summary>
    public class PRationChange : PageControlBase
    {
        private Panel pnlMainall;
        private Splitter splitter1;
        private Label label1;
        private Panel pnlRange;
        public BaseGrid m_Grid_ChangeRange;
        private Label label4;
        private Splitter splitter3;
        public BaseGrid m_Grid_ChangeMain;
        private Panel pnlway;
        private Panel pnldetail;
        private Label label2;
        private Label label3;
        private Splitter splitter2;
        public BaseGrid m_Grid_ChangeWay;
        public BaseGrid m_Grid_RationDetail;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// 构造函数
        /// </summary>
        public PRationChange()
        {
            // 该调用是 Windows.Forms 设计器所必需的。
            InitializeComponent();
        }

        #region Dispose
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only the designer's component container is released here, and only on an explicit
            // dispose; the base class is still called in either case.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows 窗体设计器生成的代码


        /// <summary>
        /// 设计器支持所需的方法 - 不要修改
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMainall = new Panel();
            this.pnlRange = new Panel();
            m_Grid_ChangeRange = new BaseGrid();
            this.label4 = new Label();
            this.splitter3 = new Splitter();
            m_Grid_ChangeMain = new BaseGrid();
            this.label1 = new Label();
            this.splitter1 = new Splitter();
            this.pnlway = new System.Windows.Forms.Panel();
            this.m_Grid_ChangeWay = new BaseGrid();
            this.label2 = new System.Windows.Forms.Label();
            this.pnldetail = new System.Windows.Forms.Panel();
            this.m_Grid_RationDetail = new BaseGrid();
            this.label3 = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.pnlMainall.SuspendLayout();
            this.pnlRange.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeRange)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).BeginInit();
            this.pnlway.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeWay)).BeginInit();
            this.pnldetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_RationDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMainall
            // 
            this.pnlMainall.Controls.Add(this.pnlRange);
            this.pnlMainall.Controls.Add(this.splitter3);
            this.pnlMainall.Controls.Add(m_Grid_ChangeMain);
            this.pnlMainall.Controls.Add(this.label1);
            this.pnlMainall.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlMainall.Location = new System.Drawing.Point(0, 0);
            this.pnlMainall.Name = "pnlMainall";
            this.pnlMainall.Size = new System.Drawing.Size(456, 518);
            this.pnlMainall.TabIndex = 0;
            // 
            // pnlRange
            // 
            this.pnlRange.Controls.Add(m_Grid_ChangeRange);
            this.pnlRange.Controls.Add(label4);
            this.pnlRange.Dock = DockStyle.Fill;
            this.pnlRange.Location = new System.Drawing.Point(0, 363);
            this.pnlRange.Name = "pnlRange";
            this.pnlRange.Size = new System.Drawing.Size(456, 155);
            this.pnlRange.TabIndex = 7;
            // 
            // m_Grid_ChangeRange
            // 
            this.m_Grid_ChangeRange.AutoResize = false;
            this.m_Grid_ChangeRange.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
        "1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
        ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t" +
        "6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
        ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeRange.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_ChangeRange.ExtendLastCol = true;
            this.m_Grid_ChangeRange.GridCaption = "";
            this.m_Grid_ChangeRange.GridName = "";
            this.m_Grid_ChangeRange.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_ChangeRange.Name = "m_Grid_ChangeRange";
            this.m_Grid_ChangeRange.ParentGrid = null;
            this.m_Grid_ChangeRange.PrimaryKeyName = "";
            this.m_Grid_ChangeRange.Rows.DefaultSize = 18;
            this.m_Grid_ChangeRange.ShowCursor = true;
            this.m_Grid_ChangeRange.Size = new System.Drawing.Size(456, 132);
            this.m_Grid_ChangeRange.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeRange.TabIndex = 5;
            this.m_Grid_ChangeRange.UIElement = null;
            this.m_Grid_ChangeRange.UserData = null;
            this.m_Grid_ChangeRange.UserData2 = null;
            this.m_Grid_ChangeRange.UserData3 = null;
            this.m_Grid_ChangeRange.UserData4 = null;
            // 
            // label4
            // 
            this.label4.Dock = System.Windows.Forms.DockStyle.Top;
            this.label4.Location = new System.Drawing.Point(0, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(456, 23);
            this.label4.TabIndex = 6;
            this.label4.Text = "编号范围";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter3
            // 
            this.splitter3.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter3.Location = new System.Drawing.Point(0, 360);
            this.splitter3.Name = "splitter3";
            this.splitter3.Size = new System.Drawing.Size(456, 3);
            this.splitter3.TabIndex = 8;
            this.splitter3.TabStop = false;
            // 
            // m_Grid_ChangeMain
            // 
            this.m_Grid_ChangeMain.AutoResize = false;
            this.m_Grid_ChangeMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
        "1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
        ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t" +
        "6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
        ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Grid_ChangeMain.ExtendLastCol = true;
            this.m_Grid_ChangeMain.GridCaption = "";
            this.m_Grid_ChangeMain.GridName = "";
            this.m_Grid_ChangeMain.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_ChangeMain.Name = "m_Grid_ChangeMain";
            this.m_Grid_ChangeMain.ParentGrid = null;
            this.m_Grid_ChangeMain.PrimaryKeyName = "";
            this.m_Grid_ChangeMain.Rows.DefaultSize = 18;
            this.m_Grid_ChangeMain.ShowCursor = true;
            this.m_Grid_ChangeMain.Size = new System.Drawing.Size(456, 337);
            this.m_Grid_ChangeMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeMain.TabIndex = 9;
            this.m_Grid_ChangeMain.UIElement = null;
            this.m_Grid_ChangeMain.UserData = null;
            this.m_Grid_ChangeMain.UserData2 = null;
            this.m_Grid_ChangeMain.UserData3 = null;
            this.m_Grid_ChangeMain.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(456, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = " 定额调整方案";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(456, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 518);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // pnlway
            // 
            this.pnlway.Controls.Add(this.m_Grid_ChangeWay);
            this.pnlway.Controls.Add(this.label2);
            this.pnlway.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlway.Location = new System.Drawing.Point(459, 0);
            this.pnlway.Name = "pnlway";
            this.pnlway.Size = new System.Drawing.Size(469, 216);
            this.pnlway.TabIndex = 3;
            // 
            // m_Grid_ChangeWay
            // 
            this.m_Grid_ChangeWay.AutoResize = false;
            this.m_Grid_ChangeWay.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
        "1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
        ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t" +
        "6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
        ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeWay.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Grid_ChangeWay.ExtendLastCol = true;
            this.m_Grid_ChangeWay.GridCaption = "";
            this.m_Grid_ChangeWay.GridName = "";
            this.m_Grid_ChangeWay.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_ChangeWay.Name = "m_Grid_ChangeWay";
            this.m_Grid_ChangeWay.ParentGrid = null;
            this.m_Grid_ChangeWay.PrimaryKeyName = "";
            this.m_Grid_ChangeWay.Rows.DefaultSize = 18;
            this.m_Grid_ChangeWay.ShowCursor = true;
            this.m_Grid_ChangeWay.Size = new System.Drawing.Size(469, 337);
            this.m_Grid_ChangeWay.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeWay.TabIndex = 10;
            this.m_Grid_ChangeWay.UIElement = null;
            this.m_Grid_ChangeWay.UserData = null;
            this.m_Grid_ChangeWay.UserData2 = null;
            this.m_Grid_ChangeWay.UserData3 = null;
            this.m_Grid_ChangeWay.UserData4 = null;
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(469, 23);
            this.label2.TabIndex = 1;
            this.label2.Text = " 定额调整方法";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnldetail
            // 
            this.pnldetail.Controls.Add(this.m_Grid_RationDetail);
            this.pnldetail.Controls.Add(this.label3);
            this.pnldetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnldetail.Location = new System.Drawing.Point(459, 216);
            this.pnldetail.Name = "pnldetail";
            this.pnldetail.Size = new System.Drawing.Size(469, 302);
            this.pnldetail.TabIndex = 4;
            // 
            // m_Grid_RationDetail
            // 
            this.m_Grid_RationDetail.AutoResize = false;
            this.m_Grid_RationDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t" +
        "1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
        ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t" +
        "6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
        ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_RationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_RationDetail.ExtendLastCol = true;
            this.m_Grid_RationDetail.GridCaption = "";
            this.m_Grid_RationDetail.GridName = "";
            this.m_Grid_RationDetail.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_RationDetail.Name = "m_Grid_RationDetail";
            this.m_Grid_RationDetail.ParentGrid = null;
            this.m_Grid_RationDetail.PrimaryKeyName = "";
            this.m_Grid_RationDetail.Rows.DefaultSize = 18;
            this.m_Grid_RationDetail.ShowCursor = true;
            this.m_Grid_RationDetail.Size = new System.Drawing.Size(469, 279);
            this.m_Grid_RationDetail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_RationDetail.TabIndex = 10;
            this.m_Grid_RationDetail.UIElement = null;
            this.m_Grid_RationDetail.UserData = null;
            this.m_Grid_RationDetail.UserData2 = null;
            this.m_Grid_RationDetail.UserData3 = null;
            this.m_Grid_RationDetail.UserData4 = null;
            // 
            // label3
            // 
            this.label3.Dock = System.Windows.Forms.DockStyle.Top;
            this.label3.Location = new System.Drawing.Point(0, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(469, 23);
            this.label3.TabIndex = 1;
            this.label3.Text = " 定额调整详细";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(459, 216);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(469, 3);
            this.splitter2.TabIndex = 9;
            this.splitter2.TabStop = false;
            // 
            // DlgRationChange
            // 
            this.ClientSize = new System.Drawing.Size(928, 518);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.pnldetail);
            this.Controls.Add(this.pnlway);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlMainall);
            this.Name = "DlgRationChange";
            this.Text = "定额调整";
            this.pnlMainall.ResumeLayout(false);
            this.pnlRange.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeRange)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).EndInit();
            this.pnlway.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeWay)).EndInit();
            this.pnldetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_RationDetail)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// 初始化对象
        /// </summary>
        protected override void LoadInitial()
        {
            // The wait cursor covers grid setup and is put back to the default at the end of the
            // method.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.LoadInitial();

            // The page name must be set before the grids are named, because each GridName below is
            // built from it plus a suffix.
            m_PageName = EnumPageName.RationChange;
            m_Grid_ChangeMain.InitialBaseGrid(
                ItemFormFoundation.m_PrjGridSetting,
                ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjRationChangeMain);

            m_Grid_ChangeMain.UIElement = new UIElement(ItemFormFoundation.c1CmdHolderItem);
            // Two toolbar commands, add and delete, separated by "|", are passed to
            // CustmerToolBar.
            string sCommands = "添加|删除";
            C1ToolBar oToolBar =
                m_Grid_ChangeMain.UIElement.CustmerToolBar(sCommands);
            // The same toolbar object is used as the grid's context menu and is also placed in the
            // grid's panel.
            m_Grid_ChangeMain.GridContextMenu = oToolBar;
            this.pnlMainall.Controls.Add(oToolBar);
            m_Grid_ChangeMain.GridName = m_PageName + "_Main";

            // 初始化配置表格
            m_Grid_ChangeRange.InitialBaseGrid(
                ItemFormFoundation.m_PrjGridSetting,
                ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjRationChangeRange);

            m_Grid_ChangeRange.UIElement = new UIElement(ItemFormFoundation.c1CmdHolderItem);
            sCommands = "添加|删除";
            oToolBar = m_Grid_ChangeRange.UIElement.CustmerToolBar(sCommands);
            // Each toolbar goes into the panel of its own grid, so it stays with that grid when
            // the splitters move.
            this.pnlRange.Controls.Add(oToolBar);
            m_Grid_ChangeRange.GridContextMenu = oToolBar;
            m_Grid_ChangeRange.GridName = m_PageName + "_Range";

            // 初始化配置表格
            m_Grid_ChangeWay.InitialBaseGrid(
                ItemFormFoundation.m_PrjGridSetting,
                ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjRationChangeWay);

            m_Grid_ChangeWay.UIElement = new UIElement(ItemFormFoundation.c1CmdHolderItem);
            sCommands = "添加|删除";
            oToolBar = m_Grid_ChangeWay.UIElement.CustmerToolBar(sCommands);
            this.pnlway.Controls.Add(oToolBar);
            m_Grid_ChangeWay.GridContextMenu = oToolBar;
            m_Grid_ChangeWay.GridName = m_PageName + "_Way";

            // 初始化配置表格
            m_Grid_RationDetail.InitialBaseGrid(
                ItemFormFoundation.m_PrjGridSetting,
                ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjRationChangeDetail);

            m_Grid_RationDetail.UIElement = new UIElement(ItemFormFoundation.c1CmdHolderItem);
            sCommands = "添加|删除";
            oToolBar = m_Grid_RationDetail.UIElement.CustmerToolBar(sCommands);
            C1CommandLink oCommandLink = new C1CommandLink();
            #region  添加自定义按钮
            C1Command dirCmdSelectLM; //工料机选择
            dirCmdSelectLM = new C1Command();
            dirCmdSelectLM.Text = "选择工料机";
            dirCmdSelectLM.Name = "选择工料机";
            dirCmdSelectLM.Image = UIResource.ImageList.Images[UIResourceIndex.Option];
            // The link shows both text and image, and Delimiter sets a separator before this
            // button and the add and delete commands.
            oCommandLink = new C1CommandLink(dirCmdSelectLM);
            oCommandLink.ButtonLook = ButtonLookFlags.TextAndImage;
            oCommandLink.Delimiter = true;
            // The command is registered in the shared command holder before its link is added to
            // the toolbar.
            m_ItemFormFoundation.c1CmdHolderItem.Commands.Add(dirCmdSelectLM);
            oToolBar.CommandLinks.Add(oCommandLink);
            #endregion
            this.pnldetail.Controls.Add(oToolBar);
            m_Grid_RationDetail.GridContextMenu = oToolBar;
            m_Grid_RationDetail.GridName = m_PageName + "_Detail";
            // Clicks on the select button are handled by the detail module's cmd_Click rather than
            // by this page.
            dirCmdSelectLM.Click +=
                new ClickEventHandler(ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjRationChangeDetail.cmd_Click);
            // Keeps a reference to the select command in the detail grid's UserData slot.
            m_Grid_RationDetail.UserData = dirCmdSelectLM;

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// 加载初始化
        /// </summary>
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.DataFromSource2UI();

            // The scheme grid is loaded before any ParentGrid links are set, so the other grids
            // are linked to a grid that already holds data.
            m_Grid_ChangeMain.UpdateData(true);

            m_Grid_ChangeWay.ParentGrid = m_Grid_ChangeMain;
            m_Grid_ChangeRange.ParentGrid = m_Grid_ChangeMain;
            // The links form a chain: the method and range grids hang off the scheme grid, and the
            // detail grid hangs off the method grid rather than the scheme grid.
            m_Grid_RationDetail.ParentGrid = m_Grid_ChangeWay;

            // The scheme grid's current row is set only after all three links exist.
            m_Grid_ChangeMain.Row = 1;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

    }
}
