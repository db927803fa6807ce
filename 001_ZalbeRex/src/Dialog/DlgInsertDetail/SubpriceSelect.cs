/*
 * A page with a grid filling most of its area and a check box docked along the bottom edge. Both
 * are public fields, so code outside this class can bind the grid and read the check box.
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
	/// SubpriceSelect 的摘要说明。
	/// </summary>
	public class SubpriceSelect : PageBaseWithFilter
	{
		public BaseGrid m_GridSubprice;
		/// <summary>
		/// The label offers to apply the sub-price as a link, so that editing it changes every
		/// project price that uses it.
		/// </summary>
		public System.Windows.Forms.CheckBox CheckBoxLink;

		#region 组件设计器生成的代码
		private System.ComponentModel.Container components = null;

		public SubpriceSelect()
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
			this.m_GridSubprice = new BaseGrid();
			this.CheckBoxLink = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.m_GridSubprice)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridSubprice
			// 
			this.m_GridSubprice.AutoResize = false;
			this.m_GridSubprice.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridSubprice.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridSubprice.ExtendLastCol = true;
			this.m_GridSubprice.GridCaption = "";
			this.m_GridSubprice.GridName = "GRIDSTATUS_插入定额_子单价";
			this.m_GridSubprice.Location = new System.Drawing.Point(0, 0);
			this.m_GridSubprice.Name = "m_GridSubprice";
			this.m_GridSubprice.ParentGrid = null;
			this.m_GridSubprice.PrimaryKeyName = "";
			this.m_GridSubprice.Rows.DefaultSize = 18;
			this.m_GridSubprice.ShowCursor = true;
			this.m_GridSubprice.Size = new System.Drawing.Size(696, 415);
			this.m_GridSubprice.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_GridSubprice.TabIndex = 1;
			this.m_GridSubprice.UIElement = null;
			this.m_GridSubprice.UserData = null;
			this.m_GridSubprice.UserData2 = null;
			this.m_GridSubprice.UserData3 = null;
			this.m_GridSubprice.UserData4 = null;
			// 
			// CheckBoxLink
			// 
			this.CheckBoxLink.BackColor = System.Drawing.Color.WhiteSmoke;
			this.CheckBoxLink.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.CheckBoxLink.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CheckBoxLink.ForeColor = System.Drawing.SystemColors.ActiveCaption;
			this.CheckBoxLink.Location = new System.Drawing.Point(0, 415);
			this.CheckBoxLink.Name = "CheckBoxLink";
			this.CheckBoxLink.Size = new System.Drawing.Size(696, 17);
			this.CheckBoxLink.TabIndex = 5;
			this.CheckBoxLink.Text = "以链接的方式套用子单价(修改该子单价将影响所有套用该子单价的工程单价)";
			// 
			// SubpriceSelect
			// 
			this.Controls.Add(this.m_GridSubprice);
			this.Controls.Add(this.CheckBoxLink);
			this.Name = "SubpriceSelect";
			this.Size = new System.Drawing.Size(696, 432);
			((System.ComponentModel.ISupportInitialize)(this.m_GridSubprice)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion


	}
}
