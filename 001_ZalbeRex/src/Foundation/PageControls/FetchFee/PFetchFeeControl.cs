/*
 * Shows a grid of fee entries on the left and a tree of fee detail rows on the right, with the
 * tree's ParentGrid set to the grid. LoadInitial binds both controls to the project's grid and
 * tree settings and module data, and builds their toolbars. DataFromSource2UI then loads the grid.
 * Selecting a grid row copies that row's formula cell into the text box. The button opens the
 * formula dialog, using names taken from the tree, and writes an accepted formula back to both the
 * cell and the text box.
 */
using ZalbeRex.Foundation.PrjFetchFee;
using System;
using System.Windows.Forms;
using C1.Win.C1Command;
using ZalbeRex;
using ZalbeRex.Foundation;
using ZalbeRex.Dialog.DlgFormula;


namespace ZalbeRex.Foundation.PageControls.FetchFee
{
    /// <summary>
    /// Summary description for PFetchFeeControl.
    /// </summary>
    public partial class PFetchFeeControl : ZalbeRex.PageControls.PageControlBase
    {
        #region 成员变量
        #endregion

        #region 构造析构函数
        public PFetchFeeControl()
        {
            // 该调用是 Windows.Forms 设计器所必需的。
            InitializeComponent();
        }
        #endregion

        #region 初始化函数
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();
            m_PageName = ZalbeRex.Foundation.Enum.EnumPageName.FetchFee;
            //
            //左侧表格
            m_GridFetchFee.InitialBaseGrid(m_ItemFormFoundation.m_PrjGridSetting, m_ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFetchFeeMain);
            m_GridFetchFee.GridName = m_PageName + "_Main";
            m_GridFetchFee.UIElement = new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);
            string strToolBarItems = "添加|删除|复制|粘贴";
            // The toolbar is built from the pipe-separated item list. It is both docked in the
            // left panel and used as the grid's right-click menu.
            C1ToolBar oGridMainContextMenu = m_GridFetchFee.UIElement.CustmerToolBar(strToolBarItems);
            this.pnlFetchMain.Controls.Add(oGridMainContextMenu);
            m_GridFetchFee.GridContextMenu = oGridMainContextMenu;
            m_GridFetchFee.TheClipFormatFormatEnum = ZalbeRex.Static.ClipBoardFormatEnum.FetchFeeFoundation;
            //
            //右侧树
            m_FetchFeeTree.UserData = txtFormual;
            // Keeps txtFormual in step with the formula cell of whichever grid row is selected.
            m_GridFetchFee.SelChange += new EventHandler(m_GridFetchFee_SelChange);
            m_FetchFeeTree.InitialBaseTree(m_ItemFormFoundation.m_PrjTreeSetting, m_ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFetchFeeDetail);
            m_FetchFeeTree.GridName = m_PageName + "_detail";
            m_FetchFeeTree.ParentGrid = m_GridFetchFee;
            m_FetchFeeTree.UIElement = new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);
            //右键菜单
            strToolBarItems = "添加|删除|同级插入|下级插入|上移|下移|升级|降级";
            // This toolbar serves only as the tree's right-click menu and is not added to any
            // panel.
            oGridMainContextMenu = m_FetchFeeTree.UIElement.CustmerToolBar(strToolBarItems);
            m_FetchFeeTree.GridContextMenu = oGridMainContextMenu;
            //限制级别调整
            strToolBarItems = "添加|删除|同级插入|下级插入|上移|下移|升级|降级|级别";
            // This second toolbar adds the "级别" item and is only docked in the detail panel; it is
            // not assigned as the tree's menu.
            oGridMainContextMenu = m_FetchFeeTree.UIElement.CustmerToolBar(strToolBarItems);
            this.pnlFetchdetail.Controls.Add(oGridMainContextMenu);

            Cursor.Current = Cursors.Default;
        }
        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();
            m_GridFetchFee.UpdateData(true, m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort, null);
            Cursor.Current = Cursors.Default;
        }
        #endregion

        #region 事件
        private void btnSetFormula_Click(object sender, System.EventArgs e)
        {
            DlgFormula oDlgFormula = new DlgFormula();
            // The column index is offset past the fixed columns. For example, with ColFixed 1 and
            // ColCalFormula 3 the cell read is grid column 4.
            string strFormula = Convert.ToString(this.m_GridFetchFee[this.m_GridFetchFee.Row, this.m_GridFetchFee.ColFixed + FPrjFetchFeeMainCols.ColCalFormula]);
            // The dialog receives a name list built from the detail tree, the current formula, and
            // two flags passed as they stand.
            DialogResult dr = oDlgFormula.ShowDialog(m_ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjFetchFeeDetail.getNamelist(m_FetchFeeTree), strFormula, true, false);

            // On any result other than OK, both the cell and the text box stay unchanged.
            if ((DialogResult.OK == dr))
            {
                this.txtFormual.Text = oDlgFormula.m_Formula;
                this.m_GridFetchFee[this.m_GridFetchFee.Row, this.m_GridFetchFee.ColFixed + FPrjFetchFeeMainCols.ColCalFormula, true] = oDlgFormula.m_Formula;
            }
        }
        #endregion
        #region 功能实现

        private void m_GridFetchFee_SelChange(object sender, System.EventArgs e)
        {
            try
            {
                // Uses the same fixed-column offset as the button handler, so both read the same
                // cell.
                object O = this.m_GridFetchFee[this.m_GridFetchFee.Row, this.m_GridFetchFee.ColFixed + FPrjFetchFeeMainCols.ColCalFormula];

                // An empty formula cell shows as blank text; the catch passes other errors to the
                // shared handler instead of crashing the page.
                this.txtFormual.Text = Convert.ToString(O);
            }
            catch (System.Exception Err)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(Err, this);
            }

        }

        /// <summary>
        /// The button and text box follow the base edit state, so formulas can only be changed
        /// while editing is allowed.
        /// </summary>
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            this.btnSetFormula.Enabled = true;
            this.txtFormual.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.btnSetFormula.Enabled = false;
            this.txtFormual.Enabled = false;
        }
        #endregion
    }
}
