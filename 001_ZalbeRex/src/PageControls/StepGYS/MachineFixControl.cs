/*
 * Hosts the machine-fix page: one tree grid docked in a panel, a top toolbar, and a hidden popup
 * toolbar that serves as the grid's context menu. LoadInitial binds the grid to the module's
 * m_PrjStepMachineFix object and wires the extra commands to handlers on that object.
 * DataFromSource2UI then loads and binds the MachineFix rows. PurviewAuthentication adjusts the
 * parent step control according to _type and rebuilds the drive-fee submenu from cmdDriveFees.
 * FuncCalcluteAll rewrites prices by SQL, then aggregates totals on the live grid, or on a
 * temporary one when none exists, while the Before/After hooks keep the cursor row.
 */
using System.Windows;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;


using C1.Win.C1Command;
using UI;
using ZalbeRex.Enum;
using ZalbeRex.Function;
using ZalbeRex.PrjStepGys;
using ZalbeRex.Static;
using System.Drawing.Drawing2D;

namespace ZalbeRex.PageControls.StepGYS
{
	/// <summary>
	/// MachineFixControl 的摘要说明。
	/// </summary>
	public class MachineFixControl : ZalbeRex.PageControls.PageControlBase
	{
		private System.Windows.Forms.Panel panelMain;
		/// <summary>
		/// The page's only grid; SortedBaseGrid returns it, and LoadInitial binds it to
		/// m_PrjStepMachineFix.
		/// </summary>
		public ZalbeRex.BaseTree m_StepGYSMachineFix;
		private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Commands for the drive-fee submenu, each expected to carry a DataRow in UserData;
        /// nothing in this class assigns it, and while it is null InsertDriveFeeManu leaves the
        /// submenu untouched.
        /// </summary>
        public System.Collections.ArrayList cmdDriveFees = null;

