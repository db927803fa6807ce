/*
 * Shows two BaseGrid views stacked with a splitter: a main grid docked at the top and a detail
 * grid that fills the rest under its own toolbar panel. LoadInitial binds each grid to a project
 * module data source, builds their toolbars and makes the main grid the detail grid's parent.
 * DataFromSource2UI reloads both grids and then binds the main one. FuncRefreshDataForSelected
 * reloads only the main grid and then restores both cursor rows.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using UI;
using C1.Win.C1Command;
using ZalbeRex.Enum;
using ZalbeRex.Static;


namespace ZalbeRex.PageControls.AppendRation
{
	/// <summary>
	/// PappendRationCtrl ??要???的摘要???明。
	/// </summary>
	public class PappendRationCtrl : PageControlBase
	{
		/// <summary> 
		/// ?必需?的???器???量。
		/// </summary>
		private System.Windows.Forms.Panel pnlappendRation;
		private System.Windows.Forms.Splitter splitter1;
		public BaseGrid m_AppendRationMain;
		private System.Windows.Forms.Panel pnlAppendRationdetail;
		public BaseGrid m_AppendRationDetail;
		private System.Windows.Forms.Panel pnlAppendrationDetailToolBar;
		private System.ComponentModel.Container components = null;

		public PappendRationCtrl()
		{
			// 
			// Windows 窗???器支持??要
			//
			InitializeComponent();

		}

		/// <summary> 
		/// ?理???正在使用的???源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Components are disposed only when disposing is true, but the base class is always
			// called.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗???器生成的代?
		/// <summary> 
		/// ?要?方法 ― 不要使用??理程序修改
		/// ???方法?的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.pnlappendRation = new System.Windows.Forms.Panel();
			this.m_AppendRationMain = new ZalbeRex.BaseGrid();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.pnlAppendRationdetail = new System.Windows.Forms.Panel();
			this.m_AppendRationDetail = new ZalbeRex.BaseGrid();
			this.pnlAppendrationDetailToolBar = new System.Windows.Forms.Panel();
			this.pnlappendRation.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_AppendRationMain)).BeginInit();
			this.pnlAppendRationdetail.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_AppendRationDetail)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlappendRation
			// 
			this.pnlappendRation.Controls.AddRange(new System.Windows.Forms.Control[] {
																						   this.m_AppendRationMain});
			this.pnlappendRation.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlappendRation.Location = new System.Drawing.Point(0, 0);
			this.pnlappendRation.Name = "pnlappendRation";
			this.pnlappendRation.Size = new System.Drawing.Size(512, 144);
			this.pnlappendRation.TabIndex = 0;
			// 
			// m_AppendRationMain
			// 
			this.m_AppendRationMain.AutoResize = false;
			this.m_AppendRationMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_AppendRationMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_AppendRationMain.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_AppendRationMain.ExtendLastCol = true;
			this.m_AppendRationMain.GridCaption = "";
			this.m_AppendRationMain.GridName = "";
			this.m_AppendRationMain.isFresh = false;
			this.m_AppendRationMain.Location = new System.Drawing.Point(0, 0);
			this.m_AppendRationMain.Name = "m_AppendRationMain";
			this.m_AppendRationMain.ParentGrid = null;
			this.m_AppendRationMain.PrimaryKeyName = "";
			this.m_AppendRationMain.Rows.DefaultSize = 18;
			this.m_AppendRationMain.ShowCursor = true;
			this.m_AppendRationMain.Size = new System.Drawing.Size(512, 144);
			this.m_AppendRationMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" +
				"\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}" +
				"\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_AppendRationMain.TabIndex = 5;
			this.m_AppendRationMain.UIElement = null;
			this.m_AppendRationMain.UserData = null;
			this.m_AppendRationMain.UserData2 = null;
			this.m_AppendRationMain.UserData3 = null;
			this.m_AppendRationMain.UserData4 = null;
			// 
			// splitter1
			// 
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter1.Location = new System.Drawing.Point(0, 144);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(512, 3);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			// 
			// pnlAppendRationdetail
			// 
			this.pnlAppendRationdetail.Controls.AddRange(new System.Windows.Forms.Control[] {
																								 this.m_AppendRationDetail,
																								 this.pnlAppendrationDetailToolBar});
			this.pnlAppendRationdetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlAppendRationdetail.Location = new System.Drawing.Point(0, 144);
			this.pnlAppendRationdetail.Name = "pnlAppendRationdetail";
			this.pnlAppendRationdetail.Size = new System.Drawing.Size(512, 264);
			this.pnlAppendRationdetail.TabIndex = 1;
			// 
			// m_AppendRationDetail
			// 
			this.m_AppendRationDetail.AutoResize = false;
			this.m_AppendRationDetail.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_AppendRationDetail.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_AppendRationDetail.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_AppendRationDetail.ExtendLastCol = true;
			this.m_AppendRationDetail.GridCaption = "";
			this.m_AppendRationDetail.GridName = "";
			this.m_AppendRationDetail.isFresh = false;
			this.m_AppendRationDetail.Location = new System.Drawing.Point(0, 28);
			this.m_AppendRationDetail.Name = "m_AppendRationDetail";
			this.m_AppendRationDetail.ParentGrid = null;
			this.m_AppendRationDetail.PrimaryKeyName = "";
			this.m_AppendRationDetail.Rows.DefaultSize = 18;
			this.m_AppendRationDetail.ShowCursor = true;
			this.m_AppendRationDetail.Size = new System.Drawing.Size(512, 236);
			this.m_AppendRationDetail.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" +
				"\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}" +
				"\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_AppendRationDetail.TabIndex = 5;
			this.m_AppendRationDetail.UIElement = null;
			this.m_AppendRationDetail.UserData = null;
			this.m_AppendRationDetail.UserData2 = null;
			this.m_AppendRationDetail.UserData3 = null;
			this.m_AppendRationDetail.UserData4 = null;
			// 
			// pnlAppendrationDetailToolBar
			// 
			this.pnlAppendrationDetailToolBar.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlAppendrationDetailToolBar.Location = new System.Drawing.Point(0, 0);
			this.pnlAppendrationDetailToolBar.Name = "pnlAppendrationDetailToolBar";
			this.pnlAppendrationDetailToolBar.Size = new System.Drawing.Size(512, 28);
			this.pnlAppendrationDetailToolBar.TabIndex = 15;
			// 
			// PappendRationCtrl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.splitter1,
																		  this.pnlAppendRationdetail,
																		  this.pnlappendRation});
			this.Name = "PappendRationCtrl";
			this.Size = new System.Drawing.Size(512, 408);
			this.pnlappendRation.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_AppendRationMain)).EndInit();
			this.pnlAppendRationdetail.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_AppendRationDetail)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		protected override void LoadInitial()
		{
			Cursor.Current = Cursors.WaitCursor;
			base.LoadInitial ();
			m_AppendRationMain.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,m_ItemForm.m_PrjModule.m_PrjAppendRation);
            // Both grid names are built from m_PageName, so the page name must be set before they
            // are assigned.
            m_PageName = EnumPageName.Appendration;
            m_AppendRationMain.GridName = m_PageName + "_AppendRationMain";
            m_AppendRationMain.UIElement = new UI.UIElement(ItemForm.c1CmdHolderItem);
            // The pipe-separated string lists the toolbar commands, and the same toolbar is reused
            // as the grid's context menu.
            C1.Win.C1Command.C1ToolBar toolBar=m_AppendRationMain.UIElement.CustmerToolBar("添加|删除|复制|粘贴|导入|导出|从定额导入");
            m_AppendRationMain.UIElement.COMM_IMPORT_FROMBASERATION.Text="导入中间单价";
            this.pnlappendRation.Controls.Add(toolBar);
			m_AppendRationMain.GridContextMenu = toolBar;
			m_AppendRationMain.TheClipFormatFormatEnum = ClipBoardFormatEnum.AppentRation;
			// Clicks on the import command are handled by the main grid's data module, not by this
			// control.
			m_AppendRationMain.UIElement.COMM_IMPORT_FROMBASERATION.Click+=new ClickEventHandler(ItemForm.m_PrjModule.m_PrjAppendRation.COMM_IMPORT_FROMBASERATION_Click);
			m_AppendRationDetail.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,m_ItemForm.m_PrjModule.m_Prjappendrationdetail);
			m_AppendRationDetail.GridName = m_PageName + "_AppendrationDetail";
			m_AppendRationDetail.UIElement = new UI.UIElement(m_ItemForm.c1CmdHolderItem );
			C1.Win.C1Command.C1ToolBar detailToolBar = m_AppendRationDetail.UIElement.CustmerToolBar("添加|删除");
            // The toolbar sits at the bottom of the 28-pixel panel, which is itself docked at the
            // top of the detail panel.
            detailToolBar.Dock=DockStyle.Bottom;
			this.pnlAppendrationDetailToolBar.Controls.Add(detailToolBar);
			m_AppendRationDetail.GridContextMenu = detailToolBar;
			// This makes the main grid the parent of the detail grid.
			m_AppendRationDetail.ParentGrid = m_AppendRationMain;
			Cursor.Current=Cursors.Default;
		}

		protected override void DataFromSource2UI()
		{
			Cursor.Current=Cursors.WaitCursor;
			base.DataFromSource2UI();
			m_AppendRationMain.UpdateData(true, null, null);
			// 先重新bind数??源
			m_AppendRationDetail.UpdateData(true, null, null);
			// Only the main grid is bound here, after both grids have been updated.
			m_AppendRationMain.BindData(null);
			Cursor.Current=Cursors.Default;
		}
		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected ();
			// Both rows are saved before the update, which may move the cursor, and restored
			// afterward; the detail grid itself is not updated.
			int row=m_AppendRationMain.Row;
			int row1=this.m_AppendRationDetail.Row;

			m_AppendRationMain.UpdateData(true, null, null);
			// 先重新bind数??源
			m_AppendRationMain.Row=row;
			m_AppendRationDetail.Row=row1;
		}
		
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// Each call builds a new two-element array, with the main grid at index 0 and the
				// detail grid at index 1.
				BaseGrid[] result = new BaseGrid[2];
				result[0]=m_AppendRationMain;
				result[1]=m_AppendRationDetail;
				return result;
			}
		}
	}
}
