/*
 * Filters the grid's rows by a keyword by turning it into a DataView row filter over the
 * AppendRationcode, Spell and Name columns. The grid's DataSource must already be a DataTable,
 * because the filter is written to that table's DefaultView. m_Filter is cleared on every call, so
 * only the latest keyword applies.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Text;
using VbLibrary;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// AppendSelect 的摘要说明。
	/// </summary>
	public class AppendSelect : PageBaseWithFilter 
	{
		public BaseGrid m_GridAppend;

		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		private StringBuilder m_Filter = new StringBuilder();
		public AppendSelect()
		{
			InitializeComponent();

		}
		#region 释放资源

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#endregion
		#region 组件设计器
		private void InitializeComponent()
		{
			this.m_GridAppend = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_GridAppend)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridAppend
			// 
			this.m_GridAppend.AllowEditing = false;
			this.m_GridAppend.AutoResize = false;
			this.m_GridAppend.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" + 
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" + 
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" + 
				";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridAppend.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridAppend.ExtendLastCol = true;
			this.m_GridAppend.GridCaption = "";
			this.m_GridAppend.GridName = "GRIDSTATUS_插入定额_补充定额";
			this.m_GridAppend.Location = new System.Drawing.Point(0, 0);
			this.m_GridAppend.Name = "m_GridAppend";
			this.m_GridAppend.ParentGrid = null;
			this.m_GridAppend.PrimaryKeyName = "";
			this.m_GridAppend.Rows.DefaultSize = 18;
			this.m_GridAppend.ShowCursor = true;
			this.m_GridAppend.Size = new System.Drawing.Size(696, 432);
			this.m_GridAppend.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_GridAppend.TabIndex = 1;
			this.m_GridAppend.UIElement = null;
			this.m_GridAppend.UserData = null;
			this.m_GridAppend.UserData2 = null;
			this.m_GridAppend.UserData3 = null;
			this.m_GridAppend.UserData4 = null;
			// 
			// AppendSelect
			// 
			this.Controls.Add(this.m_GridAppend);
			this.Name = "AppendSelect";
			this.Size = new System.Drawing.Size(696, 432);
			((System.ComponentModel.ISupportInitialize)(this.m_GridAppend)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		#region 过滤
		public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
		{
			base.FilterGrid(keyWord,ShowBig0,SoSoFind);
			BaseGrid grid = m_GridAppend;
			m_Filter.Length = 0;
			string spares ;
			//过滤
			if (keyWord.Trim().Length > 0)
			{
				spares = keyWord.Trim();
				// Percent and quote characters are stripped so the keyword cannot break the quoted
				// LIKE literal or add its own wildcards. [ and * are bracketed, so LIKE matches them
				// as plain characters.
				spares = spares.Replace("%","").Replace("'","").Replace("[","[[]").Replace("*","[*]");

				// With SoSoFind the pattern becomes %abc% and matches anywhere in the value.
				// Without it, LIKE 'abc' has no wildcard and must match the whole value, so abc
				// does not match abcd.
				if (SoSoFind)
					spares = "%" + spares + "%";
				m_Filter.Append(" ( "
					+ "AppendRationcode LIKE '" + spares
					+ "' OR Spell LIKE '" + spares
					+ "' OR Name LIKE '" + spares + "')");
			}
			//设置过滤条件
			DataTable dt =((DataTable )grid.DataSource);//当你使用table的DefaultView属性对DataView赋值时,每张表只有一个DataView实例.
			// A blank keyword leaves m_Filter empty, so the filter is cleared and every row shows.
			// ShowBig0 is only passed to the base class here.
			dt.DefaultView.RowFilter =  m_Filter.ToString();
		}		  
		#endregion //过滤
	}
}
