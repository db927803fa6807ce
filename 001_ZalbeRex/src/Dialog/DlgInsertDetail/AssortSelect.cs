/*
 * Filters m_GridAssort by writing a row filter to the DefaultView of its bound DataTable. The
 * keyword builds a LIKE clause over GljCode, Name and Spell, and SoSoFind wraps it in % wildcards.
 * ShowBig0 adds a Price>0 condition, joined with AND to the keyword clause when there is one.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

using VbLibrary;
using System.Text;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// AssortSelect 的摘要说明。
	/// </summary>
	public class AssortSelect : PageBaseWithFilter
	{
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		public BaseGrid m_GridAssort;
		private System.ComponentModel.Container components = null;
		private StringBuilder m_Filter = new StringBuilder();

		public AssortSelect()
		{
			// 该调用是设计器所必需的。
			InitializeComponent();
		}

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
			this.m_GridAssort = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_GridAssort)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GridAssort
			// 
			this.m_GridAssort.AutoResize = false;
			this.m_GridAssort.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" + 
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" + 
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" + 
				";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridAssort.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridAssort.ExtendLastCol = true;
			this.m_GridAssort.GridCaption = "";
			this.m_GridAssort.GridName = "GRIDSTATUS_插入定额_配合比";
			this.m_GridAssort.Location = new System.Drawing.Point(0, 0);
			this.m_GridAssort.Name = "m_GridAssort";
			this.m_GridAssort.ParentGrid = null;
			this.m_GridAssort.PrimaryKeyName = "";
			this.m_GridAssort.Rows.DefaultSize = 18;
			this.m_GridAssort.ShowCursor = true;
			this.m_GridAssort.Size = new System.Drawing.Size(696, 432);
			this.m_GridAssort.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_GridAssort.TabIndex = 1;
			this.m_GridAssort.UIElement = null;
			this.m_GridAssort.UserData = null;
			this.m_GridAssort.UserData2 = null;
			this.m_GridAssort.UserData3 = null;
			this.m_GridAssort.UserData4 = null;
			// 
			// AssortSelect
			// 
			this.Controls.Add(this.m_GridAssort);
			this.Name = "AssortSelect";
			this.Size = new System.Drawing.Size(696, 432);
			((System.ComponentModel.ISupportInitialize)(this.m_GridAssort)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind )
		{
			base.FilterGrid(keyWord,ShowBig0,SoSoFind);
			BaseGrid grid = m_GridAssort;

			if (grid == null)
				return;
			string filter = "(Price>0) ";
			//字符串变量的清空
			m_Filter.Length = 0;
			string spares ;
			//过滤
			if (keyWord.Trim().Length > 0)
			{
				spares = keyWord.Trim();
				//过滤掉搜索条件的特殊字符
				spares = spares.Replace("%","").Replace("'","");
				spares = spares.Replace("[","[[]").Replace("*","[*]");

				if (SoSoFind)
					spares = "%" + spares + "%";
				m_Filter.Append(" ( "
					+ "GljCode LIKE '" + spares
					+ "' OR Name LIKE '" + spares
					+ "' OR Spell LIKE '" + spares + "')");
			}
			//设置过滤条件
			DataTable dt =((DataTable )grid.DataSource);//当你使用table的DefaultView属性对DataView赋值时,每张表只有一个DataView实例.
			// Example: keyword ab with SoSoFind and ShowBig0 gives "(Price>0)  AND  ( GljCode LIKE
			// '%ab%' OR Name LIKE '%ab%' OR Spell LIKE '%ab%')". A blank keyword without ShowBig0
			// gives an empty filter, so all rows show.
			if (ShowBig0)
			{
				if (m_Filter.Length > 0)
					dt.DefaultView.RowFilter = filter + " AND " + m_Filter.ToString();
				else
					dt.DefaultView.RowFilter = filter;
			}
			else
				dt.DefaultView.RowFilter =  m_Filter.ToString();
		}		
	}
}
