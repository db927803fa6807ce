/*
 * Builds the whole project window by hand: a top menu, a hidden read-only banner, a left outlook
 * bar, a caption with a thin rule beneath it, and a six-page tab control that fills the rest.
 * Every command is registered in one command holder. Menus and toolbars never hold commands
 * directly; they show them through links. Each command's Click event is wired to a handler method
 * of FormItem. The method first creates all objects, then begins initialization and suspends
 * layout, sets properties section by section, adds the top-level controls to the form, and finally
 * ends initialization and resumes layout.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;



using Application=System.Windows.Forms.Application;
using Button=System.Windows.Forms.Button;
using MessageBox=System.Windows.Forms.MessageBox;
using IDataObject=System.Windows.Forms.IDataObject;
using DataFormats	=System.Windows.Forms.DataFormats	;
using Control=System.Windows.Forms.Control;
using DataGridViewCell=System.Windows.Forms.DataGridViewCell;
using Binding=System.Windows.Forms.Binding;
using DragEventArgs=System.Windows.Forms.DragEventArgs;
using KeyPressEventArgs=System.Windows.Forms.KeyPressEventArgs;
using KeyEventArgs=System.Windows.Forms.KeyEventArgs;
using ImageList=System.Windows.Forms.ImageList;
using CheckBox=System.Windows.Forms.CheckBox;
using ComboBox=System.Windows.Forms.ComboBox;
using NumericUpDown=System.Windows.Forms.NumericUpDown;
using ToolBar=System.Windows.Forms.ToolBar;

using System.Data.SqlClient;
using ZalbeRex;

namespace ZalbeRex
{
	/// <summary>
	/// 项目类
	/// </summary>
	public partial class FormItem :  BaseForm
	{
		//
		// 以下方法不能使用Visual Studio 图形编辑器对其进行修改。
		// 请使用代码编辑器修改此方法的内容。
		//
		private void InitializeComponentSL() 
		{
            // Resource keys such as "ITEM_Func_Current.Image" and "$this.Icon" are looked up in
            // the resources compiled for FormItem, so renaming a command or the form means
            // renaming its resource entry too, or GetObject returns null.
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormItem));
			// This method is edited by hand, not by the designer, so every control created here
			// must also be declared as a field and finished in the matching section below.
			c1MainMenuItem = new C1.Win.C1Command.C1MainMenu();
			// Every object is stored in a field of the form rather than a local, so handlers
			// elsewhere in FormItem can still reach these menus, pages and labels after this
			// method returns.
			c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();
			// ITEM_PRJ, ITEM_VIEW and ITEM_Func are command menus: commands whose own CommandLinks
			// form a submenu, which is how the three top-level menu entries get their drop-down
			// items.
			ITEM_PRJ = new C1.Win.C1Command.C1CommandMenu();
			// A link is one placement of a command on a menu or toolbar. Placement settings such
			// as Delimiter, SortOrder and MergeOrder sit on the link, while text, image and Click
			// handler sit on the command, so each kind of change belongs in a different place.
			c1CommandLink2 = new C1.Win.C1Command.C1CommandLink();
			c1CommandItemUser = new C1.Win.C1Command.C1Command();
			c1LinkPrjClose = new C1.Win.C1Command.C1CommandLink();
			ITEM_PRJ_Close = new C1.Win.C1Command.C1Command();
			c1CommandLink3 = new C1.Win.C1Command.C1CommandLink();
			ITEM_COMPARE = new C1.Win.C1Command.C1Command();
			ITEM_PRJ_SaveAs = new C1.Win.C1Command.C1Command();
			ITEM_VIEW = new C1.Win.C1Command.C1CommandMenu();
			c1LinkViewTittle = new C1.Win.C1Command.C1CommandLink();
			ITEM_VIEW_Tittle = new C1.Win.C1Command.C1Command();
			ITEM_Func = new C1.Win.C1Command.C1CommandMenu();
			c1LinkFuncComputeOne = new C1.Win.C1Command.C1CommandLink();
			ITEM_Func_Current = new C1.Win.C1Command.C1Command();
			c1LinkItemFuncComputeAll = new C1.Win.C1Command.C1CommandLink();
			ITEM_Func_All = new C1.Win.C1Command.C1Command();
			c1LinkRefresh = new C1.Win.C1Command.C1CommandLink();
			Item_Func_Refresh = new C1.Win.C1Command.C1Command();
			// The 29 SHOW_COMM commands created from here on are the buttons of the left outlook
			// bar. Each one is placed on exactly one of its eight toolbars through a link of its
			// own.
			SHOW_COMM_ITEM = new C1.Win.C1Command.C1Command();
			SHOW_COMM_MANNUAL = new C1.Win.C1Command.C1Command();
			SHOW_COMM_MATERIAL = new C1.Win.C1Command.C1Command();
			SHOW_COMM_MATERIAL_DRIVE = new C1.Win.C1Command.C1Command();
			SHOW_COMM_PEOPLEMOVE = new C1.Win.C1Command.C1Command();
			SHOW_COMM_DEPEND = new C1.Win.C1Command.C1Command();
			SHOW_COMM_PRICE_C = new C1.Win.C1Command.C1Command();
			SHOW_COMM_PRICE_F = new C1.Win.C1Command.C1Command();
			SHOW_COMM_ASSIST = new C1.Win.C1Command.C1Command();
			SHOW_COMM_Constuct = new C1.Win.C1Command.C1Command();
			SHOW_COMM_REPORT = new C1.Win.C1Command.C1Command();
			SHOW_COMM_GysYear = new C1.Win.C1Command.C1Command();
			SHOW_COMM_DFS = new C1.Win.C1Command.C1Command();
			SHOW_COMM_MACHINE = new C1.Win.C1Command.C1Command();
			SHOW_COMM_SSL = new C1.Win.C1Command.C1Command();
			SHOW_COMM_SSLPRICE = new C1.Win.C1Command.C1Command();
			SHOW_COMM_ASSORT = new C1.Win.C1Command.C1Command();
			SHOW_COMM_SBDrive = new C1.Win.C1Command.C1Command();
			SHOW_COMM_PRICESEMI = new C1.Win.C1Command.C1Command();
			SHOW_COMM_FECHFEE = new C1.Win.C1Command.C1Command();
			SHOW_COMM_APPENDRATION = new C1.Win.C1Command.C1Command();
			SHOW_COMM_Env = new C1.Win.C1Command.C1Command();
			SHOW_COMM_Fix_JD = new C1.Win.C1Command.C1Command();
			SHOW_COMM_Fix_JS = new C1.Win.C1Command.C1Command();
			SHOW_COMM_CashMove = new C1.Win.C1Command.C1Command();
			SHOW_COMM_ALLGYS = new C1.Win.C1Command.C1Command();
			SHOW_COMM_ASSIST_SL = new C1.Win.C1Command.C1Command();
			SHOW_COMM_DEPENDSL = new C1.Win.C1Command.C1Command();
			SHOW_COMM_EV_SL = new C1.Win.C1Command.C1Command();
			// c1CommandLink1, c1LinkView and c1LinkFunc are the top-level entries of the main
			// menu, pointing at the project, view and compute command menus respectively.
			c1CommandLink1 = new C1.Win.C1Command.C1CommandLink();
			c1LinkView = new C1.Win.C1Command.C1CommandLink();
			c1LinkFunc = new C1.Win.C1Command.C1CommandLink();
			// The tab control and its pages come from the Crownwood Magic library, not from
			// System.Windows.Forms, so properties such as Title, Selected and HideTabsMode belong
			// to that library's types.
			tabControl = new Crownwood.Magic.Controls.TabControl();
			PagePrjAttribute = new Crownwood.Magic.Controls.TabPage();
			PageBasePrice = new Crownwood.Magic.Controls.TabPage();
			PageEngineerPrice = new Crownwood.Magic.Controls.TabPage();
			PageFbgs = new Crownwood.Magic.Controls.TabPage();
			PageTotalGs = new Crownwood.Magic.Controls.TabPage();
			PageReport = new Crownwood.Magic.Controls.TabPage();
			labelReadOnly = new System.Windows.Forms.Label();
			// The outlook bar holds eight C1OutPage pages. Each page contains a single vertical
			// C1ToolBar, whose links are created right after it.
			SHOW_c1LeftList = new C1.Win.C1Command.C1OutBar();
			SHOW_c1PageItem = new C1.Win.C1Command.C1OutPage();
			SHOW_c1toolBar_ItemPorperty = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLink_ItemPorperty = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1Page_BasePrice = new C1.Win.C1Command.C1OutPage();
			SHOW_c1ToolBar_BasePrice = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLink_MANUAL = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLinkMaterialDrive = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_Material = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_DFS = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLinkMACHINE = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_SSL = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_SSLPRICE = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLinkASSORT = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_SBDrive = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1Page_Price = new C1.Win.C1Command.C1OutPage();
			SHOW_c1ToolBar_Price = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLinkPRICE_C = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLinkPRICE_F = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLinkPRICESEMI = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_FECHFEE = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLinkAPPENDRATION = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1Page_Engineer = new C1.Win.C1Command.C1OutPage();
			SHOW_c1ToolBar_Engineer = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLink_ASSIST = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_Constuct = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink5_Env = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_Fix_JD = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_Fix_JS = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_ASSIST_SL = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_DEPENDSL = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1Page_PeopleMove = new C1.Win.C1Command.C1OutPage();
			// Despite their numbered names, c1ToolBar1, c1ToolBar3 and c1ToolBar2 belong to the
			// resettlement, summary and report pages respectively.
			c1ToolBar1 = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLink_PEOPLEMOVE = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1OutPage_DependFee = new C1.Win.C1Command.C1OutPage();
			SHOW_c1ToolBar_DEPEND = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLink_DEPEND = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1OutPage_ALLGYS = new C1.Win.C1Command.C1OutPage();
			c1ToolBar3 = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLink_GysYear = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_CashMove = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_EV_SL = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1CommandLink_ALLGys = new C1.Win.C1Command.C1CommandLink();
			SHOW_c1OutPage_Report = new C1.Win.C1Command.C1OutPage();
			c1ToolBar2 = new C1.Win.C1Command.C1ToolBar();
			SHOW_c1CommandLink_REPORT = new C1.Win.C1Command.C1CommandLink();
			// lblPageName and gbx_SHOW_Left sit between the outlook bar and the tab control,
			// forming the caption row and the rule beneath it.
			lblPageName = new System.Windows.Forms.Label();
			gbx_SHOW_Left = new System.Windows.Forms.GroupBox();
			((System.ComponentModel.ISupportInitialize)(c1CmdHolderItem)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(SHOW_c1LeftList)).BeginInit();
			// Each SuspendLayout here is paired with a ResumeLayout at the end of the method, so
			// child pages are not laid out repeatedly while their properties are still being set.
			SHOW_c1LeftList.SuspendLayout();
			SHOW_c1PageItem.SuspendLayout();
			SHOW_c1Page_BasePrice.SuspendLayout();
			SHOW_c1Page_Price.SuspendLayout();
			SHOW_c1Page_Engineer.SuspendLayout();
			SHOW_c1Page_PeopleMove.SuspendLayout();
			SHOW_c1OutPage_DependFee.SuspendLayout();
			SHOW_c1OutPage_ALLGYS.SuspendLayout();
			SHOW_c1OutPage_Report.SuspendLayout();
			// The form's own layout is suspended last and resumed last, so docking for its six
			// top-level children is worked out together after every child is configured.
			this.SuspendLayout();
			// 
			// c1MainMenuItem
			// 
			c1MainMenuItem.CommandHolder = c1CmdHolderItem;
			// The order of this array is the order inside this menu alone; the MergeOrder values
			// (project 1, view 2, compute 3) decide where the menus land when this menu is merged
			// into a parent window's menu.
			c1MainMenuItem.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            c1LinkView,
            c1CommandLink1,
            c1LinkFunc});
			// Docking at the top with a height of 19 is what places the banner at y = 19 below it.
			c1MainMenuItem.Dock = System.Windows.Forms.DockStyle.Top;
			c1MainMenuItem.Location = new System.Drawing.Point(0, 0);
			c1MainMenuItem.Name = "c1MainMenuItem";
			c1MainMenuItem.Size = new System.Drawing.Size(888, 19);
			c1MainMenuItem.Text = "c1MainMenu1";
			// 
			// c1CmdHolderItem
			// 
			c1CmdHolderItem.Commands.Add(ITEM_PRJ);
			// A command has to be registered with the holder before any link on a menu or toolbar
			// can show it, so a new command needs an entry in this list.
			c1CmdHolderItem.Commands.Add(ITEM_PRJ_SaveAs);
			// Registration order in the holder has no effect on screen; where a command appears,
			// and in what order, is set by the links that reference it.
			c1CmdHolderItem.Commands.Add(ITEM_PRJ_Close);
			c1CmdHolderItem.Commands.Add(ITEM_VIEW);
			c1CmdHolderItem.Commands.Add(ITEM_VIEW_Tittle);
			c1CmdHolderItem.Commands.Add(ITEM_Func);
			c1CmdHolderItem.Commands.Add(ITEM_Func_Current);
			c1CmdHolderItem.Commands.Add(ITEM_Func_All);
			c1CmdHolderItem.Commands.Add(Item_Func_Refresh);
			c1CmdHolderItem.Commands.Add(c1CommandItemUser);
			c1CmdHolderItem.Commands.Add(ITEM_COMPARE);
			// The outlook-bar commands are registered in the same holder as the menu commands, so
			// this one holder owns every command of the form.
			c1CmdHolderItem.Commands.Add(SHOW_COMM_ITEM);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_MANNUAL);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_MATERIAL);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_MATERIAL_DRIVE);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_PEOPLEMOVE);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_DEPEND);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_PRICE_C);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_PRICE_F);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_ASSIST);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_Constuct);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_REPORT);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_GysYear);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_DFS);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_MACHINE);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_SSL);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_SSLPRICE);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_ASSORT);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_SBDrive);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_PRICESEMI);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_FECHFEE);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_APPENDRATION);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_Env);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_Fix_JD);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_Fix_JS);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_CashMove);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_ALLGYS);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_ASSIST_SL);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_DEPENDSL);
			c1CmdHolderItem.Commands.Add(SHOW_COMM_EV_SL);
			// The form owns the holder, so the commands live and are disposed with this window.
			c1CmdHolderItem.Owner = this;
			c1CmdHolderItem.SmoothImages = false;
			// 
			// ITEM_PRJ
			// 
			ITEM_PRJ.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            c1CommandLink2,
            c1LinkPrjClose,
            c1CommandLink3});
			ITEM_PRJ.Name = "ITEM_PRJ";
			// The ampersand marks the access key: P in 项目(&P) is underlined, and Alt+P opens this
			// menu.
			ITEM_PRJ.Text = "项目(&P)";
			// 
			// c1CommandLink2
			// 
			c1CommandLink2.Command = c1CommandItemUser;
			// Delimiter draws a separator line above this entry inside the project menu.
			c1CommandLink2.Delimiter = true;
			// MergeOrder 4 and 5 place project users and project comparison just ahead of entries
			// with higher numbers, such as closing at 12, when this menu is merged with another.
			c1CommandLink2.MergeOrder = 4;
			// MergeItems means that, when this menu is merged into another, an entry here and an
			// entry there with the same MergeOrder are combined into one entry instead of both
			// being shown.
			c1CommandLink2.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// c1CommandItemUser
			// 
			c1CommandItemUser.Name = "c1CommandItemUser";
			c1CommandItemUser.Text = "项目用户";
			// Choosing project users from the menu runs c1CommandItemUser_Click on this form. The
			// handler is attached to the command, so any other link to the same command would run
			// it too.
			c1CommandItemUser.Click += new C1.Win.C1Command.ClickEventHandler(this.c1CommandItemUser_Click);
			// 
			// c1LinkPrjClose
			// 
			c1LinkPrjClose.Command = ITEM_PRJ_Close;
			c1LinkPrjClose.MergeOrder = 12;
			c1LinkPrjClose.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// ITEM_PRJ_Close
			// 
			ITEM_PRJ_Close.ImageIndex = 4;
			ITEM_PRJ_Close.Name = "ITEM_PRJ_Close";
			// &C is also the access key of 计算当前(&C), but the two live in different submenus, so
			// Alt+C is resolved inside whichever menu is open.
			ITEM_PRJ_Close.Text = "关闭(&C)";
			ITEM_PRJ_Close.Click += new C1.Win.C1Command.ClickEventHandler(this.ITEM_PRJ_Close_Click);
			// 
			// c1CommandLink3
			// 
			c1CommandLink3.Command = ITEM_COMPARE;
			c1CommandLink3.MergeOrder = 5;
			c1CommandLink3.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// SortOrder only orders the link among its siblings in the same menu; it does not
			// affect merging.
			c1CommandLink3.SortOrder = 1;
			// 
			// ITEM_COMPARE
			// 
			ITEM_COMPARE.Name = "ITEM_COMPARE";
			ITEM_COMPARE.Text = "项目比选";
			// Comparison's SortOrder of 1 is above the default 0 kept by project users and
			// closing, so it is listed after both of them.
			ITEM_COMPARE.Click += new C1.Win.C1Command.ClickEventHandler(this.ITEM_COMPARE_Click);
			// 
			// ITEM_PRJ_SaveAs
			// 
			ITEM_PRJ_SaveAs.ImageIndex = 3;
			ITEM_PRJ_SaveAs.Name = "ITEM_PRJ_SaveAs";
			// &S gives Save As the Alt+S access key, and ImageIndex 3 selects its icon by
			// position, in the same way as closing.
			ITEM_PRJ_SaveAs.Text = "另存为(&S)";
			// 
			// ITEM_VIEW
			// 
			ITEM_VIEW.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            c1LinkViewTittle});
			// The view menu has a single entry, the title toggle, reached through
			// c1LinkViewTittle.
			ITEM_VIEW.Name = "ITEM_VIEW";
			ITEM_VIEW.Text = "视图(&V)";
			// 
			// c1LinkViewTittle
			// 
			c1LinkViewTittle.Command = ITEM_VIEW_Tittle;
			// This MergeOrder 3 is compared only with other entries inside the view submenu, so it
			// does not clash with the compute menu's MergeOrder 3 at the top level.
			c1LinkViewTittle.MergeOrder = 3;
			c1LinkViewTittle.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// ITEM_VIEW_Tittle
			// 
			ITEM_VIEW_Tittle.Checked = true;
			ITEM_VIEW_Tittle.Name = "ITEM_VIEW_Tittle";
			// &L makes L the access key of the title entry within the view menu.
			ITEM_VIEW_Tittle.Text = "标题(&L)";
			// 
			// ITEM_Func
			// 
			ITEM_Func.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            c1LinkFuncComputeOne,
            c1LinkItemFuncComputeAll,
            c1LinkRefresh});
			ITEM_Func.Name = "ITEM_Func";
			// The compute menu lists compute current, compute all and refresh, in SortOrder 0, 1
			// and 2.
			ITEM_Func.Text = "计算(&F)";
			// 
			// c1LinkFuncComputeOne
			// 
			c1LinkFuncComputeOne.Command = ITEM_Func_Current;
			// 
			// ITEM_Func_Current
			// 
			ITEM_Func_Current.Image = ((System.Drawing.Image)(resources.GetObject("ITEM_Func_Current.Image")));
			ITEM_Func_Current.Name = "ITEM_Func_Current";
			ITEM_Func_Current.Text = "计算当前(&C)";
			// 
			// c1LinkItemFuncComputeAll
			// 
			c1LinkItemFuncComputeAll.Command = ITEM_Func_All;
			c1LinkItemFuncComputeAll.SortOrder = 1;
			// 
			// ITEM_Func_All
			// 
			ITEM_Func_All.Image = ((System.Drawing.Image)(resources.GetObject("ITEM_Func_All.Image")));
			ITEM_Func_All.Name = "ITEM_Func_All";
			ITEM_Func_All.Text = "计算全部(&A)";
			// 
			// c1LinkRefresh
			// 
			c1LinkRefresh.AlwaysRecent = true;
			// Showing both text and image keeps the refresh entry readable in menus and on
			// toolbars alike.
			c1LinkRefresh.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			c1LinkRefresh.Command = Item_Func_Refresh;
			// The separator splits refresh from the two compute commands above it.
			c1LinkRefresh.Delimiter = true;
			c1LinkRefresh.SortOrder = 2;
			// 
			// Item_Func_Refresh
			// 
			Item_Func_Refresh.Image = ((System.Drawing.Image)(resources.GetObject("Item_Func_Refresh.Image")));
			Item_Func_Refresh.Name = "Item_Func_Refresh";
			// 刷新 has no access key, unlike the two compute entries above it.
			Item_Func_Refresh.Text = "刷新";
			// 
			// SHOW_COMM_ITEM
			// 
			SHOW_COMM_ITEM.Name = "SHOW_COMM_ITEM";
			SHOW_COMM_ITEM.Text = "项目属性";
			// The first three outlook-bar commands route to handlers named PAGE_COMM_…_Click,
			// while the rest use SHOW_COMM_…_Click, so a search for a handler must try both
			// prefixes.
			SHOW_COMM_ITEM.Click += new C1.Win.C1Command.ClickEventHandler(this.PAGE_COMM_ITEM_Click);
			// 
			// SHOW_COMM_MANNUAL
			// 
			SHOW_COMM_MANNUAL.Name = "SHOW_COMM_MANNUAL";
			SHOW_COMM_MANNUAL.Text = "人工";
			SHOW_COMM_MANNUAL.Click += new C1.Win.C1Command.ClickEventHandler(this.PAGE_COMM_MANNUAL_Click);
			// 
			// SHOW_COMM_MATERIAL
			// 
			SHOW_COMM_MATERIAL.Name = "SHOW_COMM_MATERIAL";
			SHOW_COMM_MATERIAL.Text = "材料";
			SHOW_COMM_MATERIAL.Click += new C1.Win.C1Command.ClickEventHandler(this.PAGE_COMM_MATERIAL_Click);
			// 
			// SHOW_COMM_MATERIAL_DRIVE
			// 
			SHOW_COMM_MATERIAL_DRIVE.Name = "SHOW_COMM_MATERIAL_DRIVE";
			SHOW_COMM_MATERIAL_DRIVE.Text = "材料运杂费";
			SHOW_COMM_MATERIAL_DRIVE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_MATERIAL_DRIVE_Click);
			// 
			// SHOW_COMM_PEOPLEMOVE
			// 
			SHOW_COMM_PEOPLEMOVE.Name = "SHOW_COMM_PEOPLEMOVE";
			// The command text is shorter than the outlook page title 建设征地和移民安置补偿 set further
			// down; the two strings are set separately, so changing one leaves the other as it
			// was.
			SHOW_COMM_PEOPLEMOVE.Text = "建设征地和移民安置";
			SHOW_COMM_PEOPLEMOVE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PEOPLEMOVE_Click);
			// 
			// SHOW_COMM_DEPEND
			// 
			SHOW_COMM_DEPEND.Name = "SHOW_COMM_DEPEND";
			// Two commands carry the text 独立费用: this one, on its own outlook page, and
			// SHOW_COMM_DEPENDSL, on the sub-estimate page. They have separate Click handlers, so
			// the same caption leads to different code depending on where it is clicked.
			SHOW_COMM_DEPEND.Text = "独立费用";
			SHOW_COMM_DEPEND.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_DEPEND_Click);
			// 
			// SHOW_COMM_PRICE_C
			// 
			SHOW_COMM_PRICE_C.Name = "SHOW_COMM_PRICE_C";
			SHOW_COMM_PRICE_C.Text = "建筑工程单价";
			SHOW_COMM_PRICE_C.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PRICE_C_Click);
			// 
			// SHOW_COMM_PRICE_F
			// 
			SHOW_COMM_PRICE_F.Name = "SHOW_COMM_PRICE_F";
			SHOW_COMM_PRICE_F.Text = "安装工程单价";
			SHOW_COMM_PRICE_F.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PRICE_F_Click);
			// 
			// SHOW_COMM_ASSIST
			// 
			SHOW_COMM_ASSIST.Name = "SHOW_COMM_ASSIST";
			SHOW_COMM_ASSIST.Text = "施工辅助工程";
			SHOW_COMM_ASSIST.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ASSIST_Click);
			// 
			// SHOW_COMM_Constuct
			// 
			SHOW_COMM_Constuct.Name = "SHOW_COMM_Constuct";
			SHOW_COMM_Constuct.Text = "建筑工程";
			SHOW_COMM_Constuct.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Constuct_Click);
			// 
			// SHOW_COMM_REPORT
			// 
			SHOW_COMM_REPORT.Name = "SHOW_COMM_REPORT";
			// 报表输出 is used three times: for this command, for the report outlook page and for the
			// PageReport tab.
			SHOW_COMM_REPORT.Text = "报表输出";
			SHOW_COMM_REPORT.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_REPORT_Click);
			// 
			// SHOW_COMM_GysYear
			// 
			SHOW_COMM_GysYear.Name = "SHOW_COMM_GysYear";
			SHOW_COMM_GysYear.Text = "分年度投资";
			SHOW_COMM_GysYear.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_GysYear_Click);
			// 
			// SHOW_COMM_DFS
			// 
			SHOW_COMM_DFS.Name = "SHOW_COMM_DFS";
			SHOW_COMM_DFS.Text = "电风水";
			SHOW_COMM_DFS.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_DFS_Click);
			// 
			// SHOW_COMM_MACHINE
			// 
			SHOW_COMM_MACHINE.Name = "SHOW_COMM_MACHINE";
			SHOW_COMM_MACHINE.Text = "机械";
			SHOW_COMM_MACHINE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_MACHINE_Click);
			// 
			// SHOW_COMM_SSL
			// 
			SHOW_COMM_SSL.Name = "SHOW_COMM_SSL";
			// SHOW_COMM_SSL and SHOW_COMM_SSLPRICE have similar captions, 砂石料工序单价 and 砂石料, but
			// they are separate commands with separate handlers and separate buttons on the
			// base-price page.
			SHOW_COMM_SSL.Text = "砂石料工序单价";
			SHOW_COMM_SSL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_SSL_Click);
			// 
			// SHOW_COMM_SSLPRICE
			// 
			SHOW_COMM_SSLPRICE.Name = "SHOW_COMM_SSLPRICE";
			SHOW_COMM_SSLPRICE.Text = "砂石料";
			SHOW_COMM_SSLPRICE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_SSLPRICE_Click);
			// 
			// SHOW_COMM_ASSORT
			// 
			SHOW_COMM_ASSORT.Name = "SHOW_COMM_ASSORT";
			SHOW_COMM_ASSORT.Text = "配合比";
			SHOW_COMM_ASSORT.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ASSORT_Click);
			// 
			// SHOW_COMM_SBDrive
			// 
			SHOW_COMM_SBDrive.Name = "SHOW_COMM_SBDrive";
			SHOW_COMM_SBDrive.Text = "设备运杂费";
			SHOW_COMM_SBDrive.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_SBDrive_Click);
			// 
			// SHOW_COMM_PRICESEMI
			// 
			SHOW_COMM_PRICESEMI.Name = "SHOW_COMM_PRICESEMI";
			SHOW_COMM_PRICESEMI.Text = "中间单价";
			SHOW_COMM_PRICESEMI.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_PRICESEMI_Click);
			// 
			// SHOW_COMM_FECHFEE
			// 
			SHOW_COMM_FECHFEE.Name = "SHOW_COMM_FECHFEE";
			SHOW_COMM_FECHFEE.Text = "取费管理";
			SHOW_COMM_FECHFEE.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_FECHFEE_Click);
			// 
			// SHOW_COMM_APPENDRATION
			// 
			SHOW_COMM_APPENDRATION.Name = "SHOW_COMM_APPENDRATION";
			SHOW_COMM_APPENDRATION.Text = "补充定额";
			SHOW_COMM_APPENDRATION.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_APPENDRATION_Click);
			// 
			// SHOW_COMM_Env
			// 
			SHOW_COMM_Env.Name = "SHOW_COMM_Env";
			SHOW_COMM_Env.Text = "环境保护和水土保持";
			SHOW_COMM_Env.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Env_Click);
			// 
			// SHOW_COMM_Fix_JD
			// 
			SHOW_COMM_Fix_JD.Name = "SHOW_COMM_Fix_JD";
			SHOW_COMM_Fix_JD.Text = "机电设备安装工程";
			SHOW_COMM_Fix_JD.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Fix_JD_Click);
			// 
			// SHOW_COMM_Fix_JS
			// 
			SHOW_COMM_Fix_JS.Name = "SHOW_COMM_Fix_JS";
			SHOW_COMM_Fix_JS.Text = "金属结构安装工程";
			SHOW_COMM_Fix_JS.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_Fix_JS_Click);
			// 
			// SHOW_COMM_CashMove
			// 
			SHOW_COMM_CashMove.Name = "SHOW_COMM_CashMove";
			SHOW_COMM_CashMove.Text = "资金流量";
			SHOW_COMM_CashMove.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_CashMove_Click);
			// 
			// SHOW_COMM_ALLGYS
			// 
			SHOW_COMM_ALLGYS.Name = "SHOW_COMM_ALLGYS";
			// 工程总概算 is the last button of the summary page, at SortOrder 3.
			SHOW_COMM_ALLGYS.Text = "工程总概算";
			SHOW_COMM_ALLGYS.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ALLGYS_Click);
			// 
			// SHOW_COMM_ASSIST_SL
			// 
			SHOW_COMM_ASSIST_SL.Name = "SHOW_COMM_ASSIST_SL";
			SHOW_COMM_ASSIST_SL.Text = "施工临时工程";
			SHOW_COMM_ASSIST_SL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_ASSIST_SL_Click);
			// 
			// SHOW_COMM_DEPENDSL
			// 
			SHOW_COMM_DEPENDSL.Name = "SHOW_COMM_DEPENDSL";
			SHOW_COMM_DEPENDSL.Text = "独立费用";
			SHOW_COMM_DEPENDSL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_DEPENDSL_Click);
			// 
			// SHOW_COMM_EV_SL
			// 
			SHOW_COMM_EV_SL.Name = "SHOW_COMM_EV_SL";
			SHOW_COMM_EV_SL.Text = "移民环境投资";
			SHOW_COMM_EV_SL.Click += new C1.Win.C1Command.ClickEventHandler(this.SHOW_COMM_EV_SL_Click);
			// 
			// c1CommandLink1
			// 
			c1CommandLink1.Command = ITEM_PRJ;
			c1CommandLink1.MergeOrder = 1;
			c1CommandLink1.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// c1LinkView
			// 
			c1LinkView.Command = ITEM_VIEW;
			c1LinkView.MergeOrder = 2;
			c1LinkView.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
			// 
			// c1LinkFunc
			// 
			c1LinkFunc.Command = ITEM_Func;
			// SortOrder 2 places compute after the project and view entries, which keep the
			// default SortOrder 0.
			c1LinkFunc.MergeOrder = 3;
			c1LinkFunc.SortOrder = 2;
			// 
			// tabControl
			// 
			this.tabControl.BoldSelectedPage = true;
			// With Dock set to Fill, the Location below is overwritten at layout time; the tab
			// control gets whatever space the top and left docked controls leave.
			this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
			// ShowAlways keeps the tab strip drawn at all times rather than hiding it in some
			// cases.
			this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
			this.tabControl.Location = new System.Drawing.Point(152, 66);
			// Multiline lets the six tab headers wrap onto more rows when the width is too small,
			// and ShowArrows adds scroll arrows to the strip.
			this.tabControl.Multiline = true;
			this.tabControl.Name = "tabControl";
			this.tabControl.PositionTop = true;
			// SelectedIndex 3 and SelectedTab must point at the same page: PageFbgs is the fourth
			// entry, index 3, of the AddRange below. Reordering the pages means changing both.
			this.tabControl.SelectedIndex = 3;
			this.tabControl.SelectedTab = PageFbgs;
			this.tabControl.ShowArrows = true;
			// The size follows from the docking: width 888 − 152 = 736 and height 462 − 66 = 396.
			// Each page is 371 high, which leaves 25 pixels for the tab strip.
			this.tabControl.Size = new System.Drawing.Size(736, 396);
			this.tabControl.TabIndex = 3;
			// The order of this array is the order of the tabs on screen, and it fixes the index
			// used by SelectedIndex above.
			this.tabControl.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            PagePrjAttribute,
            PageBasePrice,
            PageEngineerPrice,
            PageFbgs,
            PageTotalGs,
            PageReport});
			// The handler is attached after SelectedIndex and SelectedTab are set, so those
			// initial assignments do not run tabControl_SelectionChanged; only later changes of
			// the selected tab do.
			this.tabControl.SelectionChanged += new System.EventHandler(this.tabControl_SelectionChanged);
			// 
			// PagePrjAttribute
			// 
			this.PagePrjAttribute.ImageIndex = 5;
			this.PagePrjAttribute.Location = new System.Drawing.Point(0, 0);
			this.PagePrjAttribute.Name = "PagePrjAttribute";
			// Only PageFbgs leaves Selected at its default, which matches it being the selected
			// tab.
			this.PagePrjAttribute.Selected = false;
			// All six pages share 736 × 371. Their Location of 0,0 is relative to the tab
			// control's page area, not to the form.
			this.PagePrjAttribute.Size = new System.Drawing.Size(736, 371);
			this.PagePrjAttribute.TabIndex = 0;
			this.PagePrjAttribute.Title = "项目属性";
			// 
			// PageBasePrice
			// 
			this.PageBasePrice.Location = new System.Drawing.Point(0, 0);
			this.PageBasePrice.Name = "PageBasePrice";
			this.PageBasePrice.Selected = false;
			this.PageBasePrice.Size = new System.Drawing.Size(736, 371);
			// These TabIndex values (0, 12, 13, 10, 11, 14) do not follow the tab order; the page
			// order comes from the AddRange call, not from TabIndex.
			this.PageBasePrice.TabIndex = 12;
			this.PageBasePrice.Title = "基础价格";
			// 
			// PageEngineerPrice
			// 
			this.PageEngineerPrice.Location = new System.Drawing.Point(0, 0);
			this.PageEngineerPrice.Name = "PageEngineerPrice";
			this.PageEngineerPrice.Selected = false;
			this.PageEngineerPrice.Size = new System.Drawing.Size(736, 371);
			this.PageEngineerPrice.TabIndex = 13;
			this.PageEngineerPrice.Title = "工程单价";
			// 
			// PageFbgs
			// 
			this.PageFbgs.Location = new System.Drawing.Point(0, 0);
			this.PageFbgs.Name = "PageFbgs";
			this.PageFbgs.Size = new System.Drawing.Size(736, 371);
			this.PageFbgs.TabIndex = 10;
			this.PageFbgs.Title = "分部概算";
			// 
			// PageTotalGs
			// 
			this.PageTotalGs.Location = new System.Drawing.Point(0, 0);
			this.PageTotalGs.Name = "PageTotalGs";
			this.PageTotalGs.Selected = false;
			this.PageTotalGs.Size = new System.Drawing.Size(736, 371);
			this.PageTotalGs.TabIndex = 11;
			this.PageTotalGs.Title = "概算汇总";
			// 
			// PageReport
			// 
			this.PageReport.Location = new System.Drawing.Point(0, 0);
			this.PageReport.Name = "PageReport";
			this.PageReport.Selected = false;
			this.PageReport.Size = new System.Drawing.Size(736, 371);
			this.PageReport.TabIndex = 14;
			this.PageReport.Title = "报表输出";
			// 
			// labelReadOnly
			// 
			this.labelReadOnly.BackColor = System.Drawing.Color.Gold;
			// Docked at the top, the banner stretches across the full 888-pixel form width and
			// sits directly under the 19-pixel menu.
			this.labelReadOnly.Dock = System.Windows.Forms.DockStyle.Top;
			// Character set 134 is the Windows GB2312 set, needed so the 宋体 face renders the
			// Chinese text in this label.
			this.labelReadOnly.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((Byte)(134)));
			// Lime text on a Gold background is the banner's look whenever it is made visible.
			this.labelReadOnly.ForeColor = System.Drawing.Color.Lime;
			this.labelReadOnly.Location = new System.Drawing.Point(0, 19);
			this.labelReadOnly.Name = "labelReadOnly";
			this.labelReadOnly.Size = new System.Drawing.Size(888, 21);
			this.labelReadOnly.TabIndex = 6;
			this.labelReadOnly.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// The read-only banner starts hidden. While hidden, a docked control takes no space,
			// so the controls below move up by its 21-pixel height.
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
			// The outlook bar docks left at a width of 152, which is why lblPageName,
			// gbx_SHOW_Left and tabControl all start at x = 152.
			this.SHOW_c1LeftList.Dock = System.Windows.Forms.DockStyle.Left;
			this.SHOW_c1LeftList.Location = new System.Drawing.Point(0, 40);
			// Office2003 sets the painting style of the page titles and toolbars in the bar.
			this.SHOW_c1LeftList.LookAndFeel = C1.Win.C1Command.LookAndFeelEnum.Office2003;
			this.SHOW_c1LeftList.Name = "SHOW_c1LeftList";
			// Each page title is 24 pixels high, so page n starts at y = 24 × (n + 1): 24, 48, 72,
			// up to 192 for the eighth page. The page body is 422 − 8 × 24 = 230 pixels.
			this.SHOW_c1LeftList.PageTitleHeight = 24;
			this.SHOW_c1LeftList.RightToLeft = System.Windows.Forms.RightToLeft.No;
			// Index 0 opens the bar on the project-attribute page when the form is shown.
			this.SHOW_c1LeftList.SelectedIndex = 0;
			this.SHOW_c1LeftList.Size = new System.Drawing.Size(152, 422);
			this.SHOW_c1LeftList.Text = "c1OutBar1";
			// 
			// SHOW_c1PageItem
			// 
			this.SHOW_c1PageItem.Controls.Add(this.SHOW_c1toolBar_ItemPorperty);
			// An ImageIndex of -1 means no image is drawn in the page header.
			this.SHOW_c1PageItem.ImageIndex = -1;
			this.SHOW_c1PageItem.Location = new System.Drawing.Point(0, 24);
			this.SHOW_c1PageItem.Name = "SHOW_c1PageItem";
			this.SHOW_c1PageItem.Size = new System.Drawing.Size(152, 230);
			// The outlook pages' TabIndex values 0, 5, 6, 7, 11, 12, 13 and 14 are not
			// consecutive; their on-screen order comes from the add order and the Locations.
			this.SHOW_c1PageItem.TabIndex = 0;
			this.SHOW_c1PageItem.Text = "项目属性";
			// 
			// SHOW_c1toolBar_ItemPorperty
			// 
			this.SHOW_c1toolBar_ItemPorperty.AutoSize = false;
			// Near alignment puts the buttons at the start of the toolbar instead of centring
			// them.
			this.SHOW_c1toolBar_ItemPorperty.ButtonAlign = System.Drawing.StringAlignment.Near;
			// IconsLeft draws each button's image to the left of its text.
			this.SHOW_c1toolBar_ItemPorperty.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			this.SHOW_c1toolBar_ItemPorperty.CommandHolder = null;
			this.SHOW_c1toolBar_ItemPorperty.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_ItemPorperty});
			// Dock Fill makes the toolbar take the page's whole 152 × 230 body, the same size
			// stated below.
			this.SHOW_c1toolBar_ItemPorperty.Dock = System.Windows.Forms.DockStyle.Fill;
			// Horizontal = false stacks the buttons vertically, which the outlook bar pages need;
			// ButtonLayoutVert and ButtonLookVert apply only in this orientation.
			this.SHOW_c1toolBar_ItemPorperty.Horizontal = false;
			this.SHOW_c1toolBar_ItemPorperty.Location = new System.Drawing.Point(0, 0);
			// Movable = false keeps the user from dragging the toolbar out of its page.
			this.SHOW_c1toolBar_ItemPorperty.Movable = false;
			this.SHOW_c1toolBar_ItemPorperty.Name = "SHOW_c1toolBar_ItemPorperty";
			this.SHOW_c1toolBar_ItemPorperty.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.SHOW_c1toolBar_ItemPorperty.Size = new System.Drawing.Size(152, 230);
			// The Text values of these toolbars (tool, Page1, Page2, Page5, Page6) are not unique;
			// Name is what identifies each one.
			this.SHOW_c1toolBar_ItemPorperty.Text = "tool";
			// 
			// SHOW_c1CommandLink_ItemPorperty
			// 
			this.SHOW_c1CommandLink_ItemPorperty.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.SHOW_c1CommandLink_ItemPorperty.Command = SHOW_COMM_ITEM;
			// 
			// SHOW_c1Page_BasePrice
			// 
			this.SHOW_c1Page_BasePrice.Controls.Add(this.SHOW_c1ToolBar_BasePrice);
			this.SHOW_c1Page_BasePrice.ImageIndex = -1;
			this.SHOW_c1Page_BasePrice.Location = new System.Drawing.Point(0, 48);
			this.SHOW_c1Page_BasePrice.Name = "SHOW_c1Page_BasePrice";
			this.SHOW_c1Page_BasePrice.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1Page_BasePrice.TabIndex = 5;
			// 基础价格 matches the title of PageBasePrice. Outlook pages and tabs share captions for
			// project attributes, base prices, unit prices, sub-estimates, summary and reports;
			// the resettlement and independent-cost pages have no tab with the same caption.
			this.SHOW_c1Page_BasePrice.Text = "基础价格";
			// 
			// SHOW_c1ToolBar_BasePrice
			// 
			this.SHOW_c1ToolBar_BasePrice.AutoSize = false;
			this.SHOW_c1ToolBar_BasePrice.ButtonAlign = System.Drawing.StringAlignment.Near;
			this.SHOW_c1ToolBar_BasePrice.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			// ButtonLookVert on the toolbar gives every link on it both text and image while the
			// toolbar stands vertically.
			this.SHOW_c1ToolBar_BasePrice.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.SHOW_c1ToolBar_BasePrice.CommandHolder = null;
			// The base-price buttons appear in the order of their SortOrder values, 0 for labour
			// up to 8 for equipment transport, so a new link needs a SortOrder that fits this
			// sequence.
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
			this.SHOW_c1ToolBar_BasePrice.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1ToolBar_BasePrice.Text = "Page1";
			// 
			// SHOW_c1CommandLink_MANUAL
			// 
			this.SHOW_c1CommandLink_MANUAL.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.SHOW_c1CommandLink_MANUAL.Command = SHOW_COMM_MANNUAL;
			// 
			// SHOW_c1CommandLinkMaterialDrive
			// 
			this.SHOW_c1CommandLinkMaterialDrive.Command = SHOW_COMM_MATERIAL_DRIVE;
			this.SHOW_c1CommandLinkMaterialDrive.SortOrder = 1;
			// 
			// SHOW_c1CommandLink_Material
			// 
			this.SHOW_c1CommandLink_Material.Command = SHOW_COMM_MATERIAL;
			this.SHOW_c1CommandLink_Material.SortOrder = 2;
			// 
			// SHOW_c1CommandLink_DFS
			// 
			this.SHOW_c1CommandLink_DFS.Command = SHOW_COMM_DFS;
			this.SHOW_c1CommandLink_DFS.SortOrder = 3;
			// 
			// SHOW_c1CommandLinkMACHINE
			// 
			this.SHOW_c1CommandLinkMACHINE.Command = SHOW_COMM_MACHINE;
			this.SHOW_c1CommandLinkMACHINE.SortOrder = 4;
			// 
			// SHOW_c1CommandLink_SSL
			// 
			this.SHOW_c1CommandLink_SSL.Command = SHOW_COMM_SSL;
			this.SHOW_c1CommandLink_SSL.SortOrder = 5;
			// 
			// SHOW_c1CommandLink_SSLPRICE
			// 
			this.SHOW_c1CommandLink_SSLPRICE.Command = SHOW_COMM_SSLPRICE;
			this.SHOW_c1CommandLink_SSLPRICE.SortOrder = 6;
			// 
			// SHOW_c1CommandLinkASSORT
			// 
			this.SHOW_c1CommandLinkASSORT.Command = SHOW_COMM_ASSORT;
			this.SHOW_c1CommandLinkASSORT.SortOrder = 7;
			// 
			// SHOW_c1CommandLink_SBDrive
			// 
			this.SHOW_c1CommandLink_SBDrive.Command = SHOW_COMM_SBDrive;
			// SBDrive, at SortOrder 8, is the ninth and last button; with nine buttons this is the
			// fullest outlook page.
			this.SHOW_c1CommandLink_SBDrive.SortOrder = 8;
			// 
			// SHOW_c1Page_Price
			// 
			this.SHOW_c1Page_Price.Controls.Add(this.SHOW_c1ToolBar_Price);
			this.SHOW_c1Page_Price.ImageIndex = -1;
			this.SHOW_c1Page_Price.Location = new System.Drawing.Point(0, 72);
			this.SHOW_c1Page_Price.Name = "SHOW_c1Page_Price";
			this.SHOW_c1Page_Price.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1Page_Price.TabIndex = 6;
			// SHOW_c1Page_Price carries the caption 工程单价 of PageEngineerPrice, while
			// SHOW_c1Page_Engineer below carries 分部概算 of PageFbgs, so the field names do not line
			// up with the tab names.
			this.SHOW_c1Page_Price.Text = "工程单价";
			// 
			// SHOW_c1ToolBar_Price
			// 
			this.SHOW_c1ToolBar_Price.AutoSize = false;
			this.SHOW_c1ToolBar_Price.ButtonAlign = System.Drawing.StringAlignment.Near;
			this.SHOW_c1ToolBar_Price.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			this.SHOW_c1ToolBar_Price.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.SHOW_c1ToolBar_Price.CommandHolder = null;
			// The buttons follow SortOrder 0 to 4. The first link leaves SortOrder at its default,
			// which puts it at the top.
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
			this.SHOW_c1ToolBar_Price.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1ToolBar_Price.Text = "Page5";
			// 
			// SHOW_c1CommandLinkPRICE_C
			// 
			this.SHOW_c1CommandLinkPRICE_C.Command = SHOW_COMM_PRICE_C;
			// 
			// SHOW_c1CommandLinkPRICE_F
			// 
			this.SHOW_c1CommandLinkPRICE_F.Command = SHOW_COMM_PRICE_F;
			this.SHOW_c1CommandLinkPRICE_F.SortOrder = 1;
			// 
			// SHOW_c1CommandLinkPRICESEMI
			// 
			this.SHOW_c1CommandLinkPRICESEMI.Command = SHOW_COMM_PRICESEMI;
			this.SHOW_c1CommandLinkPRICESEMI.SortOrder = 2;
			// 
			// SHOW_c1CommandLink_FECHFEE
			// 
			this.SHOW_c1CommandLink_FECHFEE.Command = SHOW_COMM_FECHFEE;
			this.SHOW_c1CommandLink_FECHFEE.SortOrder = 3;
			// 
			// SHOW_c1CommandLinkAPPENDRATION
			// 
			this.SHOW_c1CommandLinkAPPENDRATION.Command = SHOW_COMM_APPENDRATION;
			// Supplementary quotas close the unit-price page at SortOrder 4, the fifth of its five
			// buttons.
			this.SHOW_c1CommandLinkAPPENDRATION.SortOrder = 4;
			// 
			// SHOW_c1Page_Engineer
			// 
			this.SHOW_c1Page_Engineer.Controls.Add(this.SHOW_c1ToolBar_Engineer);
			this.SHOW_c1Page_Engineer.ImageIndex = -1;
			this.SHOW_c1Page_Engineer.Location = new System.Drawing.Point(0, 96);
			this.SHOW_c1Page_Engineer.Name = "SHOW_c1Page_Engineer";
			this.SHOW_c1Page_Engineer.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1Page_Engineer.TabIndex = 7;
			this.SHOW_c1Page_Engineer.Text = "分部概算";
			// 
			// SHOW_c1ToolBar_Engineer
			// 
			this.SHOW_c1ToolBar_Engineer.AutoSize = false;
			this.SHOW_c1ToolBar_Engineer.ButtonAlign = System.Drawing.StringAlignment.Near;
			this.SHOW_c1ToolBar_Engineer.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			this.SHOW_c1ToolBar_Engineer.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.SHOW_c1ToolBar_Engineer.CommandHolder = null;
			// The sub-estimate links run from SortOrder 0 for construction auxiliary works through
			// 6 for independent costs.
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
			this.SHOW_c1ToolBar_Engineer.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1ToolBar_Engineer.Text = "Page6";
			// 
			// SHOW_c1CommandLink_ASSIST
			// 
			this.SHOW_c1CommandLink_ASSIST.Command = SHOW_COMM_ASSIST;
			// 
			// SHOW_c1CommandLink_Constuct
			// 
			this.SHOW_c1CommandLink_Constuct.Command = SHOW_COMM_Constuct;
			this.SHOW_c1CommandLink_Constuct.SortOrder = 1;
			// 
			// SHOW_c1CommandLink5_Env
			// 
			this.SHOW_c1CommandLink5_Env.Command = SHOW_COMM_Env;
			this.SHOW_c1CommandLink5_Env.SortOrder = 2;
			// 
			// SHOW_c1CommandLink_Fix_JD
			// 
			this.SHOW_c1CommandLink_Fix_JD.Command = SHOW_COMM_Fix_JD;
			this.SHOW_c1CommandLink_Fix_JD.SortOrder = 3;
			// 
			// SHOW_c1CommandLink_Fix_JS
			// 
			this.SHOW_c1CommandLink_Fix_JS.Command = SHOW_COMM_Fix_JS;
			this.SHOW_c1CommandLink_Fix_JS.SortOrder = 4;
			// 
			// SHOW_c1CommandLink_ASSIST_SL
			// 
			this.SHOW_c1CommandLink_ASSIST_SL.Command = SHOW_COMM_ASSIST_SL;
			this.SHOW_c1CommandLink_ASSIST_SL.SortOrder = 5;
			// 
			// SHOW_c1CommandLink_DEPENDSL
			// 
			this.SHOW_c1CommandLink_DEPENDSL.Command = SHOW_COMM_DEPENDSL;
			// DEPENDSL, at SortOrder 6, is the last of the seven sub-estimate buttons.
			this.SHOW_c1CommandLink_DEPENDSL.SortOrder = 6;
			// 
			// SHOW_c1Page_PeopleMove
			// 
			this.SHOW_c1Page_PeopleMove.Controls.Add(this.c1ToolBar1);
			this.SHOW_c1Page_PeopleMove.ImageIndex = -1;
			this.SHOW_c1Page_PeopleMove.Location = new System.Drawing.Point(0, 120);
			this.SHOW_c1Page_PeopleMove.Name = "SHOW_c1Page_PeopleMove";
			this.SHOW_c1Page_PeopleMove.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1Page_PeopleMove.TabIndex = 11;
			// The page title adds 补偿 to the command caption 建设征地和移民安置, so the page heading and its
			// one button read differently.
			this.SHOW_c1Page_PeopleMove.Text = "建设征地和移民安置补偿";
			// 
			// c1ToolBar1
			// 
			this.c1ToolBar1.AutoSize = false;
			this.c1ToolBar1.ButtonAlign = System.Drawing.StringAlignment.Near;
			this.c1ToolBar1.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			this.c1ToolBar1.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			// This toolbar and the three after it name c1CmdHolderItem as their holder, while the
			// first four pages leave CommandHolder null; in both cases their links point at
			// commands registered in c1CmdHolderItem above.
			this.c1ToolBar1.CommandHolder = this.c1CmdHolderItem;
			this.c1ToolBar1.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_PEOPLEMOVE});
			this.c1ToolBar1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.c1ToolBar1.Horizontal = false;
			this.c1ToolBar1.Location = new System.Drawing.Point(0, 0);
			this.c1ToolBar1.Movable = false;
			this.c1ToolBar1.Name = "c1ToolBar1";
			this.c1ToolBar1.Size = new System.Drawing.Size(152, 230);
			this.c1ToolBar1.Text = "Page1";
			// 
			// SHOW_c1CommandLink_PEOPLEMOVE
			// 
			this.SHOW_c1CommandLink_PEOPLEMOVE.Command = SHOW_COMM_PEOPLEMOVE;
			// 
			// SHOW_c1OutPage_DependFee
			// 
			this.SHOW_c1OutPage_DependFee.Controls.Add(this.SHOW_c1ToolBar_DEPEND);
			this.SHOW_c1OutPage_DependFee.ImageIndex = -1;
			this.SHOW_c1OutPage_DependFee.Location = new System.Drawing.Point(0, 144);
			this.SHOW_c1OutPage_DependFee.Name = "SHOW_c1OutPage_DependFee";
			this.SHOW_c1OutPage_DependFee.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1OutPage_DependFee.TabIndex = 12;
			this.SHOW_c1OutPage_DependFee.Text = "独立费用";
			// 
			// SHOW_c1ToolBar_DEPEND
			// 
			this.SHOW_c1ToolBar_DEPEND.AutoSize = false;
			this.SHOW_c1ToolBar_DEPEND.ButtonAlign = System.Drawing.StringAlignment.Near;
			this.SHOW_c1ToolBar_DEPEND.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			this.SHOW_c1ToolBar_DEPEND.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.SHOW_c1ToolBar_DEPEND.CommandHolder = this.c1CmdHolderItem;
			this.SHOW_c1ToolBar_DEPEND.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_DEPEND});
			this.SHOW_c1ToolBar_DEPEND.Dock = System.Windows.Forms.DockStyle.Fill;
			this.SHOW_c1ToolBar_DEPEND.Horizontal = false;
			this.SHOW_c1ToolBar_DEPEND.Location = new System.Drawing.Point(0, 0);
			this.SHOW_c1ToolBar_DEPEND.Movable = false;
			this.SHOW_c1ToolBar_DEPEND.Name = "SHOW_c1ToolBar_DEPEND";
			this.SHOW_c1ToolBar_DEPEND.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1ToolBar_DEPEND.Text = "Page2";
			// 
			// SHOW_c1CommandLink_DEPEND
			// 
			this.SHOW_c1CommandLink_DEPEND.Command = SHOW_COMM_DEPEND;
			// 
			// SHOW_c1OutPage_ALLGYS
			// 
			this.SHOW_c1OutPage_ALLGYS.Controls.Add(this.c1ToolBar3);
			this.SHOW_c1OutPage_ALLGYS.ImageIndex = -1;
			// y = 168 makes this the seventh page, just above the report page at 192.
			this.SHOW_c1OutPage_ALLGYS.Location = new System.Drawing.Point(0, 168);
			this.SHOW_c1OutPage_ALLGYS.Name = "SHOW_c1OutPage_ALLGYS";
			this.SHOW_c1OutPage_ALLGYS.Size = new System.Drawing.Size(152, 230);
			this.SHOW_c1OutPage_ALLGYS.TabIndex = 13;
			this.SHOW_c1OutPage_ALLGYS.Text = "概算汇总";
			// 
			// c1ToolBar3
			// 
			this.c1ToolBar3.AutoSize = false;
			this.c1ToolBar3.ButtonAlign = System.Drawing.StringAlignment.Near;
			this.c1ToolBar3.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			this.c1ToolBar3.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.c1ToolBar3.CommandHolder = this.c1CmdHolderItem;
			// The summary buttons are ordered annual investment, cash flow, migration and
			// environment investment, then the overall estimate, by SortOrder 0 to 3.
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
			this.c1ToolBar3.Size = new System.Drawing.Size(152, 230);
			this.c1ToolBar3.Text = "Page1";
			// 
			// SHOW_c1CommandLink_GysYear
			// 
			this.SHOW_c1CommandLink_GysYear.Command = SHOW_COMM_GysYear;
			// 
			// SHOW_c1CommandLink_CashMove
			// 
			this.SHOW_c1CommandLink_CashMove.Command = SHOW_COMM_CashMove;
			this.SHOW_c1CommandLink_CashMove.SortOrder = 1;
			// 
			// SHOW_c1CommandLink_EV_SL
			// 
			this.SHOW_c1CommandLink_EV_SL.Command = SHOW_COMM_EV_SL;
			this.SHOW_c1CommandLink_EV_SL.SortOrder = 2;
			// 
			// SHOW_c1CommandLink_ALLGys
			// 
			this.SHOW_c1CommandLink_ALLGys.Command = SHOW_COMM_ALLGYS;
			this.SHOW_c1CommandLink_ALLGys.SortOrder = 3;
			// 
			// SHOW_c1OutPage_Report
			// 
			this.SHOW_c1OutPage_Report.Controls.Add(this.c1ToolBar2);
			this.SHOW_c1OutPage_Report.ImageIndex = -1;
			// At y = 192 the report page is the eighth and last title in the bar.
			this.SHOW_c1OutPage_Report.Location = new System.Drawing.Point(0, 192);
			this.SHOW_c1OutPage_Report.Name = "SHOW_c1OutPage_Report";
			// The report page and its toolbar are 206 pixels high, 24 less than the other pages'
			// 230.
			this.SHOW_c1OutPage_Report.Size = new System.Drawing.Size(152, 206);
			this.SHOW_c1OutPage_Report.TabIndex = 14;
			this.SHOW_c1OutPage_Report.Text = "报表输出";
			// 
			// c1ToolBar2
			// 
			this.c1ToolBar2.AutoSize = false;
			this.c1ToolBar2.ButtonAlign = System.Drawing.StringAlignment.Near;
			this.c1ToolBar2.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.IconsLeft;
			this.c1ToolBar2.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text | C1.Win.C1Command.ButtonLookFlags.Image;
			this.c1ToolBar2.CommandHolder = this.c1CmdHolderItem;
			this.c1ToolBar2.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.SHOW_c1CommandLink_REPORT});
			this.c1ToolBar2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.c1ToolBar2.Horizontal = false;
			this.c1ToolBar2.Location = new System.Drawing.Point(0, 0);
			this.c1ToolBar2.Movable = false;
			this.c1ToolBar2.Name = "c1ToolBar2";
			// The toolbar height matches its page's 206 pixels, so the stated size agrees with
			// what Dock Fill produces.
			this.c1ToolBar2.Size = new System.Drawing.Size(152, 206);
			this.c1ToolBar2.Text = "Page1";
			// 
			// SHOW_c1CommandLink_REPORT
			// 
			this.SHOW_c1CommandLink_REPORT.Command = SHOW_COMM_REPORT;
			// 
			// lblPageName
			// 
			this.lblPageName.Dock = System.Windows.Forms.DockStyle.Top;
			// A bold 9-point font in the same 宋体 face and GB2312 character set as the banner sets
			// the caption apart from ordinary text.
			this.lblPageName.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((Byte)(134)));
			this.lblPageName.Location = new System.Drawing.Point(152, 40);
			this.lblPageName.Name = "lblPageName";
			this.lblPageName.Size = new System.Drawing.Size(736, 24);
			this.lblPageName.TabIndex = 8;
			// This text is only the initial caption; it matches the project-attribute page that
			// the outlook bar opens on.
			this.lblPageName.Text = "项目属性设置";
			this.lblPageName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// gbx_SHOW_Left
			// 
			this.gbx_SHOW_Left.Dock = System.Windows.Forms.DockStyle.Top;
			// FlatStyle.System lets Windows draw the group box's frame.
			this.gbx_SHOW_Left.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.gbx_SHOW_Left.Location = new System.Drawing.Point(152, 64);
			this.gbx_SHOW_Left.Name = "gbx_SHOW_Left";
			// A 2-pixel high group box with no text acts as a thin rule between the page caption
			// and the tabs: 40 + 24 = 64 for its top, and 64 + 2 = 66 for the tab control's top.
			this.gbx_SHOW_Left.Size = new System.Drawing.Size(736, 2);
			this.gbx_SHOW_Left.TabIndex = 11;
			// TabStop false keeps keyboard focus from landing on the rule.
			this.gbx_SHOW_Left.TabStop = false;
			// 
			// FormItem
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			// The client height of 462 minus the 19-pixel menu and the 21-pixel banner leaves the
			// 422 pixels given to the outlook bar.
			this.ClientSize = new System.Drawing.Size(888, 462);
			// Docked controls are laid out from the last one added to the first, so the menu docks
			// at the top first (y = 0), then the banner (y = 19), then the outlook bar on the left
			// (y = 40), then the caption and rule to its right, and the tab control fills what
			// remains. Changing this add order changes the layout.
			this.Controls.Add(this.tabControl);
			this.Controls.Add(this.gbx_SHOW_Left);
			this.Controls.Add(this.lblPageName);
			this.Controls.Add(this.SHOW_c1LeftList);
			this.Controls.Add(this.labelReadOnly);
			this.Controls.Add(c1MainMenuItem);
			// The form icon comes from the $this.Icon resource entry of FormItem.
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "FormItem";
			// The caption starts out as the form's Name.
			this.Text = "FormItem";
			// The form opens maximized, so the 888 × 462 client size only sets the proportions
			// used before the window is maximized.
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			((System.ComponentModel.ISupportInitialize)(c1CmdHolderItem)).EndInit();
			((System.ComponentModel.ISupportInitialize)(SHOW_c1LeftList)).EndInit();
			// Passing false resumes layout without forcing an immediate pass; the final
			// this.ResumeLayout below lets the form lay everything out once.
			SHOW_c1LeftList.ResumeLayout(false);
			// Every control suspended at the start is resumed here, each with false, after EndInit
			// and before the form's own ResumeLayout.
			SHOW_c1PageItem.ResumeLayout(false);
			SHOW_c1Page_BasePrice.ResumeLayout(false);
			SHOW_c1Page_Price.ResumeLayout(false);
			SHOW_c1Page_Engineer.ResumeLayout(false);
			SHOW_c1Page_PeopleMove.ResumeLayout(false);
			SHOW_c1OutPage_DependFee.ResumeLayout(false);
			SHOW_c1OutPage_ALLGYS.ResumeLayout(false);
			SHOW_c1OutPage_Report.ResumeLayout(false);
			// With false, ResumeLayout only lifts the suspension and does not run a layout pass
			// itself. Docking is worked out on the next layout, such as when the form is shown and
			// maximized.
			this.ResumeLayout(false);

		}
		
	}
}
