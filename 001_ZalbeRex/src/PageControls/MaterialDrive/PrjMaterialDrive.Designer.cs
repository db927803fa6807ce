namespace ZalbeRex.PageControls.MaterialDrive
{
    partial class PrjMaterialDrive
    {
        private System.Windows.Forms.Panel pnlDriveFee;
        private System.Windows.Forms.Splitter splitter1;
        #region 组件设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlDriveFee = new System.Windows.Forms.Panel();
            this.m_Grid_DriveFee = new ZalbeRex.BaseGrid();
            this.label1 = new System.Windows.Forms.Label();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlDriveFeeMain = new System.Windows.Forms.Panel();
            this.m_Grid_DriveMain = new ZalbeRex.BaseGrid();
            this.label2 = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.pnlDetail = new System.Windows.Forms.Panel();
            this.m_Grid_DriveDetail = new ZalbeRex.BaseGrid();
            this.label3 = new System.Windows.Forms.Label();
            this.pnlDriveFee.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveFee)).BeginInit();
            this.pnlDriveFeeMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveMain)).BeginInit();
            this.pnlDetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveDetail)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlDriveFee
            // 
            this.pnlDriveFee.Controls.Add(this.m_Grid_DriveFee);
            this.pnlDriveFee.Controls.Add(this.label1);
            this.pnlDriveFee.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlDriveFee.Location = new System.Drawing.Point(0, 0);
            this.pnlDriveFee.Name = "pnlDriveFee";
            this.pnlDriveFee.Size = new System.Drawing.Size(672, 184);
            this.pnlDriveFee.TabIndex = 0;
            // 
            // m_Grid_DriveFee
            // 
            this.m_Grid_DriveFee.AutoResize = false;
            this.m_Grid_DriveFee.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextA" +
                "lignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_DriveFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_DriveFee.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_DriveFee.ExtendLastCol = true;
            this.m_Grid_DriveFee.GridCaption = "";
            this.m_Grid_DriveFee.GridName = "";
            this.m_Grid_DriveFee.isFresh = false;
            this.m_Grid_DriveFee.Location = new System.Drawing.Point(0, 24);
            this.m_Grid_DriveFee.Name = "m_Grid_DriveFee";
            this.m_Grid_DriveFee.ParentGrid = null;
            this.m_Grid_DriveFee.PrimaryKeyName = "";
            this.m_Grid_DriveFee.Rows.DefaultSize = 18;
            this.m_Grid_DriveFee.ShowCursor = true;
            this.m_Grid_DriveFee.Size = new System.Drawing.Size(672, 160);
            this.m_Grid_DriveFee.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_DriveFee.TabIndex = 3;
            this.m_Grid_DriveFee.UIElement = null;
            this.m_Grid_DriveFee.UserData = null;
            this.m_Grid_DriveFee.UserData2 = null;
            this.m_Grid_DriveFee.UserData3 = null;
            this.m_Grid_DriveFee.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(672, 24);
            this.label1.TabIndex = 5;
            this.label1.Text = "运杂费列表";
            this.label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 184);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(672, 3);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // pnlDriveFeeMain
            // 
            this.pnlDriveFeeMain.Controls.Add(this.m_Grid_DriveMain);
            this.pnlDriveFeeMain.Controls.Add(this.label2);
            this.pnlDriveFeeMain.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlDriveFeeMain.Location = new System.Drawing.Point(0, 187);
            this.pnlDriveFeeMain.Name = "pnlDriveFeeMain";
            this.pnlDriveFeeMain.Size = new System.Drawing.Size(416, 205);
            this.pnlDriveFeeMain.TabIndex = 2;
            // 
            // m_Grid_DriveMain
            // 
            this.m_Grid_DriveMain.AutoResize = false;
            this.m_Grid_DriveMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextA" +
                "lignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_DriveMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_DriveMain.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_DriveMain.ExtendLastCol = true;
            this.m_Grid_DriveMain.GridCaption = "";
            this.m_Grid_DriveMain.GridName = "";
            this.m_Grid_DriveMain.isFresh = false;
            this.m_Grid_DriveMain.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_DriveMain.Name = "m_Grid_DriveMain";
            this.m_Grid_DriveMain.ParentGrid = null;
            this.m_Grid_DriveMain.PrimaryKeyName = "";
            this.m_Grid_DriveMain.Rows.DefaultSize = 18;
            this.m_Grid_DriveMain.ShowCursor = true;
            this.m_Grid_DriveMain.Size = new System.Drawing.Size(416, 182);
            this.m_Grid_DriveMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_DriveMain.TabIndex = 8;
            this.m_Grid_DriveMain.UIElement = null;
            this.m_Grid_DriveMain.UserData = null;
            this.m_Grid_DriveMain.UserData2 = null;
            this.m_Grid_DriveMain.UserData3 = null;
            this.m_Grid_DriveMain.UserData4 = null;
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(416, 23);
            this.label2.TabIndex = 9;
            this.label2.Text = "供应商信息";
            this.label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // splitter2
            // 
            this.splitter2.Location = new System.Drawing.Point(416, 187);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(3, 205);
            this.splitter2.TabIndex = 3;
            this.splitter2.TabStop = false;
            // 
            // pnlDetail
            // 
            this.pnlDetail.Controls.Add(this.m_Grid_DriveDetail);
            this.pnlDetail.Controls.Add(this.label3);
            this.pnlDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlDetail.Location = new System.Drawing.Point(419, 187);
            this.pnlDetail.Name = "pnlDetail";
            this.pnlDetail.Size = new System.Drawing.Size(253, 205);
            this.pnlDetail.TabIndex = 4;
            // 
            // m_Grid_DriveDetail
            // 
            this.m_Grid_DriveDetail.AutoResize = false;
            this.m_Grid_DriveDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextA" +
                "lignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_DriveDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_DriveDetail.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_DriveDetail.ExtendLastCol = true;
            this.m_Grid_DriveDetail.GridCaption = "";
            this.m_Grid_DriveDetail.GridName = "";
            this.m_Grid_DriveDetail.isFresh = false;
            this.m_Grid_DriveDetail.Location = new System.Drawing.Point(0, 23);
            this.m_Grid_DriveDetail.Name = "m_Grid_DriveDetail";
            this.m_Grid_DriveDetail.ParentGrid = null;
            this.m_Grid_DriveDetail.PrimaryKeyName = "";
            this.m_Grid_DriveDetail.Rows.DefaultSize = 18;
            this.m_Grid_DriveDetail.ShowCursor = true;
            this.m_Grid_DriveDetail.Size = new System.Drawing.Size(253, 182);
            this.m_Grid_DriveDetail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_DriveDetail.TabIndex = 7;
            this.m_Grid_DriveDetail.UIElement = null;
            this.m_Grid_DriveDetail.UserData = null;
            this.m_Grid_DriveDetail.UserData2 = null;
            this.m_Grid_DriveDetail.UserData3 = null;
            this.m_Grid_DriveDetail.UserData4 = null;
            // 
            // label3
            // 
            this.label3.Dock = System.Windows.Forms.DockStyle.Top;
            this.label3.Location = new System.Drawing.Point(0, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(253, 23);
            this.label3.TabIndex = 8;
            this.label3.Text = "运杂费明细";
            this.label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // PrjMaterialDrive
            // 
            this.Controls.Add(this.pnlDetail);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.pnlDriveFeeMain);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlDriveFee);
            this.Name = "PrjMaterialDrive";
            this.Size = new System.Drawing.Size(672, 392);
            this.pnlDriveFee.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveFee)).EndInit();
            this.pnlDriveFeeMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveMain)).EndInit();
            this.pnlDetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_DriveDetail)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion


        public BaseGrid m_Grid_DriveFee;
        private System.Windows.Forms.Label label1;
        public BaseGrid m_Grid_DriveMain;
        public BaseGrid m_Grid_DriveDetail;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Panel pnlDetail;




    }
}
