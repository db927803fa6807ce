/*
 * Shows the temporary-fee list as a tree grid bound to the project module's m_PrjStepTempFee, and
 * drives its recalculation. LoadInitial binds the grid and builds two toolbars whose extra
 * commands call handlers on that same temp-fee object; DataFromSource2UI then fills the grid.
 * FuncCalcluteAll rewrites prices in the database, then reloads and re-aggregates the temp-fee
 * totals, either through the module's attached grid or, when none is attached, through a grid
 * built on the spot. BeforeFuncCalcluteAll and AfterFuncCalcluteAll bracket that run, saving and
 * restoring the selected row in MYRow.
 */
using System;
using System.Data ;
using System.Windows.Forms;
using System.Drawing;

using ZalbeRex.Function;
using ZalbeRex.Static;

using VbLibrary;
using UI;
using C1.Win.C1Command;
using VbLibrary.DataLayer;
using ZalbeRex.PrjStepGys;


namespace ZalbeRex.PageControls.StepGYS
{
    public partial class TempFeeControl : PageControlBase
    {
        /// <summary>
        /// Row saved by BeforeFuncCalcluteAll and set back by AfterFuncCalcluteAll; it starts at 1,
        /// so a restore with no earlier save lands on row 1.
        /// </summary>
        private int MYRow = 1;
        public TempFeeControl()
        {
            InitializeComponent();
        }

        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            // Binds the grid to the module's temp-fee object, which is the same object whose Click
            // handlers are attached below.
            this.m_StepGYStemp.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjStepTempFee);
           
