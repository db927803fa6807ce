/*
 * Hosts a tabbed page with four sub-page controls, one per tab, and passes permission checks on to
 * whichever one is showing. InitializeComponent builds the tab control and its empty pages.
 * LoadInitial later creates each sub-control, gives it the shared ItemForm and a permission flag,
 * and docks it into its tab. After that, a tab change or a call to PurviewAuthentication finds the
 * control in the selected tab and has it re-check its own permissions. Until LoadInitial runs, the
 * tabs hold no controls, so those calls do nothing.
 */
namespace ZalbeRex.PageControls.FinalGYS
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using VbLibrary;
    using TabControl = Crownwood.Magic.Controls.TabControl;
    using TabPage = Crownwood.Magic.Controls.TabPage;

    public class PrjFinalGYS : PageControlBase
    {
        public TabControl FinalGYSMain;
        public TabPage PageAllGYS;
        public TabPage PageMoneyFlow;
        public TabPage PageMovePepole;
        public TabPage PageYear;
        private TabPage PageItemCompare;
        private Container components = null;
        /// <summary>
        /// These sub-page controls stay null until LoadInitial creates them.
        /// </summary>
        public PrjMoneyYear PrjMoneyYear = null;
        public PrjMoneyMove PrjMoneyMove = null;
        public PrjAllGYS PrjAllGYS = null;
        public PrjItemCompare PrjItemCompare = null;

        public PrjFinalGYS()
        {
            this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.FinalGYSMain = new TabControl();
            this.PageYear = new TabPage();
            this.PageMoneyFlow = new TabPage();
            this.PageAllGYS = new TabPage();
            this.PageItemCompare = new TabPage();
            this.PageMovePepole = new TabPage();
            base.SuspendLayout();
            this.FinalGYSMain.BoldSelectedPage = true;
            this.FinalGYSMain.Dock = DockStyle.Fill;
            this.FinalGYSMain.HideTabsMode = TabControl.HideTabsModes.ShowAlways;
            this.FinalGYSMain.Location = new System.Drawing.Point(0, 0);
            this.FinalGYSMain.Name = "FinalGYSMain";
            this.FinalGYSMain.PositionTop = true;
            this.FinalGYSMain.SelectedIndex = 0;
            this.FinalGYSMain.SelectedTab = this.PageYear;
            this.FinalGYSMain.Size = new System.Drawing.Size(600, 480);
            this.FinalGYSMain.TabIndex = 0;
            this.FinalGYSMain.TabPages.AddRange(new TabPage[] { this.PageYear, this.PageMoneyFlow, this.PageAllGYS, this.PageItemCompare });
            this.PageYear.Location = new System.Drawing.Point(0, 0);
            this.PageYear.Name = "PageYear";
            this.PageYear.Size = new System.Drawing.Size(600, 0x1c7);
            this.PageYear.TabIndex = 0;
            this.PageYear.Title = "分年度投资";
            this.PageMoneyFlow.Location = new System.Drawing.Point(0, 0);
            this.PageMoneyFlow.Name = "PageMoneyFlow";
            this.PageMoneyFlow.Selected = false;
            this.PageMoneyFlow.Size = new System.Drawing.Size(600, 0x1c7);
            this.PageMoneyFlow.TabIndex = 1;
            this.PageMoneyFlow.Title = "资金流量";
            this.PageAllGYS.Location = new System.Drawing.Point(0, 0);
            this.PageAllGYS.Name = "PageAllGYS";
            this.PageAllGYS.Selected = false;
            this.PageAllGYS.Size = new System.Drawing.Size(600, 0x1c7);
            this.PageAllGYS.TabIndex = 3;
            this.PageAllGYS.Title = "工程总概算";
            this.PageItemCompare.Location = new System.Drawing.Point(0, 0);
            this.PageItemCompare.Name = "PageItemCompare";
            this.PageItemCompare.Selected = false;
            this.PageItemCompare.Size = new System.Drawing.Size(600, 0x1c7);
            this.PageItemCompare.TabIndex = 4;
            this.PageItemCompare.Title = "方案比选";
            this.PageMovePepole.Location = new System.Drawing.Point(0, 0);
            this.PageMovePepole.Name = "PageMovePepole";
            this.PageMovePepole.Selected = false;
            this.PageMovePepole.Size = new System.Drawing.Size(600, 0x1c7);
            this.PageMovePepole.TabIndex = 2;
            this.PageMovePepole.Title = "移民环境投资";
            base.Controls.Add(this.FinalGYSMain);
            base.Name = "PrjFinalGYS";
            base.Size = new System.Drawing.Size(600, 480);
            base.ResumeLayout(false);
        }

        protected override void LoadInitial()
        {
            // The wait cursor stays on while all four sub-pages are built and docked, and is reset
            // at the end of this method.
            Cursor.Current = Cursors.WaitCursor;
            WinUtility.ChangeUserControlUI(this);
            this.PrjMoneyYear = new PrjMoneyYear();
            this.PrjMoneyYear.ItemForm = this.ItemForm;
            this.PrjMoneyYear.CandoFlag = CanDoEnum.canFinalItme;
            this.PrjMoneyYear.Dock = DockStyle.Fill;
            this.PageYear.Controls.Add(this.PrjMoneyYear);
            this.PrjMoneyMove = new PrjMoneyMove();
            this.PrjMoneyMove.ItemForm = this.ItemForm;
            this.PrjMoneyMove.CandoFlag = CanDoEnum.canFinalData;
            this.PrjMoneyMove.Dock = DockStyle.Fill;
            this.PageMoneyFlow.Controls.Add(this.PrjMoneyMove);
            this.PrjAllGYS = new PrjAllGYS();
            this.PrjAllGYS.ItemForm = this.ItemForm;
            this.PrjAllGYS.CandoFlag = CanDoEnum.canFinalAll;
            this.PrjAllGYS.Dock = DockStyle.Fill;
            this.PageAllGYS.Controls.Add(this.PrjAllGYS);
            this.PrjItemCompare = new PrjItemCompare();
            this.PrjItemCompare.ItemForm = this.ItemForm;
            // The comparison page gets the same permission flag as the overall-estimate page.
            this.PrjItemCompare.CandoFlag = CanDoEnum.canFinalAll;
            this.PrjItemCompare.Dock = DockStyle.Fill;
            this.PageItemCompare.Controls.Add(this.PrjItemCompare);
            // The handler is attached last, so selection changes reach ChangeCando only after
            // every tab holds its sub-page.
            this.FinalGYSMain.SelectionChanged += new EventHandler(this.FinalGYSMain_SelectionChanged);
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Returns the first PageControlBase among the selected tab's children. It returns null
        /// when no tab is selected, when the tab is empty (as before LoadInitial), or when no child
        /// is a PageControlBase.
        /// </summary>
        private PageControlBase getCurPage()
        {
            TabPage selectedTab = this.FinalGYSMain.SelectedTab;
            if ((selectedTab == null) || (selectedTab.Controls.Count == 0))
            {
                return null;
            }
            PageControlBase base2 = null;
            foreach (Control control in selectedTab.Controls)
            {
                if (control is PageControlBase)
                {
                    base2 = (PageControlBase) control;
                    break;
                }
            }
            return base2;
        }

        public override void PurviewAuthentication()
        {
            this.ChangeCando();
        }

        /// <summary>
        /// Only the visible sub-page is re-checked here. Each other page is checked when its tab is
        /// selected, through the SelectionChanged handler.
        /// </summary>
        private void ChangeCando()
        {
            PageControlBase curPage = this.getCurPage();
            if (curPage != null)
            {
                curPage.PurviewAuthentication();
            }
        }

        private void FinalGYSMain_SelectionChanged(object sender, EventArgs e)
        {
            this.ChangeCando();
        }

        protected override void FuncCalcluteAll()
        {
            PageControlBase[] baseArray = new PageControlBase[] { this.PrjMoneyYear, this.PrjMoneyMove, this.PrjAllGYS };
            // Moves the selection through every tab in order and leaves the last tab selected.
            for (int i = 0; i < this.FinalGYSMain.TabPages.Count; i++)
            {
                this.FinalGYSMain.SelectedIndex = i;
            }
        }
    }
}
