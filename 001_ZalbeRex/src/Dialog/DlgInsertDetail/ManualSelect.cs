/*
 * A user control holding one docked grid for manual entries, with keyword and price filtering
 * applied to the bound DataTable's default view. InitializeComponent creates the grid and
 * GridManual exposes it. FilterGrid clears and refills the m_Filter builder on each call before
 * setting RowFilter.
 */
using System;
using System.Data;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// Summary description for ManualSelect.
	/// </summary>
	public class ManualSelect : PageBaseWithFilter
	{
		private BaseGrid m_GridManual;
		public BaseGrid GridManual
		{
			get
			{
				return this.m_GridManual;
			}
		}
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();

		public ManualSelect()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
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

		#region Component Designer generated code
		private void InitializeComponent()
		{
            this.m_GridManual = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridManual
            // 
            this.m_GridManual.AutoResize = false;
            this.m_GridManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
    "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
    "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
    "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
    ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridManual.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridManual.ExtendLastCol = true;
            this.m_GridManual.GridCaption = "";
            this.m_GridManual.GridName = "GRIDSTATUS_插入定额_人工";
            this.m_GridManual.Location = new System.Drawing.Point(0, 0);
            this.m_GridManual.Name = "m_GridManual";
            this.m_GridManual.ParentGrid = null;
            this.m_GridManual.PrimaryKeyName = "";
            this.m_GridManual.Rows.DefaultSize = 18;
            this.m_GridManual.ShowCursor = true;
            this.m_GridManual.Size = new System.Drawing.Size(792, 368);
            this.m_GridManual.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
    "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDar" +
    "k,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}" +
    "\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNew" +
    "Row{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandT" +
    "otal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;Fore" +
    "Color:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{Bac" +
    "kColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;Fore" +
    "Color:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{Bac" +
    "kColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridManual.TabIndex = 0;
            this.m_GridManual.UIElement = null;
            this.m_GridManual.UserData = null;
            this.m_GridManual.UserData2 = null;
            this.m_GridManual.UserData3 = null;
            this.m_GridManual.UserData4 = null;
            // 
            // ManualSelect
            // 
            this.Controls.Add(this.m_GridManual);
            this.Name = "ManualSelect";
            this.Size = new System.Drawing.Size(792, 368);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		#region overrides
		/// <summary>
		/// The base handler runs first. The "(Price&gt;0)" clause is used only when ShowBig0 is
		/// set, and the keyword clause only when the trimmed keyword is non-empty. If both are
		/// absent, the filter is cleared entirely.
		/// </summary>
		public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
		{
			base.FilterGrid(keyWord, ShowBig0, SoSoFind);
			BaseGrid BsGrid = m_GridManual;
			if( BsGrid == null )return;
			string filter = "(Price>0) ";
			this.m_Filter.Length = 0;
			if( keyWord.Trim().Length>0 )
			{
				string sTmp = keyWord.Trim();
				// Quotes are stripped because the keyword is pasted inside single-quoted LIKE
				// literals; "[" and "*" become bracketed so they match literally.
				sTmp = sTmp.Replace("%", "" ).Replace("'", "" );
				sTmp = sTmp.Replace("[", "[[]" ).Replace("*", "[*]" );
				// SoSoFind turns the search into a contains match, for example "12" becomes
				// "%12%".
				if( SoSoFind )
					sTmp = "%" + sTmp + "%";
				this.m_Filter.Append( " ( GljCode LIKE '" + sTmp + "' OR Name LIKE '" + sTmp + "' OR Spell LIKE '" + sTmp + "')" );
			}
			// Assumes DataSource holds a DataTable; another source type makes this cast throw.
			DataTable tbl = (DataTable)BsGrid.DataSource;
			if( ShowBig0 )
				if( m_Filter.Length > 0 )
					tbl.DefaultView.RowFilter = filter + " AND " + m_Filter.ToString();
				else
					tbl.DefaultView.RowFilter = filter;
			else
				tbl.DefaultView.RowFilter = m_Filter.ToString();
		}
		#endregion
	}
}
