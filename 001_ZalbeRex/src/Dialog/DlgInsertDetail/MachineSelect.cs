/*
 * A user control that hosts one docked grid of machine rows and filters that grid's DataTable view
 * by keyword and by price. InitializeComponent creates the grid, and MachineGrid exposes it
 * read-only. Each FilterGrid call rebuilds its text in the shared m_Filter builder and replaces
 * the view's RowFilter.
 */
using System;
using System.Data;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// Summary description for MachineSelect.
	/// </summary>
	public class MachineSelect : PageBaseWithFilter
	{
		private BaseGrid m_MachineGrid;
		public BaseGrid MachineGrid
		{
			get
			{
				return this.m_MachineGrid;
			}
		}
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Reused between calls; FilterGrid clears it before appending, so no earlier keyword
		/// carries over.
		/// </summary>
		private System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();

		public MachineSelect()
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
            this.m_MachineGrid = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_MachineGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // m_MachineGrid
            // 
            this.m_MachineGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
    "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
    "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
    "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
    ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MachineGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MachineGrid.ExtendLastCol = true;
            this.m_MachineGrid.GridCaption = "";
            this.m_MachineGrid.GridName = "GRIDSTATUS_插入定额_机械";
            this.m_MachineGrid.Location = new System.Drawing.Point(0, 0);
            this.m_MachineGrid.Name = "m_MachineGrid";
            this.m_MachineGrid.ParentGrid = null;
            this.m_MachineGrid.PrimaryKeyName = "";
            this.m_MachineGrid.Rows.DefaultSize = 18;
            this.m_MachineGrid.ShowCursor = true;
            this.m_MachineGrid.Size = new System.Drawing.Size(712, 464);
            this.m_MachineGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
    "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDar" +
    "k,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}" +
    "\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNew" +
    "Row{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandT" +
    "otal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;Fore" +
    "Color:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{Bac" +
    "kColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;Fore" +
    "Color:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{Bac" +
    "kColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_MachineGrid.TabIndex = 0;
            this.m_MachineGrid.UIElement = null;
            this.m_MachineGrid.UserData = null;
            this.m_MachineGrid.UserData2 = null;
            this.m_MachineGrid.UserData3 = null;
            this.m_MachineGrid.UserData4 = null;
            // 
            // MachineSelect
            // 
            this.Controls.Add(this.m_MachineGrid);
            this.Name = "MachineSelect";
            this.Size = new System.Drawing.Size(712, 464);
            ((System.ComponentModel.ISupportInitialize)(this.m_MachineGrid)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		#region overrides

		/// <summary>
		/// Example: keyword " ab " with SoSoFind and ShowBig0 both true gives "(Price&gt;0)  AND  (
		/// gljcode LIKE '%ab%' OR Name LIKE '%ab%' OR Spell LIKE '%ab%')". With ShowBig0 false and
		/// a blank keyword the RowFilter becomes empty and every row shows.
		/// </summary>
		public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
		{
			base.FilterGrid(keyWord, ShowBig0, SoSoFind);
			BaseGrid BsGrid = m_MachineGrid;
			if( BsGrid == null )return;
			string filter = "(Price>0) ";
			this.m_Filter.Length = 0;
			if( keyWord.Trim().Length>0 )
			{
				string sTmp = keyWord.Trim();
				// Percent signs and quotes are removed so they cannot end the quoted literal.
				// Brackets and asterisks are wrapped in brackets so the DataView LIKE reads them
				// as plain characters.
				sTmp = sTmp.Replace("%", "" ).Replace("'", "" );
				sTmp = sTmp.Replace("[", "[[]" ).Replace("*", "[*]" );
				// Without SoSoFind no wildcard is added, so LIKE requires an exact match of the
				// whole value.
				if( SoSoFind )
					sTmp = "%" + sTmp + "%";
				this.m_Filter.Append( " ( gljcode LIKE '" + sTmp + "' OR Name LIKE '" + sTmp + "' OR Spell LIKE '" + sTmp + "')" );
			}
			// The cast requires the grid to be bound to a DataTable before filtering.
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
