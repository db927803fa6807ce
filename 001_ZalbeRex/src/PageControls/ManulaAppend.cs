/*
 * A page control that holds a single grid for the labour wage surcharges. The grid is docked to
 * fill the control.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalbeRex.PageControls
{
	/// <summary>
	/// 手工输入-工资附加费
	/// </summary>
	public class ManulaAppend : ZalbeRex.PageControls.PageControlBase
	{
		/// <summary>
		/// Public so the owner can set up and fill the grid.
		/// </summary>
		public BaseGrid m_GridItems;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// A public field with no logic behind it, and no code in this control reads it.
        /// </summary>
        public PrjModule TheModule = null;
		public ManulaAppend()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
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

		#region 组件设计器生成的代码
		/// <summary> 
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.m_GridItems = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridItems
			// 
			this.m_GridItems.AutoResize = false;
			this.m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
				";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlign" +
				"Fixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridItems.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridItems.ExtendLastCol = true;
			this.m_GridItems.GridCaption = "";
			this.m_GridItems.GridName = "GRIDSTATUS_人工系数_附加费";
			this.m_GridItems.Location = new System.Drawing.Point(0, 0);
			this.m_GridItems.Name = "m_GridItems";
			this.m_GridItems.ParentGrid = null;
			this.m_GridItems.PrimaryKeyName = "";
			this.m_GridItems.Rows.DefaultSize = 18;
			this.m_GridItems.ShowCursor = true;
			this.m_GridItems.Size = new System.Drawing.Size(656, 400);
			this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
				"Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
				"Dark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdi" +
				"tor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
				"ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bot" +
				"h;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDark" +
				"Dark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
				"total2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDa" +
				"rkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
				"ubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridItems.TabIndex = 3;
			this.m_GridItems.UIElement = null;
			this.m_GridItems.UserData = null;
			this.m_GridItems.UserData2 = null;
			this.m_GridItems.UserData3 = null;
			this.m_GridItems.UserData4 = null;
			// 
			// ManulaAppend
			// 
			this.Controls.Add(this.m_GridItems);
			this.Name = "ManulaAppend";
			this.Size = new System.Drawing.Size(656, 400);
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
