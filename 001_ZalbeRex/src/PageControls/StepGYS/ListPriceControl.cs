/*
 * Hosts one grid that fills the control and raises OnRowDoubleClicked when a body cell is
 * double-clicked. LoadInitial sets the grid's name. FuncRefreshDataForSelected reloads the grid's
 * data and keeps the cursor on the same row index.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.PageControls.StepGYS
{
	/// <summary>
	/// ListPriceControl 的摘要说明。
	/// </summary>
	public class ListPriceControl : PageControlBase
	{

        public BaseGrid m_GridPrice;
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        public event RowDoubleClicked OnRowDoubleClicked;

		public ListPriceControl()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();

            // The grid only exists after InitializeComponent runs, so the handler must be attached
            // after that call.
            m_GridPrice.DoubleClick += new EventHandler(this.m_GridPrice_DoubleClick);
            
		}

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Component Designer generated code
		/// <summary> 
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.m_GridPrice = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridPrice
            // 
            this.m_GridPrice.AutoResize = false;
            this.m_GridPrice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
    "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
    "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
    ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
    "ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridPrice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridPrice.ExtendLastCol = true;
            this.m_GridPrice.GridName = "";
            this.m_GridPrice.Location = new System.Drawing.Point(0, 0);
            this.m_GridPrice.Name = "m_GridPrice";
            this.m_GridPrice.ParentGrid = null;
            this.m_GridPrice.PrimaryKeyName = "";
            this.m_GridPrice.Rows.DefaultSize = 18;
            this.m_GridPrice.ShowCursor = true;
            this.m_GridPrice.Size = new System.Drawing.Size(720, 424);
            this.m_GridPrice.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" +
    "\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}" +
    "\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}" +
    "\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}" +
    "\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridPrice.TabIndex = 12;
            this.m_GridPrice.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_GridPrice.UIElement = null;
            this.m_GridPrice.UserData = null;
            this.m_GridPrice.UserData2 = null;
            this.m_GridPrice.UserData3 = null;
            this.m_GridPrice.UserData4 = null;
            // 
            // ListPriceControl
            // 
            this.Controls.Add(this.m_GridPrice);
            this.Name = "ListPriceControl";
            this.Size = new System.Drawing.Size(720, 424);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridPrice)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
            m_GridPrice.GridName = "单价列表_listPrice";
		}

        private void m_GridPrice_DoubleClick(object sender, EventArgs e)
		{            
            // Ignores the click unless the cursor cell is outside the fixed rows and columns. For
            // example, with one fixed row, row 0 is the header and never raises the event.
            if (this.m_GridPrice.Row < this.m_GridPrice.Rows.Fixed
					|| this.m_GridPrice.Row >= this.m_GridPrice.Rows.Count
					|| this.m_GridPrice.Col < this.m_GridPrice.Cols.Fixed
					|| this.m_GridPrice.Col >= this.m_GridPrice.Cols.Count )
			{
				return ;
			}

            // The mouse position is checked separately, so a click on a header or on empty area is
            // ignored even when the cursor is valid.
            if (this.m_GridPrice.MouseRow < this.m_GridPrice.Rows.Fixed
				|| this.m_GridPrice.MouseRow >= this.m_GridPrice.Rows.Count
				|| this.m_GridPrice.MouseCol < this.m_GridPrice.Cols.Fixed
				|| this.m_GridPrice.MouseCol >= this.m_GridPrice.Cols.Count)
            {
                return;
            }

            if (OnRowDoubleClicked != null)
            {
                OnRowDoubleClicked(this.m_GridPrice.Rows[this.m_GridPrice.Row], this.m_GridPrice.ColFixed);
            }
		}      

        protected override void FuncRefreshDataForSelected()
        {
            // The row index is saved before the reload and put back afterwards.
            int nRow = this.m_GridPrice.Row;
            base.FuncRefreshDataForSelected();
            m_GridPrice.UpdateData(true, null, null);
            m_GridPrice.Row = nRow;
        }

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                return new BaseGrid[] { m_GridPrice };
            }
        }
	}
}
