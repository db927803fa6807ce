namespace ZalbeRex.PageControls.EngineePrice
{
    partial class PEngineCtrl
    {
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Splitter splitter2;
        private BaseGrid m_GridPrice;
        private BaseGrid m_GridPriceRation;
        private System.Windows.Forms.TextBox TextSghf;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel pnlEngineePrice;
        private System.Windows.Forms.Panel pnlRation;
        private BaseGrid m_GridRationDetail;
        private System.Windows.Forms.Panel pnlRationDetail;
        private VbLibrary.VEditBox vEditBoxPriceCode;
        private System.Windows.Forms.Label labelMessage;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panel2; 
        private System.Windows.Forms.Splitter splitter3;
        private System.Windows.Forms.Panel pnlAddRation;
        private System.Windows.Forms.Panel pnlPutmenu; //(1)工具栏面板
        private System.Windows.Forms.Panel panel3;//(2)CheckBox面板
        private System.Windows.Forms.CheckBox ckbShowUsed;

        private System.Windows.Forms.Panel pnlMenu;
        private System.Windows.Forms.CheckBox ckbFind;
        public VbLibrary.VEditBox txtfind;
        private System.Windows.Forms.Panel pnlUpDown;//（3）升降行工具条

        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    
        #region 组件设计器生成的代码
    
        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器 
        /// 修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.splitter3 = new System.Windows.Forms.Splitter();
            this.pnlEngineePrice = new System.Windows.Forms.Panel();
            this.m_GridPrice = new ZalbeRex.BaseGrid();
            this.label2 = new System.Windows.Forms.Label();
            this.pnlPutmenu = new System.Windows.Forms.Panel();
            this.pnlUpDown = new System.Windows.Forms.Panel();
            this.ckbFind = new System.Windows.Forms.CheckBox();
            this.txtfind = new VbLibrary.VEditBox();
            this.panel3 = new System.Windows.Forms.Panel();
            this.pnlMenu = new System.Windows.Forms.Panel();
            this.ckbShowUsed = new System.Windows.Forms.CheckBox();
            this.labelMessage = new System.Windows.Forms.Label();
            this.pnlAddRation = new System.Windows.Forms.Panel();
            this.TextSghf = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlRation = new System.Windows.Forms.Panel();
            this.m_GridPriceRation = new ZalbeRex.BaseGrid();
            this.label3 = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.pnlRationDetail = new System.Windows.Forms.Panel();
            this.m_GridRationDetail = new ZalbeRex.BaseGrid();
            this.label4 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel1.SuspendLayout();
            this.pnlEngineePrice.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).BeginInit();
            this.pnlPutmenu.SuspendLayout();
            this.panel3.SuspendLayout();
            this.pnlRation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPriceRation)).BeginInit();
            this.pnlRationDetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridRationDetail)).BeginInit();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.splitter3);
            this.panel1.Controls.Add(this.pnlEngineePrice);
            this.panel1.Controls.Add(this.pnlAddRation);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(408, 592);
            this.panel1.TabIndex = 0;
            // 
            // splitter3
            // 
            this.splitter3.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splitter3.Location = new System.Drawing.Point(0, 285);
            this.splitter3.Name = "splitter3";
            this.splitter3.Size = new System.Drawing.Size(408, 3);
            this.splitter3.TabIndex = 5;
            this.splitter3.TabStop = false;
            // 
            // pnlEngineePrice
            // 
            this.pnlEngineePrice.Controls.Add(this.m_GridPrice);
            this.pnlEngineePrice.Controls.Add(this.label2);
            this.pnlEngineePrice.Controls.Add(this.pnlPutmenu);
            this.pnlEngineePrice.Controls.Add(this.labelMessage);
            this.pnlEngineePrice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlEngineePrice.Location = new System.Drawing.Point(0, 0);
            this.pnlEngineePrice.Name = "pnlEngineePrice";
            this.pnlEngineePrice.Size = new System.Drawing.Size(408, 288);
            this.pnlEngineePrice.TabIndex = 0;
            // 
            // m_GridPrice
            // 
            this.m_GridPrice.AutoResize = false;
            this.m_GridPrice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridPrice.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridPrice.ExtendLastCol = true;
            this.m_GridPrice.GridCaption = "";
            this.m_GridPrice.GridName = "";
            this.m_GridPrice.isFresh = false;
            this.m_GridPrice.Location = new System.Drawing.Point(0, 64);
            this.m_GridPrice.Name = "m_GridPrice";
            this.m_GridPrice.ParentGrid = null;
            this.m_GridPrice.PrimaryKeyName = "";
            this.m_GridPrice.Rows.DefaultSize = 18;
            this.m_GridPrice.ShowCursor = true;
            this.m_GridPrice.Size = new System.Drawing.Size(408, 208);
            this.m_GridPrice.TabIndex = 2;
            this.m_GridPrice.UIElement = null;
            this.m_GridPrice.UserData = null;
            this.m_GridPrice.UserData2 = null;
            this.m_GridPrice.UserData3 = null;
            this.m_GridPrice.UserData4 = null;
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 48);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(408, 16);
            this.label2.TabIndex = 5;
            this.label2.Text = "单价列表";
            this.label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // pnlPutmenu
            // 
            this.pnlPutmenu.Controls.Add(this.pnlUpDown);
            this.pnlPutmenu.Controls.Add(this.ckbFind);
            this.pnlPutmenu.Controls.Add(this.txtfind);
            this.pnlPutmenu.Controls.Add(this.panel3);
            this.pnlPutmenu.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlPutmenu.Location = new System.Drawing.Point(0, 0);
            this.pnlPutmenu.Name = "pnlPutmenu";
            this.pnlPutmenu.Size = new System.Drawing.Size(408, 48);
            this.pnlPutmenu.TabIndex = 6;
            // 
            // pnlUpDown
            // 
            this.pnlUpDown.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlUpDown.Location = new System.Drawing.Point(0, 24);
            this.pnlUpDown.Name = "pnlUpDown";
            this.pnlUpDown.Size = new System.Drawing.Size(408, 24);
            this.pnlUpDown.TabIndex = 9;
            // 
            // ckbFind
            // 
            this.ckbFind.Enabled = false;
            this.ckbFind.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbFind.Location = new System.Drawing.Point(184, 32);
            this.ckbFind.Name = "ckbFind";
            this.ckbFind.Size = new System.Drawing.Size(128, 24);
            this.ckbFind.TabIndex = 8;
            this.ckbFind.Text = "显示使用该明细单价";
            this.ckbFind.Visible = false;
            // 
            // txtfind
            // 
            this.txtfind.Enabled = false;
            this.txtfind.Location = new System.Drawing.Point(0, 32);
            this.txtfind.Name = "txtfind";
            this.txtfind.Size = new System.Drawing.Size(184, 21);
            this.txtfind.TabIndex = 7;
            this.txtfind.Text = "";
            this.txtfind.Visible = false;
            this.txtfind.XKey = "";
            this.txtfind.XRowIndex = 0;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.pnlMenu);
            this.panel3.Controls.Add(this.ckbShowUsed);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.Location = new System.Drawing.Point(0, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(408, 24);
            this.panel3.TabIndex = 2;
            // 
            // pnlMenu
            // 
            this.pnlMenu.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlMenu.Location = new System.Drawing.Point(0, 0);
            this.pnlMenu.Name = "pnlMenu";
            this.pnlMenu.Size = new System.Drawing.Size(288, 24);
            this.pnlMenu.TabIndex = 3;
            // 
            // ckbShowUsed
            // 
            this.ckbShowUsed.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbShowUsed.Location = new System.Drawing.Point(288, 0);
            this.ckbShowUsed.Name = "ckbShowUsed";
            this.ckbShowUsed.Size = new System.Drawing.Size(56, 24);
            this.ckbShowUsed.TabIndex = 2;
            this.ckbShowUsed.Text = "已使用";
            // 
            // labelMessage
            // 
            this.labelMessage.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.labelMessage.Location = new System.Drawing.Point(0, 272);
            this.labelMessage.Name = "labelMessage";
            this.labelMessage.Size = new System.Drawing.Size(408, 16);
            this.labelMessage.TabIndex = 4;
            this.labelMessage.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // pnlAddRation
            // 
            this.pnlAddRation.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlAddRation.Location = new System.Drawing.Point(0, 288);
            this.pnlAddRation.Name = "pnlAddRation";
            this.pnlAddRation.Size = new System.Drawing.Size(408, 304);
            this.pnlAddRation.TabIndex = 4;
            // 
            // TextSghf
            // 
            this.TextSghf.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.TextSghf.Location = new System.Drawing.Point(0, 372);
            this.TextSghf.Multiline = true;
            this.TextSghf.Name = "TextSghf";
            this.TextSghf.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.TextSghf.Size = new System.Drawing.Size(500, 32);
            this.TextSghf.TabIndex = 0;
            this.TextSghf.Text = "";
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.label1.Location = new System.Drawing.Point(0, 356);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(500, 16);
            this.label1.TabIndex = 1;
            this.label1.Text = "施工方法";
            this.label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(408, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(4, 592);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // pnlRation
            // 
            this.pnlRation.Controls.Add(this.m_GridPriceRation);
            this.pnlRation.Controls.Add(this.label3);
            this.pnlRation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlRation.Location = new System.Drawing.Point(0, 0);
            this.pnlRation.Name = "pnlRation";
            this.pnlRation.Size = new System.Drawing.Size(500, 184);
            this.pnlRation.TabIndex = 2;
            // 
            // m_GridPriceRation
            // 
            this.m_GridPriceRation.AutoResize = false;
            this.m_GridPriceRation.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridPriceRation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridPriceRation.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridPriceRation.ExtendLastCol = true;
            this.m_GridPriceRation.GridCaption = "";
            this.m_GridPriceRation.GridName = "";
            this.m_GridPriceRation.isFresh = false;
            this.m_GridPriceRation.Location = new System.Drawing.Point(0, 16);
            this.m_GridPriceRation.Name = "m_GridPriceRation";
            this.m_GridPriceRation.ParentGrid = null;
            this.m_GridPriceRation.PrimaryKeyName = "";
            this.m_GridPriceRation.Rows.DefaultSize = 18;
            this.m_GridPriceRation.ShowCursor = true;
            this.m_GridPriceRation.Size = new System.Drawing.Size(500, 168);
            this.m_GridPriceRation.TabIndex = 2;
            this.m_GridPriceRation.UserData = null;
            this.m_GridPriceRation.UserData2 = null;
            this.m_GridPriceRation.UIElement = null;
            this.m_GridPriceRation.UserData3 = null;
            this.m_GridPriceRation.UserData4 = null;
            // 
            // label3
            // 
            this.label3.Dock = System.Windows.Forms.DockStyle.Top;
            this.label3.Location = new System.Drawing.Point(0, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(500, 16);
            this.label3.TabIndex = 0;
            this.label3.Text = "单价定额列表：";
            this.label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(412, 184);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(500, 4);
            this.splitter2.TabIndex = 3;
            this.splitter2.TabStop = false;
            // 
            // pnlRationDetail
            // 
            this.pnlRationDetail.Controls.Add(this.m_GridRationDetail);
            this.pnlRationDetail.Controls.Add(this.label4);
            this.pnlRationDetail.Controls.Add(this.label1);
            this.pnlRationDetail.Controls.Add(this.TextSghf);
            this.pnlRationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlRationDetail.Location = new System.Drawing.Point(412, 188);
            this.pnlRationDetail.Name = "pnlRationDetail";
            this.pnlRationDetail.Size = new System.Drawing.Size(500, 404);
            this.pnlRationDetail.TabIndex = 4;
            // 
            // m_GridRationDetail
            // 
            this.m_GridRationDetail.AutoResize = false;
            this.m_GridRationDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridRationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridRationDetail.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridRationDetail.ExtendLastCol = true;
            this.m_GridRationDetail.GridCaption = "";
            this.m_GridRationDetail.GridName = "";
            this.m_GridRationDetail.isFresh = false;
            this.m_GridRationDetail.Location = new System.Drawing.Point(0, 16);
            this.m_GridRationDetail.Name = "m_GridRationDetail";
            this.m_GridRationDetail.ParentGrid = null;
            this.m_GridRationDetail.PrimaryKeyName = "";
            this.m_GridRationDetail.Rows.DefaultSize = 18;
            this.m_GridRationDetail.ShowCursor = true;
            this.m_GridRationDetail.Size = new System.Drawing.Size(500, 340);
            this.m_GridRationDetail.TabIndex = 2;
            this.m_GridRationDetail.UIElement = null;
            this.m_GridRationDetail.UserData = null;
            this.m_GridRationDetail.UserData2 = null;
            this.m_GridRationDetail.UserData3 = null;
            this.m_GridRationDetail.UserData4 = null;
            // 
            // label4
            // 
            this.label4.Dock = System.Windows.Forms.DockStyle.Top;
            this.label4.Location = new System.Drawing.Point(0, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(500, 16);
            this.label4.TabIndex = 0;
            this.label4.Text = "定额人材机列表：";
            this.label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.pnlRation);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(412, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(500, 184);
            this.panel2.TabIndex = 5;
            // 
            // PEngineCtrl
            // 
            this.Controls.Add(this.pnlRationDetail);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Name = "PEngineCtrl";
            this.Size = new System.Drawing.Size(912, 592);
            this.panel1.ResumeLayout(false);
            this.pnlEngineePrice.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).EndInit();
            this.pnlPutmenu.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.pnlRation.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPriceRation)).EndInit();
            this.pnlRationDetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridRationDetail)).EndInit();
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
