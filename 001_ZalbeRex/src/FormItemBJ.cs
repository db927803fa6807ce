/*
 * Builds the project window's menu bar, command set, tab pages and read-only banner, then fills
 * the pages with their page controls and wires up the handlers. InitializeComponentBJ creates the
 * C1 commands and links, registers them in one command holder, arranges them into menus and lays
 * out the tab control and banner. SpecialInitial must run after it, because it replaces command
 * images, attaches click and form lifecycle handlers, and adds one page control to each tab page
 * created there. Each page control is given this form as ItemForm and a CandoFlag permission set,
 * and most are also given a page name. drawCOMM_Icon then gives the SHOW_COMM_* commands icons
 * grouped by the page they belong to.
 */
using System;
using System.Collections.Generic;
using VersionControl;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using UI;
using VbLibrary;
using C1.Win.C1Command;

namespace ZalbeRex
{
    /// <summary>
    /// 项目主界面
    /// </summary>
    public partial class FormItem : BaseForm
    {
        #region 窗体的设计器代码
        /// <summary>
        /// Follows the designer pattern: every component is constructed first, then its properties
        /// are set block by block, and the finished controls are added to the form at the end.
        /// Settings made here can be overridden at runtime, since SpecialInitial later replaces
        /// several images and indexes.
        /// </summary>
        private void InitializeComponentBJ()
        {
            // Resources are looked up by the FormItem type, so the three compute-menu images and
            // the form icon requested below by key come from the resource set attached to that
            // class.
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormItem));
            this.c1MainMenuItem = new C1.Win.C1Command.C1MainMenu();
            this.c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();
            this.ITEM_PRJ = new C1.Win.C1Command.C1CommandMenu();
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
            this.c1CommandLink1 = new C1.Win.C1Command.C1CommandLink();
            this.c1LinkView = new C1.Win.C1Command.C1CommandLink();
            this.c1LinkFunc = new C1.Win.C1Command.C1CommandLink();
            this.tabControl = new Crownwood.Magic.Controls.TabControl();
            this.PagePrjAttribute = new Crownwood.Magic.Controls.TabPage();
            this.PageBasePrice = new Crownwood.Magic.Controls.TabPage();
            this.PageEngineerPrice = new Crownwood.Magic.Controls.TabPage();
            this.PageFbgs = new Crownwood.Magic.Controls.TabPage();
            this.PageReport = new Crownwood.Magic.Controls.TabPage();
            this.PageConstructAndMove = new Crownwood.Magic.Controls.TabPage();
            this.PageFee = new Crownwood.Magic.Controls.TabPage();
            this.PageTotalGs = new Crownwood.Magic.Controls.TabPage();
            this.labelReadOnly = new System.Windows.Forms.Label();
            this.c1CommandItemUser = new C1.Win.C1Command.C1Command();
            this.c1CommandLink3 = new C1.Win.C1Command.C1CommandLink();
            this.ITEM_COMPARE = new C1.Win.C1Command.C1Command();
            this.c1LinkPrjClose = new C1.Win.C1Command.C1CommandLink();
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).BeginInit();
            this.SuspendLayout();
            // 
            // c1MainMenuItem
            // 
            this.c1MainMenuItem.CommandHolder = this.c1CmdHolderItem;
            // The main menu holds three top-level links: view, project (via c1CommandLink1) and
            // compute. Each link's MergeType and MergeOrder, set further down, control where it
            // lands when this menu is merged with another menu.
            this.c1MainMenuItem.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1LinkView,
            this.c1CommandLink1,
            this.c1LinkFunc});
            this.c1MainMenuItem.Dock = System.Windows.Forms.DockStyle.Top;
            this.c1MainMenuItem.Location = new System.Drawing.Point(0, 0);
            this.c1MainMenuItem.Name = "c1MainMenuItem";
            // The menu is 19 pixels high, which is why the read-only label below is placed at y =
            // 19.
            this.c1MainMenuItem.Size = new System.Drawing.Size(888, 19);
            this.c1MainMenuItem.Text = "c1MainMenu1";
            // 
            // c1CmdHolderItem
            // 
            this.c1CmdHolderItem.Commands.Add(this.ITEM_PRJ);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_PRJ_SaveAs);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_PRJ_Close);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_VIEW);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_VIEW_Tittle);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_Func);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_Func_Current);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_Func_All);
            this.c1CmdHolderItem.Commands.Add(this.Item_Func_Refresh);
            // Owner ties the holder to this form, so the commands are handled in the form's
            // context.
            this.c1CmdHolderItem.Owner = this;
            this.c1CmdHolderItem.SmoothImages = false;
            this.c1CmdHolderItem.Commands.Add(this.c1CommandItemUser);
            this.c1CmdHolderItem.Commands.Add(this.ITEM_COMPARE);
            // 
            // ITEM_PRJ
            // 
            this.ITEM_PRJ.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1CommandLink2,
            this.c1CommandLink3,
            this.c1LinkPrjClose});
            this.ITEM_PRJ.Name = "ITEM_PRJ";
            this.ITEM_PRJ.Text = "项目(&P)";
            // 
            // c1CommandLink2
            // 
            this.c1CommandLink2.Command = this.c1CommandItemUser;
            // Delimiter draws a separator in front of this entry. MergeOrder 4 with MergeItems
            // places it among merged menu items.
            this.c1CommandLink2.Delimiter = true;
            this.c1CommandLink2.MergeOrder = 4;
            this.c1CommandLink2.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // c1CommandItemUser
            // 
            this.c1CommandItemUser.Name = "c1CommandItemUser";
            this.c1CommandItemUser.Text = "项目用户";
            // Choosing "项目用户" runs c1CommandItemUser_Click.
            this.c1CommandItemUser.Click += new C1.Win.C1Command.ClickEventHandler(this.c1CommandItemUser_Click);
            // 
            // c1LinkPrjClose
            // 
            this.c1LinkPrjClose.Command = this.ITEM_PRJ_Close;
            // Close gets the high MergeOrder 12, which sorts it after the other merged project
            // entries (4 and 5).
            this.c1LinkPrjClose.MergeOrder = 12;
            this.c1LinkPrjClose.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // ITEM_PRJ_Close
            // 
            this.ITEM_PRJ_Close.ImageIndex = 4;
            this.ITEM_PRJ_Close.Name = "ITEM_PRJ_Close";
            this.ITEM_PRJ_Close.Text = "关闭(&C)";
            // Choosing close runs ITEM_PRJ_Close_Click.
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
            // This link uses MergeOrder 3 and MergeItems, like the other mergeable links, so it
            // combines with matching items during a merge.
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
            // SortOrder 1 here and 2 on the refresh link keep compute-all ahead of refresh within
            // this submenu.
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
            this.c1LinkRefresh.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage;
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
            // c1CommandLink1
            // 
            this.c1CommandLink1.Command = this.ITEM_PRJ;
            this.c1CommandLink1.MergeOrder = 1;
            this.c1CommandLink1.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // c1LinkView
            // 
            this.c1LinkView.Command = this.ITEM_VIEW;
            this.c1LinkView.MergeOrder = 2;
            this.c1LinkView.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // 
            // c1LinkFunc
            // 
            this.c1LinkFunc.Command = this.ITEM_Func;
            // MergeOrder 3 here and on c1LinkViewTittle sit on different menus, so the equal
            // values apply to separate merge levels.
            this.c1LinkFunc.MergeOrder = 3;
            this.c1LinkFunc.SortOrder = 2;
            // 
            // tabControl
            // 
            this.tabControl.BoldSelectedPage = true;
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tabControl.Location = new System.Drawing.Point(0, 42);
            this.tabControl.Multiline = true;
            this.tabControl.Name = "tabControl";
            this.tabControl.PositionTop = true;
            this.tabControl.SelectedIndex = 0;
            // SelectedIndex 0 and SelectedTab both point at the property page, so the window opens
            // on project properties.
            this.tabControl.SelectedTab = this.PagePrjAttribute;
            this.tabControl.ShowArrows = true;
            this.tabControl.Size = new System.Drawing.Size(888, 420);
            this.tabControl.TabIndex = 3;
            // These five pages appear as tabs in exactly this order: properties, base price,
            // engineering unit price, hub buildings and report. Tab order comes from this list,
            // not from the TabIndex values set on each page.
            this.tabControl.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PagePrjAttribute,
            this.PageBasePrice,
            this.PageEngineerPrice,
            this.PageFbgs,
            this.PageReport});
            // The same selection handler is also attached to the form's Load event in
            // SpecialInitial, so it runs once for the initial page as well as on every tab switch.
            this.tabControl.SelectionChanged += new System.EventHandler(this.tabControl_SelectionChanged);
            // 
            // PagePrjAttribute
            // 
            this.PagePrjAttribute.ImageIndex = 5;
            this.PagePrjAttribute.Location = new System.Drawing.Point(0, 0);
            this.PagePrjAttribute.Name = "PagePrjAttribute";
            this.PagePrjAttribute.Size = new System.Drawing.Size(888, 395);
            this.PagePrjAttribute.TabIndex = 0;
            this.PagePrjAttribute.Title = "项目属性";
            // 
            // PageBasePrice
            // 
            this.PageBasePrice.Location = new System.Drawing.Point(0, 0);
            this.PageBasePrice.Name = "PageBasePrice";
            this.PageBasePrice.Selected = false;
            this.PageBasePrice.Size = new System.Drawing.Size(888, 395);
            // TabIndex values such as 12, 13, 10 and 14 only set keyboard focus order and do not
            // reorder the tabs.
            this.PageBasePrice.TabIndex = 12;
            this.PageBasePrice.Title = "基础价格";
            // 
            // PageEngineerPrice
            // 
            this.PageEngineerPrice.Location = new System.Drawing.Point(0, 0);
            this.PageEngineerPrice.Name = "PageEngineerPrice";
            this.PageEngineerPrice.Selected = false;
            this.PageEngineerPrice.Size = new System.Drawing.Size(888, 395);
            this.PageEngineerPrice.TabIndex = 13;
            this.PageEngineerPrice.Title = "工程单价";
            // 
            // PageFbgs
            // 
            this.PageFbgs.Location = new System.Drawing.Point(0, 0);
            this.PageFbgs.Name = "PageFbgs";
            this.PageFbgs.Selected = false;
            this.PageFbgs.Size = new System.Drawing.Size(888, 395);
            this.PageFbgs.TabIndex = 10;
            this.PageFbgs.Title = "枢纽建筑物";
            // 
            // PageReport
            // 
            this.PageReport.Location = new System.Drawing.Point(0, 0);
            this.PageReport.Name = "PageReport";
            this.PageReport.Selected = false;
            this.PageReport.Size = new System.Drawing.Size(888, 395);
            this.PageReport.TabIndex = 14;
            this.PageReport.Title = "报表输出";
            // 
            // PageConstructAndMove
            // 
            this.PageConstructAndMove.Location = new System.Drawing.Point(0, 0);
            this.PageConstructAndMove.Name = "PageConstructAndMove";
            this.PageConstructAndMove.Selected = false;
            this.PageConstructAndMove.Size = new System.Drawing.Size(888, 395);
            this.PageConstructAndMove.TabIndex = 15;
            this.PageConstructAndMove.Title = "建设征地和移民安置";
            // 
            // PageFee
            // 
            this.PageFee.Location = new System.Drawing.Point(0, 0);
            this.PageFee.Name = "PageFee";
            this.PageFee.Selected = false;
            this.PageFee.Size = new System.Drawing.Size(888, 395);
            this.PageFee.TabIndex = 16;
            this.PageFee.Title = "独立费用";
            // 
            // PageTotalGs
            // 
            this.PageTotalGs.Location = new System.Drawing.Point(0, 0);
            this.PageTotalGs.Name = "PageTotalGs";
            this.PageTotalGs.Selected = false;
            this.PageTotalGs.Size = new System.Drawing.Size(888, 395);
            this.PageTotalGs.TabIndex = 11;
            this.PageTotalGs.Title = "概算汇总";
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
            // c1CommandLink3
            // 
            this.c1CommandLink3.Command = this.ITEM_COMPARE;
            this.c1CommandLink3.SortOrder = 1;
            // 
            // ITEM_COMPARE
            // 
            this.ITEM_COMPARE.Name = "ITEM_COMPARE";
            this.ITEM_COMPARE.Text = "项目比选";
            this.c1CommandLink3.MergeOrder = 5;
            this.c1CommandLink3.MergeType = System.Windows.Forms.MenuMerge.MergeItems;
            // Choosing comparison runs ITEM_COMPARE_Click, but SpecialInitial hides ITEM_COMPARE,
            // so the entry does not appear in the project menu.
            this.ITEM_COMPARE.Click += new C1.Win.C1Command.ClickEventHandler(this.ITEM_COMPARE_Click);
            // 
            // FormItem
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(888, 462);
            // The add order sets the docking order. Windows Forms docks the last-added control
            // first, so the menu takes the top edge, the label docks beneath it and the tab
            // control fills what remains.
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.labelReadOnly);
            this.Controls.Add(this.c1MainMenuItem);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormItem";
            this.Text = "FormItem";
            // The window opens maximized, so the designed 888 x 462 client size is only the
            // starting layout.
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        #region 图片
        /// <summary>
        /// 序时账之类的不提供特别支持了
        /// </summary>
        private void drawCOMM_Icon()
        {
            //项目属性
            SHOW_COMM_ITEM.Image = UIResource.ImageList.Images[UIResourceIndex.PageProperty];
            // Every icon is taken from the shared UIResource.ImageList by a UIResourceIndex
            // constant. All the base price commands reuse the PageBasePrice image, so changing
            // that one entry changes them all.
            SHOW_COMM_MANNUAL.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_MATERIAL.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_MATERIAL_DRIVE.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_DFS.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_MACHINE.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_SSL.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_SSLPRICE.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_ASSORT.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];
            SHOW_COMM_SBDrive.Image = UIResource.ImageList.Images[UIResourceIndex.PageBasePrice];

            //工程单价
            SHOW_COMM_PRICESEMI.Image = UIResource.ImageList.Images[UIResourceIndex.PagePrice];
            // The unit price commands share the PagePrice image, matching the engineering unit
            // price tab.
            SHOW_COMM_FECHFEE.Image = UIResource.ImageList.Images[UIResourceIndex.PagePrice];
            SHOW_COMM_PRICE_C.Image = UIResource.ImageList.Images[UIResourceIndex.PagePrice];
            SHOW_COMM_PRICE_F.Image = UIResource.ImageList.Images[UIResourceIndex.PagePrice];
            SHOW_COMM_APPENDRATION.Image = UIResource.ImageList.Images[UIResourceIndex.PagePrice];

            //枢纽建筑物
            SHOW_COMM_Fix_JD.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];
            // The hub building commands share PageGs01. The environmental, temporary works,
            // independent fee and resettlement commands below reuse the same image rather than
            // having their own.
            SHOW_COMM_Fix_JS.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];
            SHOW_COMM_Constuct.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];
            SHOW_COMM_DEPEND.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];
            SHOW_COMM_ASSIST.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];
            //环境保护和水土保持工程
            SHOW_COMM_Env.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];

            //施工临时工程
            SHOW_COMM_ASSIST_SL.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];
            //独立费用
            SHOW_COMM_DEPENDSL.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];
            // 建设征地和移民安置补偿
            SHOW_COMM_PEOPLEMOVE.Image = UIResource.ImageList.Images[UIResourceIndex.PageGs01];

            //工程总概算
            SHOW_COMM_EV_SL.Image = UIResource.ImageList.Images[UIResourceIndex.PageSum];
            //资金流量
            SHOW_COMM_CashMove.Image = UIResource.ImageList.Images[UIResourceIndex.PageSum];
            // The summary and cash flow commands all use PageSum, and the report command uses
            // PageReport.
            SHOW_COMM_ALLGYS.Image = UIResource.ImageList.Images[UIResourceIndex.PageSum];
            //施工期资金流量
            SHOW_COMM_GysYear.Image = UIResource.ImageList.Images[UIResourceIndex.PageSum];

            //报表输出
            SHOW_COMM_REPORT.Image = UIResource.ImageList.Images[UIResourceIndex.PageReport];
        }
        #endregion

        #region 界面级数据和操作
        /// <summary>
        /// 跟本窗体有关的特殊类的初始化
        /// </summary>
        private void SpecialInitial()
        {
            // The wait cursor stays up while the page controls are built below and is set back to
            // the default on the last line. Cursor.Current only lasts until the application next
            // updates the cursor, so this covers just this run of work.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            //界面调整
            WinUtility.ChangeUI(this);

            #region 主菜单上的按纽
            // These images replace the design-time resource images set on the same commands in
            // InitializeComponentBJ.
            ITEM_Func_Current.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeOne];
            ITEM_Func_All.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeAll];
            
            // Handlers are attached with +=, so SpecialInitial must run only once. A second call
            // would make each click run its handler twice and would also build a second set of
            // page controls.
            ITEM_Func_All.Click += new ClickEventHandler(this.ITEM_Func_All_Click);
            ITEM_Func_Current.Click += new ClickEventHandler(this.ITEM_Func_Current_Click);
            Item_Func_Refresh.Click += new ClickEventHandler(this.Item_Func_Refresh_Click);

            //winform 窗体事件
            //计算页的进入和退出事件
            this.Load += new EventHandler(this.tabControl_SelectionChanged);

            // Closing takes a CancelEventHandler, so FormItem_Closing can stop the window from
            // closing by setting Cancel. Closed runs only after the close has gone through.
            this.Activated += new EventHandler(this.FormItem_Activated);
            this.Deactivate += new EventHandler(this.FormItem_Deactivate);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormItem_Closing);
            this.Closed += new EventHandler(this.FormItem_Closed);
            #endregion

            #region 项目属性
            // The property page is the only one here given an m_PrjUIElement, built around the
            // command holder, so it can act on the form's commands. Its rights are two flags
            // combined with a bitwise OR, where the other pages get CanAll or a single flag.
            ctrlProperty = new PageControls.PPropertyCtrl(1);
            ctrlProperty.Dock = DockStyle.Fill;
            ctrlProperty.ItemForm = this;
            ctrlProperty.m_PageName = Enum.EnumPageName.Property;
            ctrlProperty.m_PrjUIElement = new UIElement(c1CmdHolderItem);
            ctrlProperty.CandoFlag = CanDoEnum.CanASP|CanDoEnum.CanVIEW;
            PagePrjAttribute.Controls.Add(ctrlProperty);

            // This overrides the designer's ImageIndex 5 by giving the page the UIResource list
            // and the ItemProperty index.
            this.PagePrjAttribute.ImageList = UIResource.ImageList;
            PagePrjAttribute.ImageIndex = UIResourceIndex.ItemProperty;
            #endregion

            #region 基础价格
            // The base price, unit price, summary and hub building controls are all set up the
            // same way: fill docking, this form as ItemForm, their own page name and CanAll
            // rights.
            ctrlBasePrice = new PageControls.BasePrice.BasePriceControl();
            ctrlBasePrice.Dock = DockStyle.Fill;
            ctrlBasePrice.ItemForm = this;
            ctrlBasePrice.m_PageName = Enum.EnumPageName.BasePrice;
            ctrlBasePrice.CandoFlag = CanDoEnum.CanAll;
            PageBasePrice.Controls.Add(this.ctrlBasePrice);
            #endregion

            #region 工程单价
            ctrlPrjEngineerMain = new PageControls.EngineePrice.PrjEngineerMain();
            ctrlPrjEngineerMain.Dock = DockStyle.Fill;
            ctrlPrjEngineerMain.ItemForm = this;
            ctrlPrjEngineerMain.m_PageName = Enum.EnumPageName.AllEngineerPrice;
            ctrlPrjEngineerMain.CandoFlag = CanDoEnum.CanAll;
            PageEngineerPrice.Controls.Add(ctrlPrjEngineerMain);
            #endregion

            #region 概算汇总
            // The summary control goes on PageTotalGs, which was configured in
            // InitializeComponentBJ.
            ctrlPrjFinalGYS = new PageControls.FinalGYS.PrjFinalGYS();
            ctrlPrjFinalGYS.Dock = DockStyle.Fill;
            ctrlPrjFinalGYS.ItemForm = this;
            ctrlPrjFinalGYS.m_PageName = Enum.EnumPageName.FinalGYS;
            ctrlPrjFinalGYS.CandoFlag = CanDoEnum.CanAll;
            PageTotalGs.Controls.Add(ctrlPrjFinalGYS);
            #endregion

            #region 枢纽建筑物
            ctrlStepGYS = new PageControls.StepGYS.StepGYSControl();
            ctrlStepGYS.Dock = DockStyle.Fill;
            ctrlStepGYS.ItemForm = this;
            ctrlStepGYS.m_PageName = Enum.EnumPageName.StepGYS;
            ctrlStepGYS.CandoFlag = CanDoEnum.CanAll;
            PageFbgs.Controls.Add(ctrlStepGYS);
            #endregion

            #region 建设征地和移民安置补偿
            // Unlike the pages above, this control and OtherFee are given no m_PageName here, and
            // their rights are the single flags CanOMA and CanOMD.
            CstAndMoveFee = new PageControls.StepGYS.ConstructAndMove();
            CstAndMoveFee.ItemForm = this;
            CstAndMoveFee.CandoFlag = CanDoEnum.CanOMA;
            CstAndMoveFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PageConstructAndMove.Controls.Add(CstAndMoveFee);
            #endregion

            #region 其它费用设置
            OtherFee = new PageControls.StepGYS.OtherFeeControl();
            OtherFee.ItemForm = this;
            OtherFee.CandoFlag = CanDoEnum.CanOMD;
            OtherFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PageFee.Controls.Add(OtherFee);
            #endregion
            
            #region 报表输出

            // The report control uses CanOMC rights and sits on the last tab in the strip.
            ctrlReport = new PageControls.Report.ReportControl();
            ctrlReport.Dock = DockStyle.Fill;
            ctrlReport.ItemForm = this;
            ctrlReport.m_PageName = Enum.EnumPageName.Report;
            ctrlReport.CandoFlag = CanDoEnum.CanOMC;
            PageReport.Controls.Add(ctrlReport);
            #endregion

            #region 合计图片
            // Once every page control exists, the grouped icons are assigned to the SHOW_COMM_*
            // commands.
            drawCOMM_Icon();
            #endregion

            //视图
            tabControl.SelectedIndex = 0;
            //项目比选菜单
            ITEM_COMPARE.Visible = false;

            // Restores the normal cursor that was switched to the wait cursor at the start of this
            // method.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        #endregion

    }
}
