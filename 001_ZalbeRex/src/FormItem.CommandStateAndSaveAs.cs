/*
 * Keeps the form's navigation state in step with the page being shown, and copies the open project
 * into a new database. SetCOMMAfterUnCheckeLeft reads ActivePage and the project type _type, then
 * sets three things together: the left list page, the checked toolbar command through
 * SetCOMMChecked, and the caption in lblPageName. The click handlers for water-resources projects
 * work the other way round. They select the outer tab and then a tab inside the step or final
 * estimate control, and then set the same caption and check. Item_SaveAs_Click backs up the
 * current database to a temporary file and restores it as a new database under the name the user
 * typed. It then switches the shared connection to that database and refreshes the property page.
 */
#region
using System;
using System.IO;
using System.Windows.Forms;
using System.Data;
using VbLibrary;
using VbLibrary.DataLayer;
using ZalbeRex.PageControls;
using ZalbeRex.Enum;
using ZalbeRex.PageControls.StepGYS;
using ZalbeRex.PageControls.Report;
using ZalbeRex.PageControls.FetchFee;
using ZalbeRex.PageControls.DFSCal;
#endregion

namespace ZalbeRex {
    /// <summary>
    /// 主界面,项目预算的主界面,初始化模块
    /// </summary>
    public partial class FormItem : BaseForm {
        #region 设置取消选中