            this.m_PageName = ZalbeRex.Enum.EnumPageName.StepGYSTempFee;
            this.m_StepGYStemp.GridName = this.m_PageName + "_Fundation";
            this.m_StepGYStemp.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
            // The first toolbar carries the full command set and is docked at the top; the second
            // holds only the editing subset and is assigned as the grid's context menu.
            C1ToolBar c1ToolBar1 = this.m_StepGYStemp.UIElement.CustmerToolBar("删除|复制|粘贴|导入|导出|汇总|查看|同级插入|下级插入|上移|下移|升级|降级");
            C1ToolBar c1ToolBarEdit = this.m_StepGYStemp.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级");            
            C1Command ebprice = new C1Command();
            ebprice.Text = "新建单价";
            ebprice.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
            C1CommandLink ebprice1 = new C1CommandLink(ebprice);
            ebprice1.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
            ebprice.Click += new ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjStepTempFee.NewPriceExcel_Click);
            c1ToolBar1.CommandLinks.Insert(0, ebprice1);

            // One command backs two links, each at index 0 of its toolbar, so a single Click
            // handler serves both; the command is also kept in UserData4.
            this.m_StepGYStemp.UserData4 = ebprice;
            C1CommandLink c1CommandLink7 = new C1CommandLink(ebprice);
            c1CommandLink7.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
            c1ToolBarEdit.CommandLinks.Insert(0, c1CommandLink7);


            this.m_StepGYStemp.GridContextMenu = c1ToolBarEdit;

            C1Command importCommand2 = new C1Command();
            importCommand2.Text = "工程量清单导入";
            importCommand2.ToolTipText = "导入工程量清单Excel表";
            importCommand2.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
            C1CommandLink c1CommandLink9 = new C1CommandLink(importCommand2);
            c1CommandLink9.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
            c1ToolBar1.CommandLinks.Add(c1CommandLink9);
            // Delimiter draws a separator before this link, which splits the import commands from
            // the standard ones.
            c1CommandLink9.Delimiter = true;
            importCommand2.Click += new ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjStepTempFee.ImportExcel_Click);

            C1Command importCommand3 = new C1Command();
            importCommand3.Text = "项目划分表";
            importCommand3.ToolTipText = "导入项目划分表模版";
            importCommand3.Image = UIResource.ImageList.Images[(int)UI.UIResourceIndex.ImportFromOther];
            C1CommandLink c1CommandLink10 = new C1CommandLink(importCommand3);
            c1CommandLink10.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
            c1ToolBar1.CommandLinks.Add(c1CommandLink10);
            importCommand3.Click += new ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjStepTempFee.ImportModel_Click);
            this.Controls.Add(c1ToolBar1); c1ToolBar1.Dock = DockStyle.Top;

            m_StepGYStemp.TheClipFormatFormatEnum = ZalbeRex.Static.ClipBoardFormatEnum.StepGYStempFee;

            // Kept hidden so only the top toolbar shows; it is still reached through
            // GridContextMenu.
            this.Controls.Add(c1ToolBarEdit); c1ToolBarEdit.Visible = false;
            Cursor.Current = Cursors.Default;
        }
        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;

            // Loads rows for the TempFee list type, then binds them to the display.
            this.m_StepGYStemp.UpdateData(true, ZalbeRex.Static.EngineeListType.TempFee, null);
            this.m_StepGYStemp.BindData(null);
            Cursor.Current = Cursors.Default;
        }

        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication();

            this.m_StepGYStemp.Invalidate();
            // The parent control comes from UserData, and its expected type depends on
            // ItemForm._type: 1 expects StepGYSControl, and 2 or 4 expect StepGYSControlSL. The
            // cast throws if UserData is of another type, and other _type values leave the parent
            // unchanged. Both branches reset the price list to construction and installation
            // prices, select the first one and show btnComputeHouseFee.
            if (ItemForm._type == 1)
            {
                StepGYSControl stepGYSControl = (StepGYSControl)this.UserData;
                stepGYSControl.ComposeMode = false;
                stepGYSControl.comboBox1.Items.Clear();
                stepGYSControl.comboBox1.Items.Add(PriceType.ConstructPrice);
                stepGYSControl.comboBox1.Items.Add(PriceType.InstallPrice);
                stepGYSControl.comboBox1.SelectedIndex = 0;
                stepGYSControl.btnComputeHouseFee.Visible = true;
            }
            if (ItemForm._type == 2 || ItemForm._type == 4)
            {
                StepGYSControlSL sl = (StepGYSControlSL)this.UserData;
                sl.ComposeMode = false;
                sl.comboBox1.Items.Clear();
                sl.comboBox1.Items.Add(PriceType.ConstructPrice);
                sl.comboBox1.Items.Add(PriceType.InstallPrice);
                sl.comboBox1.SelectedIndex = 0;
                sl.btnComputeHouseFee.Visible = true;
            }
        }

        protected override void FuncRefreshDataForSelected()
        {
            // The row index is read before the base refresh and UpdateData and is set back
            // afterwards, so the cursor stays on the same row index.
            int iRow = this.m_StepGYStemp.Row;
            base.FuncRefreshDataForSelected();

            this.m_StepGYStemp.UpdateData(true, null, null);
            this.m_StepGYStemp.Row = iRow;
        }

        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll();
            MYRow = this.m_StepGYStemp.Row; 
        }
        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            this.m_StepGYStemp.Row = MYRow;
        }
        protected override void FuncCalcluteAll()
        {    
            // For every Projtable row that shares a priceid with projPrice, price becomes
            // projPrice.price divided by dbo.FUN_GetUnitPreNum of its unit, cast to two decimals.
            // For example, a price of 1234 with a divisor of 100 gives 12.34.
            string strSql ="update  a set a.price=  cast (   b.price / dbo.FUN_GetUnitPreNum( b.unit )  as numeric(19,2) )   from  Projtable  A, projPrice B where a.priceid=b.priceid";
            m_ItemForm.m_PrjModule.ExecuteNonQuery (CommandType.Text,strSql);
            // When the module's temp-fee object has no grid, a new BaseTree and PrjStepTempFee
            // tied to the same module are built, loaded and bound, so the totals can still be
            // aggregated.
            if (m_ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid == null)
            {
                BaseTree basetree = new BaseTree();
                PrjStepTempFee PrjStepTempFeetemp = new ZalbeRex.PrjStepGys.PrjStepTempFee();
                PrjStepTempFeetemp.TheModule = m_ItemForm.m_PrjModule;
                basetree.InitialBaseGrid(null,PrjStepTempFeetemp);


                basetree.UpdateData(true, EngineeListType.TempFee, null);
                basetree.BindData(null);

                //////////检查是否计算前要加载临时费用均价差//////////
                if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice )
                {
                    // With LimitPrice set, price differences for the TempFee table are applied,
                    // and the grid is reloaded so they are in place before the totals are
                    // aggregated.
                    PrjStepTempFeetemp.SetPriceDiff(PriceTable.TempFee);
                    basetree.UpdateData(true, EngineeListType.TempFee, null);
                }                   
                // Rows.Fixed is the index of the first row below the fixed header rows, so the
                // cursor goes to the first data row before aggregating.
                basetree.Row = basetree.Rows.Fixed;               
                PrjStepTempFeetemp.AggreteAllTotalNode();
            }
            else
            {               
                if (m_ItemForm.m_PrjModule.m_PrjProperty.LimitPrice )
                {
                    m_ItemForm.m_PrjModule.m_PrjStepTempFee.SetPriceDiff(PriceTable.TempFee);
                    m_ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.UpdateData(true, null, null);
                }
                // When LimitPrice is set, this reload runs a second time after the one just above.
                m_ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.UpdateData(true, null, null);
                m_ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.Row = m_ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid.Rows.Fixed;
                
                
                m_ItemForm.m_PrjModule.m_PrjStepTempFee.AggreteAllTotalNode();
                // Focus moves to the module's grid once the totals are rebuilt.
                base.ActiveControl = m_ItemForm.m_PrjModule.m_PrjStepTempFee.TheGrid;
            }
        }


        #region  IBaseGrid 成员

        /// <summary>
        /// Builds a new one-element array on each read, holding the page's only grid.
        /// </summary>
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                BaseGrid[] g = new BaseGrid[]{m_StepGYStemp};

                return  g;
            }
        }
        #endregion
    }
}
