using System;
using UI;

namespace ZalbeRex.PageControls.FinalGYS.ForFixture
{
    public class AddFixture : BaseForm
    {
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Label lblMain;
        private BaseTree m_MYearMain;
        private BaseTree m_MYearInsert;
        private System.Windows.Forms.Label lblInsert;
        private System.Windows.Forms.Panel pnlBotton;

        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnLink;
        private System.Windows.Forms.Panel pnlInsert;

        private System.Windows.Forms.Button btnAddName;
        private System.Windows.Forms.Button btnSameToInstall;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.NumericUpDown nupLevel;

        /// <summary>
        /// 专业模版
        /// </summary>
        private PrjModule _theModule;

        //分类标记
        public int _Sortid;

        #region 构造函数
        public AddFixture(int sortid)
        {
            InitializeComponent();
            _Sortid = sortid;
            special();
        }
        #endregion
        /// <summary>
        /// 必须的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        public C1.Win.C1Command.C1CommandHolder c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager res = new System.Resources.ResourceManager(typeof(AddFixture));
            this.pnlMain = new System.Windows.Forms.Panel();
            this.nupLevel = new System.Windows.Forms.NumericUpDown();
            this.label1 = new System.Windows.Forms.Label();
            this.m_MYearMain = new BaseTree();
            this.lblMain = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.m_MYearInsert = new BaseTree();
            this.lblInsert = new System.Windows.Forms.Label();
            this.pnlBotton = new System.Windows.Forms.Panel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnSameToInstall = new System.Windows.Forms.Button();
            this.btnAddName = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnLink = new System.Windows.Forms.Button();
            this.pnlInsert = new System.Windows.Forms.Panel();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_MYearMain)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_MYearInsert)).BeginInit();
            this.pnlBotton.SuspendLayout();
            this.pnlInsert.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.nupLevel);
            this.pnlMain.Controls.Add(this.label1);
            this.pnlMain.Controls.Add(this.m_MYearMain);
            this.pnlMain.Controls.Add(this.lblMain);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(304, 502);
            this.pnlMain.TabIndex = 0;
            // 
            // nupLevel
            // 
            this.nupLevel.Location = new System.Drawing.Point(192, 0);
            this.nupLevel.Maximum = new decimal(new int[] {
            6,
            0,
            0,
            0});
            this.nupLevel.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nupLevel.Name = "nupLevel";
            this.nupLevel.Size = new System.Drawing.Size(32, 21);
            this.nupLevel.TabIndex = 6;
            this.nupLevel.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(144, 6);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(32, 16);
            this.label1.TabIndex = 6;
            this.label1.Text = "级别";
            // 
            // m_MYearMain
            // 
            this.m_MYearMain.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_MYearMain.AutoResize = false;
            this.m_MYearMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MYearMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MYearMain.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_MYearMain.ExtendLastCol = true;
            this.m_MYearMain.GridCaption = "";
            this.m_MYearMain.GridName = "";
            this.m_MYearMain.isFresh = false;
            this.m_MYearMain.Location = new System.Drawing.Point(0, 23);
            this.m_MYearMain.Name = "m_MYearMain";
            this.m_MYearMain.ParentGrid = null;
            this.m_MYearMain.PrimaryKeyName = "";
            this.m_MYearMain.Rows.DefaultSize = 18;
            this.m_MYearMain.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_MYearMain.ShowCursor = true;
            this.m_MYearMain.Size = new System.Drawing.Size(304, 479);
            this.m_MYearMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_MYearMain.TabIndex = 5;
            this.m_MYearMain.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_MYearMain.UIElement = null;
            this.m_MYearMain.UserData = null;
            this.m_MYearMain.UserData2 = null;
            this.m_MYearMain.UserData3 = null;
            this.m_MYearMain.UserData4 = null;
            // 
            // lblMain
            // 
            this.lblMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblMain.Location = new System.Drawing.Point(0, 0);
            this.lblMain.Name = "lblMain";
            this.lblMain.Size = new System.Drawing.Size(304, 23);
            this.lblMain.TabIndex = 0;
            this.lblMain.Text = "工程项目列表";
            this.lblMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(304, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 502);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // m_MYearInsert
            // 
            this.m_MYearInsert.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_MYearInsert.AutoResize = false;
            this.m_MYearInsert.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MYearInsert.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MYearInsert.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_MYearInsert.ExtendLastCol = true;
            this.m_MYearInsert.GridCaption = "";
            this.m_MYearInsert.GridName = "";
            this.m_MYearInsert.isFresh = false;
            this.m_MYearInsert.Location = new System.Drawing.Point(0, 23);
            this.m_MYearInsert.Name = "m_MYearInsert";
            this.m_MYearInsert.ParentGrid = null;
            this.m_MYearInsert.PrimaryKeyName = "";
            this.m_MYearInsert.Rows.DefaultSize = 18;
            this.m_MYearInsert.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_MYearInsert.ShowCursor = true;
            this.m_MYearInsert.Size = new System.Drawing.Size(472, 479);
            this.m_MYearInsert.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_MYearInsert.TabIndex = 6;
            this.m_MYearInsert.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_MYearInsert.UIElement = null;
            this.m_MYearInsert.UserData = null;
            this.m_MYearInsert.UserData2 = null;
            this.m_MYearInsert.UserData3 = null;
            this.m_MYearInsert.UserData4 = null;
            // 
            // lblInsert
            // 
            this.lblInsert.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblInsert.Location = new System.Drawing.Point(0, 0);
            this.lblInsert.Name = "lblInsert";
            this.lblInsert.Size = new System.Drawing.Size(472, 23);
            this.lblInsert.TabIndex = 7;
            this.lblInsert.Text = "工程分年度投资项目列表";
            this.lblInsert.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlBotton
            // 
            this.pnlBotton.Controls.Add(this.btnCancel);
            this.pnlBotton.Controls.Add(this.btnOK);
            this.pnlBotton.Controls.Add(this.btnSameToInstall);
            this.pnlBotton.Controls.Add(this.btnAddName);
            this.pnlBotton.Controls.Add(this.btnAdd);
            this.pnlBotton.Controls.Add(this.btnLink);
            this.pnlBotton.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlBotton.Location = new System.Drawing.Point(307, 0);
            this.pnlBotton.Name = "pnlBotton";
            this.pnlBotton.Size = new System.Drawing.Size(101, 502);
            this.pnlBotton.TabIndex = 8;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(8, 416);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(88, 40);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "取消";
            // 
            // btnOK
            // 
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(8, 368);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(88, 40);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "确定";
            // 
            // btnSameToInstall
            // 
            this.btnSameToInstall.Location = new System.Drawing.Point(8, 184);
            this.btnSameToInstall.Name = "btnSameToInstall";
            this.btnSameToInstall.Size = new System.Drawing.Size(88, 56);
            this.btnSameToInstall.TabIndex = 3;
            this.btnSameToInstall.Text = "安装工程部分采用相同设置";
            this.btnSameToInstall.Visible = false;
            // 
            // btnAddName
            // 
            this.btnAddName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnAddName.Location = new System.Drawing.Point(8, 144);
            this.btnAddName.Name = "btnAddName";
            this.btnAddName.Size = new System.Drawing.Size(88, 24);
            this.btnAddName.TabIndex = 2;
            this.btnAddName.Text = "套用项目名称";
            // 
            // btnAdd
            // 
            this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnAdd.Location = new System.Drawing.Point(8, 112);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(88, 24);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "添加所选项";
            // 
            // btnLink
            // 
            this.btnLink.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnLink.Location = new System.Drawing.Point(8, 80);
            this.btnLink.Name = "btnLink";
            this.btnLink.Size = new System.Drawing.Size(88, 24);
            this.btnLink.TabIndex = 0;
            this.btnLink.Text = "链接该节点";
            // 
            // pnlInsert
            // 
            this.pnlInsert.Controls.Add(this.m_MYearInsert);
            this.pnlInsert.Controls.Add(this.lblInsert);
            this.pnlInsert.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlInsert.Location = new System.Drawing.Point(408, 0);
            this.pnlInsert.Name = "pnlInsert";
            this.pnlInsert.Size = new System.Drawing.Size(472, 502);
            this.pnlInsert.TabIndex = 9;
            // 
            // AddFixture
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(880, 502);
            this.Controls.Add(this.pnlInsert);
            this.Controls.Add(this.pnlBotton);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlMain);
            this.Icon = ((System.Drawing.Icon)(res.GetObject("$this.Icon")));
            this.Name = "AddFixture";
            this.ShowInTaskbar = false;
            this.Text = "设备及安装工程分年度投资编制";
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nupLevel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_MYearMain)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_MYearInsert)).EndInit();
            this.pnlBotton.ResumeLayout(false);
            this.pnlInsert.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region 事件
        public PrjModule TheModule
        {
            set
            {
                //准备要关联的两个grid
                PrjAddFixtureMain main = new PrjAddFixtureMain(_Sortid);
                m_MYearMain.InitialBaseTree(null, main);
                main.TheModule = value;
                m_MYearMain.GridName = "m_MYearMain";
                m_MYearMain.UpdateData(true, null, null);
                m_MYearMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;

                PrjAddFixtureinsert insert = new PrjAddFixtureinsert(_Sortid);
                m_MYearInsert.InitialBaseTree(null, insert);
                insert.TheModule = value;
                m_MYearInsert.GridName = "m_MYearInsert";

                m_MYearInsert.UIElement = new UI.UIElement(c1CmdHolderItem);
                C1.Win.C1Command.C1ToolBar curTool1 = m_MYearInsert.UIElement.COMM_TREETOOLBAR;
                pnlInsert.Controls.Add(curTool1);
                m_MYearInsert.GridContextMenu = curTool1;
                m_MYearInsert.UpdateData(true, null, null);
                m_MYearInsert.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;

                _theModule = value;

                m_MYearInsert.UserData = m_MYearMain;

                //绑定相关的事件
                btnAdd.Click += new EventHandler(insert.btnAdd_Click);
                btnLink.Click += new EventHandler(insert.btnlink_Click);
                btnSameToInstall .Click+=new EventHandler(insert.btnSameToInstall_Click);
                btnOK.Click += new EventHandler(btnOK_Click);
                btnAddName.Click += new EventHandler(insert.btnAddName_Click);

                nupLevel.ValueChanged += new EventHandler(nupLevel_ValueChanged);
                m_MYearInsert.Row = m_MYearInsert.Rows.Fixed;
            }
        }

        private void nupLevel_ValueChanged(object sender, EventArgs e)
        {
            special();
        }
        #endregion


        /// <summary>
        /// 展开指定层节点
        /// </summary>
        private void special()
        {
            m_MYearMain.Tree.Show((int)nupLevel.Value);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            _theModule.ExecuteNonQuery(System.Data.CommandType.Text,
                "GS_MoneyYear_InsertInstallTo " + _Sortid.ToString());

            this.Close();
        }
    }
}