        /// <summary>
        /// Rebuilds the left list page, the checked command and the caption from ActivePage alone.
        /// The branches are tested in order and the first match wins. Pages that exist under
        /// several project types therefore need both the _type test and the owning control to pick
        /// the right caption. If ActivePage matches no branch, all three are left as they were.
        /// </summary>
        public void SetCOMMAfterUnCheckeLeft() {
            #region  设置工具栏

            // The property page is tested first and has no _type condition, so it maps the same
            // way for every project type.
            if (ActivePage == ctrlProperty) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1PageItem;
                SetCOMMChecked(SHOW_COMM_ITEM);
                lblPageName.Text = "项目属性设置";
            }
            #region 基础单价
            //人工单价
            else if (_type == ItemType.MainDb && ActivePage == ctrlBasePrice.PrjManCtl) {
                // The labour page lives in PrjManCtl for MainDb and in PrjManCtlSL for hydraulic
                // projects. Both map to the same list page, command and caption, while
                // SLDb_POWER_ELECTRIC matches neither branch.
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_MANNUAL);
                lblPageName.Text = "人工单价计算";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlBasePrice.PrjManCtlSL) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_MANNUAL);
                lblPageName.Text = "人工单价计算";
            }
            //材料单价
            else if (ActivePage == ctrlBasePrice.PMaterialCalControl) {
                // From this branch through the equipment freight branch there is no _type test, so
                // these base price pages map identically for every project type.
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_MATERIAL);
                lblPageName.Text = "材料单价计算";
            }
            //材料运杂费
            else if (ActivePage == ctrlBasePrice.PrjMaterialDrive) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_MATERIAL_DRIVE);
                lblPageName.Text = "材料运杂费计算";
            }
            //机械单价
            else if (ActivePage == ctrlBasePrice.PMachineControl) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_MACHINE);
                lblPageName.Text = "机械单价计算";
            }
            //电风水单价
            else if (ActivePage == ctrlBasePrice.PDFSCalCtrl) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_DFS);
                lblPageName.Text = "电风水单价计算";
            }
            //水力发电工程砂石料工序单价
            else if (ActivePage == ctrlBasePrice.PrjStoneStepCtrl) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_SSL);
                lblPageName.Text = "砂石料工序单价计算";
            }
            //砂石料单价
            else if (ActivePage == ctrlBasePrice.StoneCalControl) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_SSLPRICE);
                lblPageName.Text = "砂石料单价计算";
            }
            //配合比
            else if (ActivePage == ctrlBasePrice.PAssortCtrl) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_ASSORT);
                lblPageName.Text = "配合比计算";
            }

            //设备运杂费
            else if (ActivePage == ctrlBasePrice.SBDriveFeeControl) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_BasePrice;
                SetCOMMChecked(SHOW_COMM_SBDrive);
                lblPageName.Text = "设备运杂费计算";
            }
            #endregion
            #region  工程单价
            else if (ActivePage == ctrlPrjEngineerMain.PEngineePrice)//建筑工程单价
            {
                // Engineering price pages all sit in ctrlPrjEngineerMain and map regardless of
                // project type. Each selects SHOW_c1Page_Price and differs only in its command and
                // caption.
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Price;
                SetCOMMChecked(SHOW_COMM_PRICE_C);
                lblPageName.Text = "建筑工程单价计算";
            } else if (ActivePage == ctrlPrjEngineerMain.ctrlFixturePrice)//安装工程单价
            {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Price;
                SetCOMMChecked(SHOW_COMM_PRICE_F);
                lblPageName.Text = "安装工程单价计算";
            } else if (ActivePage == ctrlPrjEngineerMain.ctrlSemiPrice)//中间价计算
            {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Price;
                SetCOMMChecked(SHOW_COMM_PRICESEMI);
                lblPageName.Text = "中间单价计算";
            } else if (ActivePage == ctrlPrjEngineerMain.FetchFeeCtrl)//取费管理
            {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Price;
                SetCOMMChecked(SHOW_COMM_FECHFEE);
                lblPageName.Text = "取费管理";
            } else if (ActivePage == ctrlPrjEngineerMain.PappendRationCtrl)//补充定额计算
            {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Price;
                SetCOMMChecked(SHOW_COMM_APPENDRATION);
                lblPageName.Text = "补充定额计算";
            }
            #endregion
            #region 分部汇总
            //建筑工程
            else if (_type == ItemType.MainDb && ActivePage == ctrlStepGYS.foudation)
            {
                // Sub-estimate pages come from ctrlStepGYS for MainDb and from ctrlStepGYSSL for
                // the two water-resources types, so each branch pairs a type with the control that
                // holds its page.
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Constuct);
                lblPageName.Text = "建筑工程";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlStepGYSSL.foudation)
            {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Constuct);
                lblPageName.Text = "建筑工程";
            }
            //机电设备工程
            else if (_type == ItemType.MainDb && ActivePage == ctrlStepGYS.machineFix) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Fix_JD);
                lblPageName.Text = "机电设备安装工程";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlStepGYSSL.machineFix) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Fix_JD);
                lblPageName.Text = "机电设备安装工程";
            } else if (_type == ItemType.SLDb_POWER_ELECTRIC && ActivePage == ctrlStepGYSSL.machineFix) {
                // Power-electric projects share ctrlStepGYSSL.machineFix with hydraulic ones but
                // get a different caption, which is why the type is tested and not only the page.
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Fix_JD);
                lblPageName.Text = "设备及安装工程";
            }
            //金属结构设备及安装工程
            else if (_type == ItemType.MainDb && ActivePage == ctrlStepGYS.SteelFix) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Fix_JS);
                lblPageName.Text = "金属结构安装工程";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlStepGYSSL.SteelFix) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Fix_JS);
                lblPageName.Text = "金属结构安装工程";
            }
            //施工临时设施
            else if (_type == ItemType.MainDb && ActivePage == ctrlStepGYS.TempFee) {
                // The temporary works page checks SHOW_COMM_ASSIST for MainDb and
                // SHOW_COMM_ASSIST_SL for both water-resources types. The hydraulic caption
                // differs from the MainDb and power-electric one.
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_ASSIST);
                lblPageName.Text = "施工辅助工程";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlStepGYSSL.TempFee) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_ASSIST_SL);
                lblPageName.Text = "施工临时工程";
            } else if (_type == ItemType.SLDb_POWER_ELECTRIC && ActivePage == ctrlStepGYSSL.TempFee) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_ASSIST_SL);
                lblPageName.Text = "施工辅助工程";
            }
            //环境保护工程
            else if (_type == ItemType.MainDb && ActivePage == ctrlStepGYS.EnvFee) {
                // Environmental protection and land acquisition have MainDb branches only.
                // CstAndMoveFee is a page held directly by the form, and it selects the
                // resettlement list page rather than the engineer page.
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_Env);
                lblPageName.Text = "环境保护和水土保持工程";
            }
            //建设征地和移民安置
            else if (_type == ItemType.MainDb && ActivePage == CstAndMoveFee) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_PeopleMove;
                SetCOMMChecked(SHOW_COMM_PEOPLEMOVE);
                lblPageName.Text = "建设征地和移民安置工程";
            }
            #endregion
            #region 项目总概算
            //分年度投资计算
            else if (_type == ItemType.MainDb && ActivePage == ctrlPrjFinalGYS.PrjMoneyYear) {
                // The annual investment, cash flow and total estimate pages come from
                // ctrlPrjFinalGYS or ctrlPrjFinalGYSSL depending on the type, and all of them
                // select the total estimate list page. Power-electric projects have no branch for
                // these pages.
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_ALLGYS;
                SetCOMMChecked(SHOW_COMM_GysYear);
                lblPageName.Text = "分年度投资计算";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlPrjFinalGYSSL.PrjMoneyYear) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_ALLGYS;
                SetCOMMChecked(SHOW_COMM_GysYear);
                lblPageName.Text = "分年度投资计算";
            }
            //资金流
            else if (_type == ItemType.MainDb && ActivePage == ctrlPrjFinalGYS.PrjMoneyMove) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_ALLGYS;
                SetCOMMChecked(SHOW_COMM_CashMove);
                lblPageName.Text = "资金流计算";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlPrjFinalGYSSL.PrjMoneyMove) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_ALLGYS;
                SetCOMMChecked(SHOW_COMM_CashMove);
                lblPageName.Text = "资金流计算";
            }
            //工程总概算
            else if (_type == ItemType.MainDb && ActivePage == ctrlPrjFinalGYS.PrjAllGYS) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_ALLGYS;
                SetCOMMChecked(SHOW_COMM_ALLGYS);
                lblPageName.Text = "工程总概算";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlPrjFinalGYSSL.PrjAllGYS) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_ALLGYS;
                SetCOMMChecked(SHOW_COMM_ALLGYS);
                lblPageName.Text = "工程总概算";
            }
            //独立费用投资
            else if (_type == ItemType.MainDb && ActivePage == OtherFee) {
                // For MainDb the independent fee page is a form-level page shown under its own
                // list page. For both water-resources types it sits in ctrlStepGYSSL under the
                // engineer page with SHOW_COMM_DEPENDSL, and power-electric projects get the
                // caption for other fees.
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_DependFee;
                SetCOMMChecked(SHOW_COMM_DEPEND);
                lblPageName.Text = "独立费用计算";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlStepGYSSL.OtherFee) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_DEPENDSL);
                lblPageName.Text = "独立费用计算";
            } else if (_type == ItemType.SLDb_POWER_ELECTRIC && ActivePage == ctrlStepGYSSL.OtherFee) {
                SHOW_c1LeftList.SelectedPage = SHOW_c1Page_Engineer;
                SetCOMMChecked(SHOW_COMM_DEPENDSL);
                lblPageName.Text = "其他费用计算";
            } else if (_type == ItemType.SLDb_HYDRUAL && ActivePage == ctrlPrjFinalGYSSL.PrjpeopleMove) {
                // Hydraulic projects only. The caption here is fixed, whereas
                // SHOW_COMM_EV_SL_Click picks between two captions depending on the global ration
                // sort.
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_ALLGYS;
                SetCOMMChecked(SHOW_COMM_EV_SL);
                lblPageName.Text = "移民及环境投资";
            } else if (ActivePage == ctrlReport) {
                // The report page is tested last and has no _type test, so it maps the same way
                // for every project type.
                SHOW_c1LeftList.SelectedPage = SHOW_c1OutPage_Report;
                SetCOMMChecked(SHOW_COMM_REPORT);
                lblPageName.Text = "报表输出";
            }
            #endregion

            #endregion
        }
        #endregion 设置取消选中

        #region  独立费用计算
        private void SHOW_COMM_DEPENDSL_Click(object sender, C1.Win.C1Command.ClickEventArgs e) {
            // MainDb projects are ignored. For both water-resources types the handler shows the
            // other fee tab of ctrlStepGYSSL on the sub-estimate page.
            if (_type == ItemType.SLDb_HYDRUAL || _type == ItemType.SLDb_POWER_ELECTRIC)//选择水利项目
            {
                tabControl.SelectedTab = PageFbgs;
                ctrlStepGYSSL.tblStepGys.SelectedTab = ctrlStepGYSSL.tblpageOhterFee;
                lblPageName.Text = "独立费用";

                // The caption is first set for hydraulic projects and then overwritten for
                // power-electric ones.
                if (_type == ItemType.SLDb_POWER_ELECTRIC)
                    lblPageName.Text = "其他费用";

                // Marks the clicked command itself as checked, instead of the fixed command that
                // SetCOMMAfterUnCheckeLeft passes.
                SetCOMMChecked(sender);
            }
        }
        #endregion

        #region 施工临时工程
        /// <summary>
        /// Same pattern as the other fee handler: MainDb projects are ignored, and the temporary
        /// works tab is selected inside ctrlStepGYSSL.
        /// </summary>
        private void SHOW_COMM_ASSIST_SL_Click(object sender, C1.Win.C1Command.ClickEventArgs e) {
            if (_type == ItemType.SLDb_HYDRUAL || _type == ItemType.SLDb_POWER_ELECTRIC)//选择水利项目
            {
                tabControl.SelectedTab = PageFbgs;
                ctrlStepGYSSL.tblStepGys.SelectedTab = ctrlStepGYSSL.tblpageTempFee;
                lblPageName.Text = "施工临时工程";
                // The power-electric caption replaces the hydraulic one set just above.
                if (_type == ItemType.SLDb_POWER_ELECTRIC)
                    lblPageName.Text = "施工辅助工程";

                SetCOMMChecked(sender);
            }
        }
        #endregion

        #region 水利部移民环境投资
        private void SHOW_COMM_EV_SL_Click(object sender, C1.Win.C1Command.ClickEventArgs e) {
            // Only hydraulic projects respond; power-electric and MainDb projects leave the view
            // unchanged.
            if (_type == ItemType.SLDb_HYDRUAL)//选择水利项目
            {
                tabControl.SelectedTab = PageTotalGs;
                ctrlPrjFinalGYSSL.FinalGYSMain.SelectedTab = ctrlPrjFinalGYSSL.PageMovePepole;
                lblPageName.Text = "移民环境投资";
                // The caption depends on the ID of the global ration sort in the project
                // properties, and only ID 85000 gets the alternative caption.
                if (m_PrjModule.m_PrjProperty.TheGlobalRationSort.ID == 85000)
                    lblPageName.Text = "专项部分";
                SetCOMMChecked(sender);
            }
        }
        #endregion


        #region 另存为
        /// <summary>
        /// Copies the open project by a backup and restore round trip, then leaves the form working
        /// on the new database.
        /// </summary>
        private void Item_SaveAs_Click(object sender, C1.Win.C1Command.ClickEventArgs e) {
            string prjName = "";
            string oldName = "";
            // The suggested name is the current project name with a prefix added. An empty reply
            // cancels the copy.
            string newName = GetInput.GetInputString(Resource.Items["INPUT"], Resource.Items["ITEM_NAME_SAVEAS"], "复制_" + m_PrjModule.m_PrjProperty.PrjName);
            // Prompts again while DBUtility.ExistsItemName reports the name, offering an empty
            // default after the first clash. The loop ends on a free name or on an empty string,
            // and the empty case returns below.
            while (newName.Length > 0) {
                if (DBUtility.ExistsItemName(newName, "")) {
                    Resource.ShowMessage("ITEM_NAME_EXIT");
                    newName = GetInput.GetInputString(Resource.Items["INPUT"], Resource.Items["ITEM_NAME_SAVEAS"], "");
                } else
                    break;
            }
            if (newName.Length == 0)
                return;

            // The temporary backup is named with a GUID in the root of C:, or of D: when that
            // drive exists, so repeated copies do not reuse a file name.
            string tempdbCmp = "C:\\" + Guid.NewGuid().ToString("N");
            if (Directory.Exists("D:")) {
                tempdbCmp = "D:\\" + Guid.NewGuid().ToString("N");
            }
            // The backup is taken from DbName, the database that is open at this point.
            DBUtility.BackupDataBase(DbName, tempdbCmp);

            oldName = DbName;
            prjName = m_PrjModule.m_PrjProperty.PrjName;

            string dbName = "";

            // The wait cursor is set after the backup and reset at the end, whether the restore
            // succeeded or not.
            this.Cursor = Cursors.WaitCursor;

            // RestoreDataBase fills dbName through ref. On success the shared connection switches
            // to that database, so from here on the form works on the copy rather than the
            // original.
            if (DBUtility.RestoreDataBase(ref dbName, tempdbCmp, DBUtility.GetItemDir())) {
                m_PrjModule.Connection.ChangeDatabase(dbName);
                // Single quotes in the name are doubled so that a name such as a'b stays a valid
                // SQL literal. The UPDATE has no WHERE clause, so it sets ITEMNAME on every row of
                // ITEMSETUP.
                m_PrjModule.ExecuteNonQuery(CommandType.Text, string.Format("UPDATE  ITEMSETUP SET ITEMNAME = '{0}'", newName.Replace("'", "''")));
                RefreshItemProperty();
            } else {
                Resource.ShowMessage("SAVEAS_FAILED");
            }

            // 删除备份数据库  防止U盘另存未删除 
            DBUtility.DeleteFile(tempdbCmp);
            // The temporary backup is removed by both delete calls on the success and the failure
            // path.
            DBUtility.DeleteFileDisk(tempdbCmp);
            this.Cursor = Cursors.Default;

        }

        /// <summary>
        /// Reloads the property page through UpdateData(true), then sets the window title from
        /// m_PrjModule.m_PrjProperty.PrjName.
        /// </summary>
        private void RefreshItemProperty() {
            ctrlProperty.UpdateData(true);
            this.Text = m_PrjModule.m_PrjProperty.PrjName;
        }
        #endregion

    }
}
