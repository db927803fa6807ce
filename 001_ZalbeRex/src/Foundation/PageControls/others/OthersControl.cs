/*
 * A single-grid page. LoadInitial binds the grid to Fm_PrjOther and gives it an add/delete toolbar
 * as its context menu. DataFromSource2UI reloads it with WorldSelectRationsort as the second
 * UpdateData argument.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Data.SqlClient;
using ZalbeRex.PageControls;
using System.ComponentModel;
using UI;
using ZalbeRex.Foundation.Enum;
using VbLibrary;

using ZalbeRex;

namespace ZalbeRex.Foundation.PageControls.others
{
	public class OthersControl : PageControlBase
	{
		public BaseGrid m_Grid;

		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public OthersControl()
		{
			//
			// Windows.Forms Designer support 
			//
			InitializeComponent();
		}

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Designer components are released only on an explicit dispose; the base class is
			// called either way.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

				#region Windows.Forms Designer generated code

		private void InitializeComponent()
		{
			this.m_Grid = new BaseGrid();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
			this.SuspendLayout();
			// 
			// m_Grid
			// 
			this.m_Grid.AutoResize = false;
			this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
				"ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_Grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_Grid.ExtendLastCol = true;
			this.m_Grid.GridCaption = "";
			this.m_Grid.GridName = "";
			this.m_Grid.isFresh = false;
			this.m_Grid.Location = new System.Drawing.Point(0, 0);
			this.m_Grid.Name = "m_Grid";
			this.m_Grid.ParentGrid = null;
			this.m_Grid.PrimaryKeyName = "";
			this.m_Grid.Rows.DefaultSize = 18;
			this.m_Grid.ShowCursor = true;
			this.m_Grid.Size = new System.Drawing.Size(584, 520);
			this.m_Grid.StyleInfo = @"Normal{Font:宋体, 9pt;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_Grid.TabIndex = 3;
			this.m_Grid.UIElement = null;
			this.m_Grid.UserData = null;
			this.m_Grid.UserData2 = null;
			this.m_Grid.UserData3 = null;
			this.m_Grid.UserData4 = null;
			// 
			// OthersControl
			// 
			this.Controls.Add(this.m_Grid);
			this.Name = "OthersControl";
			this.Size = new System.Drawing.Size(584, 520);
			((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			m_Grid.InitialBaseGrid(this.ItemFormFoundation.m_PrjGridSetting, this.ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjOther);

			    m_PageName = EnumPageName.Other;
			    // The enum name plus suffix gives "Other_Grid".
			    m_Grid.GridName = m_PageName + "_Grid";
			    m_Grid.UIElement = new UIElement(this.ItemFormFoundation.c1CmdHolderItem);

                string strlabeltext = "添加|删除";

                // The returned toolbar is used only as the context menu and is not added to the
                // control.
                C1.Win.C1Command.C1ToolBar gridMenu = m_Grid.UIElement.CustmerToolBar(strlabeltext);
                m_Grid.GridContextMenu = gridMenu;

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		protected override void DataFromSource2UI()
		{
		    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
		    // Unlike the material page, a module value, not null, is passed as the second
		    // argument.
		    m_Grid.UpdateData(true, this.m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort, null);
		    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
	}
}
