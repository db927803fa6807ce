/*
 * A page that shows one tree grid, docked in a panel, and connects it to the project module's
 * environmental protection engineering data. LoadInitial binds the grid, gives it a toolbar that
 * also serves as its context menu, and adds Import and Template buttons whose clicks are handled
 * by the module. DataFromSource2UI reloads and binds the rows. A full recalculation records the
 * selected row in MYRow before it runs and restores it afterwards. PurviewAuthentication adjusts
 * the parent step control according to ItemForm._type.
 */
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Data.SqlClient; 
using UI; 
using C1.Win.C1Command;
using ZalbeRex.Static;
using ZalbeRex.PrjStepGys;
using ZalbeRex.Enum;

namespace ZalbeRex.PageControls.StepGYS
{
	public class EnvProtectEng : PageControlBase
	{
		private System.Windows.Forms.Panel panelMain;
		public BaseTree m_StepGYSEnvProtectEng;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// Selected row saved by BeforeFuncCalcluteAll and put back by AfterFuncCalcluteAll; it
		/// starts at 1, so a restore with no prior save selects row 1.
		/// </summary>
		private int MYRow =1;
		public EnvProtectEng()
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
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region 组件设计器生成的代码

		private void InitializeComponent() {
			this.panelMain = new System.Windows.Forms.Panel();
			this.m_StepGYSEnvProtectEng = new BaseTree();
			this.panelMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSEnvProtectEng)).BeginInit();
			this.SuspendLayout();
			// 
			// panelMain
			// 
			this.panelMain.Controls.Add(this.m_StepGYSEnvProtectEng);
			this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMain.Location = new System.Drawing.Point(0, 0);
			this.panelMain.Name = "panelMain";
			this.panelMain.Size = new System.Drawing.Size(696, 424);
			this.panelMain.TabIndex = 1;
			// 
			// m_StepGYSEnvProtectEng
			// 
			this.m_StepGYSEnvProtectEng.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_StepGYSEnvProtectEng.AutoResize = false;
			this.m_StepGYSEnvProtectEng.ColumnInfo = @"10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}	1{TextAlignFixed:CenterBottom;}	2{TextAlignFixed:CenterBottom;}	3{TextAlignFixed:CenterBottom;}	4{TextAlignFixed:CenterBottom;}	5{TextAlignFixed:CenterBottom;}	6{TextAlignFixed:CenterBottom;}	7{TextAlignFixed:CenterBottom;}	8{TextAlignFixed:CenterBottom;}	9{TextAlignFixed:CenterBottom;}	";
			this.m_StepGYSEnvProtectEng.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_StepGYSEnvProtectEng.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_StepGYSEnvProtectEng.ExtendLastCol = true;
			this.m_StepGYSEnvProtectEng.GridCaption = "";
			this.m_StepGYSEnvProtectEng.GridName = "";
			this.m_StepGYSEnvProtectEng.Location = new System.Drawing.Point(0, 0);
			this.m_StepGYSEnvProtectEng.Name = "m_StepGYSEnvProtectEng";
			this.m_StepGYSEnvProtectEng.ParentGrid = null;
			this.m_StepGYSEnvProtectEng.PrimaryKeyName = "";
			this.m_StepGYSEnvProtectEng.Rows.DefaultSize = 18;
			this.m_StepGYSEnvProtectEng.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_StepGYSEnvProtectEng.ShowCursor = true;
			this.m_StepGYSEnvProtectEng.Size = new System.Drawing.Size(696, 424);
			this.m_StepGYSEnvProtectEng.StyleInfo = @"Normal{Font:宋体, 12world;BackColor:Window;}	Alternate{BackColor:Window;}	Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}	Highlight{BackColor:Highlight;ForeColor:HighlightText;}	Focus{}	Editor{}	Search{BackColor:Highlight;ForeColor:HighlightText;}	Frozen{BackColor:Beige;}	NewRow{}	EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}	GrandTotal{BackColor:Black;ForeColor:White;}	Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}	Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}	";
			this.m_StepGYSEnvProtectEng.TabIndex = 11;
			this.m_StepGYSEnvProtectEng.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_StepGYSEnvProtectEng.UIElement = null;
			this.m_StepGYSEnvProtectEng.UserData = null;
			this.m_StepGYSEnvProtectEng.UserData2 = null;
			this.m_StepGYSEnvProtectEng.UserData3 = null;
			this.m_StepGYSEnvProtectEng.UserData4 = null;
			// 
			// EnvProtectEng
			// 
			this.Controls.Add(this.panelMain);
			this.Name = "EnvProtectEng";
			this.Size = new System.Drawing.Size(696, 424);
			this.panelMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSEnvProtectEng)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		protected override void LoadInitial()
		{
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // Binds the grid to the tree settings and the module before naming it; the name comes
            // from the page name set next, giving StepGYSEnvProtectEng + "_Fundation".
            this.m_StepGYSEnvProtectEng.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjStepProtectEng);
            m_PageName = EnumPageName.StepGYSEnvProtectEng;
            m_StepGYSEnvProtectEng.GridName = m_PageName + "_Fundation";
            m_StepGYSEnvProtectEng.UIElement = new UIElement(ItemForm.c1CmdHolderItem);

            // The pipe-separated text lists the commands the toolbar is built with; the same
            // toolbar becomes the grid's context menu below.
            C1ToolBar toolbar = m_StepGYSEnvProtectEng.UIElement.CustmerToolBar("删除|复制|粘贴|同级插入|下级插入|上移|下移|升级|降级|导入|导出|汇总");
             

            this.m_StepGYSEnvProtectEng.GridContextMenu = toolbar;

            //************************导入************************
            C1Command command = new C1Command();
            command.Text = "导入";
            command.Image = UIResource.ImageList.Images[(int)UIResourceIndex.Excel];
            C1CommandLink addCommandLink = new C1CommandLink(command);
            addCommandLink.ButtonLook = ButtonLookFlags.TextAndImage;
            // Delimiter draws a separator before Import, setting it apart from the editing
            // commands.
            addCommandLink.Delimiter = true;
            toolbar.CommandLinks.Add(addCommandLink);
            // The handler belongs to the module object, so the import works on the module's data
            // rather than on this page.
            command.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepProtectEng.ImportExcel_Click);

            base.Controls.Add(toolbar);


            //************************模版************************
            C1Command CustomSetCmd = new C1Command();
            CustomSetCmd.Text = "模版";
            CustomSetCmd.ToolTipText = "导入模版";
            CustomSetCmd.Image = UIResource.ImageList.Images[(int)UIResourceIndex.ImportFromOther];
            addCommandLink = new C1CommandLink(CustomSetCmd);
            addCommandLink.ButtonLook = ButtonLookFlags.TextAndImage;
            toolbar.CommandLinks.Add(addCommandLink);
            // Template import is also handled by the module.
            CustomSetCmd.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepProtectEng.ImportModel_Click);

            base.Controls.Add(toolbar);
             

            this.m_StepGYSEnvProtectEng.TheClipFormatFormatEnum = ZalbeRex.Static.ClipBoardFormatEnum.StepGYSE;

            // Docking at the top leaves the panel to fill the rest of the page.
            toolbar.Dock = DockStyle.Top;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // Reloads the environmental protection list rows from the data source; BindData then
            // pushes them into the grid.
            this.m_StepGYSEnvProtectEng.UpdateData(true, EngineeListType.EnvProtectEng);
            this.m_StepGYSEnvProtectEng.BindData();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication();
            m_StepGYSEnvProtectEng.Invalidate();
             


            // _type 1 expects UserData to be a StepGYSControl, and 2 or 4 a StepGYSControlSL; a
            // mismatch makes the cast throw. Both branches turn off compose mode, limit the price
            // combo to ConstructPrice and hide the house fee button. Any other _type leaves the
            // parent unchanged.
            if (ItemForm._type == 1)
            {
                StepGYSControl MyStepGYSControl = (StepGYSControl)this.UserData;
                MyStepGYSControl.ComposeMode = false;
                MyStepGYSControl.comboBox1.Items.Clear();
                MyStepGYSControl.comboBox1.Items.Add(PriceType.ConstructPrice);
                MyStepGYSControl.comboBox1.SelectedIndex = 0;
                MyStepGYSControl.btnComputeHouseFee.Visible = false;
            }
            if (ItemForm._type == 2 || ItemForm._type == 4)
            {
                StepGYSControlSL MyStepGYSControl = (StepGYSControlSL)this.UserData;
                MyStepGYSControl.ComposeMode = false;
                MyStepGYSControl.comboBox1.Items.Clear();
                MyStepGYSControl.comboBox1.Items.Add(PriceType.ConstructPrice);
                MyStepGYSControl.comboBox1.SelectedIndex = 0;
                MyStepGYSControl.btnComputeHouseFee.Visible = false;
            }

        }
        protected override void FuncRefreshDataForSelected()
        {
            // Selection is taken before the refresh and written back afterwards, so the user stays
            // on the same row index.
            int SelectedRow = this.m_StepGYSEnvProtectEng.Row;
            base.FuncRefreshDataForSelected();
            this.m_StepGYSEnvProtectEng.UpdateData(true);
            this.m_StepGYSEnvProtectEng.Row = SelectedRow;
        }
        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll();
            MYRow = this.m_StepGYSEnvProtectEng.Row;
        }
        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            this.m_StepGYSEnvProtectEng.Row = MYRow;
        }
        protected override void FuncCalcluteAll()
        {
            // With no grid attached to the module, a temporary BaseTree and a new
            // PrjStepEnvProtectEng are built and loaded just to aggregate totals; that new object,
            // not m_PrjStepProtectEng, receives the aggregation.
            if (ItemForm.m_PrjModule.m_PrjStepProtectEng.TheGrid == null)
            {
                BaseTree newBaseGrid = new BaseTree();
                PrjStepEnvProtectEng newEnvProtectEng = new PrjStepEnvProtectEng();
                newEnvProtectEng.TheModule = this.m_ItemForm.m_PrjModule;
                newBaseGrid.InitialBaseGrid(null, newEnvProtectEng);
                newBaseGrid.UpdateData(true, EngineeListType.EnvProtectEng);
                newBaseGrid.BindData();
                // Rows.Fixed is the index of the first data row below the header rows.
                newBaseGrid.Row = newBaseGrid.Rows.Fixed;
                newEnvProtectEng.AggreteAllTotalNode();
            }
            else
            {
                // Otherwise the module's own grid is refreshed, moved to its first data row and
                // aggregated, then given focus.
                ItemForm.m_PrjModule.m_PrjStepProtectEng.TheGrid.UpdateData(true);
                ItemForm.m_PrjModule.m_PrjStepProtectEng.TheGrid.Row = ItemForm.m_PrjModule.m_PrjStepProtectEng.TheGrid.Rows.Fixed;
                ItemForm.m_PrjModule.m_PrjStepProtectEng.AggreteAllTotalNode();
                this.ActiveControl = ItemForm.m_PrjModule.m_PrjStepProtectEng.TheGrid;
            }
        }
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // The page exposes its single grid as a one-element array.
                BaseGrid[] Arr = new BaseGrid[1];
                Arr[0] = this.m_StepGYSEnvProtectEng;
                return Arr;
            }
        }
	}
}
