/*
 * A tab container control that gives each of its five tabs one child page control and passes
 * permission checks on to whichever child is on the selected tab. InitializeComponent builds the
 * empty tab pages. LoadInitial later fills each page with a child that shares this control's
 * ItemForm and carries its own permission flag. Depending on the project's settings, LoadInitial
 * may retitle one tab or remove two tabs. After setup, every selection change rechecks permissions
 * on the child now shown, and FuncCalcluteAll steps the selection across the tabs that remain.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;



using VbLibrary;

using System.Collections.Generic;
using VersionControl;


using ZalbeRex;

namespace ZalbeRex.PageControls.FinalGYS
{
	public class PrjFinalGYSSL :PageControlBase
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

        /// <summary>
        /// These child pages stay null until LoadInitial runs, so code that reads them earlier must
        /// expect null.
        /// </summary>
        public PrjMoneyYearSL PrjMoneyYear = null;
        public PrjMoneyMoveSL PrjMoneyMove = null;
        public PrjpeopleMoveSL PrjpeopleMove = null;
        public PrjAllGYSSL PrjAllGYS = null;
        private Crownwood.Magic.Controls.TabPage PageItemCompare;
        public PrjItemCompare PrjItemCompare = null;

        public Crownwood.Magic.Controls.TabControl FinalGYSMain;
        public Crownwood.Magic.Controls.TabPage PageYear;
        public Crownwood.Magic.Controls.TabPage PageMoneyFlow;
        public Crownwood.Magic.Controls.TabPage PageMovePepole;
        public Crownwood.Magic.Controls.TabPage PageAllGYS;


        public PrjFinalGYSSL()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

        }

		/// <summary>
		/// Clean up any resources being used.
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

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.FinalGYSMain = new Crownwood.Magic.Controls.TabControl();
            this.PageYear = new Crownwood.Magic.Controls.TabPage();
            this.PageMoneyFlow = new Crownwood.Magic.Controls.TabPage();
            this.PageMovePepole = new Crownwood.Magic.Controls.TabPage();
            this.PageAllGYS = new Crownwood.Magic.Controls.TabPage();
            this.PageItemCompare = new Crownwood.Magic.Controls.TabPage();
            this.SuspendLayout();
            // 
            // FinalGYSMain
            // 
            this.FinalGYSMain.BoldSelectedPage = true;
            this.FinalGYSMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FinalGYSMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.FinalGYSMain.Location = new System.Drawing.Point(0, 0);
            this.FinalGYSMain.Name = "FinalGYSMain";
            this.FinalGYSMain.PositionTop = true;
            this.FinalGYSMain.SelectedIndex = 0;
            this.FinalGYSMain.SelectedTab = this.PageYear;
            this.FinalGYSMain.Size = new System.Drawing.Size(600, 480);
            this.FinalGYSMain.TabIndex = 0;
            this.FinalGYSMain.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PageYear,this.PageMoneyFlow,this.PageMovePepole,this.PageAllGYS,this.PageItemCompare});
            // 
            // PageYear
            // 
            this.PageYear.Location = new System.Drawing.Point(0, 0);
            this.PageYear.Name = "PageYear";
            this.PageYear.Size = new System.Drawing.Size(600, 455);
            this.PageYear.TabIndex = 0;
            this.PageYear.Title = "分年度投资";
            // 
            // PageMoneyFlow
            // 
            this.PageMoneyFlow.Location = new System.Drawing.Point(0, 0);
            this.PageMoneyFlow.Name = "PageMoneyFlow";
            this.PageMoneyFlow.Selected = false;
            this.PageMoneyFlow.Size = new System.Drawing.Size(600, 455);
            this.PageMoneyFlow.TabIndex = 1;
            this.PageMoneyFlow.Title = "资金流量";
            // 
            // PageMovePepole
            // 
            this.PageMovePepole.Location = new System.Drawing.Point(0, 0);
            this.PageMovePepole.Name = "PageMovePepole";
            this.PageMovePepole.Selected = false;
            this.PageMovePepole.Size = new System.Drawing.Size(600, 455);
            this.PageMovePepole.TabIndex = 2;
            this.PageMovePepole.Title = "移民环境投资";
            // 
            // PageAllGYS
            // 
            this.PageAllGYS.Location = new System.Drawing.Point(0, 0);
            this.PageAllGYS.Name = "PageAllGYS";
            this.PageAllGYS.Selected = false;
            this.PageAllGYS.Size = new System.Drawing.Size(600, 455);
            this.PageAllGYS.TabIndex = 3;
            this.PageAllGYS.Title = "工程部分总概算";
            // 
            // PageItemCompare
            // 
            this.PageItemCompare.Location = new System.Drawing.Point(0, 0);
            this.PageItemCompare.Name = "PageItemCompare";
            this.PageItemCompare.Selected = false;
            this.PageItemCompare.Size = new System.Drawing.Size(600, 455);
            this.PageItemCompare.TabIndex = 4;
            this.PageItemCompare.Title = "方案比选";
            // 
            // PrjFinalGYSSL
            // 
            this.Controls.Add(this.FinalGYSMain);
            this.Name = "PrjFinalGYSSL";
            this.Size = new System.Drawing.Size(600, 480);
            this.ResumeLayout(false);

        }
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            WinUtility.ChangeUserControlUI(this);
            //分年度
            PrjMoneyYear = new PrjMoneyYearSL();
            PrjMoneyYear.ItemForm = this.ItemForm;
            PrjMoneyYear.CandoFlag = CanDoEnum.PrjMoneyYear;
            PrjMoneyYear.Dock = DockStyle.Fill;
            this.PageYear.Controls.Add(PrjMoneyYear);

            //资金流量
            PrjMoneyMove = new PrjMoneyMoveSL();
            PrjMoneyMove.ItemForm = this.ItemForm;
            PrjMoneyMove.CandoFlag = CanDoEnum.PrjMoneyFlow;
            PrjMoneyMove.Dock = DockStyle.Fill;
            this.PageMoneyFlow.Controls.Add(PrjMoneyMove);

            //移民环境投资
            PrjpeopleMove = new PrjpeopleMoveSL();
            PrjpeopleMove.ItemForm = this.ItemForm;
            PrjpeopleMove.CandoFlag = CanDoEnum.PrjMovePepole;
            PrjpeopleMove.Dock = DockStyle.Fill;
            this.PageMovePepole.Controls.Add(PrjpeopleMove);

            //全部项目总概算
            PrjAllGYS = new PrjAllGYSSL();
            PrjAllGYS.ItemForm = this.ItemForm;
            PrjAllGYS.CandoFlag = CanDoEnum.PrjAllGYS;
            PrjAllGYS.Dock = DockStyle.Fill;
            this.PageAllGYS.Controls.Add(PrjAllGYS);
            //方案比选
            PrjItemCompare = new PrjItemCompare();
            PrjItemCompare.ItemForm = this.ItemForm;
            // Permission flag given to the comparison page; the value is the same one the
            // total-estimate page receives above.
            PrjItemCompare.CandoFlag = CanDoEnum.PrjAllGYS;
            PrjItemCompare.Dock = DockStyle.Fill;
            this.PageItemCompare.Controls.Add(PrjItemCompare);

            // When the project's global ration sort has this ID, only the third tab's title
            // changes; the page control inside it stays the same.
            if (this.ItemForm.m_PrjModule.m_PrjProperty.TheGlobalRationSort.ID == 85000)
                PageMovePepole.Title = "专项部分";
            
            // 如果类型为复审则不显示资金流量和移民专项投资
            if (this.ItemForm._type == 4)
            {
                // Only the tab pages are taken out of the tab control. The two child controls were
                // already created and added to them above, so their fields stay non-null but are
                // never shown. The tab count drops from five to three.
                this.FinalGYSMain.TabPages.Remove(PageMoneyFlow);
                this.FinalGYSMain.TabPages.Remove(PageMovePepole);
            }

            // The handler is attached last, so none of the setup above runs ChangeCando.
            this.FinalGYSMain.SelectionChanged += new EventHandler(FinalGYSMain_SelectionChanged);
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Returns the first PageControlBase on the selected tab. Returns null when no tab is
        /// selected or the tab holds no controls, as happens before LoadInitial fills the pages.
        /// </summary>
        private PageControlBase getCurPage()
        {
            Crownwood.Magic.Controls.TabPage oPage = FinalGYSMain.SelectedTab;
            if (oPage == null || oPage.Controls.Count == 0)
                return null;
            
            PageControlBase curPage = null;
            foreach (Control oCtrl in oPage.Controls)
            {
                if (oCtrl is PageControlBase)
                {
                    curPage = (PageControlBase)oCtrl;
                    break;
                }
            }
            return curPage;
        }

        public override void PurviewAuthentication()
        {
            this.ChangeCando();
        }

       
        /// <summary>
        /// Only the child on the visible tab is rechecked; the other children are rechecked later,
        /// when their tabs are selected.
        /// </summary>
        private void ChangeCando()
        {
            PageControlBase curPage = this.getCurPage();
            if (curPage == null)
                return;
            curPage.PurviewAuthentication();
        }

        private void FinalGYSMain_SelectionChanged(object sender, EventArgs e)
        {
            this.ChangeCando();
        }


        protected override void FuncCalcluteAll()
        {
            PageControlBase[] PageList ={PrjMoneyYear,  PrjMoneyMove ,
                    PrjpeopleMove ,PrjAllGYS}; ;

            int i;

            // The loop selects each remaining tab in turn. With five tabs it ends on index 4; with
            // two tabs removed it ends on index 2. In both cases the last tab is left selected.
            for (i = 0; i < FinalGYSMain.TabPages.Count; i++)
            {
                this.FinalGYSMain.SelectedIndex = i;
            }           

        }

    }
}
