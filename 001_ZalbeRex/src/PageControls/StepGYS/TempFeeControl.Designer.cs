namespace ZalbeRex.PageControls.StepGYS
{
    partial class TempFeeControl
    {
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
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        /// <summary> 
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.panelMain = new System.Windows.Forms.Panel();
            this.m_StepGYStemp = new BaseTree();
            this.panelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYStemp)).BeginInit();
            this.SuspendLayout();
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.m_StepGYStemp);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(488, 384);
            this.panelMain.TabIndex = 0;
            // 
            // m_StepGYStemp
            // 
            this.m_StepGYStemp.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_StepGYStemp.AutoResize = false;
            this.m_StepGYStemp.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{Te" +
                "xtAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFi" +
                "xed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:Cent" +
                "erBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBotto" +
                "m;}\t";
            this.m_StepGYStemp.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_StepGYStemp.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_StepGYStemp.ExtendLastCol = true;
            this.m_StepGYStemp.GridCaption = "";
            this.m_StepGYStemp.GridName = "";
            this.m_StepGYStemp.isFresh = false;
            this.m_StepGYStemp.Location = new System.Drawing.Point(0, 0);
            this.m_StepGYStemp.Name = "m_StepGYStemp";
            this.m_StepGYStemp.ParentGrid = null;
            this.m_StepGYStemp.PrimaryKeyName = "";
            this.m_StepGYStemp.Rows.DefaultSize = 18;
            this.m_StepGYStemp.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_StepGYStemp.ShowCursor = true;
            this.m_StepGYStemp.Size = new System.Drawing.Size(488, 384);
            this.m_StepGYStemp.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_StepGYStemp.TabIndex = 10;
            this.m_StepGYStemp.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_StepGYStemp.UIElement = null;
            this.m_StepGYStemp.UserData = null;
            this.m_StepGYStemp.UserData2 = null;
            this.m_StepGYStemp.UserData3 = null;
            this.m_StepGYStemp.UserData4 = null;
            // 
            // TempFeeControl
            // 
            this.Controls.Add(this.panelMain);
            this.Name = "TempFeeControl";
            this.Size = new System.Drawing.Size(488, 384);
            this.panelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYStemp)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panelMain;
        public BaseTree m_StepGYStemp;

    }
}
