/*
 * This page control shows one tree grid and wires its toolbar and right-click commands to handlers
 * on the project module's fundation data object. It also loads, refreshes and recalculates that
 * grid. The constructor builds the layout, and LoadInitial then binds the grid and builds its
 * commands from m_ItemForm. Before/AfterFuncCalcluteAll keep the selected row across a full
 * recalculation through MYRow. FuncCalcluteAll rewrites prices in the database, then reloads and
 * re-totals either the visible grid or a temporary one. PurviewAuthentication narrows the parent
 * control stored in UserData, depending on ItemForm._type.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using UI;
using VersionControl;
using ZalbeRex.PrjStepGys;
namespace ZalbeRex.PageControls.StepGYS
{
	/// <summary>
	/// 子目费用务构配件Control界面。
	/// </summary>
	public class FoundationContro : PageControlBase
	{
		/// <summary>
        /// 父容器
        /// </summary>
        private System.Windows.Forms.Panel panelMain;
		private System.ComponentModel.IContainer components = null;
	
		/// <summary>
        /// 子目费用工程量清单性表格对象。
        /// </summary>
        public BaseTree m_StepGYSFundation;

		/// <summary>
		/// 构造函数
		/// </summary>
		public FoundationContro()
		{
			// Creates the panel and grid here, so that m_StepGYSFundation exists before any later
			// setup code touches it.
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// The layout work sits between Suspend/ResumeLayout and BeginInit/EndInit so that it
		/// applies in one pass. The grid is owner-drawn, selects whole row ranges and has editing
		/// turned off.
		/// </summary>
		private void InitializeComponent()
		{
			this.panelMain = new System.Windows.Forms.Panel();
            this.m_StepGYSFundation = new BaseTree();
			this.panelMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSFundation)).BeginInit();
			this.SuspendLayout();
			// panelMain
			this.panelMain.Controls.Add(this.m_StepGYSFundation);
			this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMain.Location = new System.Drawing.Point(0, 0);
			this.panelMain.Name = "panelMain";
			this.panelMain.Size = new System.Drawing.Size(576, 448);
			this.panelMain.TabIndex = 0;
			// m_StepGYSFundation
			this.m_StepGYSFundation.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_StepGYSFundation.AutoResize = false;
			this.m_StepGYSFundation.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
			this.m_StepGYSFundation.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
				"xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_StepGYSFundation.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_StepGYSFundation.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
			this.m_StepGYSFundation.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_StepGYSFundation.ExtendLastCol = true;
			this.m_StepGYSFundation.GridCaption = "";
            this.m_StepGYSFundation.GridName = "";
            this.m_StepGYSFundation.isFresh = false;
			this.m_StepGYSFundation.Location = new System.Drawing.Point(0, 0);
			this.m_StepGYSFundation.Name = "m_StepGYSFundation";
			this.m_StepGYSFundation.ParentGrid = null;
            this.m_StepGYSFundation.PrimaryKeyName = "";
			this.m_StepGYSFundation.Rows.DefaultSize = 18;
			this.m_StepGYSFundation.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
			this.m_StepGYSFundation.ShowCursor = true;			
			this.m_StepGYSFundation.Size = new System.Drawing.Size(576, 448);
			this.m_StepGYSFundation.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Ba" +
				"ckColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Cont" +
				"rolDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}" +
				"\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:" +
				"Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,B" +
				"oth;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlD" +
				"arkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}" +
				"\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Contro" +
				"lDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;" +
				"}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_StepGYSFundation.TabIndex = 9;
			this.m_StepGYSFundation.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;			
			this.m_StepGYSFundation.UIElement = null;
    		this.m_StepGYSFundation.UserData = null;
            this.m_StepGYSFundation.UserData2 = null;
            this.m_StepGYSFundation.UserData3 = null;
            this.m_StepGYSFundation.UserData4 = null;
			// 
			// FoundationContro
			// 
			this.Controls.Add(this.panelMain);
			this.Name = "FoundationContro";
			this.Size = new System.Drawing.Size(576, 448);
			this.panelMain.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_StepGYSFundation)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion
		
		#region PageControlBae 成员

		protected override void LoadInitial()
		{		
			Cursor.Current = Cursors.WaitCursor;

			// Binds the grid to the tree settings and the module's fundation data object. This
			// must come first, because the naming, UI element and toolbar steps below all work on
			// the initialized grid.
			m_StepGYSFundation.InitialBaseGrid( m_ItemForm.m_PrjTreeSetting,m_ItemForm.m_PrjModule.m_PrjStepFundation);
            m_PageName = ZalbeRex.Enum.EnumPageName.StepGYS;
            // Sets m_PageName on the line above before it is used here, so the name becomes
            // "StepGYS_Fundation".
            m_StepGYSFundation.GridName = m_PageName + "_Fundation";
			m_StepGYSFundation.UIElement = new UIElement(ItemForm.c1CmdHolderItem);
			
			// Builds the toolbar from pipe-separated button captions.
			C1.Win.C1Command.C1ToolBar holderBtnBar = m_StepGYSFundation.UIElement.CustmerToolBar("删除|复制|粘贴|导入|导出|汇总|查看");

			#region 定义右键菜单中的一些按钮			
            C1.Win.C1Command.C1ToolBar popMenu = m_StepGYSFundation.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级");

            // One command backs both the toolbar link and the popup link, so a single Click
            // handler serves both. It is also kept in UserData4.
            C1.Win.C1Command.C1Command cmd = new C1.Win.C1Command.C1Command();
            cmd.Text = "新建单价";
            cmd.Image = (System.Drawing.Image)UIResource.ImageList.Images[UIResourceIndex.Excel];
            C1.Win.C1Command.C1CommandLink subNewPriceExcel = new C1.Win.C1Command.C1CommandLink(cmd);
            subNewPriceExcel.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text; //控件样式
            cmd.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepFundation.NewPriceExcel_Click);
            // Inserting at index 0 places the button ahead of the captions built from the string.
            holderBtnBar.CommandLinks.Insert(0, subNewPriceExcel);
            m_StepGYSFundation.UserData4 = cmd;

            C1.Win.C1Command.C1CommandLink newPriceExcel = new C1.Win.C1Command.C1CommandLink(cmd);
            newPriceExcel.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text; //控件样式
            popMenu.CommandLinks.Insert(0, newPriceExcel);
			
			// Used as the grid's context menu; it is also added to Controls further down and then
			// hidden, so it never shows as a bar.
			m_StepGYSFundation.GridContextMenu = popMenu;
			#endregion

            #region 2006-08-31导入工程量清单
            //导入工程量清单excel按钮
            C1.Win.C1Command.C1Command importExcel = new C1.Win.C1Command.C1Command();
            importExcel.Text = "工程量清单导入";
            importExcel.ToolTipText = "导入工程量清单Excel表";
            importExcel.Image = (System.Drawing.Image)UIResource.ImageList.Images[UIResourceIndex.Excel];
            C1.Win.C1Command.C1CommandLink subImportExcel = new C1.Win.C1Command.C1CommandLink(importExcel);
            subImportExcel.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text; //控件样式
            // Draws a separator ahead of the import group.
            subImportExcel.Delimiter = true;
            holderBtnBar.CommandLinks.Add(subImportExcel);
            importExcel.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepFundation.ImportExcel_Click);

            //修改项目划分表
            C1.Win.C1Command.C1Command convertExcel = new C1.Win.C1Command.C1Command();
            convertExcel.Text = "项目划分表";
            convertExcel.ToolTipText = "导入项目划分表模版";
            convertExcel.Image = (System.Drawing.Image)UIResource.ImageList.Images[UIResourceIndex.ImportFromOther];
            C1.Win.C1Command.C1CommandLink subConvertExcel = new C1.Win.C1Command.C1CommandLink(convertExcel);
            subConvertExcel.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text; //控件样式
            holderBtnBar.CommandLinks.Add(subConvertExcel);
            convertExcel.Click += new C1.Win.C1Command.ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepFundation.ImportModel_Click);
            #endregion

			// Added after panelMain and docked Top, so the Fill-docked panel takes the space the
			// toolbar leaves.
			this.Controls.Add(holderBtnBar);
			// Tags what copy and paste on this grid put on the clipboard.
			m_StepGYSFundation.TheClipFormatFormatEnum = ZalbeRex.Static.ClipBoardFormatEnum.StepGYSfoundation;
            holderBtnBar.Dock = System.Windows.Forms.DockStyle.Top;

            this.Controls.Add(popMenu);
            popMenu.Visible = false;

            Cursor.Current = Cursors.Default;
		}

        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;

            // Reloads the rows as a Foundation list, then binds them to the grid.
            m_StepGYSFundation.UpdateData(true, ZalbeRex.Static.EngineeListType.Foundation, null);
            m_StepGYSFundation.BindData(null);

            Cursor.Current = Cursors.Default;
        }

        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication();

            // A _type of 1 expects a StepGYSControl in UserData, while 2 and 4 expect a
            // StepGYSControlSL. Any other value leaves the parent untouched. A wrong type throws
            // InvalidCastException, and a null UserData throws NullReferenceException.
            if (this.ItemForm._type == 1)
            {
                StepGYSControl theControl = (StepGYSControl)this.UserData;
                theControl.ComposeMode = false;
                // Cuts the price-type choices down to ConstructPrice alone and selects it.
                theControl.comboBox1.Items.Clear();
                theControl.comboBox1.Items.Add(ZalbeRex.Static.PriceType.ConstructPrice);
                theControl.comboBox1.SelectedIndex = 0;
                theControl.btnComputeHouseFee.Visible = false;
            }
            if (this.ItemForm._type == 2)
            {
                StepGYSControlSL theControl = (StepGYSControlSL)this.UserData;
                theControl.ComposeMode = false;
                theControl.comboBox1.Items.Clear();
                theControl.comboBox1.Items.Add(ZalbeRex.Static.PriceType.ConstructPrice);
                theControl.comboBox1.SelectedIndex = 0;
                theControl.btnComputeHouseFee.Visible = false;
            }
            if (this.ItemForm._type == 4)
            {
                StepGYSControlSL theControl = (StepGYSControlSL)this.UserData;
                theControl.ComposeMode = false;
                theControl.comboBox1.Items.Clear();
                theControl.comboBox1.Items.Add(ZalbeRex.Static.PriceType.ConstructPrice);
                theControl.comboBox1.SelectedIndex = 0;
                theControl.btnComputeHouseFee.Visible = false;
            }
        }
        #endregion

        #region "新建单价总表,修改于2006-07-18"

        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected();

            // Saves the current row and puts it back after the reload, so the user stays on the
            // same row.
            int row = m_StepGYSFundation.Row;
            m_StepGYSFundation.UpdateData(true, null, null);
            m_StepGYSFundation.Row = row;
        }

        /// <summary>
        /// Holds the row between BeforeFuncCalcluteAll and AfterFuncCalcluteAll; it starts at 1.
        /// </summary>
        private int MYRow = 1;
        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll ();
            MYRow = m_StepGYSFundation.Row;
        }

        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll ();
            m_StepGYSFundation.Row = MYRow;
        }

        /// <summary>
        /// 取得所有排序过的表格。
        /// </summary>
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // The page has a single grid, so the array has exactly one element.
                BaseGrid[] theArray = new BaseGrid[1];
                theArray[0] = m_StepGYSFundation;

                return theArray;
            }
        }
        protected override void FuncCalcluteAll()
        {
            //根据定额号更新价格
            string ExeSql = "update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) )"
                  + "   from  Projtable  A, projPrice B where a.priceid=b.priceid";
            m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, ExeSql);

            //还没有画出表格
            if (ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid == null)
            {
                // The page has not built its grid yet, so a temporary tree with a fresh
                // PrjStepFundation on the same module loads the data off screen. It passes no tree
                // settings.
                BaseTree TempBaseTree1 = new BaseTree();

                ZalbeRex.PrjStepGys.PrjStepFundation tempDatabase = new ZalbeRex.PrjStepGys.PrjStepFundation();
                tempDatabase.TheModule = m_ItemForm.m_PrjModule;

                TempBaseTree1.InitialBaseGrid(null, tempDatabase);
                TempBaseTree1.UpdateData(true, ZalbeRex.Static.EngineeListType.Foundation, null);
                TempBaseTree1.BindData(null);
                if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
                {
                    // With limit prices on, the price difference is applied first and the rows are
                    // reloaded so they reflect it.
                    tempDatabase.SetPriceDiff(1);
                    TempBaseTree1.UpdateData(true, ZalbeRex.Static.EngineeListType.Foundation, null);
                }
                // Moves to the first row after the fixed header rows before the totals are
                // aggregated.
                TempBaseTree1.Row = TempBaseTree1.Rows.Fixed;
                // Rolls the loaded rows up into every total node.
                tempDatabase.AggreteAllTotalNode();
            }
            else
            {
                //判断限价材料是否应该刷新材料列表
                if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice)
                {
                    // On the live grid with limit prices on, the price difference is applied and
                    // the grid reloads here and then once more below.
                    ItemForm.m_PrjModule.m_PrjStepFundation.SetPriceDiff(1);
                    ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.UpdateData(true, null, null);
                }
                ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.UpdateData(true, null, null);
                ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.Row = ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid.Rows.Fixed;
                ItemForm.m_PrjModule.m_PrjStepFundation.AggreteAllTotalNode();
                // Gives the live grid keyboard focus after the recalculation.
                this.ActiveControl = ItemForm.m_PrjModule.m_PrjStepFundation.TheGrid;
            }
        }
        #endregion
    }
}