		public MachineFixControl()
		{
			//
			// 必需的设计器支持
			//
			InitializeComponent();
		}

		 
		/// <summary>
		/// Releases the designer container only on an explicit dispose, then lets the base class
		/// dispose the child controls.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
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
			this.panelMain = new System.Windows.Forms.Panel();
			this.m_StepGYSMachineFix = new ZalbeRex.BaseTree();
			this.panelMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSMachineFix)).BeginInit();
			this.SuspendLayout();
			// 
			// panelMain
			// 
			this.panelMain.Controls.Add(this.m_StepGYSMachineFix);
			this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMain.Location = new System.Drawing.Point(0, 0);
			this.panelMain.Name = "panelMain";
			this.panelMain.Size = new System.Drawing.Size(512, 464);
			this.panelMain.TabIndex = 0;
			// 
			// m_StepGYSMachineFix
			// 
			this.m_StepGYSMachineFix.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_StepGYSMachineFix.AutoResize = false;
			this.m_StepGYSMachineFix.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
				":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
				"\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
				"ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_StepGYSMachineFix.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_StepGYSMachineFix.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_StepGYSMachineFix.ExtendLastCol = true;
			this.m_StepGYSMachineFix.GridCaption = "";
			this.m_StepGYSMachineFix.GridName = "";
			this.m_StepGYSMachineFix.Location = new System.Drawing.Point(0, 0);
			this.m_StepGYSMachineFix.Name = "m_StepGYSMachineFix";
			this.m_StepGYSMachineFix.ParentGrid = null;
			this.m_StepGYSMachineFix.PrimaryKeyName = "";
			this.m_StepGYSMachineFix.Rows.DefaultSize = 18;
			this.m_StepGYSMachineFix.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_StepGYSMachineFix.ShowCursor = true;
			this.m_StepGYSMachineFix.Size = new System.Drawing.Size(512, 464);
			this.m_StepGYSMachineFix.StyleInfo = @"Normal{Font:宋体, 12world;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_StepGYSMachineFix.TabIndex = 10;
			this.m_StepGYSMachineFix.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_StepGYSMachineFix.UIElement = null;
			this.m_StepGYSMachineFix.UserData = null;
			this.m_StepGYSMachineFix.UserData2 = null;
			this.m_StepGYSMachineFix.UserData3 = null;
			this.m_StepGYSMachineFix.UserData4 = null;
			// 
			// MachineFixControl
			// 
			this.Controls.Add(this.panelMain);
			this.Name = "MachineFixControl";
			this.Size = new System.Drawing.Size(512, 464);
			this.panelMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSMachineFix)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		#region PageControl基本函数
		protected override void LoadInitial()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor ;
			// Binds the grid to the tree settings and to the module's machine-fix step object,
			// which also owns the click handlers wired below.
			m_StepGYSMachineFix.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting,m_ItemForm.m_PrjModule.m_PrjStepMachineFix);
			m_PageName = EnumPageName.StepGYSMachineFix;
			m_StepGYSMachineFix.GridName = m_PageName.ToString()+"MachineFix";
			m_StepGYSMachineFix.UIElement = new UIElement(this.ItemForm.c1CmdHolderItem);
			// Both toolbars are built from pipe-separated command names; the second, shorter set
			// becomes the right-click menu.
			C1.Win.C1Command.C1ToolBar GYSMachineFixMenu = m_StepGYSMachineFix.UIElement.CustmerToolBar("删除|复制|粘贴|导入|导出|汇总|运杂费|查看|同级插入|下级插入|上移|下移|升级|降级");
			C1.Win.C1Command.C1ToolBar GYSMachineFixPopMenu = m_StepGYSMachineFix.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级");
			C1.Win.C1Command.C1Command NewPriceExcel = new C1Command();
			NewPriceExcel.Text = "新建单价";
			NewPriceExcel.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
			C1CommandLink NewPriceExcelLink = new C1CommandLink(NewPriceExcel);
			NewPriceExcelLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			NewPriceExcel.Click += new ClickEventHandler( this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix.NewPriceExcel_Click );
			// Index 0 puts the new-price command first; the same C1Command is linked again into
			// the popup below, so one Click handler serves both toolbars.
			GYSMachineFixMenu.CommandLinks.Insert(0, NewPriceExcelLink);
			// Keeps the new-price command reachable from the grid through UserData4.
			m_StepGYSMachineFix.UserData4 = NewPriceExcel;

			C1CommandLink N0 = new C1CommandLink(NewPriceExcel);
			N0.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			GYSMachineFixPopMenu.CommandLinks.Insert(0, N0);

			m_StepGYSMachineFix.GridContextMenu = GYSMachineFixPopMenu;
			//工程量导入，项目模版
			C1Command expXiangMuImportExcel = new C1Command();
			expXiangMuImportExcel.Text = @"工程量清单导入";
			expXiangMuImportExcel.ToolTipText = @"导入工程量清单Excel表";
			expXiangMuImportExcel.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
			NewPriceExcelLink = new C1CommandLink(expXiangMuImportExcel);
			NewPriceExcelLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			// Delimiter draws a separator ahead of the two import commands, which are appended at
			// the end of the toolbar.
			NewPriceExcelLink.Delimiter = true;
			GYSMachineFixMenu.CommandLinks.Add(NewPriceExcelLink);
			expXiangMuImportExcel.Click += new ClickEventHandler( this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix.ImportExcel_Click);

			C1Command expXiangMuImportModel = new C1Command();
			expXiangMuImportModel.Text = @"项目划分表";
			expXiangMuImportModel.ToolTipText = @"导入项目划分表模版";

			expXiangMuImportModel.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.ImportFromOther];
			NewPriceExcelLink = new C1CommandLink(expXiangMuImportModel);
			NewPriceExcelLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			GYSMachineFixMenu.CommandLinks.Add(NewPriceExcelLink);
			expXiangMuImportModel.Click += new ClickEventHandler( this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix.ImportModel_Click);

			// The main toolbar docks above the panel; the popup is added to Controls too but kept
			// hidden, since it is only shown as GridContextMenu.
			this.Controls.Add(GYSMachineFixMenu);
			GYSMachineFixMenu.Dock = DockStyle.Top;
			// Tags copied and pasted rows with this page's clipboard format.
			m_StepGYSMachineFix.TheClipFormatFormatEnum = ClipBoardFormatEnum.StepGYSmachineFix;
			this.Controls.Add(GYSMachineFixPopMenu);
			GYSMachineFixPopMenu.Visible = false;
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}


		protected override void DataFromSource2UI()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			// Loads only MachineFix rows before binding; the wait cursor covers the load.
			m_StepGYSMachineFix.UpdateData(true, EngineeListType.MachineFix, null);
			m_StepGYSMachineFix.BindData(null);
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// Rebuilds the drive-fee submenu: existing links are cleared first, so repeated calls do
		/// not stack entries, then one link is added per command in cmdDriveFees.
		/// </summary>
		private void InsertDriveFeeManu()
		{
            if (cmdDriveFees == null)
                return;
            this.m_StepGYSMachineFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Clear();
			ClickEventHandler cmdHandler = new ClickEventHandler( this.cmd_Click);
            foreach (C1.Win.C1Command.C1Command cmd in cmdDriveFees)
			{
                C1.Win.C1Command.C1CommandLink cmdLink = new C1.Win.C1Command.C1CommandLink(cmd);
                this.m_StepGYSMachineFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Add(cmdLink);

                // Removing before adding leaves exactly one subscription, because delegates to the
                // same method on the same instance compare equal, so a handler from an earlier
                // call is dropped first.
                cmd.Click -= cmdHandler;
				cmd.Click += cmdHandler;
			}
		}

		/// <summary>
		/// Runs for a drive-fee command; its UserData must be a DataRow, which is passed to
		/// SuitDriveFee on the machine-fix step object.
		/// </summary>
		private void cmd_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			C1.Win.C1Command.C1Command cmd = (C1.Win.C1Command.C1Command)sender;
			DataRow dllRow = (DataRow)cmd.UserData;
			this.m_ItemForm.m_PrjModule.m_PrjStepMachineFix.SuitDriveFee(dllRow);
		}

		public override void PurviewAuthentication()
		{
			base.PurviewAuthentication();
			// For type 1, UserData must hold a StepGYSControl, and for types 2 and 4 a
			// StepGYSControlSL, or the cast throws; any other type goes straight to the menu
			// rebuild.
			if (this.ItemForm._type == 1)
			{
				ZalbeRex.PageControls.StepGYS.StepGYSControl Parent=(ZalbeRex.PageControls.StepGYS.StepGYSControl)this.UserData;
				Parent.ComposeMode = false;
				Parent.comboBox1.Items.Clear();
                // The price combo is narrowed to InstallPrice alone and selected, and the
                // house-fee button is hidden.
                Parent.comboBox1.Items.Add(PriceType.InstallPrice);
				Parent.comboBox1.SelectedIndex=0;
				Parent.btnComputeHouseFee.Visible=false;
				//对[更新运杂费单价]菜单初始化
				this.ItemForm.ctrlStepGYS.UpdateDriveFeeCommand();
			}
			if (this.ItemForm._type == 2 || this.ItemForm._type == 4)
			{
				ZalbeRex.PageControls.StepGYS.StepGYSControlSL Parent=(ZalbeRex.PageControls.StepGYS.StepGYSControlSL)this.UserData;
				Parent.ComposeMode = false;
				Parent.comboBox1.Items.Clear();
                Parent.comboBox1.Items.Add(PriceType.InstallPrice);
				Parent.comboBox1.SelectedIndex=0;
				//对[更新运杂费单价]菜单初始化
				this.ItemForm.ctrlStepGYSSL.UpdateDriveFeeCommand();
				Parent.btnComputeHouseFee.Visible=false;

			}
			// Runs after the parent's drive-fee command refresh above.
			InsertDriveFeeManu();
		}

		protected override void FuncRefreshDataForSelected()
		{
			// The selected row is kept across the reload, e.g. row 5 before UpdateData is selected
			// again afterwards.
			int rowIndex = this.m_StepGYSMachineFix.Row;
			base.FuncRefreshDataForSelected();
			m_StepGYSMachineFix.UpdateData(true, null, null);
			m_StepGYSMachineFix.Row = rowIndex;
		}
		/// <summary>
		/// Cursor row saved by BeforeFuncCalcluteAll and restored by AfterFuncCalcluteAll; starts
		/// at 1.
		/// </summary>
		int MYRow=1;
		protected override void BeforeFuncCalcluteAll()
		{
			base.BeforeFuncCalcluteAll();
			MYRow=m_StepGYSMachineFix.Row;
		}

		protected override void AfterFuncCalcluteAll()
		{
			base.AfterFuncCalcluteAll();
			m_StepGYSMachineFix.Row=MYRow;
		}
		/// <summary>
		/// 无论是否用到地方价格，都要读取价格，进行汇总
		/// </summary>
		protected override void FuncCalcluteAll()
		{
			// Every Projtable row linked to projPrice gets that price divided by
			// dbo.FUN_GetUnitPreNum of its unit, cast to two decimals; e.g. a price of 125 with a
			// result of 10 stores 12.50. The update is not limited to machine-fix rows.
			string sql = "update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) )   from  Projtable  A, projPrice B where a.priceid=b.priceid";
			m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);

			// With no live grid, a temporary grid and step object tied to the same module are
			// built only to load the rows and aggregate totals.
			if (this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid==null)
			{
				ZalbeRex.BaseTree tmpGrid =new ZalbeRex.BaseTree();
				PrjStepMachineFix tmpN= new PrjStepMachineFix();
				tmpN.TheModule = m_ItemForm.m_PrjModule;
				tmpGrid.InitialBaseGrid(null,tmpN);
				tmpGrid.UpdateData(true, EngineeListType.MachineFix, null);
				tmpGrid.BindData(null);
				if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
				{
				}
				// Moves to the first row below the fixed header rows before aggregating.
				tmpGrid.Row = tmpGrid.Rows.Fixed;
				tmpN.AggreteAllTotalNode();
			}
			else
			{
				if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
				{
					//不作处理，允许自动替代
				}

				// With a live grid, its data is reloaded in place, then the totals are aggregated
				// and focus is returned to that grid.
				this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid.UpdateData(true, null, null);
				this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid.Row = this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid.Rows.Fixed;
				this.ItemForm.m_PrjModule.m_PrjStepMachineFix.AggreteAllTotalNode();
				this.ActiveControl=this.ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid;
			}
		}

		/// <summary>
		/// Each get builds a new one-element array holding this page's grid.
		/// </summary>
		public override ZalbeRex.BaseGrid[] SortedBaseGrid
		{
			get
			{
				BaseGrid[] sortedGrid = new BaseGrid[]{m_StepGYSMachineFix};
				return sortedGrid;
			}
		}
		#endregion
	}
}
