/*
 * Sets up a page of three linked grids: a list of material freight fees, a supplier grid beside
 * it, and a fee-item detail grid. LoadInitial binds each grid to its own module data and grid
 * settings, names it, and gives it a toolbar that also serves as its context menu.
 * DataFromSource2UI loads the top grid and then chains the supplier grid to it and the detail grid
 * to the supplier grid through ParentGrid. A refresh reloads the top grid and puts each grid's
 * cursor back on the row it held before.
 */
using System.Windows.Forms;
using ZalbeRex;
using ZalbeRex.Enum;
using UI;
using ZalbeRex.PageControls;

namespace ZalbeRex.PageControls.MaterialDrive
{
	public partial class PrjMaterialDrive : ZalbeRex.PageControls.PageControlBase
	{
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Panel pnlDriveFeeMain;
		private System.Windows.Forms.Splitter splitter2;

		public PrjMaterialDrive()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
		}

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// disposing is true only on an explicit Dispose call, so the components container is
			// released only then, while base.Dispose runs in both cases.
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		protected override void LoadInitial()
		{

			// Every step below runs under a wait cursor, which is reset to the default only at the
			// end.
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			this.m_Grid_DriveFee.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,this.ItemForm.m_PrjModule.m_PrjMaterialDriveFee);
			this.m_Grid_DriveFee.GridName = this.m_PageName+"_DriveFee";

			this.m_PageName = EnumPageName.MaterialDriveCal;
			this.m_Grid_DriveFee.UIElement = new UIElement(ItemForm.c1CmdHolderItem);

			// The pipe-separated list names the toolbar commands; this grid gets six, while the
			// other two get only add and delete.
			C1.Win.C1Command.C1ToolBar CustomToolBarPrice = this.m_Grid_DriveFee.UIElement.CustmerToolBar("添加|删除|复制|粘贴|导入|导出");
			this.m_Grid_DriveFee.UIElement.COMM_ADD.Text = "添加材料运杂费";
			this.m_Grid_DriveFee.UIElement.COMM_ADD.ToolTipText = "添加材料运杂费";
			// The same toolbar object is used as the grid's context menu and is docked at the top
			// of the grid's panel.
			this.m_Grid_DriveFee.GridContextMenu = CustomToolBarPrice;
			this.pnlDriveFee.Controls.Add(CustomToolBarPrice);
			CustomToolBarPrice.Dock = DockStyle.Top;

			// Sets the clipboard format this grid uses for its copy, paste, import and export
			// commands.
			this.m_Grid_DriveFee.TheClipFormatFormatEnum = ZalbeRex.Static.ClipBoardFormatEnum.MaterialDriveFee;


			this.m_Grid_DriveMain.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,this.ItemForm.m_PrjModule.m_PrjMaterialDriveMain);
			this.m_Grid_DriveMain.GridName = this.m_PageName+"_DriveMain";
			this.m_Grid_DriveMain.UIElement = new UIElement(ItemForm.c1CmdHolderItem);

			CustomToolBarPrice = this.m_Grid_DriveMain.UIElement.CustmerToolBar("添加|删除");
			this.m_Grid_DriveMain.UIElement.COMM_ADD.Text = "添加材料来源地";
			this.m_Grid_DriveMain.UIElement.COMM_ADD.ToolTipText = "添加材料来源地";
			this.m_Grid_DriveMain.GridContextMenu = CustomToolBarPrice;
			this.pnlDriveFeeMain.Controls.Add(CustomToolBarPrice);
			CustomToolBarPrice.Dock = DockStyle.Top;

			this.m_Grid_DriveDetail.InitialBaseGrid(m_ItemForm.m_PrjGridSetting,this.ItemForm.m_PrjModule.m_PrjMaterialDriveDetail);
			this.m_Grid_DriveDetail.GridName = this.m_PageName+"_DriveDetail";
			this.m_Grid_DriveDetail.UIElement = new UIElement(ItemForm.c1CmdHolderItem);

			CustomToolBarPrice = this.m_Grid_DriveDetail.UIElement.CustmerToolBar("添加|删除");
			this.m_Grid_DriveDetail.UIElement.COMM_ADD.Text = "添加运杂费项目";
			this.m_Grid_DriveDetail.UIElement.COMM_ADD.ToolTipText = "添加运杂费项目";
			this.m_Grid_DriveDetail.GridContextMenu = CustomToolBarPrice;
			this.pnlDetail.Controls.Add(CustomToolBarPrice);
			CustomToolBarPrice.Dock = DockStyle.Top;
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		protected override void DataFromSource2UI()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			// Only the top grid is loaded directly; the other two grids are then linked below it
			// through ParentGrid.
			this.m_Grid_DriveFee.UpdateData(true, null, null);
			this.m_Grid_DriveMain.ParentGrid = this.m_Grid_DriveFee;
			this.m_Grid_DriveDetail.ParentGrid = this.m_Grid_DriveMain;
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected ();
			
			// Each grid's row is saved before the reload and then restored from parent to child,
			// so a child's row is set only after its parent's.
			int MainID=this.m_Grid_DriveFee.Row;
			int SubID=this.m_Grid_DriveMain.Row;
			int PriceID=this.m_Grid_DriveDetail.Row;
			this.m_Grid_DriveFee.UpdateData(true, null, null);
			this.m_Grid_DriveFee.Row=MainID;
			this.m_Grid_DriveMain.Row=SubID;
			this.m_Grid_DriveDetail.Row=PriceID;
		}

		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// A new array is built on each call, ordered from the top grid down to the detail
				// grid.
				BaseGrid[] NewBaseGridArr = new BaseGrid[3];
				NewBaseGridArr[0] = this.m_Grid_DriveFee;
				NewBaseGridArr[1] = this.m_Grid_DriveMain;
				NewBaseGridArr[2] = this.m_Grid_DriveDetail;
				return NewBaseGridArr;
			}
		}
	}
}
