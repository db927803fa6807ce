/*
 * A filterable page that holds one grid, filling the whole page. FilterGrid rebuilds a DataView
 * row filter from a keyword and two flags, then applies it to the DataTable bound to the grid.
 * Code, name and spell columns are matched with LIKE. A positive-price condition can be added on
 * top.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;
using UI;


namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// SemiInsertSelect 的摘要说明。
	/// </summary>
	public class SemiInsertSelect : PageBaseWithFilter
	{/// <summary> 
		/// 必需的设计器变量。
		/// </summary>

		BaseGrid m_SemiInsertGrid;

		public BaseGrid SemiInsertGrid
		{
			get{return m_SemiInsertGrid;}
		}		




		private System.ComponentModel.Container components = null;
		private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();

		public SemiInsertSelect()
		{
		
			InitializeComponent();

		}

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		
		}

		#region 组件设计器生成的代码
		/// <summary> 
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.m_SemiInsertGrid = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_SemiInsertGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// m_SemiInsertGrid
			// 
			this.m_SemiInsertGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
				"ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
				"tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
				"ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_SemiInsertGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_SemiInsertGrid.ExtendLastCol = true;
			this.m_SemiInsertGrid.GridCaption = "";
			this.m_SemiInsertGrid.GridName = "GRIDSTATUS_插入定额_中间单价";
			this.m_SemiInsertGrid.isFresh = false;
			this.m_SemiInsertGrid.Location = new System.Drawing.Point(0, 0);
			this.m_SemiInsertGrid.Name = "m_SemiInsertGrid";
			this.m_SemiInsertGrid.ParentGrid = null;
			this.m_SemiInsertGrid.PrimaryKeyName = "";
			this.m_SemiInsertGrid.Rows.DefaultSize = 18;
			this.m_SemiInsertGrid.ShowCursor = true;
			this.m_SemiInsertGrid.Size = new System.Drawing.Size(712, 464);
			this.m_SemiInsertGrid.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_SemiInsertGrid.TabIndex = 0;
			this.m_SemiInsertGrid.UIElement = null;
			this.m_SemiInsertGrid.UserData = null;
			this.m_SemiInsertGrid.UserData2 = null;
			this.m_SemiInsertGrid.UserData3 = null;
			this.m_SemiInsertGrid.UserData4 = null;
			// 
			// MachineSelect
			// 
			this.Controls.Add(this.m_SemiInsertGrid);
			this.Name = "MachineSelect";
			this.Size = new System.Drawing.Size(712, 464);
			((System.ComponentModel.ISupportInitialize)(this.m_SemiInsertGrid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		public override void FilterGrid(string keyWord,bool ShowBig0,bool SoSoFind)
		{
            base.FilterGrid(keyWord, ShowBig0, SoSoFind);
			BaseGrid grid = this.SemiInsertGrid;
			if (null == grid)  return;
			string strWhatDo ="(Price>0) ";//0513
			// The builder is a field, so it is cleared on every call. Without this, each call's
			// keyword condition would add onto the previous one.
			m_Filter.Length =0;

			//添加搜索条件过滤
			if (keyWord.Trim().Length>0)
			{
				string keyWord2= keyWord.Trim();
				// Removes % and quote characters. Then [ and * are wrapped in brackets so
				// RowFilter LIKE treats them as literal text. The [ replacement must run first.
				// Otherwise the brackets added around * would be escaped again. Example: "a*b"
				// becomes "a[*]b".
				keyWord2 =keyWord2.Replace("%","").Replace("'","");
				keyWord2 =keyWord2.Replace("[","[[]").Replace("*","[*]");
				// With SoSoFind the keyword may appear anywhere in the value. Without it, the
				// pattern has no wildcards and must match the whole value.
				if(SoSoFind) keyWord2 ="%"+keyWord2+"%";
			    m_Filter.Append(" ( gljcode LIKE '"+keyWord2+"' OR Name LIKE '"+keyWord2+"' OR Spell LIKE '"+keyWord2+"')");
			}

			 // The bound data source is cast to DataTable. Setting the filter on its DefaultView
			 // hides rows without removing them.
			 DataTable table = (DataTable)grid.DataSource;
			// With ShowBig0 the price condition always applies, joined by AND when there is a
			// keyword. Otherwise only the keyword condition is used. An empty keyword then clears
			// the filter.
			if (ShowBig0)//0513
				if (m_Filter.Length > 0)
					table.DefaultView.RowFilter = strWhatDo+" AND "+m_Filter.ToString();
				else
					table.DefaultView.RowFilter = strWhatDo;
			else
				table.DefaultView.RowFilter = m_Filter.ToString();

		}

	
	}
}
