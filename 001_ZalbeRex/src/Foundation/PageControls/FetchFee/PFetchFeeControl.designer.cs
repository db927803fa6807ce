namespace ZalbeRex.Foundation.PageControls.FetchFee
{
    public partial class PFetchFeeControl
    {
        private BaseTree m_FetchFeeTree;
        private System.Windows.Forms.Label lblFeeMain;
        private System.Windows.Forms.Label label1;
        private BaseGrid m_GridFetchFee;
        private System.Windows.Forms.Panel pnlFetchMain;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.TextBox txtFormual;
        private System.Windows.Forms.Panel pnlFetchdetail;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnSetFormula;
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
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
            this.lblFeeMain = new System.Windows.Forms.Label();
            this.m_FetchFeeTree = new BaseTree();
            this.label1 = new System.Windows.Forms.Label();
            this.m_GridFetchFee = new BaseGrid();
            this.pnlFetchMain = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.txtFormual = new System.Windows.Forms.TextBox();
            this.btnSetFormula = new System.Windows.Forms.Button();
            this.pnlFetchdetail = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.m_FetchFeeTree)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridFetchFee)).BeginInit();
            this.pnlFetchMain.SuspendLayout();
            this.pnlFetchdetail.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblFeeMain
            // 
            this.lblFeeMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblFeeMain.Location = new System.Drawing.Point(0, 0);
            this.lblFeeMain.Name = "lblFeeMain";
            this.lblFeeMain.Size = new System.Drawing.Size(264, 32);
            this.lblFeeMain.TabIndex = 3;
            this.lblFeeMain.Text = "取费管理列表";
            this.lblFeeMain.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // m_FetchFeeTree
            // 
            this.m_FetchFeeTree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_FetchFeeTree.AutoResize = false;
            this.m_FetchFeeTree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
                "ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_FetchFeeTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_FetchFeeTree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_FetchFeeTree.ExtendLastCol = true;
            this.m_FetchFeeTree.GridCaption = "";
            this.m_FetchFeeTree.GridName = "";
            this.m_FetchFeeTree.Location = new System.Drawing.Point(0, 32);
            this.m_FetchFeeTree.Name = "m_FetchFeeTree";
            this.m_FetchFeeTree.ParentGrid = null;
            this.m_FetchFeeTree.PrimaryKeyName = "";
            this.m_FetchFeeTree.Rows.DefaultSize = 18;
            this.m_FetchFeeTree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_FetchFeeTree.ShowCursor = true;
            this.m_FetchFeeTree.Size = new System.Drawing.Size(517, 416);
            this.m_FetchFeeTree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
                "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDar" +
                "k,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{" +
                "}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\t" +
                "NewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGr" +
                "andTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;F" +
                "oreColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2" +
                "{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark" +
                ";ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtota" +
                "l5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_FetchFeeTree.TabIndex = 3;
            this.m_FetchFeeTree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_FetchFeeTree.UIElement = null;
            this.m_FetchFeeTree.UserData = null;
            this.m_FetchFeeTree.UserData2 = null;
            this.m_FetchFeeTree.UserData3 = null;
            this.m_FetchFeeTree.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(72, 32);
            this.label1.TabIndex = 6;
            this.label1.Text = "费用明细：";
            this.label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // m_GridFetchFee
            // 
            this.m_GridFetchFee.AutoResize = false;
            this.m_GridFetchFee.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
                "ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridFetchFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridFetchFee.ExtendLastCol = true;
            this.m_GridFetchFee.GridCaption = "";
            this.m_GridFetchFee.GridName = "";
            this.m_GridFetchFee.Location = new System.Drawing.Point(0, 32);
            this.m_GridFetchFee.Name = "m_GridFetchFee";
            this.m_GridFetchFee.ParentGrid = null;
            this.m_GridFetchFee.PrimaryKeyName = "";
            this.m_GridFetchFee.Rows.DefaultSize = 18;
            this.m_GridFetchFee.ShowCursor = true;
            this.m_GridFetchFee.Size = new System.Drawing.Size(264, 416);
            this.m_GridFetchFee.TabIndex = 2;
            this.m_GridFetchFee.UIElement = null;
            this.m_GridFetchFee.UserData = null;
            this.m_GridFetchFee.UserData2 = null;
            this.m_GridFetchFee.UserData3 = null;
            this.m_GridFetchFee.UserData4 = null;
            // 
            // pnlFetchMain
            // 
            this.pnlFetchMain.Controls.Add(this.m_GridFetchFee);
            this.pnlFetchMain.Controls.Add(this.lblFeeMain);
            this.pnlFetchMain.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlFetchMain.Location = new System.Drawing.Point(0, 0);
            this.pnlFetchMain.Name = "pnlFetchMain";
            this.pnlFetchMain.Size = new System.Drawing.Size(264, 448);
            this.pnlFetchMain.TabIndex = 7;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(264, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 448);
            this.splitter1.TabIndex = 8;
            this.splitter1.TabStop = false;
            // 
            // txtFormual
            // 
            this.txtFormual.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFormual.BackColor = System.Drawing.Color.White;
            this.txtFormual.ForeColor = System.Drawing.Color.Red;
            this.txtFormual.Location = new System.Drawing.Point(232, 4);
            this.txtFormual.Name = "txtFormual";
            this.txtFormual.ReadOnly = true;
            this.txtFormual.Size = new System.Drawing.Size(280, 21);
            this.txtFormual.TabIndex = 7;
            this.txtFormual.Text = "";
            // 
            // btnSetFormula
            // 
            this.btnSetFormula.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSetFormula.Location = new System.Drawing.Point(109, 3);
            this.btnSetFormula.Name = "btnSetFormula";
            this.btnSetFormula.Size = new System.Drawing.Size(120, 24);
            this.btnSetFormula.TabIndex = 8;
            this.btnSetFormula.Text = "设置单价计算公式";
            this.btnSetFormula.Click += new System.EventHandler(this.btnSetFormula_Click);
            // 
            // pnlFetchdetail
            // 
            this.pnlFetchdetail.Controls.Add(this.m_FetchFeeTree);
            this.pnlFetchdetail.Controls.Add(this.panel1);
            this.pnlFetchdetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlFetchdetail.Location = new System.Drawing.Point(267, 0);
            this.pnlFetchdetail.Name = "pnlFetchdetail";
            this.pnlFetchdetail.Size = new System.Drawing.Size(517, 448);
            this.pnlFetchdetail.TabIndex = 9;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.btnSetFormula);
            this.panel1.Controls.Add(this.txtFormual);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(517, 32);
            this.panel1.TabIndex = 9;
            // 
            // FetchFeeCtrl
            // 
            this.Controls.Add(this.pnlFetchdetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlFetchMain);
            this.Name = "FetchFeeCtrl";
            this.Size = new System.Drawing.Size(784, 448);
            ((System.ComponentModel.ISupportInitialize)(this.m_FetchFeeTree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridFetchFee)).EndInit();
            this.pnlFetchMain.ResumeLayout(false);
            this.pnlFetchdetail.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
