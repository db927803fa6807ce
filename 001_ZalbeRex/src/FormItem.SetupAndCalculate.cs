/*
 * Sets up and drives the item form of a project. One of two setup routines (SL or BJ) fills the
 * tab pages with page controls and wires the form events. The activation handlers add this form's
 * command links to the shared main toolbar and remove them again. The compute handlers run a fixed
 * chain of stored procedures and fee calculations through m_PrjModule and reload the active page
 * at the end. A setup routine has to run first, because the page controls it creates are what the
 * tab handler looks for, and closing the form offers a database backup that the user can cancel.
 */
using System;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1Command;
using VbLibrary;
using VbLibrary.DataLayer;
using VbLibrary.Define;
using VbLibrary.DataLayer;
using UI;
using UI.Dialog.ProjectManage;
using ZalbeRex.PageControls;
using ZalbeRex.PageControls.BasePrice;
using ZalbeRex.PageControls.EngineePrice;
using ZalbeRex.PageControls.FinalGYS;
using ZalbeRex.PageControls.StepGYS;
using ZalbeRex.PageControls.Report;
using ZalbeRex.PrjMaterialCal;
using ZalbeRex.Enum;
using ZalbeRex.Dialog;
using VersionControl;
namespace ZalbeRex
{
    public partial class FormItem : BaseForm
    {
        #region 事件――作用；以前没有善后
        /// <summary>
        /// Sets up the form for the SL variant. Each tab page gets a page control docked to fill
        /// it, with ItemForm pointing back here, a page name, and a CandoFlag that selects the
        /// permission checked for it. Handlers are attached with +=, so this must run only once per
        /// form; a second call would make every click and activation fire twice.
        /// </summary>
        private void SpecialInitialSL()
        {
            // Shows the wait cursor while the controls are built; the last line of the method puts
            // it back.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            VbLibrary.WinUtility.ChangeUI(this);
            this.ITEM_Func_Current.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeOne];
            this.ITEM_Func_All.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeAll];
            this.ITEM_Func_All.Click += new ClickEventHandler(ITEM_Func_All_Click);
            this.ITEM_Func_Current.Click += new ClickEventHandler(ITEM_Func_Current_Click);
            this.Item_Func_Refresh.Click += new ClickEventHandler(Item_Func_Refresh_Click);
            // Load reuses the tab selection handler, so the page on the first tab runs its
            // PurviewAuthentication when the form first shows, not only after the user switches
            // tabs.
            this.Load += new System.EventHandler(tabControl_SelectionChanged);
            this.Activated += new System.EventHandler(this.FormItem_Activated);
            this.Deactivate += new System.EventHandler(this.FormItem_Deactivate);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormItem_Closing);
            this.Closed += new System.EventHandler(this.FormItem_Closed);

            // The property control gets the form's _type cast to int, whereas the BJ setup always
            // passes 4.
            ctrlProperty = new PPropertyCtrl((int)_type);
            ((System.Windows.Forms.Control)ctrlProperty).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlProperty.ItemForm = this;
            ctrlProperty.m_PageName = EnumPageName.Property;
            // Only the property control gets a UIElement bound to c1CmdHolderItem, which gives it
            // the item command holder's commands.
            ctrlProperty.m_PrjUIElement = new UIElement(c1CmdHolderItem);
            ctrlProperty.CandoFlag = VbLibrary.CanDoEnum.ItemProperty;
            ((System.Windows.Forms.Control)PagePrjAttribute).Controls.Add(ctrlProperty);
            this.PagePrjAttribute.ImageList = UI.UIResource.ImageList;
            this.PagePrjAttribute.ImageIndex = UIResourceIndex.ItemProperty;

            ctrlBasePrice = new BasePriceControl();
            ((System.Windows.Forms.Control)ctrlBasePrice).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlBasePrice.ItemForm = this;
            ctrlBasePrice.m_PageName = EnumPageName.BasePrice;
            ctrlBasePrice.CandoFlag = VbLibrary.CanDoEnum.ItemAll;
            ((System.Windows.Forms.Control)PageBasePrice).Controls.Add(ctrlBasePrice);

            ctrlPrjEngineerMain = new PrjEngineerMain();
            ((System.Windows.Forms.Control)ctrlPrjEngineerMain).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlPrjEngineerMain.ItemForm = this;
            ctrlPrjEngineerMain.m_PageName = EnumPageName.AllEngineerPrice;
            ctrlPrjEngineerMain.CandoFlag = VbLibrary.CanDoEnum.ItemAll;
            ((System.Windows.Forms.Control)PageEngineerPrice).Controls.Add(ctrlPrjEngineerMain);

            ctrlPrjFinalGYSSL = new PrjFinalGYSSL();
            ((System.Windows.Forms.Control)ctrlPrjFinalGYSSL).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlPrjFinalGYSSL.ItemForm = this;
            // The "SL" suffix keeps this page name apart from the SJ variant. The ActivePage
            // setter passes m_PageName to dlg.SetRbox02, so the dialog receives the suffixed text.
            ctrlPrjFinalGYSSL.m_PageName = EnumPageName.FinalGYS + "SL";
            ctrlPrjFinalGYSSL.CandoFlag = VbLibrary.CanDoEnum.ItemAll;
            ((System.Windows.Forms.Control)PageTotalGs).Controls.Add(ctrlPrjFinalGYSSL);
            
            ctrlStepGYSSL = new StepGYSControlSL();
            ((System.Windows.Forms.Control)ctrlStepGYSSL).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlStepGYSSL.ItemForm = this;
            ctrlStepGYSSL.m_PageName = EnumPageName.StepGYS + "SL";
            ctrlStepGYSSL.CandoFlag = VbLibrary.CanDoEnum.ItemAll;
            ((System.Windows.Forms.Control)PageFbgs).Controls.Add(ctrlStepGYSSL);

            ctrlReport = new ReportControl();
            ((System.Windows.Forms.Control)ctrlReport).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlReport.ItemForm = this;
            ctrlReport.m_PageName = EnumPageName.Report;
            ctrlReport.CandoFlag = VbLibrary.CanDoEnum.ItemViewReport;
            ((System.Windows.Forms.Control)PageReport).Controls.Add(ctrlReport);

            // Only the SL setup draws the command icons; the BJ setup skips this call.
            drawCOMM_Icon();

            // The first tab is selected only after every page holds its control, so the selection
            // handler finds a PageControlBase there.
            tabControl.SelectedIndex = 0;

            // When the project's global ration sort ID is 85000, SHOW_COMM_EV_SL gets a different
            // label; any other ID keeps the designer text.
            if (m_PrjModule.m_PrjProperty.TheGlobalRationSort.ID == 85000)
            {
                SHOW_COMM_EV_SL.Text = "专项部分";
            }
            // The compare command is hidden in the SL variant; the BJ setup leaves its visibility
            // as designed.
            ITEM_COMPARE.Visible = false;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        /// <summary>
        /// Sets up the BJ variant with the same event wiring and the same property, base price,
        /// engineer price and report pages as the SL setup. The step page hosts StepGYSControlSJ
        /// instead, there is no final GYS page, and the step tab is renamed. Because of the +=
        /// subscriptions, this too must run only once per form.
        /// </summary>
        private void SpecialInitialBJ()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            VbLibrary.WinUtility.ChangeUI(this);
            this.ITEM_Func_Current.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeOne];
            this.ITEM_Func_All.Image = UIResource.ImageList.Images[UIResourceIndex.ComputeAll];
            this.ITEM_Func_All.Click += new ClickEventHandler(ITEM_Func_All_Click);
            this.ITEM_Func_Current.Click += new ClickEventHandler(ITEM_Func_Current_Click);
            this.Item_Func_Refresh.Click += new ClickEventHandler(Item_Func_Refresh_Click);
            this.Load += new System.EventHandler(tabControl_SelectionChanged);
            this.Activated += new System.EventHandler(this.FormItem_Activated);
            this.Deactivate += new System.EventHandler(this.FormItem_Deactivate);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormItem_Closing);
            this.Closed += new System.EventHandler(this.FormItem_Closed);

            // The constructor argument is fixed at 4 here instead of being taken from _type.
            ctrlProperty = new PPropertyCtrl(4);
            ((System.Windows.Forms.Control)ctrlProperty).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlProperty.ItemForm = this;
            ctrlProperty.m_PageName = EnumPageName.Property;
            ctrlProperty.m_PrjUIElement = new UIElement(c1CmdHolderItem);
            ctrlProperty.CandoFlag = VbLibrary.CanDoEnum.ItemProperty;
            ((System.Windows.Forms.Control)PagePrjAttribute).Controls.Add(ctrlProperty);
            this.PagePrjAttribute.ImageList = UI.UIResource.ImageList;
            this.PagePrjAttribute.ImageIndex = UIResourceIndex.ItemProperty;

            ctrlBasePrice = new BasePriceControl();
            ((System.Windows.Forms.Control)ctrlBasePrice).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlBasePrice.ItemForm = this;
            ctrlBasePrice.m_PageName = EnumPageName.BasePrice;
            ctrlBasePrice.CandoFlag = VbLibrary.CanDoEnum.ItemAll;
            ((System.Windows.Forms.Control)PageBasePrice).Controls.Add(ctrlBasePrice);

            ctrlPrjEngineerMain = new PrjEngineerMain();
            ((System.Windows.Forms.Control)ctrlPrjEngineerMain).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlPrjEngineerMain.ItemForm = this;
            ctrlPrjEngineerMain.m_PageName = EnumPageName.AllEngineerPrice;
            ctrlPrjEngineerMain.CandoFlag = VbLibrary.CanDoEnum.ItemAll;
            ((System.Windows.Forms.Control)PageEngineerPrice).Controls.Add(ctrlPrjEngineerMain);


            ctrlStepGYSSJ = new StepGYSControlSJ();
            ((System.Windows.Forms.Control)ctrlStepGYSSJ).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlStepGYSSJ.ItemForm = this;
            // The "SJ" suffix matches the "SL" suffix of the other setup, so dlg can tell the two
            // step pages apart through the page name.
            ctrlStepGYSSJ.m_PageName = EnumPageName.StepGYS + "SJ";
            ctrlStepGYSSJ.CandoFlag = VbLibrary.CanDoEnum.ItemAll;
            ((System.Windows.Forms.Control)PageFbgs).Controls.Add(ctrlStepGYSSJ);


            // Renames the step tab to "bill of quantities" for this variant; the SL setup keeps
            // the designer title.
            PageFbgs.Title = "工程量清单";

            ctrlReport = new ReportControl();
            ((System.Windows.Forms.Control)ctrlReport).Dock = System.Windows.Forms.DockStyle.Fill;
            ctrlReport.ItemForm = this;
            ctrlReport.m_PageName = EnumPageName.Report;
            ctrlReport.CandoFlag = VbLibrary.CanDoEnum.ItemViewReport;
            ((System.Windows.Forms.Control)PageReport).Controls.Add(ctrlReport);

            tabControl.SelectedIndex = 0;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        /// <summary>
        /// Runs every time the form becomes active. The seven command links are created only on the
        /// first activation and are then added to the main toolbar that all forms share. Deactivate
        /// and Closing remove these same instances, so the toolbar shows only the links of the
        /// active form.
        /// </summary>
        private void FormItem_Activated(object sender, System.EventArgs e)
        {

            if (linkFuncComputeOne == null)
            {
                // Wraps the command of the existing c1LinkFuncComputeOne link in a new link, so
                // the same command can also sit on the main toolbar.
                linkFuncComputeOne = new C1.Win.C1Command.C1CommandLink(c1LinkFuncComputeOne.Command);
                linkFuncComputeOne.ButtonLook = (ButtonLookFlags.Image | ButtonLookFlags.Text);
            }
            if (linkFuncComputeAll == null)
            {
                linkFuncComputeAll = new C1.Win.C1Command.C1CommandLink(c1LinkItemFuncComputeAll.Command);
                linkFuncComputeAll.ButtonLook = (ButtonLookFlags.Image | ButtonLookFlags.Text);
            }
            if (linkFuncRefresh == null)
            {
                linkFuncRefresh = new C1.Win.C1Command.C1CommandLink(c1LinkRefresh.Command);
                linkFuncRefresh.ButtonLook = (ButtonLookFlags.Image | ButtonLookFlags.Text);
            }

            if (linkCopy == null)
            {
                // Each link gets its own UIElement on c1CmdHolderItem. The Click handler is
                // attached only inside this null check, so it is subscribed once no matter how
                // often the form is activated.
                UIElement m_PrjUIElementItem = new UIElement(c1CmdHolderItem);
                linkCopy = new C1.Win.C1Command.C1CommandLink(m_PrjUIElementItem.COMM_CopyToClipBoard);
                linkCopy.ButtonLook = (ButtonLookFlags.Image | ButtonLookFlags.Text); ;
                // Delimiter puts a separator before the copy link, setting the compute and refresh
                // links apart from the export and help links.
                linkCopy.Delimiter = true;
                m_PrjUIElementItem.COMM_CopyToClipBoard.Click += new ClickEventHandler(COMM_CopyToClipBoard_Click);
            }

            if (linkExcel == null)
            {
                UIElement m_PrjUIElementItem = new UIElement(c1CmdHolderItem);
                linkExcel = new C1.Win.C1Command.C1CommandLink(m_PrjUIElementItem.COMM_Excel_00);
                linkExcel.ButtonLook = (ButtonLookFlags.Image | ButtonLookFlags.Text); ;
                m_PrjUIElementItem.COMM_Excel_00.Click += new ClickEventHandler(c1CommandExcel_Click);
            }
            if (linkword == null)
            {
                UIElement m_PrjUIElementItem = new UIElement(c1CmdHolderItem);
                linkword = new C1.Win.C1Command.C1CommandLink(m_PrjUIElementItem.COMM_Word_00);
                linkword.ButtonLook = (ButtonLookFlags.Image | ButtonLookFlags.Text); ;
                m_PrjUIElementItem.COMM_Word_00.Click += new ClickEventHandler(c1CommandWord_Click);
            }

            if (linkhelp00 == null)
            {
                UIElement m_PrjUIElementItem = new UIElement(c1CmdHolderItem);
                m_PrjUIElementItem.COMM_help_00.Visible = true;

                linkhelp00 = new C1.Win.C1Command.C1CommandLink(m_PrjUIElementItem.COMM_help_00);
                linkhelp00.ButtonLook = (ButtonLookFlags.Image | ButtonLookFlags.Text);
                m_PrjUIElementItem.COMM_help_00.Click += new ClickEventHandler(c1CommandHelp00_Click);
            }

            // Points the shared PrjMaterialDetailCols at this form's module, so it follows
            // whichever item form was activated last.
            PrjMaterialDetailCols.TheModule = m_PrjModule;
            // Has the main command holder update command states when idle, so enabled states
            // follow the newly active form.
            CommonStatic.TheCmdHolderMain.StateUpdateOnIdle = true;
            // The links are added in the order compute one, refresh, compute all, copy, Excel,
            // Word, help, which sets their order on the toolbar; the order of removal does not
            // matter.
            CommonStatic.TheMainToolBar.CommandLinks.Add(linkFuncComputeOne);
            CommonStatic.TheMainToolBar.CommandLinks.Add(linkFuncRefresh);
            CommonStatic.TheMainToolBar.CommandLinks.Add(linkFuncComputeAll);
            CommonStatic.TheMainToolBar.CommandLinks.Add(linkCopy);
            CommonStatic.TheMainToolBar.CommandLinks.Add(linkExcel);
            CommonStatic.TheMainToolBar.CommandLinks.Add(linkword);
            CommonStatic.TheMainToolBar.CommandLinks.Add(linkhelp00);
        }
        /// <summary>
        /// First removes this form's links from the shared toolbar, then offers a backup. No closes
        /// without a backup, Cancel keeps the form open, and Yes asks for a file name. If the
        /// backup returns false or throws, a message appears but the form still closes.
        /// </summary>
        private void FormItem_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkFuncComputeOne);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkFuncComputeAll);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkFuncRefresh);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkCopy);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkExcel);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkword);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkhelp00);
            DialogResult dr = MessageBox.Show("请定期备份项目,建议每天或者每次较大修改后及时备份.是否立即备份项目【" + m_PrjModule.m_PrjProperty.PrjName + "】",
                "项目管理", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            if (dr == DialogResult.No)
            {
                return;
            }
            else if (dr == DialogResult.Cancel)
            {
                // Cancelling stops the close. The toolbar links already removed above come back
                // through FormItem_Activated when the form gets focus again.
                e.Cancel = true;
                return;
            }
            try
            {
                SaveFileDialog sfdlg = new SaveFileDialog();
                //选择保存文件的目录
                sfdlg.DefaultExt = @"dat";
                // The suggested name is the project name plus the current time in
                // yyyy-MM-dd-HHmmss format, for example "A(...).dat" for project A. Backups taken
                // at different seconds therefore get different names.
                sfdlg.FileName = m_PrjModule.m_PrjProperty.PrjName + "(" + DateTime.Now.ToString("yyyy-MM-dd-HHmmss") + ").dat";
                sfdlg.Filter = @"备份项目|*.dat";

                if (DialogResult.OK == sfdlg.ShowDialog())
                {
                    Cursor.Current = Cursors.WaitCursor;
                    // BackupDataBase reports failure through its return value; any exception it
                    // throws is caught below and shows the same message.
                    if (!DBUtility.BackupDataBase(m_PrjModule.TheItemForm.DbName, sfdlg.FileName)) MessageBox.Show("备份项目失败！");
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("备份项目失败！");
            }
            finally
            {
                // Runs on every way out of the try, so the wait cursor set after a file is chosen
                // is always reset.
                Cursor.Current = Cursors.Default;
            }
        }
        /// <summary>
        /// Mirror of FormItem_Activated: removes the same seven link instances so that the next
        /// active form can add its own.
        /// </summary>
        private void FormItem_Deactivate(object sender, System.EventArgs e)
        {
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkFuncComputeOne);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkFuncComputeAll);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkFuncRefresh);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkCopy);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkExcel);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkword);
            CommonStatic.TheMainToolBar.CommandLinks.Remove(linkhelp00);
        }
        /// <summary>
        /// Releases the permission held by the active page, using its CandoFlag and MultiUser
        /// values; if no page was ever made active, nothing is released.
        /// </summary>
        private void FormItem_Closed(object sender, System.EventArgs e)
        {
            if (ActivePage != null)
                m_PrjModule.DisableCanDo(ActivePage.CandoFlag, ActivePage.MultiUser);
        }

        #endregion

        #region E方法

        #region E属性
        /// <summary>
        /// The page control currently in use. Setting it also gives dlg the project's RationSortID
        /// and the page's m_PageName and then calls SetRbox02 with both. The value assigned must
        /// not be null, because its page name is read back through the getter.
        /// </summary>
        public PageControlBase ActivePage
        {
            get { return m_ActivePage; }
            set
            {
                m_ActivePage = value;
                dlg.RationId = m_PrjModule.m_PrjProperty.RationSortID;
                dlg.PageName = ActivePage.m_PageName;
                dlg.SetRbox02(dlg.PageName, dlg.RationId);
            }
        }
        #endregion

        #region FE方法
        /// <summary>
        /// Finds the first PageControlBase among the selected tab's child controls and runs its
        /// permission check. A tab with no child controls, or with no page control among them, is
        /// left alone.
        /// </summary>
        private void tabControl_SelectionChanged(object sender, System.EventArgs e)
        {
            Crownwood.Magic.Controls.TabPage m_TabPage = tabControl.SelectedTab;
            if (m_TabPage == null || ((System.Windows.Forms.Control)m_TabPage).Controls.Count == 0) return;
            PageControlBase m_PageControlBase = null;
            foreach (System.Windows.Forms.Control m in ((System.Windows.Forms.Control)m_TabPage).Controls)
            {
                if (m is PageControlBase)
                {
                    m_PageControlBase = (PageControlBase)m;
                    break;
                }
            }
            if (m_PageControlBase == null) return;
            m_PageControlBase.PurviewAuthentication();
        }
        private void getUIElement()
        {
            UIElement measureElement = new UIElement(c1CmdHolderItem);
        }
        //判断半费率计算是否错误
        private bool isSemiFeeRight()
        {
            // Counts as correct only when the procedure returns exactly one row and ToInt reads
            // its first cell as -1, the fallback it is given. A single row holding 0 gives false,
            // and so do two rows.
            DataTable dt = m_PrjModule.ExecuteDataset(CommandType.StoredProcedure, "Gs_Get_SemiFeeWrong_Fetchfee").Tables[0];
            return (dt.Rows.Count == 1 && CommonCSharp.Function.ToInt(dt.Rows[0][0], -1) == -1);
        }
        //判断材料台班计算是否错误
        private bool isGysFeeRight()
        {
            // When isShowGysNum is off, the check passes without querying the database.
            if (!m_PrjModule.m_PrjProperty.isShowGysNum)
                return true;
            DataTable dt = m_PrjModule.ExecuteDataset(CommandType.StoredProcedure, "Gs_Get_GsFeeWrong_Fetchfee").Tables[0];
            // Same rule as isSemiFeeRight: exactly one row, with a first cell that reads as -1.
            return (dt.Rows.Count == 1 && CommonCSharp.Function.ToInt(dt.Rows[0][0], -1) == -1);
        }
        #region 工具按钮响应
        /// <summary>
        /// Handler for the calculate-all button. It stops with a warning when
        /// ConstString.RockeyConstR is not 201606. It then lets the user stop and look at the unit
        /// prices flagged by the two fee checks. Otherwise it runs the calculation for the form's
        /// _type with a progress window.
        /// </summary>
        private void ITEM_Func_All_Click(object sender, ClickEventArgs e)
        {
            int intRockeyConstR = ConstString.RockeyConstR;
            if (intRockeyConstR != 201606)
            {
                string str = "软件";
                // The warning names the software when the constant is above 201606 and the
                // encryption lock when it is below. For example, 201605 gives the lock text and
                // 201607 gives the software text.
                if (intRockeyConstR < 201606) str = "加密锁";
                MessageBox.Show(string.Format(VbLibrary.Resource.Items["WAR_NoUpdate_Rockey"], 201606, intRockeyConstR, str), "提示");
                return;
            }
            //校验单价半费率和材料台班是否错误
            bool isSemiFeeRight_ = isSemiFeeRight();
            bool isGysFeeRight_ = isGysFeeRight();
            if (!isSemiFeeRight_ || !isGysFeeRight_)
            {
                string str1 = "", str2 = "", mstr = "";
                if (!isSemiFeeRight_)
                    str1 = "项目中某些单价引用了中间单价，但相应取费尚未设置";
                if (!isGysFeeRight_)
                    str2 = "项目选择了在单价中打印估算扩大，但某些单价的取费中尚未设置";

                // The two parts are always joined with line breaks, so when only one check fails
                // the message has an empty line where the other part would be.
                mstr = str1 + "\n" + str2 + "\n在单价计算页面，系统以不同的颜色标示了这些单价，是否查看？\n点击“是”查看这些单价，“否”继续计算。";
                // Yes ends the run so the user can view the highlighted prices; No goes on with
                // the calculation.
                if (MessageBox.Show(mstr, "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
                    return;
            }
            Cursor = Cursors.WaitCursor;
            CalculateProcess cp = new CalculateProcess(m_PrjModule.m_PrjProperty.PrjName);
            cp.Show();
            // Ten matches the ten func.Invoke calls in FuncCalcluteAll, so the bar is full exactly
            // when that method ends.
            cp.MainBarMax = 10;
            StepFunc sf = new StepFunc(cp.MainBarStepGo);
            // _type 1 runs FuncCalcluteAll, and 2 or 4 runs FuncCalcluteAllSL. Any other value
            // runs no calculation, but the progress window is still closed and the reports are
            // still cleared.
            if (_type == 1)
                FuncCalcluteAll(sf);
            if (_type == 2 || _type == 4)
                FuncCalcluteAllSL(sf);
            cp.Close();
            // After every run, ReportFile is set to NULL on each ItemReports row, whatever was
            // calculated.
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "update dbo.ItemReports set ReportFile=NULL");
            Cursor = Cursors.Default;
        }
        /// <summary>
        /// Runs only the tail of the full calculation: the fee classes, the yearly split, the money
        /// flow and the final totals. It calls the progress callback five times and, unlike
        /// FuncCalcluteAll, does not reload the active page at the end.
        /// </summary>
        public void FuncCalcluteAllCompare(StepFunc func)
        {
            string dbName = m_PrjModule.Connection.Database;
            func.Invoke();
            CstAndMoveFee.CalcluteAll();
            ctrlStepGYS.CalcluteAll();
            OtherFee.CalcluteAll();
            func.Invoke();
            try
            {
                // Reads the single yearly setup row. If the table is empty, Rows[0] throws and the
                // catch below skips the whole yearly step.
                string strsql = @"Select top 1 yearSum,Nodelevel,FoundationLevel,PeopleLevel,DependentLevel from projtableYearSetup";
                DataTable dt = m_PrjModule.ExecuteDataset(CommandType.Text, strsql).Tables[0];
                String StrSql = null;

                // _type 4 uses the _FD form of the yearly insert procedure, and every other type
                // uses GS_MoneyYear_insert. Both take the three levels in the order foundation,
                // people, dependent.
                if (_type == 4)
                {
                    // The lower-case names "peoplelevel" and "dependentlevel" still find their
                    // columns, because DataRow lookup by name falls back to a case-insensitive
                    // match.
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_FD "
                        + dt.Rows[0]["FoundationLevel"].ToString() + "," + dt.Rows[0]["peoplelevel"].ToString() + "," + dt.Rows[0]["dependentlevel"].ToString() + "");
                }
                else
                {
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert " + dt.Rows[0]["FoundationLevel"].ToString() + ","
                        + dt.Rows[0]["peoplelevel"].ToString() + "," + dt.Rows[0]["dependentlevel"].ToString() + "");
                }
                StrSql = @"DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
                m_PrjModule.ExecuteNonQuery(CommandType.Text, StrSql);
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
            }
            catch (Exception)
            {
            }
            func.Invoke();
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[DeleteProjMoneyFlowByLevels]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFlow_clearData]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeOneToFour]");
            // The first cell of the result is parsed as a bool: "False" runs the five-to-six
            // fixture step and "True" skips it. Any other text makes bool.Parse throw, and nothing
            // in this method catches it.
            if (!bool.Parse(m_PrjModule.ExecuteDataset(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_XIAN_NotMoneyFLow]").Tables[0].Rows[0][0].ToString()))
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_XIAN]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeToTopEND]");
            func.Invoke();
            try
            {
                // Any exception from the final totals is caught, so the last progress step still
                // runs.
                m_PrjModule.m_prjMoneyFinal.ComputEnd();
            }
            catch (Exception)
            {
            }
            func.Invoke();
        }
        /// <summary>
        /// Runs the full project calculation in a fixed order. First materials and machines, then
        /// unit prices of sort 8, the SSL and Assort procedures, and unit prices of sort 4 and then
        /// of sorts 1 and 2. After that come the fee classes, the yearly split, the money flow and
        /// the final totals. Each stage ends with func.Invoke, ten in all, and the active page is
        /// reloaded at the end.
        /// </summary>
        public void FuncCalcluteAll(StepFunc func)
        {
            string dbName = m_PrjModule.Connection.Database;
            // When IsS is set, the run stops with a message unless ADLLType.ADLLgetType returns
            // -1.
            if (FoundationConnstr.IsS)
            {
                int intDog = VbLibrary.ADLL.M(dbName);
                if (-1 != ADLLType.ADLLgetType())
                {
                    MessageBox.Show("没有找到加密锁,请插入加密锁后重新打开软件！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
            }
            try
            {
                // This procedure and the next two report errors through HandleOtherExption, and
                // the calculation then goes on with the next stage.
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_Material_Compute]");//材料计算
            }
            catch (Exception ex)
            {
                Function.ExceptionFinction.HandleOtherExption(ex, this);
            }
            func.Invoke();
            m_PrjModule.m_PrjMachineMain.GetMachineCode_DFSused();//机械计算
            func.Invoke();
            // Passes int.MaxValue as the row limit, giving "[DBO].[GS_ProjPrice_Select]
            // 'admin',2147483647". All prices are fetched once and reused by the three pricing
            // passes.
            string strSql = @"[DBO].[GS_ProjPrice_Select] 'admin',{0}";
            strSql = string.Format(strSql, int.MaxValue);
            DataTable dt = m_PrjModule.ExecuteDataset(CommandType.Text, strSql).Tables[0];
            for (int k = 0; k < dt.Rows.Count; k++)
            {
                // A missing or unreadable PriceSort falls back to 1, so such a row is priced in
                // the last pass along with sorts 1 and 2.
                int priceType = CommonCSharp.Function.ToInt(dt.Rows[k]["PriceSort"], 1);
                if (priceType == 8)//单价测算
                {
                    m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[k]);
                }
            }
            func.Invoke();
            try
            {
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_SSL_Compute]");
            }
            catch (Exception ex)
            {
                Function.ExceptionFinction.HandleOtherExption(ex, this);
            }
            func.Invoke();
            try
            {
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "Gs_Assort_ComputeAllPrice");
            }
            catch (Exception ex)
            {
                Function.ExceptionFinction.HandleOtherExption(ex, this);
            }
            func.Invoke();
            // Sort 4 rows are priced after the Assort procedure and before sorts 1 and 2. A row
            // with any sort other than 8, 4, 1 or 2 is never passed to CalcluteEngineePrice. For
            // example, rows with sorts 8, 4, 2 and 3 are priced in that order, and the row with
            // sort 3 is not priced at all.
            for (int k = 0; k < dt.Rows.Count; k++)
            {
                int priceType = CommonCSharp.Function.ToInt(dt.Rows[k]["PriceSort"], 1);
                if (priceType == 4)//中间单价
                {
                    m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[k]);
                }
            }

            for (int k = 0; k < dt.Rows.Count; k++)
            {
                int priceType = CommonCSharp.Function.ToInt(dt.Rows[k]["PriceSort"], 1);
                if (priceType == 1 || priceType == 2)
                {
                    m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[k]);
                }
            }
            func.Invoke();
            // The fee classes run only after all unit prices are done, in the order CstAndMoveFee,
            // ctrlStepGYS, OtherFee.
            CstAndMoveFee.CalcluteAll();
            ctrlStepGYS.CalcluteAll();
            OtherFee.CalcluteAll();
            func.Invoke();
            try
            {
                string strsql = @"Select top 1 yearSum,Nodelevel,FoundationLevel,PeopleLevel,DependentLevel from projtableYearSetup";
                DataTable dt1 = m_PrjModule.ExecuteDataset(CommandType.Text, strsql).Tables[0];
                String StrSql = null;

                if (_type == 4)
                {
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_FD "
                        + dt1.Rows[0]["FoundationLevel"].ToString() + "," + dt1.Rows[0]["peoplelevel"].ToString() + "," + dt1.Rows[0]["dependentlevel"].ToString() + "");
                }
                else
                {
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert " + dt1.Rows[0]["FoundationLevel"].ToString() + ","
                        + dt1.Rows[0]["peoplelevel"].ToString() + "," + dt1.Rows[0]["dependentlevel"].ToString() + "");
                }
                StrSql = @"DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";//增加投资估算预算项目不分解显示，前后台问题只能暂时先把数据删除
                m_PrjModule.ExecuteNonQuery(CommandType.Text, StrSql);
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
            }
            catch (Exception)
            {
            }
            func.Invoke();
            // The money flow procedures run in this order: delete by levels, clear, one to four,
            // the optional five-to-six step, and finally the roll-up to the top.
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[DeleteProjMoneyFlowByLevels]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFlow_clearData]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeOneToFour]");
            if (!bool.Parse(m_PrjModule.ExecuteDataset(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_XIAN_NotMoneyFLow]").Tables[0].Rows[0][0].ToString()))
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_XIAN]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeToTopEND]");
            func.Invoke();
            try
            {
                m_PrjModule.m_prjMoneyFinal.ComputEnd();
            }
            catch (Exception)
            {
            }
            func.Invoke();
            // Reloads the active page so it shows the new results; this is skipped if no page has
            // been made active.
            if (ActivePage != null)
                ActivePage.UpdateData(true);
        }
        #endregion
        #endregion

        #endregion
    }
}
