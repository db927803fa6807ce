using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data.OleDb;

using UI;
using VersionControl;

namespace ZalbeRex
{
	/// <summary>
	/// 项目属性主窗体
	/// ○1				项目属性
	/// ○2				基础价格
	/// ○3				工程单价
	/// ○4				枢纽工程
	/// ○5				建设征地和移民安置补偿
	/// ○6				独立费用
	/// ○7				概算汇总
	/// ○8				报表输出
	/// </summary>
	public partial class FormItem : BaseForm
	{	

		#region Windows 窗体设计器生成的代码

		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormItem));
            this.c1MainMenuItem = new C1.Win.C1Command.C1MainMenu();
            this.c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();
            this.ITEM_PRJ = new C1.Win.C1Command.C1CommandMenu();
            this.c1LinkSaveAs = new C1.Win.C1Command.C1CommandLink();
            this.Item_SaveAs = new C1.Win.C1Command.C1Command();
            this.c1CommandLink2 = new C1.Win.C1Command.C1CommandLink();
            this.c1CommandItemUser = new C1.Win.C1Command.C1Command();
            this.c1CommandLink3 = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_COMPARE = new C1.Win.C1Command.C1Command();
            this.c1LinkPrjClose = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_PRJ_Close = new C1.Win.C1Command.C1Command();
            this.ITEM_PRJ_SaveAs = new C1.Win.C1Command.C1Command();
            this.ITEM_VIEW = new C1.Win.C1Command.C1CommandMenu();
            this.c1LinkViewTittle = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_VIEW_Tittle = new C1.Win.C1Command.C1Command();
            this.ITEM_Func = new C1.Win.C1Command.C1CommandMenu();
            this.c1LinkFuncComputeOne = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_Func_Current = new C1.Win.C1Command.C1Command();
            this.c1LinkItemFuncComputeAll = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_Func_All = new C1.Win.C1Command.C1Command();
            this.c1LinkRefresh = new C1.Win.C1Command.C1CommandLink();
            this.Item_Func_Refresh = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_ITEM = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_MANNUAL = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_MATERIAL = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_MATERIAL_DRIVE = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_PEOPLEMOVE = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_DEPEND = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_PRICE_C = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_PRICE_F = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_ASSIST = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_Constuct = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_REPORT = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_GysYear = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_DFS = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_MACHINE = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_SSL = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_SSLPRICE = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_ASSORT = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_SBDrive = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_PRICESEMI = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_FECHFEE = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_APPENDRATION = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_Env = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_Fix_JD = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_Fix_JS = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_CashMove = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_ALLGYS = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_ASSIST_SL = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_DEPENDSL = new C1.Win.C1Command.C1Command();
            this.SHOW_COMM_EV_SL = new C1.Win.C1Command.C1Command();
            this.c1LinkView = new C1.Win.C1Command.C1CommandLink();
            this.c1CommandLink1 = new C1.Win.C1Command.C1CommandLink();
            this.c1LinkFunc = new C1.Win.C1Command.C1CommandLink();
            this.tabControl = new Crownwood.Magic.Controls.TabControl();
            this.PagePrjAttribute = new Crownwood.Magic.Controls.TabPage();
            this.PageBasePrice = new Crownwood.Magic.Controls.TabPage();
            this.PageEngineerPrice = new Crownwood.Magic.Controls.TabPage();
            this.PageFbgs = new Crownwood.Magic.Controls.TabPage();
            this.PageConstructAndMove = new Crownwood.Magic.Controls.TabPage();
            this.PageFee = new Crownwood.Magic.Controls.TabPage();
            this.PageTotalGs = new Crownwood.Magic.Controls.TabPage();
            this.PageReport = new Crownwood.Magic.Controls.TabPage();
            this.labelReadOnly = new System.Windows.Forms.Label();
            this.SHOW_c1LeftList = new C1.Win.C1Command.C1OutBar();
            this.SHOW_c1PageItem = new C1.Win.C1Command.C1OutPage();
            this.SHOW_c1toolBar_ItemPorperty = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLink_ItemPorperty = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1Page_BasePrice = new C1.Win.C1Command.C1OutPage();
            this.SHOW_c1ToolBar_BasePrice = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLink_MANUAL = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLinkMaterialDrive = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_Material = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_DFS = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLinkMACHINE = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_SSL = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_SSLPRICE = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLinkASSORT = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_SBDrive = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1Page_Price = new C1.Win.C1Command.C1OutPage();
            this.SHOW_c1ToolBar_Price = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLinkPRICE_C = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLinkPRICE_F = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLinkPRICESEMI = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_FECHFEE = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLinkAPPENDRATION = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1Page_Engineer = new C1.Win.C1Command.C1OutPage();
            this.SHOW_c1ToolBar_Engineer = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLink_ASSIST = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_Constuct = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink5_Env = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_Fix_JD = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_Fix_JS = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_ASSIST_SL = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_DEPENDSL = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1Page_PeopleMove = new C1.Win.C1Command.C1OutPage();
            this.c1ToolBar1 = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLink_PEOPLEMOVE = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1OutPage_DependFee = new C1.Win.C1Command.C1OutPage();
            this.SHOW_c1ToolBar_DEPEND = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLink_DEPEND = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1OutPage_ALLGYS = new C1.Win.C1Command.C1OutPage();
            this.c1ToolBar3 = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLink_GysYear = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_CashMove = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_EV_SL = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1CommandLink_ALLGys = new C1.Win.C1Command.C1CommandLink();
            this.SHOW_c1OutPage_Report = new C1.Win.C1Command.C1OutPage();
            this.c1ToolBar2 = new C1.Win.C1Command.C1ToolBar();
            this.SHOW_c1CommandLink_REPORT = new C1.Win.C1Command.C1CommandLink();
            this.lblPageName = new System.Windows.Forms.Label();
            this.gbx_SHOW_Left = new System.Windows.Forms.GroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.SHOW_c1LeftList)).BeginInit();
            this.SHOW_c1LeftList.SuspendLayout();
            this.SHOW_c1PageItem.SuspendLayout();
            this.SHOW_c1Page_BasePrice.SuspendLayout();
            this.SHOW_c1Page_Price.SuspendLayout();
            this.SHOW_c1Page_Engineer.SuspendLayout();
            this.SHOW_c1Page_PeopleMove.SuspendLayout();
            this.SHOW_c1OutPage_DependFee.SuspendLayout();
            this.SHOW_c1OutPage_ALLGYS.SuspendLayout();
            this.SHOW_c1OutPage_Report.SuspendLayout();
            this.SuspendLayout();
            // 
            // c1MainMenuItem
            // 
            this.c1MainMenuItem.CommandHolder = null;
            this.c1MainMenuItem.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1CommandLink1,
            this.c1LinkView,
            this.c1LinkFunc});
            this.c1MainMenuItem.Dock = System.Windows.Forms.DockStyle.Top;
            this.c1MainMenuItem.Location = new System.Drawing.Point(0, 0);
            this.c1MainMenuItem.Name = "c1MainMenuItem";
            this.c1MainMenuItem.Size = new System.Drawing.Size(888, 19);
            this.c1MainMenuItem.Text = "c1MainMenu1";
            // 
            // c1CmdHolderItem
            // 
            this.c1CmdHolderItem.Commands.AddRange(new C1.Win.C1Command.C1Command[] {
            this.ITEM_PRJ,
            this.Item_SaveAs,
            this.c1CommandItemUser,
            this.ITEM_COMPARE,
            this.ITEM_PRJ_Close,
            this.ITEM_PRJ_SaveAs,
            this.ITEM_VIEW,
            this.ITEM_VIEW_Tittle,
            this.ITEM_Func,
            this.ITEM_Func_Current,
            this.ITEM_Func_All,
            this.Item_Func_Refresh,
            this.SHOW_COMM_ITEM,
            this.SHOW_COMM_MANNUAL,
            this.SHOW_COMM_MATERIAL,
            this.SHOW_COMM_MATERIAL_DRIVE,
            this.SHOW_COMM_PEOPLEMOVE,
            this.SHOW_COMM_DEPEND,
            this.SHOW_COMM_PRICE_C,
            this.SHOW_COMM_PRICE_F,
            this.SHOW_COMM_ASSIST,
            this.SHOW_COMM_Constuct,
            this.SHOW_COMM_REPORT,
            this.SHOW_COMM_GysYear,
            this.SHOW_COMM_DFS,
            this.SHOW_COMM_MACHINE,
            this.SHOW_COMM_SSL,
            this.SHOW_COMM_SSLPRICE,
            this.SHOW_COMM_ASSORT,
            this.SHOW_COMM_SBDrive,
            this.SHOW_COMM_PRICESEMI,
            this.SHOW_COMM_FECHFEE,
            this.SHOW_COMM_APPENDRATION,
            this.SHOW_COMM_Env,
            this.SHOW_COMM_Fix_JD,
            this.SHOW_COMM_Fix_JS,
            this.SHOW_COMM_CashMove,
            this.SHOW_COMM_ALLGYS,
            this.SHOW_COMM_ASSIST_SL,
            this.SHOW_COMM_DEPENDSL,
            this.SHOW_COMM_EV_SL});
            this.c1CmdHolderItem.Owner = this;
            // 
            // ITEM_PRJ
            // 
            this.ITEM_PRJ.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1LinkSaveAs,
            this.c1CommandLink2,
            this.c1CommandLink3,
            this.c1LinkPrjClose});
            this.ITEM_PRJ.Name = "ITEM_PRJ";
            this.ITEM_PRJ.Text = "项目(&P)";
            // 
            // c1LinkSaveAs
            // 
            this.c1LinkSaveAs.Command = this.Item_SaveAs;
            this.c1LinkSaveAs.MergeOrder = 2;
            // 
            // Item_SaveAs
            // 
            this.Item_SaveAs.Name = "Item_SaveAs";
            this.Item_SaveAs.Text = "项目另存为";
            this.Item_SaveAs.Click += new C1.Win.C1Command.ClickEventHandler(this.Item_SaveAs_Click);
            // 
            // c1CommandLink2
            // 
            this.c1CommandLink2.Command = this.c1CommandItemUser;
            this.c1CommandLink2.Delimiter = true;
            this.c1CommandLink2.MergeOrder = 4;
            this.c1CommandLink2.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // c1CommandItemUser
            // 
            this.c1CommandItemUser.Name = "c1CommandItemUser";
            this.c1CommandItemUser.Text = "项目用户";
            this.c1CommandItemUser.Click += new C1.Win.C1Command.ClickEventHandler(this.c1CommandItemUser_Click);
            // 
            // c1CommandLink3
            // 
            this.c1CommandLink3.Command = this.ITEM_COMPARE;
            this.c1CommandLink3.MergeOrder = 5;
            this.c1CommandLink3.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // ITEM_COMPARE
            // 
            this.ITEM_COMPARE.Name = "ITEM_COMPARE";
            this.ITEM_COMPARE.Text = "项目比选";
            this.ITEM_COMPARE.Click += new C1.Win.C1Command.ClickEventHandler(this.ITEM_COMPARE_Click);
            // 
            // c1LinkPrjClose
            // 
            this.c1LinkPrjClose.Command = this.ITEM_PRJ_Close;
            this.c1LinkPrjClose.MergeOrder = 12;
            this.c1LinkPrjClose.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            this.c1LinkPrjClose.SortOrder = 3;
            // 
            // ITEM_PRJ_Close
            // 
            this.ITEM_PRJ_Close.ImageIndex = 4;
            this.ITEM_PRJ_Close.Name = "ITEM_PRJ_Close";
            this.ITEM_PRJ_Close.Text = "关闭(&C)";
            this.ITEM_PRJ_Close.Click += new C1.Win.C1Command.ClickEventHandler(this.ITEM_PRJ_Close_Click);
            // 
            // ITEM_PRJ_SaveAs
            // 
            this.ITEM_PRJ_SaveAs.ImageIndex = 3;
            this.ITEM_PRJ_SaveAs.Name = "ITEM_PRJ_SaveAs";
            this.ITEM_PRJ_SaveAs.Text = "另存为(&S)";
            // 
            // ITEM_VIEW
            // 
            this.ITEM_VIEW.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1LinkViewTittle});
            this.ITEM_VIEW.Name = "ITEM_VIEW";
            this.ITEM_VIEW.Text = "视图(&V)";
            // 
            // c1LinkViewTittle
            // 
            this.c1LinkViewTittle.Command = this.ITEM_VIEW_Tittle;
            this.c1LinkViewTittle.MergeOrder = 3;
            this.c1LinkViewTittle.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // ITEM_VIEW_Tittle
            // 
            this.ITEM_VIEW_Tittle.Checked = true;
            this.ITEM_VIEW_Tittle.Name = "ITEM_VIEW_Tittle";
            this.ITEM_VIEW_Tittle.Text = "标题(&L)";
            // 
            // ITEM_Func
            // 
            this.ITEM_Func.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1LinkFuncComputeOne,
            this.c1LinkItemFuncComputeAll,
            this.c1LinkRefresh});
            this.ITEM_Func.Name = "ITEM_Func";
            this.ITEM_Func.Text = "计算(&F)";
            // 
            // c1LinkFuncComputeOne
            // 
            this.c1LinkFuncComputeOne.Command = this.ITEM_Func_Current;
            // 
            // ITEM_Func_Current
            // 
            this.ITEM_Func_Current.Image = ((System.Drawing.Image)(resources.GetObject("ITEM_Func_Current.Image")));
            this.ITEM_Func_Current.Name = "ITEM_Func_Current";
            this.ITEM_Func_Current.Text = "计算当前(&C)";
            // 
            // c1LinkItemFuncComputeAll
            // 
            this.c1LinkItemFuncComputeAll.Command = this.ITEM_Func_All;
            this.c1LinkItemFuncComputeAll.SortOrder = 1;
            // 
            // ITEM_Func_All
            // 
            this.ITEM_Func_All.Image = ((System.Drawing.Image)(resources.GetObject("ITEM_Func_All.Image")));
            this.ITEM_Func_All.Name = "ITEM_Func_All";
            this.ITEM_Func_All.Text = "计算全部(&A)";
            // 
            // c1LinkRefresh
            // 
            this.c1LinkRefresh.AlwaysRecent = true;
            this.c1LinkRefresh.ButtonLook = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.c1LinkRefresh.Command = this.Item_Func_Refresh;
            this.c1LinkRefresh.Delimiter = true;
            this.c1LinkRefresh.SortOrder = 2;
            // 
            // Item_Func_Refresh
            // 
            this.Item_Func_Refresh.Image = ((System.Drawing.Image)(resources.GetObject("Item_Func_Refresh.Image")));
            this.Item_Func_Refresh.Name = "Item_Func_Refresh";
            this.Item_Func_Refresh.Text = "刷新";
            // 
            // SHOW_COMM_ITEM
            // 
            this.SHOW_COMM_ITEM.Name = "SHOW_COMM_ITEM";
            this.SHOW_COMM_ITEM.Text = "项目属性";
            this.SHOW_COMM_ITEM.Click += new C1.Win.C1Command.ClickEventHandler(this.PAGE_COMM_ITEM_Click);
            // 
            // SHOW_COMM_MANNUAL
            // 
            this.SHOW_COMM_MANNUAL.Name = "SHOW_COMM_MANNUAL";
            this.SHOW_COMM_MANNUAL.Text = "人工";
            this.SHOW_COMM_MANNUAL.Click += new C1.Win.C1Command.ClickEventHandler(this.PAGE_COMM_MANNUAL_Click);
            // 
            // SHOW_COMM_MATERIAL
            // 
            this.SHOW_COMM_MATERIAL.Name = "SHOW_COMM_MATERIAL";
            this.SHOW_COMM_MATERIAL.Text = "材料";
            this.SHOW_COMM_MATERIAL.Click += new C1.Win.C1Command.ClickEventHandler(this.PAGE_COMM_MATERIAL_Click);
            // 
            // SHOW_COMM_MATERIAL_DRIVE
            // 
            this.SHOW_COMM_MATERIAL_DRIVE.Name = "SHOW_COMM_MATERIAL_DRIVE";
            this.SHOW_COMM_MATERIAL_DRIVE.Text = "材料运杂费";
            this.SHOW_COMM_MATERIAL_DRIVE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_MATERIAL_DRIVE_Click);
            // 
            // SHOW_COMM_PEOPLEMOVE
            // 
            this.SHOW_COMM_PEOPLEMOVE.Name = "SHOW_COMM_PEOPLEMOVE";
            this.SHOW_COMM_PEOPLEMOVE.Text = "建设征地和移民安置";
            this.SHOW_COMM_PEOPLEMOVE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PEOPLEMOVE_Click);
            // 
            // SHOW_COMM_DEPEND
            // 
            this.SHOW_COMM_DEPEND.Name = "SHOW_COMM_DEPEND";
            this.SHOW_COMM_DEPEND.Text = "独立费用";
            this.SHOW_COMM_DEPEND.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_DEPEND_Click);
            // 
            // SHOW_COMM_PRICE_C
            // 
            this.SHOW_COMM_PRICE_C.Name = "SHOW_COMM_PRICE_C";
            this.SHOW_COMM_PRICE_C.Text = "建筑工程单价";
            this.SHOW_COMM_PRICE_C.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PRICE_C_Click);
            // 
            // SHOW_COMM_PRICE_F
            // 
            this.SHOW_COMM_PRICE_F.Name = "SHOW_COMM_PRICE_F";
            this.SHOW_COMM_PRICE_F.Text = "安装工程单价";
            this.SHOW_COMM_PRICE_F.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PRICE_F_Click);
            // 
            // SHOW_COMM_ASSIST
            // 
            this.SHOW_COMM_ASSIST.Name = "SHOW_COMM_ASSIST";
            this.SHOW_COMM_ASSIST.Text = "施工辅助工程";
            this.SHOW_COMM_ASSIST.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ASSIST_Click);
            // 
            // SHOW_COMM_Constuct
            // 
            this.SHOW_COMM_Constuct.Name = "SHOW_COMM_Constuct";
            this.SHOW_COMM_Constuct.Text = "建筑工程";
            this.SHOW_COMM_Constuct.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Constuct_Click);
            // 
            // SHOW_COMM_REPORT
            // 
            this.SHOW_COMM_REPORT.Name = "SHOW_COMM_REPORT";
            this.SHOW_COMM_REPORT.Text = "报表输出";
            this.SHOW_COMM_REPORT.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_REPORT_Click);
            // 
            // SHOW_COMM_GysYear
            // 
            this.SHOW_COMM_GysYear.Name = "SHOW_COMM_GysYear";
            this.SHOW_COMM_GysYear.Text = "分年度投资";
            this.SHOW_COMM_GysYear.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_GysYear_Click);
            // 
            // SHOW_COMM_DFS
            // 
            this.SHOW_COMM_DFS.Name = "SHOW_COMM_DFS";
            this.SHOW_COMM_DFS.Text = "电风水";
            this.SHOW_COMM_DFS.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_DFS_Click);
            // 
            // SHOW_COMM_MACHINE
            // 
            this.SHOW_COMM_MACHINE.Name = "SHOW_COMM_MACHINE";
            this.SHOW_COMM_MACHINE.Text = "机械";
            this.SHOW_COMM_MACHINE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_MACHINE_Click);
            // 
            // SHOW_COMM_SSL
            // 
            this.SHOW_COMM_SSL.Name = "SHOW_COMM_SSL";
            this.SHOW_COMM_SSL.Text = "砂石料工序单价";
            this.SHOW_COMM_SSL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_SSL_Click);
            // 
            // SHOW_COMM_SSLPRICE
            // 
            this.SHOW_COMM_SSLPRICE.Name = "SHOW_COMM_SSLPRICE";
            this.SHOW_COMM_SSLPRICE.Text = "砂石料";
            this.SHOW_COMM_SSLPRICE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_SSLPRICE_Click);
            // 
            // SHOW_COMM_ASSORT
            // 
            this.SHOW_COMM_ASSORT.Name = "SHOW_COMM_ASSORT";
            this.SHOW_COMM_ASSORT.Text = "配合比";
            this.SHOW_COMM_ASSORT.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ASSORT_Click);
            // 
            // SHOW_COMM_SBDrive
            // 
            this.SHOW_COMM_SBDrive.Name = "SHOW_COMM_SBDrive";
            this.SHOW_COMM_SBDrive.Text = "设备运杂费";
            this.SHOW_COMM_SBDrive.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_SBDrive_Click);
            // 
            // SHOW_COMM_PRICESEMI
            // 
            this.SHOW_COMM_PRICESEMI.Name = "SHOW_COMM_PRICESEMI";
            this.SHOW_COMM_PRICESEMI.Text = "中间单价";
            this.SHOW_COMM_PRICESEMI.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PRICESEMI_Click);
            // 
            // SHOW_COMM_FECHFEE
            // 
            this.SHOW_COMM_FECHFEE.Name = "SHOW_COMM_FECHFEE";
            this.SHOW_COMM_FECHFEE.Text = "取费管理";
            this.SHOW_COMM_FECHFEE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_FECHFEE_Click);
            // 
            // SHOW_COMM_APPENDRATION
            // 
            this.SHOW_COMM_APPENDRATION.Name = "SHOW_COMM_APPENDRATION";
            this.SHOW_COMM_APPENDRATION.Text = "补充定额";
            this.SHOW_COMM_APPENDRATION.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_APPENDRATION_Click);
            // 
            // SHOW_COMM_Env
            // 
            this.SHOW_COMM_Env.Name = "SHOW_COMM_Env";
            this.SHOW_COMM_Env.Text = "环境保护和水土保持";
            this.SHOW_COMM_Env.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Env_Click);
            // 
            // SHOW_COMM_Fix_JD
            // 
            this.SHOW_COMM_Fix_JD.Name = "SHOW_COMM_Fix_JD";
            this.SHOW_COMM_Fix_JD.Text = "机电设备安装工程";
            this.SHOW_COMM_Fix_JD.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Fix_JD_Click);
            // 
            // SHOW_COMM_Fix_JS
            // 
            this.SHOW_COMM_Fix_JS.Name = "SHOW_COMM_Fix_JS";
            this.SHOW_COMM_Fix_JS.Text = "金属结构安装工程";
            this.SHOW_COMM_Fix_JS.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Fix_JS_Click);
            // 
            // SHOW_COMM_CashMove
            // 
            this.SHOW_COMM_CashMove.Name = "SHOW_COMM_CashMove";
            this.SHOW_COMM_CashMove.Text = "资金流量";
            this.SHOW_COMM_CashMove.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_CashMove_Click);
            // 
            // SHOW_COMM_ALLGYS
            // 
            this.SHOW_COMM_ALLGYS.Name = "SHOW_COMM_ALLGYS";
            this.SHOW_COMM_ALLGYS.Text = "工程总概算";
            this.SHOW_COMM_ALLGYS.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ALLGYS_Click);
            // 
            // SHOW_COMM_ASSIST_SL
            // 
            this.SHOW_COMM_ASSIST_SL.Name = "SHOW_COMM_ASSIST_SL";
            this.SHOW_COMM_ASSIST_SL.Text = "施工临时工程";
            this.SHOW_COMM_ASSIST_SL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ASSIST_SL_Click);
            // 
            // SHOW_COMM_DEPENDSL
            // 
            this.SHOW_COMM_DEPENDSL.Name = "SHOW_COMM_DEPENDSL";
            this.SHOW_COMM_DEPENDSL.Text = "独立费用";
            this.SHOW_COMM_DEPENDSL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_DEPENDSL_Click);
            // 
            // SHOW_COMM_EV_SL
            // 
            this.SHOW_COMM_EV_SL.Name = "SHOW_COMM_EV_SL";
            this.SHOW_COMM_EV_SL.Text = "移民环境投资";
            this.SHOW_COMM_EV_SL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_EV_SL_Click);
            // 
            // c1LinkView
            // 
            this.c1LinkView.Command = this.ITEM_VIEW;
            this.c1LinkView.MergeOrder = 2;
            this.c1LinkView.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            this.c1LinkView.SortOrder = 1;
            // 
            // c1CommandLink1
            // 
            this.c1CommandLink1.Command = this.ITEM_PRJ;
            this.c1CommandLink1.MergeOrder = 1;
            this.c1CommandLink1.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // c1LinkFunc
            // 
            this.c1LinkFunc.Command = this.ITEM_Func;
            this.c1LinkFunc.MergeOrder = 3;
            this.c1LinkFunc.SortOrder = 2;
            // 
            // tabControl
            // 
            this.tabControl.BoldSelectedPage = true;
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tabControl.Location = new System.Drawing.Point(152, 64);
            this.tabControl.Multiline = true;
            this.tabControl.Name = "tabControl";
            this.tabControl.PositionTop = true;
            this.tabControl.SelectedIndex = 0;
            this.tabControl.SelectedTab = this.PagePrjAttribute;
            this.tabControl.ShowArrows = true;
            this.tabControl.Size = new System.Drawing.Size(736, 398);
            this.tabControl.TabIndex = 3;
            this.tabControl.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PagePrjAttribute,
            this.PageBasePrice,
            this.PageEngineerPrice,
            this.PageFbgs,
            this.PageConstructAndMove,
            this.PageFee,
            this.PageTotalGs,
            this.PageReport});
            this.tabControl.SelectionChanged += new System.EventHandler(this.tabControl_SelectionChanged);
            // 
            // PagePrjAttribute
            // 
            this.PagePrjAttribute.ImageIndex = 5;
            this.PagePrjAttribute.Location = new System.Drawing.Point(0, 0);
            this.PagePrjAttribute.Name = "PagePrjAttribute";
            this.PagePrjAttribute.Size = new System.Drawing.Size(736, 373);
            this.PagePrjAttribute.TabIndex = 0;
            this.PagePrjAttribute.Title = "项目属性";
            // 
            // PageBasePrice
            // 
            this.PageBasePrice.Location = new System.Drawing.Point(0, 0);
            this.PageBasePrice.Name = "PageBasePrice";
            this.PageBasePrice.Selected = false;
            this.PageBasePrice.Size = new System.Drawing.Size(736, 373);
            this.PageBasePrice.TabIndex = 12;
            this.PageBasePrice.Title = "基础价格";
            // 
            // PageEngineerPrice
            // 
            this.PageEngineerPrice.Location = new System.Drawing.Point(0, 0);
            this.PageEngineerPrice.Name = "PageEngineerPrice";
            this.PageEngineerPrice.Selected = false;
            this.PageEngineerPrice.Size = new System.Drawing.Size(736, 373);
            this.PageEngineerPrice.TabIndex = 13;
            this.PageEngineerPrice.Title = "工程单价";
            // 
            // PageFbgs
            // 
            this.PageFbgs.Location = new System.Drawing.Point(0, 0);
            this.PageFbgs.Name = "PageFbgs";
            this.PageFbgs.Selected = false;
            this.PageFbgs.Size = new System.Drawing.Size(736, 373);
            this.PageFbgs.TabIndex = 10;
            this.PageFbgs.Title = "枢纽工程";
            // 
            // PageConstructAndMove
            // 
            this.PageConstructAndMove.Location = new System.Drawing.Point(0, 0);
            this.PageConstructAndMove.Name = "PageConstructAndMove";
            this.PageConstructAndMove.Selected = false;
            this.PageConstructAndMove.Size = new System.Drawing.Size(736, 373);
            this.PageConstructAndMove.TabIndex = 15;
            this.PageConstructAndMove.Title = "建设征地和移民安置补偿";
            // 
            // PageFee
            // 
            this.PageFee.Location = new System.Drawing.Point(0, 0);
            this.PageFee.Name = "PageFee";
            this.PageFee.Selected = false;
            this.PageFee.Size = new System.Drawing.Size(736, 373);
            this.PageFee.TabIndex = 16;
            this.PageFee.Title = "独立费用";
            // 
            // PageTotalGs
            // 
            this.PageTotalGs.Location = new System.Drawing.Point(0, 0);
            this.PageTotalGs.Name = "PageTotalGs";
            this.PageTotalGs.Selected = false;
            this.PageTotalGs.Size = new System.Drawing.Size(736, 373);
            this.PageTotalGs.TabIndex = 11;
            this.PageTotalGs.Title = "概算汇总";
            // 
            // PageReport
            // 
            this.PageReport.Location = new System.Drawing.Point(0, 0);
            this.PageReport.Name = "PageReport";
            this.PageReport.Selected = false;
            this.PageReport.Size = new System.Drawing.Size(736, 373);
            this.PageReport.TabIndex = 14;
            this.PageReport.Title = "报表输出";
            // 
            // labelReadOnly
            // 
            this.labelReadOnly.BackColor = System.Drawing.Color.Gold;
            this.labelReadOnly.Dock = System.Windows.Forms.DockStyle.Top;
            this.labelReadOnly.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.labelReadOnly.ForeColor = System.Drawing.Color.Lime;
            this.labelReadOnly.Location = new System.Drawing.Point(0, 19);
            this.labelReadOnly.Name = "labelReadOnly";
            this.labelReadOnly.Size = new System.Drawing.Size(888, 21);
            this.labelReadOnly.TabIndex = 6;
            this.labelReadOnly.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.labelReadOnly.Visible = false;
            // 
            // SHOW_c1LeftList
            // 
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1PageItem);
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1Page_BasePrice);
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1Page_Price);
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1Page_Engineer);
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1Page_PeopleMove);
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1OutPage_DependFee);
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1OutPage_ALLGYS);
            this.SHOW_c1LeftList.Controls.Add(this.SHOW_c1OutPage_Report);
            this.SHOW_c1LeftList.Dock = System.Windows.Forms.DockStyle.Left;
            this.SHOW_c1LeftList.Location = new System.Drawing.Point(0, 64);
            this.SHOW_c1LeftList.LookAndFeel = C1.Win.C1Command.LookAndFeelEnum.Office2000;
            this.SHOW_c1LeftList.Name = "SHOW_c1LeftList";
            this.SHOW_c1LeftList.PageTitleHeight = 24;
            this.SHOW_c1LeftList.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.SHOW_c1LeftList.SelectedIndex = 3;
            this.SHOW_c1LeftList.Size = new System.Drawing.Size(152, 398);
            this.SHOW_c1LeftList.Text = "c1OutBar1";
            // 
            // SHOW_c1PageItem
            // 
            this.SHOW_c1PageItem.Controls.Add(this.SHOW_c1toolBar_ItemPorperty);
            this.SHOW_c1PageItem.ImageIndex = -1;
            this.SHOW_c1PageItem.Location = new System.Drawing.Point(0, 24);
            this.SHOW_c1PageItem.Name = "SHOW_c1PageItem";
            this.SHOW_c1PageItem.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1PageItem.TabIndex = 0;
            this.SHOW_c1PageItem.Text = "项目属性";
            // 
            // SHOW_c1toolBar_ItemPorperty
            // 
            this.SHOW_c1toolBar_ItemPorperty.AutoSize = false;
            this.SHOW_c1toolBar_ItemPorperty.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.SHOW_c1toolBar_ItemPorperty.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.SHOW_c1toolBar_ItemPorperty.CommandHolder = null;
            this.SHOW_c1toolBar_ItemPorperty.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_ItemPorperty});
            this.SHOW_c1toolBar_ItemPorperty.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SHOW_c1toolBar_ItemPorperty.Horizontal = false;
            this.SHOW_c1toolBar_ItemPorperty.Location = new System.Drawing.Point(0, 0);
            this.SHOW_c1toolBar_ItemPorperty.Movable = false;
            this.SHOW_c1toolBar_ItemPorperty.Name = "SHOW_c1toolBar_ItemPorperty";
            this.SHOW_c1toolBar_ItemPorperty.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.SHOW_c1toolBar_ItemPorperty.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1toolBar_ItemPorperty.Text = "tool";
            // 
            // SHOW_c1CommandLink_ItemPorperty
            // 
            this.SHOW_c1CommandLink_ItemPorperty.ButtonLook = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.SHOW_c1CommandLink_ItemPorperty.Command = this.SHOW_COMM_ITEM;
            // 
            // SHOW_c1Page_BasePrice
            // 
            this.SHOW_c1Page_BasePrice.Controls.Add(this.SHOW_c1ToolBar_BasePrice);
            this.SHOW_c1Page_BasePrice.ImageIndex = -1;
            this.SHOW_c1Page_BasePrice.Location = new System.Drawing.Point(0, 48);
            this.SHOW_c1Page_BasePrice.Name = "SHOW_c1Page_BasePrice";
            this.SHOW_c1Page_BasePrice.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1Page_BasePrice.TabIndex = 5;
            this.SHOW_c1Page_BasePrice.Text = "基础价格";
            // 
            // SHOW_c1ToolBar_BasePrice
            // 
            this.SHOW_c1ToolBar_BasePrice.AutoSize = false;
            this.SHOW_c1ToolBar_BasePrice.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.SHOW_c1ToolBar_BasePrice.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.SHOW_c1ToolBar_BasePrice.ButtonLookVert = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.SHOW_c1ToolBar_BasePrice.CommandHolder = null;
            this.SHOW_c1ToolBar_BasePrice.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_MANUAL,
            this.SHOW_c1CommandLinkMaterialDrive,
            this.SHOW_c1CommandLink_Material,
            this.SHOW_c1CommandLink_DFS,
            this.SHOW_c1CommandLinkMACHINE,
            this.SHOW_c1CommandLink_SSL,
            this.SHOW_c1CommandLink_SSLPRICE,
            this.SHOW_c1CommandLinkASSORT,
            this.SHOW_c1CommandLink_SBDrive});
            this.SHOW_c1ToolBar_BasePrice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SHOW_c1ToolBar_BasePrice.Horizontal = false;
            this.SHOW_c1ToolBar_BasePrice.Location = new System.Drawing.Point(0, 0);
            this.SHOW_c1ToolBar_BasePrice.Movable = false;
            this.SHOW_c1ToolBar_BasePrice.Name = "SHOW_c1ToolBar_BasePrice";
            this.SHOW_c1ToolBar_BasePrice.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1ToolBar_BasePrice.Text = "Page1";
            // 
            // SHOW_c1CommandLink_MANUAL
            // 
            this.SHOW_c1CommandLink_MANUAL.ButtonLook = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.SHOW_c1CommandLink_MANUAL.Command = this.SHOW_COMM_MANNUAL;
            // 
            // SHOW_c1CommandLinkMaterialDrive
            // 
            this.SHOW_c1CommandLinkMaterialDrive.Command = this.SHOW_COMM_MATERIAL_DRIVE;
            this.SHOW_c1CommandLinkMaterialDrive.SortOrder = 1;
            // 
            // SHOW_c1CommandLink_Material
            // 
            this.SHOW_c1CommandLink_Material.Command = this.SHOW_COMM_MATERIAL;
            this.SHOW_c1CommandLink_Material.SortOrder = 2;
            // 
            // SHOW_c1CommandLink_DFS
            // 
            this.SHOW_c1CommandLink_DFS.Command = this.SHOW_COMM_DFS;
            this.SHOW_c1CommandLink_DFS.SortOrder = 3;
            // 
            // SHOW_c1CommandLinkMACHINE
            // 
            this.SHOW_c1CommandLinkMACHINE.Command = this.SHOW_COMM_MACHINE;
            this.SHOW_c1CommandLinkMACHINE.SortOrder = 4;
            // 
            // SHOW_c1CommandLink_SSL
            // 
            this.SHOW_c1CommandLink_SSL.Command = this.SHOW_COMM_SSL;
            this.SHOW_c1CommandLink_SSL.SortOrder = 5;
            // 
            // SHOW_c1CommandLink_SSLPRICE
            // 
            this.SHOW_c1CommandLink_SSLPRICE.Command = this.SHOW_COMM_SSLPRICE;
            this.SHOW_c1CommandLink_SSLPRICE.SortOrder = 6;
            // 
            // SHOW_c1CommandLinkASSORT
            // 
            this.SHOW_c1CommandLinkASSORT.Command = this.SHOW_COMM_ASSORT;
            this.SHOW_c1CommandLinkASSORT.SortOrder = 7;
            // 
            // SHOW_c1CommandLink_SBDrive
            // 
            this.SHOW_c1CommandLink_SBDrive.Command = this.SHOW_COMM_SBDrive;
            this.SHOW_c1CommandLink_SBDrive.SortOrder = 8;
            // 
            // SHOW_c1Page_Price
            // 
            this.SHOW_c1Page_Price.Controls.Add(this.SHOW_c1ToolBar_Price);
            this.SHOW_c1Page_Price.ImageIndex = -1;
            this.SHOW_c1Page_Price.Location = new System.Drawing.Point(0, 72);
            this.SHOW_c1Page_Price.Name = "SHOW_c1Page_Price";
            this.SHOW_c1Page_Price.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1Page_Price.TabIndex = 6;
            this.SHOW_c1Page_Price.Text = "工程单价";
            // 
            // SHOW_c1ToolBar_Price
            // 
            this.SHOW_c1ToolBar_Price.AutoSize = false;
            this.SHOW_c1ToolBar_Price.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.SHOW_c1ToolBar_Price.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.SHOW_c1ToolBar_Price.ButtonLookVert = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.SHOW_c1ToolBar_Price.CommandHolder = null;
            this.SHOW_c1ToolBar_Price.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLinkPRICE_C,
            this.SHOW_c1CommandLinkPRICE_F,
            this.SHOW_c1CommandLinkPRICESEMI,
            this.SHOW_c1CommandLink_FECHFEE,
            this.SHOW_c1CommandLinkAPPENDRATION});
            this.SHOW_c1ToolBar_Price.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SHOW_c1ToolBar_Price.Horizontal = false;
            this.SHOW_c1ToolBar_Price.Location = new System.Drawing.Point(0, 0);
            this.SHOW_c1ToolBar_Price.Movable = false;
            this.SHOW_c1ToolBar_Price.Name = "SHOW_c1ToolBar_Price";
            this.SHOW_c1ToolBar_Price.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1ToolBar_Price.Text = "Page5";
            // 
            // SHOW_c1CommandLinkPRICE_C
            // 
            this.SHOW_c1CommandLinkPRICE_C.Command = this.SHOW_COMM_PRICE_C;
            // 
            // SHOW_c1CommandLinkPRICE_F
            // 
            this.SHOW_c1CommandLinkPRICE_F.Command = this.SHOW_COMM_PRICE_F;
            this.SHOW_c1CommandLinkPRICE_F.SortOrder = 1;
            // 
            // SHOW_c1CommandLinkPRICESEMI
            // 
            this.SHOW_c1CommandLinkPRICESEMI.Command = this.SHOW_COMM_PRICESEMI;
            this.SHOW_c1CommandLinkPRICESEMI.SortOrder = 2;
            // 
            // SHOW_c1CommandLink_FECHFEE
            // 
            this.SHOW_c1CommandLink_FECHFEE.Command = this.SHOW_COMM_FECHFEE;
            this.SHOW_c1CommandLink_FECHFEE.SortOrder = 3;
            // 
            // SHOW_c1CommandLinkAPPENDRATION
            // 
            this.SHOW_c1CommandLinkAPPENDRATION.Command = this.SHOW_COMM_APPENDRATION;
            this.SHOW_c1CommandLinkAPPENDRATION.SortOrder = 4;
            // 
            // SHOW_c1Page_Engineer
            // 
            this.SHOW_c1Page_Engineer.Controls.Add(this.SHOW_c1ToolBar_Engineer);
            this.SHOW_c1Page_Engineer.ImageIndex = -1;
            this.SHOW_c1Page_Engineer.Location = new System.Drawing.Point(0, 96);
            this.SHOW_c1Page_Engineer.Name = "SHOW_c1Page_Engineer";
            this.SHOW_c1Page_Engineer.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1Page_Engineer.TabIndex = 7;
            this.SHOW_c1Page_Engineer.Text = "分部概算";
            // 
            // SHOW_c1ToolBar_Engineer
            // 
            this.SHOW_c1ToolBar_Engineer.AutoSize = false;
            this.SHOW_c1ToolBar_Engineer.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.SHOW_c1ToolBar_Engineer.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.SHOW_c1ToolBar_Engineer.ButtonLookVert = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.SHOW_c1ToolBar_Engineer.CommandHolder = null;
            this.SHOW_c1ToolBar_Engineer.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_ASSIST,
            this.SHOW_c1CommandLink_Constuct,
            this.SHOW_c1CommandLink5_Env,
            this.SHOW_c1CommandLink_Fix_JD,
            this.SHOW_c1CommandLink_Fix_JS,
            this.SHOW_c1CommandLink_ASSIST_SL,
            this.SHOW_c1CommandLink_DEPENDSL});
            this.SHOW_c1ToolBar_Engineer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SHOW_c1ToolBar_Engineer.Horizontal = false;
            this.SHOW_c1ToolBar_Engineer.Location = new System.Drawing.Point(0, 0);
            this.SHOW_c1ToolBar_Engineer.Movable = false;
            this.SHOW_c1ToolBar_Engineer.Name = "SHOW_c1ToolBar_Engineer";
            this.SHOW_c1ToolBar_Engineer.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1ToolBar_Engineer.Text = "Page6";
            // 
            // SHOW_c1CommandLink_ASSIST
            // 
            this.SHOW_c1CommandLink_ASSIST.Command = this.SHOW_COMM_ASSIST;
            // 
            // SHOW_c1CommandLink_Constuct
            // 
            this.SHOW_c1CommandLink_Constuct.Command = this.SHOW_COMM_Constuct;
            this.SHOW_c1CommandLink_Constuct.SortOrder = 1;
            // 
            // SHOW_c1CommandLink5_Env
            // 
            this.SHOW_c1CommandLink5_Env.Command = this.SHOW_COMM_Env;
            this.SHOW_c1CommandLink5_Env.SortOrder = 2;
            // 
            // SHOW_c1CommandLink_Fix_JD
            // 
            this.SHOW_c1CommandLink_Fix_JD.Command = this.SHOW_COMM_Fix_JD;
            this.SHOW_c1CommandLink_Fix_JD.SortOrder = 3;
            // 
            // SHOW_c1CommandLink_Fix_JS
            // 
            this.SHOW_c1CommandLink_Fix_JS.Command = this.SHOW_COMM_Fix_JS;
            this.SHOW_c1CommandLink_Fix_JS.SortOrder = 4;
            // 
            // SHOW_c1CommandLink_ASSIST_SL
            // 
            this.SHOW_c1CommandLink_ASSIST_SL.Command = this.SHOW_COMM_ASSIST_SL;
            this.SHOW_c1CommandLink_ASSIST_SL.SortOrder = 5;
            // 
            // SHOW_c1CommandLink_DEPENDSL
            // 
            this.SHOW_c1CommandLink_DEPENDSL.Command = this.SHOW_COMM_DEPENDSL;
            this.SHOW_c1CommandLink_DEPENDSL.SortOrder = 6;
            // 
            // SHOW_c1Page_PeopleMove
            // 
            this.SHOW_c1Page_PeopleMove.Controls.Add(this.c1ToolBar1);
            this.SHOW_c1Page_PeopleMove.ImageIndex = -1;
            this.SHOW_c1Page_PeopleMove.Location = new System.Drawing.Point(0, 120);
            this.SHOW_c1Page_PeopleMove.Name = "SHOW_c1Page_PeopleMove";
            this.SHOW_c1Page_PeopleMove.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1Page_PeopleMove.TabIndex = 11;
            this.SHOW_c1Page_PeopleMove.Text = "建设征地和移民安置补偿";
            // 
            // c1ToolBar1
            // 
            this.c1ToolBar1.AutoSize = false;
            this.c1ToolBar1.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.c1ToolBar1.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.c1ToolBar1.ButtonLookVert = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.c1ToolBar1.CommandHolder = this.c1CmdHolderItem;
            this.c1ToolBar1.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_PEOPLEMOVE});
            this.c1ToolBar1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.c1ToolBar1.Horizontal = false;
            this.c1ToolBar1.Location = new System.Drawing.Point(0, 0);
            this.c1ToolBar1.Movable = false;
            this.c1ToolBar1.Name = "c1ToolBar1";
            this.c1ToolBar1.Size = new System.Drawing.Size(152, 206);
            this.c1ToolBar1.Text = "Page1";
            // 
            // SHOW_c1CommandLink_PEOPLEMOVE
            // 
            this.SHOW_c1CommandLink_PEOPLEMOVE.Command = this.SHOW_COMM_PEOPLEMOVE;
            // 
            // SHOW_c1OutPage_DependFee
            // 
            this.SHOW_c1OutPage_DependFee.Controls.Add(this.SHOW_c1ToolBar_DEPEND);
            this.SHOW_c1OutPage_DependFee.ImageIndex = -1;
            this.SHOW_c1OutPage_DependFee.Location = new System.Drawing.Point(0, 144);
            this.SHOW_c1OutPage_DependFee.Name = "SHOW_c1OutPage_DependFee";
            this.SHOW_c1OutPage_DependFee.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1OutPage_DependFee.TabIndex = 12;
            this.SHOW_c1OutPage_DependFee.Text = "独立费用";
            // 
            // SHOW_c1ToolBar_DEPEND
            // 
            this.SHOW_c1ToolBar_DEPEND.AutoSize = false;
            this.SHOW_c1ToolBar_DEPEND.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.SHOW_c1ToolBar_DEPEND.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.SHOW_c1ToolBar_DEPEND.ButtonLookVert = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.SHOW_c1ToolBar_DEPEND.CommandHolder = this.c1CmdHolderItem;
            this.SHOW_c1ToolBar_DEPEND.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_DEPEND});
            this.SHOW_c1ToolBar_DEPEND.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SHOW_c1ToolBar_DEPEND.Horizontal = false;
            this.SHOW_c1ToolBar_DEPEND.Location = new System.Drawing.Point(0, 0);
            this.SHOW_c1ToolBar_DEPEND.Movable = false;
            this.SHOW_c1ToolBar_DEPEND.Name = "SHOW_c1ToolBar_DEPEND";
            this.SHOW_c1ToolBar_DEPEND.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1ToolBar_DEPEND.Text = "Page2";
            // 
            // SHOW_c1CommandLink_DEPEND
            // 
            this.SHOW_c1CommandLink_DEPEND.Command = this.SHOW_COMM_DEPEND;
            // 
            // SHOW_c1OutPage_ALLGYS
            // 
            this.SHOW_c1OutPage_ALLGYS.Controls.Add(this.c1ToolBar3);
            this.SHOW_c1OutPage_ALLGYS.ImageIndex = -1;
            this.SHOW_c1OutPage_ALLGYS.Location = new System.Drawing.Point(0, 168);
            this.SHOW_c1OutPage_ALLGYS.Name = "SHOW_c1OutPage_ALLGYS";
            this.SHOW_c1OutPage_ALLGYS.Size = new System.Drawing.Size(152, 206);
            this.SHOW_c1OutPage_ALLGYS.TabIndex = 13;
            this.SHOW_c1OutPage_ALLGYS.Text = "概算汇总";
            // 
            // c1ToolBar3
            // 
            this.c1ToolBar3.AutoSize = false;
            this.c1ToolBar3.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.c1ToolBar3.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.c1ToolBar3.ButtonLookVert = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.c1ToolBar3.CommandHolder = this.c1CmdHolderItem;
            this.c1ToolBar3.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_GysYear,
            this.SHOW_c1CommandLink_CashMove,
            this.SHOW_c1CommandLink_EV_SL,
            this.SHOW_c1CommandLink_ALLGys});
            this.c1ToolBar3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.c1ToolBar3.Horizontal = false;
            this.c1ToolBar3.Location = new System.Drawing.Point(0, 0);
            this.c1ToolBar3.Movable = false;
            this.c1ToolBar3.Name = "c1ToolBar3";
            this.c1ToolBar3.Size = new System.Drawing.Size(152, 206);
            this.c1ToolBar3.Text = "Page1";
            // 
            // SHOW_c1CommandLink_GysYear
            // 
            this.SHOW_c1CommandLink_GysYear.Command = this.SHOW_COMM_GysYear;
            // 
            // SHOW_c1CommandLink_CashMove
            // 
            this.SHOW_c1CommandLink_CashMove.Command = this.SHOW_COMM_CashMove;
            this.SHOW_c1CommandLink_CashMove.SortOrder = 1;
            // 
            // SHOW_c1CommandLink_EV_SL
            // 
            this.SHOW_c1CommandLink_EV_SL.Command = this.SHOW_COMM_EV_SL;
            this.SHOW_c1CommandLink_EV_SL.SortOrder = 2;
            // 
            // SHOW_c1CommandLink_ALLGys
            // 
            this.SHOW_c1CommandLink_ALLGys.Command = this.SHOW_COMM_ALLGYS;
            this.SHOW_c1CommandLink_ALLGys.SortOrder = 3;
            // 
            // SHOW_c1OutPage_Report
            // 
            this.SHOW_c1OutPage_Report.Controls.Add(this.c1ToolBar2);
            this.SHOW_c1OutPage_Report.ImageIndex = -1;
            this.SHOW_c1OutPage_Report.Location = new System.Drawing.Point(0, 192);
            this.SHOW_c1OutPage_Report.Name = "SHOW_c1OutPage_Report";
            this.SHOW_c1OutPage_Report.Size = new System.Drawing.Size(152, 182);
            this.SHOW_c1OutPage_Report.TabIndex = 14;
            this.SHOW_c1OutPage_Report.Text = "报表输出";
            // 
            // c1ToolBar2
            // 
            this.c1ToolBar2.AutoSize = false;
            this.c1ToolBar2.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.c1ToolBar2.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Horizontal;
            this.c1ToolBar2.ButtonLookVert = ((C1.Win.C1Command.ButtonLookFlags)((C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image)));
            this.c1ToolBar2.CommandHolder = this.c1CmdHolderItem;
            this.c1ToolBar2.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_REPORT});
            this.c1ToolBar2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.c1ToolBar2.Horizontal = false;
            this.c1ToolBar2.Location = new System.Drawing.Point(0, 0);
            this.c1ToolBar2.Movable = false;
            this.c1ToolBar2.Name = "c1ToolBar2";
            this.c1ToolBar2.Size = new System.Drawing.Size(152, 182);
            this.c1ToolBar2.Text = "Page1";
            // 
            // SHOW_c1CommandLink_REPORT
            // 
            this.SHOW_c1CommandLink_REPORT.Command = this.SHOW_COMM_REPORT;
            // 
            // lblPageName
            // 
            this.lblPageName.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblPageName.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lblPageName.Location = new System.Drawing.Point(0, 40);
            this.lblPageName.Name = "lblPageName";
            this.lblPageName.Size = new System.Drawing.Size(888, 24);
            this.lblPageName.TabIndex = 8;
            this.lblPageName.Text = "项目属性设置";
            this.lblPageName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // gbx_SHOW_Left
            // 
            this.gbx_SHOW_Left.Dock = System.Windows.Forms.DockStyle.Top;
            this.gbx_SHOW_Left.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.gbx_SHOW_Left.Location = new System.Drawing.Point(152, 64);
            this.gbx_SHOW_Left.Name = "gbx_SHOW_Left";
            this.gbx_SHOW_Left.Size = new System.Drawing.Size(736, 2);
            this.gbx_SHOW_Left.TabIndex = 11;
            this.gbx_SHOW_Left.TabStop = false;
            // 
            // FormItem
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(888, 462);
            this.Controls.Add(this.gbx_SHOW_Left);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.SHOW_c1LeftList);
            this.Controls.Add(this.lblPageName);
            this.Controls.Add(this.labelReadOnly);
            this.Controls.Add(this.c1MainMenuItem);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormItem";
            this.Text = "FormItem";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormItem_Closing);
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.SHOW_c1LeftList)).EndInit();
            this.SHOW_c1LeftList.ResumeLayout(false);
            this.SHOW_c1PageItem.ResumeLayout(false);
            this.SHOW_c1Page_BasePrice.ResumeLayout(false);
            this.SHOW_c1Page_Price.ResumeLayout(false);
            this.SHOW_c1Page_Engineer.ResumeLayout(false);
            this.SHOW_c1Page_PeopleMove.ResumeLayout(false);
            this.SHOW_c1OutPage_DependFee.ResumeLayout(false);
            this.SHOW_c1OutPage_ALLGYS.ResumeLayout(false);
            this.SHOW_c1OutPage_Report.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

	}
}
