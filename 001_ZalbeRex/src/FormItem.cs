/*
 * Builds the unit-project window, a form whose tab pages host the project's pricing, estimate and
 * report page controls, with command menus for project, view and compute actions and an optional
 * left-hand navigation bar. The `PrjModule`/`Type` constructor picks the layout: type 1 uses
 * `InitializeComponent` and `SpecialInitial`, while types 2 and 4 use the `SL` pair, and type 4
 * also renames several commands. It then reads `LoginConfig` and either shows the left bar and
 * hides every tab strip, or does the reverse, adjusting command visibility per type. `Dispose`
 * closes the project module's connection after the base form is disposed.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using ZalbeRex.Struct;
using VersionControl;
using ZalbeRex.Function;
using ZalbeRex.Dialog;
using ZalbeRex.PageControls;
using VbLibrary;
using UI.Setting;
using ZalbeRex.PageControls.StepGYS;
namespace ZalbeRex
{
	/// <summary>
	/// FormItem 的摘要说明。
	/// 单位工程窗口
	/// </summary>
    public partial class FormItem : BaseForm
    {
        //工具栏
        public C1.Win.C1Command.C1CommandHolder c1CmdHolderItem;
        /// <summary>
        /// Each `C1CommandLink` places a `C1Command` in a menu or toolbar, so commands and links
        /// below come in pairs.
        /// </summary>
        private C1.Win.C1Command.C1CommandLink c1CommandLink1;
        private C1.Win.C1Command.C1CommandMenu ITEM_PRJ;
        private C1.Win.C1Command.C1Command ITEM_PRJ_SaveAs;
        private C1.Win.C1Command.C1CommandLink c1LinkPrjClose;
        private C1.Win.C1Command.C1Command ITEM_PRJ_Close;
        private C1.Win.C1Command.C1CommandLink c1LinkView;
        private C1.Win.C1Command.C1CommandMenu ITEM_VIEW;
        private C1.Win.C1Command.C1CommandLink c1LinkViewTittle;
        private C1.Win.C1Command.C1Command ITEM_VIEW_Tittle;

        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components;
        public Crownwood.Magic.Controls.TabControl tabControl;//多块面板
        public Crownwood.Magic.Controls.TabPage PagePrjAttribute;//单位工程属性
        private C1.Win.C1Command.C1MainMenu c1MainMenuItem;
        public Crownwood.Magic.Controls.TabPage PageFbgs;
        public Crownwood.Magic.Controls.TabPage PageTotalGs;
        public Crownwood.Magic.Controls.TabPage PageBasePrice;
        public Crownwood.Magic.Controls.TabPage PageEngineerPrice;
        public Crownwood.Magic.Controls.TabPage PageReport;

        private C1.Win.C1Command.C1CommandMenu ITEM_Func;
        private C1.Win.C1Command.C1Command ITEM_Func_Current;
        private C1.Win.C1Command.C1Command ITEM_Func_All;
        private C1.Win.C1Command.C1CommandLink c1LinkFunc;
        private C1.Win.C1Command.C1CommandLink c1LinkFuncComputeOne;
        private C1.Win.C1Command.C1CommandLink c1LinkItemFuncComputeAll;
        public Label labelReadOnly;//只读模式
        public PrjModule m_PrjModule;
        private C1.Win.C1Command.C1Command Item_Func_Refresh;
        private C1.Win.C1Command.C1CommandLink c1LinkRefresh;
        private Crownwood.Magic.Controls.TabPage PageFee; 
        private Crownwood.Magic.Controls.TabPage PageConstructAndMove;
        private C1.Win.C1Command.C1CommandLink c1CommandLink2;
        private C1.Win.C1Command.C1Command c1CommandItemUser;
        private C1.Win.C1Command.C1CommandLink c1CommandLink3;
        private C1.Win.C1Command.C1Command ITEM_COMPARE;
        private C1.Win.C1Command.C1CommandHolder c1CommandHolder1;
        private C1.Win.C1Command.C1Command SHOW_COMM_ITEM;
        /// <summary>
        /// The left-hand navigation bar, shown only when `LoginConfig.m_showLeft` is true, in which
        /// case it replaces the hidden tab strips as the way to move between pages.
        /// </summary>
        public C1.Win.C1Command.C1OutBar SHOW_c1LeftList;
        private C1.Win.C1Command.C1OutPage SHOW_c1PageItem;
        private C1.Win.C1Command.C1ToolBar SHOW_c1toolBar_ItemPorperty;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_ItemPorperty;
        private C1.Win.C1Command.C1OutPage SHOW_c1Page_BasePrice;
        private C1.Win.C1Command.C1Command SHOW_COMM_MANNUAL;
        private C1.Win.C1Command.C1Command SHOW_COMM_MATERIAL;
        private C1.Win.C1Command.C1ToolBar SHOW_c1ToolBar_BasePrice;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_MANUAL;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_Material;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLinkMaterialDrive;
        private C1.Win.C1Command.C1Command SHOW_COMM_MATERIAL_DRIVE;
        private C1.Win.C1Command.C1OutPage SHOW_c1Page_Price;
        private C1.Win.C1Command.C1ToolBar SHOW_c1ToolBar_Price;
        private C1.Win.C1Command.C1OutPage SHOW_c1Page_Engineer;
        private C1.Win.C1Command.C1ToolBar SHOW_c1ToolBar_Engineer;       
        public C1.Win.C1Command.C1OutPage SHOW_c1Page_PeopleMove;
        private C1.Win.C1Command.C1ToolBar c1ToolBar1;
        public C1.Win.C1Command.C1OutPage SHOW_c1OutPage_DependFee;
        private C1.Win.C1Command.C1ToolBar SHOW_c1ToolBar_DEPEND;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_PEOPLEMOVE;
        private C1.Win.C1Command.C1Command SHOW_COMM_PEOPLEMOVE;
        private C1.Win.C1Command.C1Command SHOW_COMM_DEPEND;
        private C1.Win.C1Command.C1OutPage SHOW_c1OutPage_Report;
        private C1.Win.C1Command.C1ToolBar c1ToolBar2;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_DEPEND;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_REPORT;
        private C1.Win.C1Command.C1Command SHOW_COMM_REPORT;
        private C1.Win.C1Command.C1OutPage SHOW_c1OutPage_ALLGYS;
        private C1.Win.C1Command.C1ToolBar c1ToolBar3;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_DFS;
        private C1.Win.C1Command.C1Command SHOW_COMM_DFS;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLinkMACHINE;
        private C1.Win.C1Command.C1Command SHOW_COMM_MACHINE;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_SSL;
        private C1.Win.C1Command.C1Command SHOW_COMM_SSL;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_SSLPRICE;
        private C1.Win.C1Command.C1Command SHOW_COMM_SSLPRICE;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLinkASSORT;
        private C1.Win.C1Command.C1Command SHOW_COMM_ASSORT;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_SBDrive;
        public C1.Win.C1Command.C1Command SHOW_COMM_SBDrive;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLinkPRICE_C;
        private C1.Win.C1Command.C1Command SHOW_COMM_PRICE_C;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLinkPRICE_F;
        private C1.Win.C1Command.C1Command SHOW_COMM_PRICE_F;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_ASSIST;
        public C1.Win.C1Command.C1Command SHOW_COMM_ASSIST;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_Constuct;
        public C1.Win.C1Command.C1Command SHOW_COMM_Constuct;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_GysYear;
        private C1.Win.C1Command.C1Command SHOW_COMM_GysYear;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLinkPRICESEMI;
        private C1.Win.C1Command.C1Command SHOW_COMM_PRICESEMI;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_FECHFEE;
        private C1.Win.C1Command.C1Command SHOW_COMM_FECHFEE; 
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLinkAPPENDRATION;
        private C1.Win.C1Command.C1Command SHOW_COMM_APPENDRATION;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink5_Env;
        public C1.Win.C1Command.C1Command SHOW_COMM_Env;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_Fix_JD;
        private C1.Win.C1Command.C1Command SHOW_COMM_Fix_JD;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_Fix_JS;
        public C1.Win.C1Command.C1Command SHOW_COMM_Fix_JS;
        public C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_CashMove;
        public C1.Win.C1Command.C1Command SHOW_COMM_CashMove;
        public C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_ALLGys;
        private C1.Win.C1Command.C1Command SHOW_COMM_ALLGYS;
        /// <summary>
        /// Shown and hidden together with the left bar and its group box by the constructor.
        /// </summary>
        public System.Windows.Forms.Label lblPageName;
        public System.Windows.Forms.GroupBox gbx_SHOW_Left;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_ASSIST_SL;
        public C1.Win.C1Command.C1Command SHOW_COMM_ASSIST_SL;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_DEPENDSL;
        public C1.Win.C1Command.C1Command SHOW_COMM_DEPENDSL;
        private C1.Win.C1Command.C1CommandLink SHOW_c1CommandLink_EV_SL;
        public C1.Win.C1Command.C1Command SHOW_COMM_EV_SL;
        private C1.Win.C1Command.C1CommandLink c1LinkSaveAs;
        private C1.Win.C1Command.C1Command Item_SaveAs;
        /// <summary>
        /// Starts null and is not assigned by the constructors.
        /// </summary>
        private PageControlBase m_ActivePage = null;//当前活动的页面
        public GridSetting m_PrjGridSetting = null;
        public GridTreeSetting m_PrjTreeSetting = null;
        /// <summary>
        /// Empty unless set by other code after construction.
        /// </summary>
        public string DbName = "";
        /// <summary>
        /// The layout type passed to the constructor. Types 1, 2 and 4 are handled, and 4 is the
        /// three-level layout. The default constructor leaves it at 1.
        /// </summary>
        public int _type = 1;
        #region 控件变量
        private C1.Win.C1Command.C1CommandLink linkFuncComputeOne = null;
        private C1.Win.C1Command.C1CommandLink linkFuncComputeAll = null;
        private C1.Win.C1Command.C1CommandLink linkFuncRefresh = null;

        private C1.Win.C1Command.C1CommandLink linkCopy = null;
        private C1.Win.C1Command.C1CommandLink linkExcel = null;
        private C1.Win.C1Command.C1CommandLink linkword = null;
        private C1.Win.C1Command.C1CommandLink linkhelp00 = null;
        /// <summary>
        /// Starts null and is not assigned by the constructors.
        /// </summary>
        public BaseGrid ActiveGrid = null;//当前活动的grid
        public PPropertyCtrl ctrlProperty = null;//单位工程条件窗口
        public PageControls.BasePrice.BasePriceControl ctrlBasePrice = null;//基准控制窗口
        public PageControls.EngineePrice.PrjEngineerMain ctrlPrjEngineerMain = null;//工程实物控制窗口
        /// <summary>
        /// Used with `ctrlStepGYS` only when `_type` is 1, and types 2 and 4 use the `SL` controls
        /// below instead. The constructor's left-bar block reads these fields, so they must be set
        /// by the time it runs, or the resulting exception goes to the catch handler.
        /// </summary>
        public PageControls.FinalGYS.PrjFinalGYS ctrlPrjFinalGYS = null;//初调概算控制窗口
        public StepGYSControl ctrlStepGYS = null;//施工图控制窗口
        public PageControls.Report.ReportControl ctrlReport = null;//报表控制窗口
        public OtherFeeControl OtherFee = null;
        public ConstructAndMove CstAndMoveFee = null;
        /// <summary>
        /// Used with `ctrlStepGYSSL` for types 2 and 4, including the show-tabs branch for any type
        /// other than 1.
        /// </summary>
        public PageControls.FinalGYS.PrjFinalGYSSL ctrlPrjFinalGYSSL = null;//初设概算控制窗口
        public StepGYSControlSL ctrlStepGYSSL = null;//初设施工
        public ZalbeRex.PageControls.StepGYS.StepGYSControlSJ ctrlStepGYSSJ = null;//施Ｓｌ
        /// <summary>
        /// Field initializers run before either constructor body, so every `FormItem` creates this
        /// help dialog, whichever constructor is used.
        /// </summary>
        dlgHelp dlg = new dlgHelp();//帮助窗口

        #endregion   
        /// <summary>
        /// Builds the type 1 layout without a project module. `m_PrjModule` stays null, so
        /// `Dispose` skips the connection close, and the left-bar and `LoginConfig` setup is not
        /// applied.
        /// </summary>
        public FormItem()
        {
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			SpecialInitial();
        }

        /// <summary>
        /// Only types 1, 2 and 4 build the form's controls. The shared code after the type branches
        /// uses controls those builders create.
        /// </summary>
        public FormItem(PrjModule prjModule, int Type)
        {
            // Runs before any control is created.
            ADLL.U();
            this._type = Type;
            if (Type == 1)
            {
                // `m_PrjModule` is assigned between the two initializer calls, so it is already
                // set when `SpecialInitial` runs.
                InitializeComponent();
                this.m_PrjModule = prjModule;
                SpecialInitial();
            }
            if (Type == 2)
            {
                InitializeComponentSL();
                this.m_PrjModule = prjModule;
                SpecialInitialSL();
            }
            // Type 4 reuses the `SL` layout and only renames four commands. The renames happen
            // after `InitializeComponentSL` because the commands do not exist before it.
            if (Type == 4)
            {
                //三级
                InitializeComponentSL();
                // Captions: construction auxiliary works, other fees, equipment and installation
                // works, and electricity and water price calculation.
                this.SHOW_COMM_ASSIST_SL.Text = "施工辅助工程";
                this.SHOW_COMM_DEPENDSL.Text = "其他费用";
                SHOW_COMM_Fix_JD.Text = "设备及安装工程";
                SHOW_COMM_DFS.Text = "电、水价计算";
                this.m_PrjModule = prjModule;
                SpecialInitialSL();
            }
            // Applies to every type, so the title view command is never offered from this
            // constructor.
            ITEM_VIEW_Tittle.Visible = false;
            #region ==左侧树
           // Read outside the try block, so a failed read or cast propagates out of the
           // constructor instead of reaching the handler below.
           ZalbeRex.Struct.LoginConfig loginConfig = (ZalbeRex.Struct.LoginConfig)(VbLibrary.ConfigManager.Read("LoginConfig"));
           bool showLeft = loginConfig.m_showLeft;
            // Errors from here on, including a page control still null, are reported through
            // `ExceptionFinction.HandleOtherExption` with this form, and construction carries on.
            try
            {
                this.SHOW_c1LeftList.Visible = showLeft;
                this.gbx_SHOW_Left.Visible = showLeft;
                this.lblPageName.Visible = showLeft;
                // The left bar and the tab strips are alternatives: with the bar on, every tab
                // strip, nested ones included, is hidden so pages are switched only through the
                // bar.
                if (showLeft == true)
                {

                    this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                    this.ctrlBasePrice.CrownBasePrice.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                    this.ctrlPrjEngineerMain.CrownEngineerMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;               
                    // Type 1 has its own estimate controls and hides the three `SL`-only commands,
                    // the assist, depend-fee and environment entries.
                    if (this._type == 1)
                    {
                        this.ctrlPrjFinalGYS.FinalGYSMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                        this.ctrlStepGYS.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                        //几个三级特有的注销
                        this.SHOW_COMM_ASSIST_SL.Visible = false;
                        this.SHOW_COMM_DEPENDSL.Visible = false;
                        this.SHOW_COMM_EV_SL.Visible = false;
                    }
                    else if (this._type == 2)
                    {
                        this.ctrlPrjFinalGYSSL.FinalGYSMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                        this.ctrlStepGYSSL.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                        //几个特有的注销
                        this.SHOW_COMM_ASSIST.Visible = false;
                        this.SHOW_c1OutPage_DependFee.PageVisible = false;
                        this.SHOW_c1Page_PeopleMove.PageVisible = false;
                        this.SHOW_COMM_Env.Visible = false;
                    }
                    else if (this._type == 4)
                    {
                        this.ctrlPrjFinalGYSSL.FinalGYSMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                        this.ctrlStepGYSSL.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.HideAlways;
                        //几个特有的注销
                        this.SHOW_COMM_ASSIST.Visible = false;
                        this.SHOW_c1OutPage_DependFee.PageVisible = false;
                        this.SHOW_c1Page_PeopleMove.PageVisible = false;
                        this.SHOW_COMM_Env.Visible = false;
                        this.SHOW_COMM_EV_SL.Visible = false;
                        this.SHOW_COMM_Fix_JS.Visible = false;
                        this.SHOW_COMM_CashMove.Visible = false;
                    }
                    // Opens the bar on the project-item page and marks its command checked, so the
                    // bar starts in step with the first page.
                    this.SHOW_c1LeftList.SelectedPage = SHOW_c1PageItem;
                    SHOW_COMM_ITEM.Checked = true;
                }
                else
                {
                    // Without the left bar, every tab strip is shown so pages stay reachable.
                    this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
                    this.ctrlBasePrice.CrownBasePrice.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
                    this.ctrlPrjEngineerMain.CrownEngineerMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
                    if (this._type == 1)
                    {
                        this.ctrlPrjFinalGYS.FinalGYSMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
                        this.ctrlStepGYS.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
                    }
                    else
                    {
                        this.ctrlPrjFinalGYSSL.FinalGYSMain.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
                        this.ctrlStepGYSSL.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }

            #endregion
        }
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are released only on an explicit dispose, not on the finalizer
            // path.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // The connection is closed after the base dispose, and whether or not `disposing` is
            // true, whenever a project module was supplied.
            base.Dispose(disposing);
            //程序退出前关闭数据库ADO接口
            if (m_PrjModule != null)
            {
                m_PrjModule.Connection.Close();
            }
        }
    }
}
