/*
 * Builds a page control holding one BaseGrid that fills the page. The constructor runs
 * InitializeComponent, which sets up the grid between BeginInit/EndInit and
 * SuspendLayout/ResumeLayout. Dispose releases the components container, if one exists, before the
 * base class.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using VbLibrary;//基本库

using ZalbeRex.PageControls;


namespace ZalbeRex.Dialog.ManualConst
{
	public class ManualAuxiliary : PageControlBase
	{
        /// <summary>
        /// Public, so code holding the page can load and read the grid after construction.
        /// </summary>
        public BaseGrid m_GridItems;
        System.ComponentModel.IContainer components = null;
        public PrjModule TheModule = null;
        
		public ManualAuxiliary()
		{
			InitializeComponent();
		}


        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // On a finalizer call (disposing false) this step is skipped, and only the base
                // class cleanup runs.
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.m_GridItems = new ZalbeRex.BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridItems
            // 
            this.m_GridItems.AutoResize = false;
            this.m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
                "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
                "nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridItems.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridItems.ExtendLastCol = true;
            this.m_GridItems.GridCaption = "";
            this.m_GridItems.GridName = "GRIDSTATUS_人工系数_辅助工资标准";
            this.m_GridItems.Location = new System.Drawing.Point(0, 0);
            this.m_GridItems.Name = "m_GridItems";
            this.m_GridItems.ParentGrid = null;
            this.m_GridItems.PrimaryKeyName = "";
            this.m_GridItems.Rows.DefaultSize = 18;
            this.m_GridItems.ShowCursor = true;
            this.m_GridItems.Size = new System.Drawing.Size(712, 456);
            this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
                "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDa" +
                "rk,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor" +
                "{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}" +
                "\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGra" +
                "ndTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;For" +
                "eColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{B" +
                "ackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;Fo" +
                "reColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{B" +
                "ackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridItems.TabIndex = 5;
            this.m_GridItems.UIElement = null;
            this.m_GridItems.UserData = null;
            this.m_GridItems.UserData2 = null;
            this.m_GridItems.UserData3 = null;
            this.m_GridItems.UserData4 = null;
            // 
            // ManualAuxiliary
            // 
            this.Controls.Add(this.m_GridItems);
            this.Name = "ManualAuxiliary";
            this.Size = new System.Drawing.Size(712, 456);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

	};
};
