/*
 * Hosts five tabbed child page controls that share the item form's project module and pass
 * permission checks down to whichever tab is showing. The tab pages are built empty; LoadInitial
 * creates the children and starts listening for tab changes. Three children are the same pricing
 * editor, each bound to its own price, ration and ration-detail data from the module.
 * FuncCalcluteAll recalculates by feeding rows from a stored-procedure query to the foundation
 * ration-detail object, then calls UpdateData.
 */
using VbLibrary;
using System.Windows.Forms;
using System.Data;
using System;
using ZalbeRex.PageControls.FetchFee;
using ZalbeRex.PageControls.AppendRation;
namespace ZalbeRex.PageControls.EngineePrice
{
    /// <summary>
    /// PrjEngineerMain 的摘要说明。
    /// </summary>
    public class PrjEngineerMain : PageControlBase
    {
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        public Crownwood.Magic.Controls.TabControl CrownEngineerMain;
        public Crownwood.Magic.Controls.TabPage PrjFundation;
        public Crownwood.Magic.Controls.TabPage FixturePrice;
        public Crownwood.Magic.Controls.TabPage SemiPrice;
        public Crownwood.Magic.Controls.TabPage AppenRation;
        public Crownwood.Magic.Controls.TabPage FetchFee;
        private System.ComponentModel.Container components = null;
        //一个工程预算
        public PEngineCtrl PEngineePrice = null;
        public PEngineCtrl ctrlFixturePrice = null;
        public PEngineCtrl ctrlSemiPrice = null;
        public FetchFeeCtrl FetchFeeCtrl = null;
        public PappendRationCtrl PappendRationCtrl = null;

