/*
 * Hosts three read-only selection lists on tabs (base rations, supplementary rations, sub prices)
 * and turns a double-click in any of them into a call to the GS_PriceRation_Insert procedure for
 * the row currently selected in ThePriceGrid, after which ThePriceRationGrid is reloaded. The Load
 * handler fills each list from ItemForm.m_PrjModule and wires up the double-click handlers, so the
 * lists are empty and inert until the control has loaded. The host must assign ThePriceGrid and
 * ThePriceRationGrid before any double-click, because every handler reads the price ID from the
 * first and refreshes the second. Each tab sends a different @Style value: 1, 2 or 4.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;


using System.Data;
using System.Drawing;
using System.Windows.Forms;

using ZalbeRex;
using ZalbeRex.Dialog;
using ZalbeRex.Dialog.DlgInsertDetail;
using ZalbeRex.EngineePrice;

#endregion

namespace ZalbeRex.PageControls.EngineePrice
{
	public class PAddRationCtrl : PageControlBase
	{
		private Crownwood.Magic.Controls.TabPage tabBaseRation;
		private Crownwood.Magic.Controls.TabPage tabSubPrice;
		private Crownwood.Magic.Controls.TabPage tabExtRation;
		private Crownwood.Magic.Controls.TabControl tabControl;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// Target grid that is reloaded after each insert; it is never assigned here, so the host
		/// must set it.
		/// </summary>
		public BaseGrid ThePriceRationGrid = null ;
		public BaseGrid ThePriceGrid = null;
		/// <summary>
		/// Static, so every instance of this control shares the same chapter and ration objects;
		/// each Load reassigns their TheModule.
		/// </summary>
		private static PrjRationChapter theChap = new PrjRationChapter();
		private static PrjRation theRation = new PrjRation();
		private FoundationRationSelect ctrl = new FoundationRationSelect();
		private AppendSelect appendCtrl = new AppendSelect();
		private PrjAppend append = new PrjAppend();
		private PrjSubPrice subPrice = new PrjSubPrice();
		private SubpriceSelect subPriceSelect = new SubpriceSelect();
		public PAddRationCtrl() 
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
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
				#region 组件设计器生成的代码

		#region 窗口设计部分
		/// <summary>
		/// Pages are added in the order base, supplementary, sub price, while their TabIndex values
		/// are 0, 2, 1.
		/// </summary>
		private void InitializeComponent()
		{
			this.tabControl = new Crownwood.Magic.Controls.TabControl();
			this.tabBaseRation = new Crownwood.Magic.Controls.TabPage();
			this.tabExtRation = new Crownwood.Magic.Controls.TabPage();
			this.tabSubPrice = new Crownwood.Magic.Controls.TabPage();
            this.SuspendLayout();
			// 
			// tabControl
			// 
			this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
			this.tabControl.Location = new System.Drawing.Point(0, 0);
			this.tabControl.Name = "tabControl";
			this.tabControl.PositionTop = true;
			this.tabControl.SelectedIndex = 0;
			this.tabControl.SelectedTab = this.tabBaseRation;
			this.tabControl.Size = new System.Drawing.Size(264, 456);
			this.tabControl.TabIndex = 0;
			this.tabControl.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
																		this.tabBaseRation,
																		this.tabExtRation,
																		this.tabSubPrice});

			// 
			// tabBaseRation
			// 
			this.tabBaseRation.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.tabBaseRation.Location = new System.Drawing.Point(0, 0);
			this.tabBaseRation.Name = "tabBaseRation";
			this.tabBaseRation.Size = new System.Drawing.Size(264, 431);
			this.tabBaseRation.TabIndex = 0;
			this.tabBaseRation.Title = "基础定额";
			// 
			// tabExtRation
			// 
			this.tabExtRation.Location = new System.Drawing.Point(0, 0);
			this.tabExtRation.Name = "tabExtRation";
			this.tabExtRation.Selected = false;
			this.tabExtRation.Size = new System.Drawing.Size(264, 431);
			this.tabExtRation.TabIndex = 2;
			this.tabExtRation.Title = "补充定额";
			// 
			// tabSubPrice
			// 
			this.tabSubPrice.Location = new System.Drawing.Point(0, 0);
			this.tabSubPrice.Name = "tabSubPrice";
			this.tabSubPrice.Selected = false;
			this.tabSubPrice.Size = new System.Drawing.Size(264, 431);
			this.tabSubPrice.TabIndex = 1;
			this.tabSubPrice.Title = "子单价";
            this.Controls.Add(this.tabControl);
            this.Name = "PAddRationCtrl";
            this.Size = new System.Drawing.Size(264, 456);
            this.Load += new System.EventHandler(this.PAddRationCtrl_Load);
            this.ResumeLayout(false);
		}
		#endregion
		#region 逻辑代码

		#region InitialGrid
        /// <summary>
        /// Each grid is set up in the same order: bind its data object, InitialBaseGrid, UpdateData
        /// to load rows, then BindData to display them, with editing switched off so the lists only
        /// serve for picking.
        /// </summary>
        private void PAddRationCtrl_Load(object sender, System.EventArgs e)
        {
            theChap.TheModule = ItemForm.m_PrjModule;
            ctrl.m_TreeChapter.InitialBaseGrid(null,theChap);
            ctrl.m_TreeChapter.UpdateData(true, int.MinValue, null);
            ctrl.m_TreeChapter.AllowEditing = false;
            ctrl.m_GridDetail.AllowEditing = false;

            theRation.TheModule = ItemForm.m_PrjModule;
            ctrl.m_GridDetail.InitialBaseGrid(null,theRation);
            ctrl.m_GridDetail.UpdateData(true, null, null);
            ctrl.m_GridDetail.BindData(null);
            ctrl.m_TreeChapter.BindData(null);
            // The ration selector follows the project's global ration sort.
            ctrl.RationSort = ItemForm.m_PrjModule.m_PrjProperty.TheGlobalRationSort;
            this.tabBaseRation.Controls.Add(ctrl);
            ctrl.m_GridDetail.DoubleClick += new EventHandler(this.m_GridDetail_DoubleClick);
            ctrl.Dock = DockStyle.Fill;
            
            append.TheModule = ItemForm.m_PrjModule;
            appendCtrl.m_GridAppend.InitialBaseGrid(null, append);
            appendCtrl.m_GridAppend.UpdateData(true, null, null);
            // The name combines the control name with a suffix, giving for example
            // "PAddRationCtrl补充定额".
            appendCtrl.m_GridAppend.GridName = this.Name + "补充定额";
            appendCtrl.m_GridAppend.BindData(null);
            appendCtrl.Dock = DockStyle.Fill;
            appendCtrl.m_GridAppend.AllowEditing = false;
            this.tabExtRation.Controls.Add(appendCtrl);
            appendCtrl.m_GridAppend.DoubleClick += new EventHandler(m_GridAppend_DoubleClick);

            subPrice.TheModule = ItemForm.m_PrjModule;
            subPriceSelect.m_GridSubprice.InitialBaseGrid(null, subPrice);
            subPriceSelect.m_GridSubprice.UpdateData(true, null, null);
            subPriceSelect.m_GridSubprice.BindData(null);
            subPriceSelect.m_GridSubprice.GridName = this.Name + "Subprice";
            subPriceSelect.m_GridSubprice.AllowEditing = false;
            
            subPriceSelect.Dock = DockStyle.Fill;
            this.tabSubPrice.Controls.Add(subPriceSelect);
            subPriceSelect.m_GridSubprice.DoubleClick += new EventHandler(m_GridSubprice_DoubleClick);
		}
        #endregion

        #region 添加

        /// <summary>
        /// Lets theRation resolve the double-clicked ration(s) into a table, with an amount for
        /// each row placed in hs keyed by the DataRow. One insert with Style 1 and SubPriceID 0 is
        /// made per returned row.
        /// </summary>
        private void m_GridDetail_DoubleClick(object sender, EventArgs e)
        {
           
            Hashtable hs = new Hashtable();
            // Any exception is swallowed, including a price ID that cannot be parsed or an unset
            // grid. Inserts already made before the failure remain.
            try
            {
                DataTable dt= theRation.OnRationDoubleClicked(ctrl.m_GridDetail, ref hs, false);
                BaseGrid grd = ThePriceGrid;
                int priceid = int.Parse(grd[grd.Row, grd.ColFixed + PrjPriceCols.PriceID].ToString());                        
                if (dt.Rows.Count > 0 && null != dt)
                {
                    for (int i = 0; i < dt.Rows.Count; ++i)
                    {
                        int sort = int.Parse(dt.Rows[i][PrjRationCols.RationSort].ToString());
                        // Single quotes are doubled because the code is placed inside a quoted
                        // literal in the command text, so A'1 becomes A''1.
                        string code = dt.Rows[i][PrjRationCols.RationCode].ToString().Replace("'", "''");
                        decimal amount = decimal.Parse(hs[dt.Rows[i]].ToString());

                        String strEx = String.Format("GS_PriceRation_Insert @RationSort={0},@PriceID={1},@Amount={2},@Code='{3}',@SubPriceID={4},@Style={5}", sort, priceid, amount, code, 0, 1);
                        ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, strEx);                      
                        // Reloaded after every row rather than once at the end.
                        ThePriceRationGrid.UpdateData(true, null, null);                                          

                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Inserts the selected supplementary ration with Style 2 under the current price.
        /// </summary>
        private void m_GridAppend_DoubleClick(object sender, EventArgs e)
        {
            BaseGrid grd = ThePriceGrid; 
            // If the price cell cannot be read as an integer, the handler ends before anything is
            // inserted.
            int priceid;
            try
            {
                priceid = int.Parse(grd[grd.Row, grd.ColFixed +PrjPriceCols.PriceID].ToString());
            }
            catch (Exception)
            {
                return;
            }
            // The sort comes from the price foundation's global ration sort rather than from the
            // clicked row, and the amount is fixed at 1.
            int sort = theRation.TheModule.m_prjPriceFoundation.TheGlobalRationSort.ID;
            string code = appendCtrl.m_GridAppend[appendCtrl.m_GridAppend.Row, appendCtrl.m_GridAppend.ColFixed +PrjAppendCols.AppendRationCode].ToString().Replace("'", "''");
            decimal amount = new decimal(1);
            string strEx = String.Format("GS_PriceRation_Insert @RationSort={0},@PriceID={1},@Amount={2},@Code='{3}',@SubPriceID={4},@Style={5}",
                sort, priceid, amount, code, 0, 2);
            ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, strEx);                      
            ThePriceRationGrid.UpdateData(true, null, null);            
        }


        private void m_GridSubprice_DoubleClick(object sender, EventArgs e)
        {
            BaseGrid grd = ThePriceGrid;
            int priceid = int.Parse(grd[grd.Row, grd.ColFixed +PrjPriceCols.PriceID].ToString());                          
            int sort = theRation.TheModule.m_prjPriceFoundation.TheGlobalRationSort.ID;
            string code = subPriceSelect.m_GridSubprice[subPriceSelect.m_GridSubprice.Row, subPriceSelect.m_GridSubprice.ColFixed + PrjSubpriceCols.RationCode].ToString().Replace("'", "''");
            decimal amount = new decimal(1);
            object subpriceid =subPriceSelect.m_GridSubprice[subPriceSelect.m_GridSubprice.Row, subPriceSelect.m_GridSubprice.ColFixed +PrjSubpriceCols.RationID];
            string strEx = String.Format("GS_PriceRation_Insert @RationSort={0},@PriceID={1},@Amount={2},@Code='{3}',@SubPriceID={4},@Style={5}",
                sort, priceid, amount, code, Convert.ToInt32(subpriceid), 4);
            ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.StoredProcedure, strEx);                      
            ThePriceRationGrid.UpdateData(true, null, null);                
        }

        #endregion
        /// <summary>
        /// After the base refresh, only the supplementary list is reloaded and rebound.
        /// </summary>
        protected override void FuncRefreshDataForSelected()
        {
            base.FuncRefreshDataForSelected ();
            appendCtrl.m_GridAppend.UpdateData (true ,null ,null);
            appendCtrl.m_GridAppend.BindData (null );
        }

        /// <summary>
        /// Reloads and rebinds the sub price list, which FuncRefreshDataForSelected leaves
        /// untouched.
        /// </summary>
        public void  RefreshSubprice()
        {
            subPriceSelect.m_GridSubprice.UpdateData(true, null, null);
            subPriceSelect.m_GridSubprice.BindData(null);
        }
		#endregion

        #endregion

    }
}
