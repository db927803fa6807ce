/*
 * Hosts the steel-fix page, which mirrors the machine-fix page but works on the module's
 * m_PrjStepStellFix object and SteelFix rows. LoadInitial builds a top toolbar and a hidden popup
 * toolbar used as the grid's context menu, and routes the new-price and import commands to
 * handlers on that step object. PurviewAuthentication reshapes the parent step control by _type
 * and then refills the drive-fee submenu. FuncCalcluteAll updates prices in the database, then
 * aggregates totals on the live grid or on a temporary grid. Its Before/After hooks save and
 * restore the cursor row around that work.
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
	/// SteelFixControl 的摘要说明。
	/// </summary>
	public class SteelFixControl : ZalbeRex.PageControls.PageControlBase
	{
		private System.Windows.Forms.Panel panelMain;
		/// <summary>
		/// The page's only grid, returned by SortedBaseGrid and bound to m_PrjStepStellFix in
		/// LoadInitial.
		/// </summary>
		public ZalbeRex.BaseTree m_StepGYSSteelFix;
		private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Drive-fee commands whose UserData should be a DataRow; this class never assigns it, and
        /// while it is null the submenu is left as it is.
        /// </summary>
        public System.Collections.ArrayList cmdDriveFees = null;
		public SteelFixControl()
		{
			//
			// 必需的设计器支持
			//
			InitializeComponent();
		}

		 
		/// <summary>
		/// Only an explicit dispose releases the designer container; the base class then disposes
		/// the child controls.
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
			this.m_StepGYSSteelFix = new ZalbeRex.BaseTree();
			this.panelMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSSteelFix)).BeginInit();
			this.SuspendLayout();
			// 
			// panelMain
			// 
			this.panelMain.Controls.Add(this.m_StepGYSSteelFix);
			this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMain.Location = new System.Drawing.Point(0, 0);
			this.panelMain.Name = "panelMain";
			this.panelMain.Size = new System.Drawing.Size(592, 424);
			this.panelMain.TabIndex = 0;
			// 
			// m_StepGYSSteelFix
			// 
			this.m_StepGYSSteelFix.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_StepGYSSteelFix.AutoResize = false;
			this.m_StepGYSSteelFix.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
				":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
				"\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
				"ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_StepGYSSteelFix.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_StepGYSSteelFix.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_StepGYSSteelFix.ExtendLastCol = true;
			this.m_StepGYSSteelFix.GridName = "";
			this.m_StepGYSSteelFix.Location = new System.Drawing.Point(0, 0);
			this.m_StepGYSSteelFix.Name = "m_StepGYSSteelFix";
			this.m_StepGYSSteelFix.ParentGrid = null;
			this.m_StepGYSSteelFix.PrimaryKeyName = "";
			this.m_StepGYSSteelFix.Rows.DefaultSize = 18;
			this.m_StepGYSSteelFix.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_StepGYSSteelFix.ShowCursor = true;
			this.m_StepGYSSteelFix.Size = new System.Drawing.Size(592, 424);
			this.m_StepGYSSteelFix.StyleInfo = @"Normal{Font:宋体, 12world;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_StepGYSSteelFix.TabIndex = 10;
			this.m_StepGYSSteelFix.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_StepGYSSteelFix.UIElement = null;
			this.m_StepGYSSteelFix.UserData = null;
			this.m_StepGYSSteelFix.UserData2 = null;
			this.m_StepGYSSteelFix.UserData3 = null;
			this.m_StepGYSSteelFix.UserData4 = null;
			// 
			// SteelFixControl
			// 
			this.Controls.Add(this.panelMain);
			this.Name = "SteelFixControl";
			this.Size = new System.Drawing.Size(592, 424);
			this.panelMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSSteelFix)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		#region PageControl基本函数
		protected override void LoadInitial()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor ;
			// The step object passed here also supplies every click handler wired below, so the
			// grid and the commands act on the same data.
			m_StepGYSSteelFix.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting,m_ItemForm.m_PrjModule.m_PrjStepStellFix);
			m_PageName = EnumPageName.StepGYSStellFix;
			m_StepGYSSteelFix.GridName = m_PageName.ToString()+"_StellFix";
			m_StepGYSSteelFix.UIElement = new UIElement(this.ItemForm.c1CmdHolderItem);
			// Both toolbars come from pipe-separated command names; the shorter list forms the
			// right-click menu.
			C1.Win.C1Command.C1ToolBar GYSSteelFixMenu = m_StepGYSSteelFix.UIElement.CustmerToolBar("删除|复制|粘贴|导入|导出|汇总|运杂费|查看|同级插入|下级插入|上移|下移|升级|降级");
			C1.Win.C1Command.C1ToolBar GYSSteelFixPopMenu = m_StepGYSSteelFix.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级");
			C1.Win.C1Command.C1Command NewPriceExcel = new C1Command();
			NewPriceExcel.Text = "新建单价";
			NewPriceExcel.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
			C1CommandLink NewPriceExcelLink = new C1CommandLink(NewPriceExcel);
			NewPriceExcelLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			NewPriceExcel.Click += new ClickEventHandler( this.m_ItemForm.m_PrjModule.m_PrjStepStellFix.NewPriceExcel_Click );
			// The new-price command is put first, and the same C1Command is linked into the popup
			// as well, so its single Click handler covers both places.
			GYSSteelFixMenu.CommandLinks.Insert(0, NewPriceExcelLink);
			m_StepGYSSteelFix.UserData4 = NewPriceExcel;

			C1CommandLink N0 = new C1CommandLink(NewPriceExcel);
			N0.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			GYSSteelFixPopMenu.CommandLinks.Insert(0, N0);
			m_StepGYSSteelFix.GridContextMenu = GYSSteelFixPopMenu;
			//工程量导入，项目模版
			C1Command expXiangMuImportExcel = new C1Command();
			expXiangMuImportExcel.Text = @"工程量清单导入";
			expXiangMuImportExcel.ToolTipText = @"导入工程量清单Excel表";
			expXiangMuImportExcel.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
			NewPriceExcelLink = new C1CommandLink(expXiangMuImportExcel);
			NewPriceExcelLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			// Delimiter sets a separator before the two appended import commands.
			NewPriceExcelLink.Delimiter = true;
			GYSSteelFixMenu.CommandLinks.Add(NewPriceExcelLink);
			expXiangMuImportExcel.Click += new ClickEventHandler( this.m_ItemForm.m_PrjModule.m_PrjStepStellFix.ImportExcel_Click);

			C1Command expXiangMuImportModel = new C1Command();
			expXiangMuImportModel.Text = @"项目划分表";
			expXiangMuImportModel.ToolTipText = @"导入项目划分表模版";

			expXiangMuImportModel.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.ImportFromOther];
			NewPriceExcelLink = new C1CommandLink(expXiangMuImportModel);
			NewPriceExcelLink.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Both;
			GYSSteelFixMenu.CommandLinks.Add(NewPriceExcelLink);
			expXiangMuImportModel.Click += new ClickEventHandler( this.m_ItemForm.m_PrjModule.m_PrjStepStellFix.ImportModel_Click);


			// The popup toolbar is added to Controls but hidden, because it only appears as
			// GridContextMenu.
			this.Controls.Add(GYSSteelFixMenu);
			GYSSteelFixMenu.Dock = DockStyle.Top;
			// Copied and pasted rows carry this page's clipboard format.
			m_StepGYSSteelFix.TheClipFormatFormatEnum = ClipBoardFormatEnum.StepGYSStellFix;
			this.Controls.Add(GYSSteelFixPopMenu);
			GYSSteelFixPopMenu.Visible = false;
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}


		protected override void DataFromSource2UI()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			// Loads just the SteelFix rows and binds them under a wait cursor.
			m_StepGYSSteelFix.UpdateData(true, EngineeListType.SteelFix, null);
			m_StepGYSSteelFix.BindData(null);
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// Clears the drive-fee submenu and adds one link per command, so calling it again does not
		/// duplicate entries.
		/// </summary>
		private void InsertDriveFeeManu()
		{
            if (cmdDriveFees == null)
                return;
            this.m_StepGYSSteelFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Clear();
			ClickEventHandler cmdHandler = new ClickEventHandler( this.cmd_Click);
            foreach (C1.Win.C1Command.C1Command cmd in cmdDriveFees)
			{
				C1.Win.C1Command.C1CommandLink cmdLink = new C1.Win.C1Command.C1CommandLink(cmd);
                this.m_StepGYSSteelFix.UIElement.COMM_DRIVE_FEE.CommandLinks.Add(cmdLink);
				// The remove-then-add pair keeps a single subscription, because an equal delegate
				// left by a previous call is removed before the new one is added.
				cmd.Click -= cmdHandler;
				cmd.Click += cmdHandler;
			}
		}

		/// <summary>
		/// The clicked command's UserData has to be a DataRow; that row goes to SuitDriveFee on the
		/// steel-fix step object.
		/// </summary>
		private void cmd_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			C1.Win.C1Command.C1Command cmd = (C1.Win.C1Command.C1Command)sender;
			DataRow dllRow = (DataRow)cmd.UserData;
			this.m_ItemForm.m_PrjModule.m_PrjStepStellFix.SuitDriveFee(dllRow);
		}

		public override void PurviewAuthentication()
		{
			base.PurviewAuthentication();
			// UserData is cast to StepGYSControl for type 1 and to StepGYSControlSL for types 2
			// and 4, so it must hold the matching parent; other types only rebuild the menu.
			if (this.ItemForm._type == 1)
			{
				ZalbeRex.PageControls.StepGYS.StepGYSControl Parent=(ZalbeRex.PageControls.StepGYS.StepGYSControl)this.UserData;
				Parent.ComposeMode = false;
				Parent.comboBox1.Items.Clear();
                // The combo is left with InstallPrice as its only choice, selected, and the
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
			// Called after the parent's UpdateDriveFeeCommand.
			InsertDriveFeeManu();
		}

		protected override void FuncRefreshDataForSelected()
		{
			// Remembers the selected row, reloads the grid, then reselects that row index.
			int rowIndex = this.m_StepGYSSteelFix.Row;
			base.FuncRefreshDataForSelected();
			m_StepGYSSteelFix.UpdateData(true, null, null);
			m_StepGYSSteelFix.Row = rowIndex;
		}
		/// <summary>
		/// Holds the cursor row between BeforeFuncCalcluteAll and AfterFuncCalcluteAll; defaults to
		/// 1.
		/// </summary>
		int MYRow=1;
		protected override void BeforeFuncCalcluteAll()
		{
			base.BeforeFuncCalcluteAll();
			MYRow=m_StepGYSSteelFix.Row;
		}

		protected override void AfterFuncCalcluteAll()
		{
			base.AfterFuncCalcluteAll();
			m_StepGYSSteelFix.Row=MYRow;
		}
		/// <summary>
		/// 无论是否用到地方价格，都要读取价格，进行汇总
		/// </summary>
		protected override void FuncCalcluteAll()
		{
			// Rewrites Projtable prices from linked projPrice rows, divided by
			// dbo.FUN_GetUnitPreNum of the unit and cast to two decimals, e.g. 90 over 4 gives
			// 22.50; all matching rows are touched, not only steel-fix ones.
			string sql = "update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) )   from  Projtable  A, projPrice B where a.priceid=b.priceid";
			m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);
			// When the page has no live grid, a temporary grid and step object are created just to
			// load rows and run the aggregation.
			if (this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid==null)
			{
				ZalbeRex.BaseTree tmpGrid =new ZalbeRex.BaseTree();
				PrjStepSteelFix tmpN= new PrjStepSteelFix();
				tmpN.TheModule = m_ItemForm.m_PrjModule;
				tmpGrid.InitialBaseGrid(null,tmpN);
				tmpGrid.UpdateData(true, EngineeListType.SteelFix, null);
				tmpGrid.BindData(null);
				if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
				{
				}
				// Selects the first row after the fixed header rows before totals are aggregated.
				tmpGrid.Row = tmpGrid.Rows.Fixed;
				tmpN.AggreteAllTotalNode();
			}
			else
			{
				if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
				{
					//不作处理，允许自动替代
				}
				// Reloads the live grid, aggregates its totals, and then gives it focus.
				this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid.UpdateData(true, null, null);
				this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid.Row = this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid.Rows.Fixed;
				this.ItemForm.m_PrjModule.m_PrjStepStellFix.AggreteAllTotalNode();
				this.ActiveControl=this.ItemForm.m_PrjModule.m_PrjStepStellFix.TheGrid;
			}
		}

		/// <summary>
		/// Returns a fresh single-element array with this page's grid on every get.
		/// </summary>
		public override ZalbeRex.BaseGrid[] SortedBaseGrid
		{
			get
			{
				BaseGrid[] sortedGrid = new BaseGrid[]{m_StepGYSSteelFix};
				return sortedGrid;
			}
		}
		#endregion
	}
}
