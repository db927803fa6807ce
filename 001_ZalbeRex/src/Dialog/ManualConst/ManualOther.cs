/*
 * A user control holding one grid docked to fill. The dialog sets TheModule, then binds and fills
 * m_GridItems from outside, so this control loads no data itself.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.ManualConst
{
	public class ManualOther : ZalbeRex.PageControls.PageControlBase
	{
		public BaseGrid m_GridItems;
		private System.ComponentModel.IContainer components = null;
		public PrjModule TheModule=null;
		public ManualOther()
		{
			InitializeComponent();
		}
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
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
				"om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
				"gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridItems.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridItems.ExtendLastCol = true;
			this.m_GridItems.GridCaption = "";
			this.m_GridItems.GridName = "GRIDSTATUS_人工系数_其他";
			this.m_GridItems.Location = new System.Drawing.Point(0, 0);
			this.m_GridItems.Name = "m_GridItems";
			this.m_GridItems.ParentGrid = null;
			this.m_GridItems.PrimaryKeyName = "";
			this.m_GridItems.Rows.DefaultSize = 18;
			this.m_GridItems.ShowCursor = true;
			this.m_GridItems.Size = new System.Drawing.Size(760, 440);
			this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridItems.TabIndex = 6;
			this.m_GridItems.UIElement = null;
			this.m_GridItems.UserData = null;
			this.m_GridItems.UserData2 = null;
			this.m_GridItems.UserData3 = null;
			this.m_GridItems.UserData4 = null;
			// 
			// ManualOther
			// 
			this.Controls.Add(this.m_GridItems);
			this.Name = "ManualOther";
			this.Size = new System.Drawing.Size(760, 440);
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
			this.ResumeLayout(false);

		}
	}
}