        public PrjEngineerMain()
        {
            InitializeComponent();
        }

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #region Windows 窗体设计器生成的代码

        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.CrownEngineerMain = new Crownwood.Magic.Controls.TabControl();
            this.PrjFundation = new Crownwood.Magic.Controls.TabPage();
            this.FixturePrice = new Crownwood.Magic.Controls.TabPage();
            this.SemiPrice = new Crownwood.Magic.Controls.TabPage();
            this.FetchFee = new Crownwood.Magic.Controls.TabPage();
            this.AppenRation = new Crownwood.Magic.Controls.TabPage();
            this.SuspendLayout();
            // 
            // CrownEngineerMain
            // 
            this.CrownEngineerMain.BoldSelectedPage = true;
            this.CrownEngineerMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CrownEngineerMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.CrownEngineerMain.Location = new System.Drawing.Point(0, 0);
            this.CrownEngineerMain.Name = "CrownEngineerMain";
            this.CrownEngineerMain.PositionTop = true;
            this.CrownEngineerMain.SelectedIndex = 0;
            this.CrownEngineerMain.SelectedTab = this.PrjFundation;
            this.CrownEngineerMain.Size = new System.Drawing.Size(464, 408);
            this.CrownEngineerMain.TabIndex = 0;
            this.CrownEngineerMain.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PrjFundation,
            this.FixturePrice,
            this.SemiPrice,
            this.FetchFee,
            this.AppenRation});
            // 
            // PrjFundation
            // 
            this.PrjFundation.Location = new System.Drawing.Point(0, 0);
            this.PrjFundation.Name = "PrjFundation";
            this.PrjFundation.Size = new System.Drawing.Size(464, 383);
            this.PrjFundation.TabIndex = 0;
            this.PrjFundation.Title = "建筑工程单价";
            // 
            // FixturePrice
            // 
            this.FixturePrice.Location = new System.Drawing.Point(0, 0);
            this.FixturePrice.Name = "FixturePrice";
            this.FixturePrice.Selected = false;
            this.FixturePrice.Size = new System.Drawing.Size(464, 383);
            this.FixturePrice.TabIndex = 1;
            this.FixturePrice.Title = "安装工程单价";
            // 
            // SemiPrice
            // 
            this.SemiPrice.Location = new System.Drawing.Point(0, 0);
            this.SemiPrice.Name = "SemiPrice";
            this.SemiPrice.Selected = false;
            this.SemiPrice.Size = new System.Drawing.Size(464, 383);
            this.SemiPrice.TabIndex = 2;
            this.SemiPrice.Title = "中间单价";
            // 
            // FetchFee
            // 
            this.FetchFee.Location = new System.Drawing.Point(0, 0);
            this.FetchFee.Name = "FetchFee";
            this.FetchFee.Selected = false;
            this.FetchFee.Size = new System.Drawing.Size(464, 383);
            this.FetchFee.TabIndex = 4;
            this.FetchFee.Title = "取费管理";

            // AppenRation
            this.AppenRation.Location = new System.Drawing.Point(0, 0);
            this.AppenRation.Name = "AppenRation";
            this.AppenRation.Selected = false;
            this.AppenRation.Size = new System.Drawing.Size(464, 383);
            this.AppenRation.TabIndex = 3;
            this.AppenRation.Title = "补充定额";
            
            // PrjEngineerMain
            // 
            this.Controls.Add(this.CrownEngineerMain);
            this.Name = "PrjEngineerMain";
            this.Size = new System.Drawing.Size(464, 408);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Reads both ItemForm and m_ItemForm, so the item form and its m_PrjModule must already be
        /// set before this runs.
        /// </summary>
        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            WinUtility.ChangeUserControlUI(this);
            // Each of the three PEngineCtrl instances gets a matching set: PriceType, Price,
            // Ration and RationDetail from the same module group, plus a CandoFlag. Mixing values
            // between the blocks would bind a tab to another group's data or permissions.
            PEngineePrice = new PEngineCtrl();
            PEngineePrice.EngineeType = ZalbeRex.Static.PriceType.IntConstruct;
            PEngineePrice.Price = ItemForm.m_PrjModule.m_prjPriceFoundation;
            PEngineePrice.Ration = m_ItemForm.m_PrjModule.m_prjPriceRationFoundation;
            PEngineePrice.RationDetail = m_ItemForm.m_PrjModule.m_prjRationDetailFoundation;
            PEngineePrice.ItemForm = ItemForm;
            PEngineePrice.CandoFlag = CanDoEnum.Foundation;
            PEngineePrice.Dock = System.Windows.Forms.DockStyle.Fill;
            // Adding the control to its tab page is what lets getCurPage find it later.
            PrjFundation.Controls.Add(PEngineePrice);
            
            ctrlFixturePrice = new PEngineCtrl();
            ctrlFixturePrice.EngineeType = ZalbeRex.Static.PriceType.IntInsatll;
            ctrlFixturePrice.Price = ItemForm.m_PrjModule.m_prjPriceSetup;
            ctrlFixturePrice.Ration = ItemForm.m_PrjModule.m_prjPriceRationSetup;
            ctrlFixturePrice.RationDetail = m_ItemForm.m_PrjModule.m_prjRationDetailSetup;
            ctrlFixturePrice.ItemForm = ItemForm;
            ctrlFixturePrice.CandoFlag = CanDoEnum.Setup;
            ctrlFixturePrice.Dock = System.Windows.Forms.DockStyle.Fill;
            FixturePrice.Controls.Add(ctrlFixturePrice);
            
            ctrlSemiPrice = new PEngineCtrl();
            ctrlSemiPrice.EngineeType = ZalbeRex.Static.PriceType.IntSemi;
            ctrlSemiPrice.Price = ItemForm.m_PrjModule.m_prjPriceSemi;
            ctrlSemiPrice.Ration = m_ItemForm.m_PrjModule.m_prjPriceRationSemi;
            ctrlSemiPrice.RationDetail = m_ItemForm.m_PrjModule.m_prjRationDetailSemi;
            ctrlSemiPrice.ItemForm = ItemForm;
            ctrlSemiPrice.CandoFlag = CanDoEnum.Semi;
            ctrlSemiPrice.Dock = System.Windows.Forms.DockStyle.Fill;
            SemiPrice.Controls.Add(ctrlSemiPrice);

            // The fee and supplement controls get only ItemForm and a CandoFlag, with no data
            // tables assigned here.
            FetchFeeCtrl = new FetchFeeCtrl();
            FetchFeeCtrl.ItemForm = ItemForm;
            FetchFeeCtrl.CandoFlag = CanDoEnum.FetchFee;
            FetchFeeCtrl.Dock = DockStyle.Fill;
            this.FetchFee.Controls.Add(FetchFeeCtrl);

            PappendRationCtrl = new PappendRationCtrl();
            PappendRationCtrl.ItemForm = ItemForm;
            PappendRationCtrl.CandoFlag = CanDoEnum.AppendRation;
            PappendRationCtrl.Dock = DockStyle.Fill;
            this.AppenRation.Controls.Add(PappendRationCtrl);
            //注册事件
            this.CrownEngineerMain.SelectionChanged += new System.EventHandler(this.CrownEngineerMain_SelectionChanged);
            // The handler is attached only after all five children are in place, so a selection
            // change always finds a populated tab.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        /// <summary>
        /// Returns the first PageControlBase among the selected tab's controls. It returns null
        /// when no tab is selected, when the tab has no controls (as before LoadInitial), or when
        /// none of its controls is a PageControlBase.
        /// </summary>
        private PageControlBase getCurPage()
        {
            Crownwood.Magic.Controls.TabPage curPage = this.CrownEngineerMain.SelectedTab;
            if (curPage == null || curPage.Controls.Count == 0)
            {
                return null;
            }
            PageControlBase curCtrl = null;
            foreach (Control curctrl in curPage.Controls)
            {//因为一个TabPage就一个控件,所以这里是不管效率的写法
                if (curctrl is PageControlBase)
                {
                    curCtrl = (PageControlBase)curctrl;
                    break;
                }
            }
            return curCtrl;
        }
        /// <summary>
        /// Only the visible tab's child is checked now; the other tabs are checked when they are
        /// selected, through SelectionChanged.
        /// </summary>
        public override void PurviewAuthentication()
        {//权限管制
            this.ChangeCando();
        }
        private void ChangeCando()
        {
            //1 判断当前的页面是哪一个
            PageControlBase curCtrl = this.getCurPage();
            // A null page skips the check without error, which covers calls made before
            // LoadInitial.
            if (curCtrl == null)
            {
                return;
            }
            //2 改变权限
            curCtrl.PurviewAuthentication();
        }

        /// <summary>
        /// Attached in LoadInitial, so tab changes before then trigger no permission check.
        /// </summary>
        private void CrownEngineerMain_SelectionChanged(object sender, System.EventArgs e)
        { 
            ChangeCando();
        }
        protected override void FuncCalcluteAll()
        {
            // The {0} placeholder becomes Int32.MaxValue, giving "[DBO].[GS_ProjPrice_Select]
            // 'admin',2147483647", sent as plain text.
            string strSql = "[DBO].[GS_ProjPrice_Select] 'admin',{0}";
            strSql = string.Format(strSql, Int32.MaxValue);
            // Only the first result table is used; Tables[0] throws if the query returns no result
            // set.
            DataTable curTable = ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,strSql).Tables[0];
            for (int rowIndex = 0; rowIndex < curTable.Rows.Count; rowIndex++)
            {
                // Every returned row goes to the foundation ration-detail object, whichever tab is
                // showing.
                ItemForm.m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(curTable.Rows[rowIndex]);
            } 
            // UpdateData(true) still runs when the query returns zero rows and the loop is
            // skipped.
            UpdateData(true);
        }
    }
}
