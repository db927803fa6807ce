/*
 * A page that holds one grid filling the whole page. The grid is a public field, so code outside
 * this class can bind and read it.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using ZalbeRex.Static;
using UI;


namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// SemiPriceSelect 的摘要说明。
	/// </summary>
	public class SemiPriceSelect : PageBaseWithFilter
	{
		public BaseGrid m_GridSemiPrice;

		#region 组件设计器生成的代码
		private System.ComponentModel.Container components = null;

		public SemiPriceSelect()
		{      

			InitializeComponent();		
		}

		protected override void Dispose( bool disposing )
		
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.m_GridSemiPrice = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_GridSemiPrice)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridSemiPrice
			// 
			this.m_GridSemiPrice.AutoResize = false;
			this.m_GridSemiPrice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridSemiPrice.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridSemiPrice.ExtendLastCol = true;
			this.m_GridSemiPrice.GridCaption = "";
			this.m_GridSemiPrice.GridName = "GRIDSTATUS_插入定额_中间单价";
			this.m_GridSemiPrice.Location = new System.Drawing.Point(0, 0);
			this.m_GridSemiPrice.Name = "m_GridSemiPrice";
			this.m_GridSemiPrice.ParentGrid = null;
			this.m_GridSemiPrice.PrimaryKeyName = "";
			this.m_GridSemiPrice.Rows.DefaultSize = 18;
			this.m_GridSemiPrice.ShowCursor = true;
			this.m_GridSemiPrice.Size = new System.Drawing.Size(696, 432);
			this.m_GridSemiPrice.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_GridSemiPrice.TabIndex = 1;
			this.m_GridSemiPrice.UIElement = null;
			this.m_GridSemiPrice.UserData = null;
			this.m_GridSemiPrice.UserData2 = null;
			this.m_GridSemiPrice.UserData3 = null;
			this.m_GridSemiPrice.UserData4 = null;
			// 
			// SemiPriceSelect
			// 
			this.Controls.Add(this.m_GridSemiPrice);
			this.Name = "SemiPriceSelect";
			this.Size = new System.Drawing.Size(696, 432);
			((System.ComponentModel.ISupportInitialize)(this.m_GridSemiPrice)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion

	}
}
