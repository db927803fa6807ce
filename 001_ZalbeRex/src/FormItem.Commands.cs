/*
 * Implements the project form's command handlers: two whole-project recalculation pipelines, a
 * recalculation of the current page, launchers for outside tools and dialogs, and navigation
 * commands that switch tabs. The pipelines run a fixed sequence of stored procedures and
 * in-process calculators on m_PrjModule's connection. They call the caller-supplied StepFunc
 * between stages, so the caller is notified as each stage finishes. The _type field picks the
 * year-investment procedure variant. It also picks which control family the navigation handlers
 * drive: ctrlStepGYS and ctrlPrjFinalGYS for 1, the SL controls for 2 and 4. Every navigation
 * handler ends in SetCOMMChecked, which clears the check mark on the listed page commands and then
 * checks the one that was clicked.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Windows.Forms;
using UI;
using ZalbeRex.Function;
using ZalbeRex.Dialog;
using VbLibrary;
using VbLibrary.DataLayer;

namespace ZalbeRex
{
    public partial class FormItem : BaseForm
    {
        /// <summary>
        /// Shorter recalculation than FuncCalcluteAllSL: it skips the lock check and all base and
        /// unit price stages, and reruns only ctrlStepGYSSL.CalcluteAll. It then runs the same
        /// year-investment, money-flow and final-total stages that FuncCalcluteAllSL ends with,
        /// calling func five times in all. Unlike FuncCalcluteAllSL it does not refresh ActivePage
        /// afterwards, so any redisplay is left to the caller.
        /// </summary>
        public void FuncCalcluteAllCompareSL(StepFunc func)
        {
            string cstext = this.m_PrjModule.Connection.Database;
            func.Invoke();
            // Runs between the first two func calls and is not inside a try block, so an exception
            // here ends the method before any database stage.
            this.ctrlStepGYSSL.CalcluteAll();
            func.Invoke();

            try
            {
                // Only the first row of the setup table is used. If projtableYearSetup has no
                // rows, Rows[0] throws, the empty catch below swallows it, and the whole
                // year-investment stage is skipped while the method carries on to money flow.
                String sqlYear = "Select top 1 yearSum,Nodelevel,FoundationLevel,PeopleLevel,DependentLevel from projtableYearSetup";
                DataTable tabYear = m_PrjModule.ExecuteDataset(CommandType.Text, sqlYear).Tables[0];

                // _type 4 uses the _FD variant of the insert procedure; every other _type value
                // uses GS_MoneyYear_insert with the same four arguments.
                if (_type == 4)
                {
                    // Arguments are concatenated as text in the order FoundationLevel,
                    // PeopleLevel, DependentLevel, Nodelevel, which differs from the SELECT column
                    // order. With values 2, 1, 1 and 3 the command is "exec GS_MoneyYear_insert_FD
                    // 2,1,1,3". Lower-case names such as peoplelevel still resolve because
                    // DataTable column lookup falls back to a case-insensitive match.
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_FD " +
                       tabYear.Rows[0]["FoundationLevel"].ToString() + "," +
                       tabYear.Rows[0]["peoplelevel"].ToString() + "," +
                       tabYear.Rows[0]["dependentlevel"].ToString() + "," +
                       tabYear.Rows[0]["Nodelevel"].ToString());
                }
                else
                {
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert " +
                        tabYear.Rows[0]["FoundationLevel"].ToString() + "," +
                        tabYear.Rows[0]["peoplelevel"].ToString() + "," +
                        tabYear.Rows[0]["dependentlevel"].ToString() + "," +
                        tabYear.Rows[0]["Nodelevel"].ToString());
                }



                // Deletes year rows of summary nodes (ISSUM=1) between the insert and
                // Gs_Compute_TableYear_End. A failure in any of the three statements ends the
                // stage at that point without any message.
                String sqldeletesum = "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
                m_PrjModule.ExecuteNonQuery(CommandType.Text, sqldeletesum);

                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");

            }
            catch (Exception)
            {
            }

            func.Invoke();
            // Money-flow stage, outside any try block, so an exception from these procedures
            // reaches the caller and the later stages and func calls do not run. The order is:
            // delete by levels, clear, compute one to four, the optional five-to-six fixture step,
            // then roll up to the top.
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[DeleteProjMoneyFlowByLevels]");

            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFlow_clearData]");

            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeOneToFour]");

            // bool.Parse needs the check procedure's first cell to read as Boolean text such as
            // "True" or "False", and an empty result throws at Rows[0]. The fixture procedure runs
            // only when the value is false.
            if (!bool.Parse(m_PrjModule.ExecuteDataset(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_NotMoneyFLow]").Tables[0].Rows[0][0].ToString()))
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeToTopEND]");

            func.Invoke();
            {
                try
                {
                    // Final totals are computed in-process by m_prjMoneyFinalSL after the database
                    // stages. Any exception is discarded, so the last func call still happens.
                    m_PrjModule.m_prjMoneyFinalSL.ComputEnd();
                }
                catch (System.Exception)
                {
                }             
            }
            func.Invoke();
        }

        /// <summary>
        /// Full recalculation, in order: lock check, material procedure, machine cost, PriceSort 8
        /// prices, sand-stone and mix procedures, PriceSort 4 then 1 and 2 prices, ctrlStepGYSSL
        /// totals, then year investment, money flow and final totals as in
        /// FuncCalcluteAllCompareSL. func is called ten times between stages, or not at all if the
        /// lock check returns early. ActivePage is refreshed at the end.
        /// </summary>
        public void FuncCalcluteAllSL(StepFunc func)
        {
            string cstext = this.m_PrjModule.Connection.Database;
            // When FoundationConnstr.IsS is set, any result other than -1 from
            // ADLLType.ADLLgetType shows the insert-the-lock message and returns before any stage
            // or func call. Otherwise ADLL.M is called with the database name read above.
            if (FoundationConnstr.IsS)
            {
                if (-1 != ADLLType.ADLLgetType())
                {
                    MessageBox.Show("没有找到加密锁,请插入加密锁后重新打开软件！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                int k = ADLL.M(cstext);
            }

            try
            {
                //材料表材料量特殊计算
                this.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_Material_Compute]");
            }
            catch (Exception err)
            {
                // Errors are reported through ExceptionFinction.HandleOtherExption with this form
                // as owner, and the calculation continues with the next stage. The sand-stone and
                // mix-proportion procedures below use the same pattern.
                ExceptionFinction.HandleOtherExption(err, this);

            }


            func.Invoke();
            //计算分摊机械使用费

            this.m_PrjModule.m_PrjMachineMain.GetMachineCode_DFSused();
            func.Invoke();

            // The price list is fetched once, with Int32.MaxValue as the second argument, giving
            // "[DBO].[GS_ProjPrice_Select] 'admin',2147483647". This single DataTable is walked in
            // three passes. Because it is a disconnected snapshot, rows that later procedures add
            // or change in the database are not reflected in dt.
            string strDt = "[DBO].[GS_ProjPrice_Select] 'admin',{0}";
            strDt = string.Format(strDt, Int32.MaxValue);

            DataTable dt = m_PrjModule.ExecuteDataset(CommandType.Text, strDt).Tables[0];

            // First pass prices only PriceSort 8 rows, before GS_SSL_Compute and
            // Gs_Assort_ComputeAllPrice run.
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // PriceSort is converted with CommonCSharp.Function.ToInt. Rows whose value is
                // none of 8, 4, 1 or 2 are never priced by this method.
                int pricesort = CommonCSharp.Function.ToInt(dt.Rows[i]["PriceSort"], 1, false);
                if (pricesort == 8)
                {
                    this.m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[i]);
                }

            }
            func.Invoke();
            //计算砂石料
            try
            {
                this.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_SSL_Compute]");
            }
            catch (Exception err)
            {
                ExceptionFinction.HandleOtherExption(err, this);
            }
            func.Invoke();

            try
            {
                this.m_PrjModule.ExecuteNonQuery(CommandType.Text, "Gs_Assort_ComputeAllPrice");
            }
            catch (Exception err)
            {
                ExceptionFinction.HandleOtherExption(err, this);
            }
            func.Invoke();

            //四：计算建筑安装中的砂石料子目
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // Second pass, for PriceSort 4 rows, runs after the sand-stone and mix-proportion
                // procedures have been attempted and before the PriceSort 1 and 2 rows.
                int pricesort = CommonCSharp.Function.ToInt(dt.Rows[i]["PriceSort"], 1, false);
                if (pricesort == 4)
                {
                    this.m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[i]);
                }
            }

            //计算建筑安装单价，包括建筑安装中材料的重新计算，机械的重新计算
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                int pricesort = CommonCSharp.Function.ToInt(dt.Rows[i]["PriceSort"], 1, false);
                // Third pass covers PriceSort 1 and 2 together, in table order.
                // CalcluteEngineePrice is not guarded in any of the three passes, so an exception
                // aborts the whole recalculation.
                if (pricesort == 1 || pricesort == 2)
                {
                    this.m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dt.Rows[i]);
                }
            }
            func.Invoke();

            //施工辅助工程计算

            this.ctrlStepGYSSL.CalcluteAll();


            func.Invoke();
            //计算年度投资

            try
            {
                // Same year-investment stage as in FuncCalcluteAllCompareSL. It is skipped
                // silently when the setup table is empty or any of its statements fails.
                String sqlYear = "Select top 1 yearSum,Nodelevel,FoundationLevel,PeopleLevel,DependentLevel from projtableYearSetup";
                DataTable tabYear = m_PrjModule.ExecuteDataset(CommandType.Text, sqlYear).Tables[0];

                if (_type == 4)
                {
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_FD " +
                       tabYear.Rows[0]["FoundationLevel"].ToString() + "," +
                       tabYear.Rows[0]["peoplelevel"].ToString() + "," +
                       tabYear.Rows[0]["dependentlevel"].ToString() + "," +
                       tabYear.Rows[0]["Nodelevel"].ToString());
                }
                else
                {
                    m_PrjModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert " +
                        tabYear.Rows[0]["FoundationLevel"].ToString() + "," +
                        tabYear.Rows[0]["peoplelevel"].ToString() + "," +
                        tabYear.Rows[0]["dependentlevel"].ToString() + "," +
                        tabYear.Rows[0]["Nodelevel"].ToString());
                }


                String sqldeletesum = "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
                m_PrjModule.ExecuteNonQuery(CommandType.Text, sqldeletesum);

                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");

            }
            catch (Exception)
            {
            }

            func.Invoke();
            // Same money-flow sequence as in FuncCalcluteAllCompareSL, also unguarded.
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[DeleteProjMoneyFlowByLevels]");

            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFlow_clearData]");

            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeOneToFour]");

            if (!bool.Parse(m_PrjModule.ExecuteDataset(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture_NotMoneyFLow]").Tables[0].Rows[0][0].ToString()))
                m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeFiveToSix_Fixture]");
            m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_ComputeToTopEND]");
            func.Invoke();
            {
                try
                {
                    // Exceptions from the final-total computation are discarded so that the last
                    // func call and the page refresh still run.
                    m_PrjModule.m_prjMoneyFinalSL.ComputEnd();
                }
                catch (System.Exception)
                {
                }
                
            }

            func.Invoke();
            // Redisplays whichever page is showing so it picks up the new results; skipped when no
            // page is active.
            if (null != ActivePage)
                ActivePage.UpdateData(true);
        }

        /// <summary>
        /// 重新计算当前页，包括刷新数据
        /// </summary>
        private void ITEM_Func_Current_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Recalculates only the active page, bracketed by its BasebeforeFuncCalcluteAll and
            // BaseAfterFuncCalcluteAll hooks. UpdateData(true) runs after CalcluteAll and before
            // the after hook.
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
            if (null == ActivePage)
                return;
            ActivePage.BasebeforeFuncCalcluteAll();

            ActivePage.CalcluteAll();
            ActivePage.UpdateData(true);

            ActivePage.BaseAfterFuncCalcluteAll();
            this.Cursor = System.Windows.Forms.Cursors.Default;
        }

        private void Item_Func_Refresh_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Reloads data for the selection on the active page without recalculating anything.
            if (null != ActivePage)
                ActivePage.RefreshDataForSelected();
        }

        private void ITEM_PRJ_Close_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            Close();
        }

        private void COMM_CopyToClipBoard_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Only starts calc.exe, found through the shell search path; the clipboard is not
            // touched here.
            Process.Start("calc.exe");
        }

        private void c1CommandWord_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            VbLibrary.WordExcel.OpenOffice.OpenWord();
        }

        private void c1CommandHelp00_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            try
            {
                // dlg is a form-level help dialog reused across clicks. It is filled with the
                // project's ration sort ID and the active page name. If already visible it is
                // brought forward and re-pointed through SetRbox02; otherwise it is shown
                // modelessly. Any exception, including one from a null ActivePage, is swallowed.
                dlg.RationId = m_PrjModule.m_PrjProperty.RationSortID;
                dlg.PageName = ActivePage.m_PageName;
                if (dlg.Visible)
                {
                    dlg.BringToFront();
                    dlg.SetRbox02(dlg.PageName, dlg.RationId);
                }
                else
                    dlg.Show();
            }
            catch
            {
            }
        }

        private void c1CommandExcel_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            VbLibrary.WordExcel.OpenOffice.OpenExcel();
        }

        private void c1CommandItemUser_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Proceeds only when UserCanDo equals Int32.MaxValue. Any other value shows the
            // ONLY_OWER_CANDO resource message and returns without opening the dialog.
            if (m_PrjModule.UserCanDo!=Int32.MaxValue)
            {
                Resource.ShowMessage("ONLY_OWER_CANDO");
                return; 
            }
            VbLibrary.ItemUserDlg itemUser = new VbLibrary.ItemUserDlg(m_PrjModule.Connection);
            itemUser.ShowDialog();
        }

        private void ITEM_COMPARE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // This local dlg hides the form's help-dialog field of the same name inside this
            // handler. A new ItemCompare is created on each click and shown modally.
            ItemCompare dlg=new ItemCompare(this.m_PrjModule.Connection,this.m_PrjModule);
            dlg.ShowDialog( );        
        }

        private void PAGE_COMM_ITEM_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Navigation handlers share one pattern: select the top-level tab, select an inner tab
            // where there is one, set the caption in lblPageName, then mark the clicked command
            // through SetCOMMChecked.
            tabControl.SelectedTab = PagePrjAttribute;
            lblPageName.Text = "项目属性设置";
            SetCOMMChecked(sender);
        }

        private void PAGE_COMM_MANNUAL_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            // PageBasePrice handlers each also pick an inner tab of ctrlBasePrice.CrownBasePrice,
            // so the same top tab shows a different calculator per command.
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjManControl;
            lblPageName.Text = "人工单价计算";
            SetCOMMChecked(sender);
        }

        private void PAGE_COMM_MATERIAL_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjMaterial;
            lblPageName.Text = "材料单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_MATERIAL_DRIVE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjMaterialDriveFee;
            lblPageName.Text = "材料运杂费计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_DFS_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjDfs;
            lblPageName.Text = "电风水单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_MACHINE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjMachine;
            lblPageName.Text = "机械单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_SSL_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjStoneStep;
            lblPageName.Text = "砂石料工序单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_SSLPRICE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjStone;
            lblPageName.Text = "砂石料单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_ASSORT_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjAssort;
            lblPageName.Text = "配合比计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_SBDrive_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageBasePrice;
            ctrlBasePrice.CrownBasePrice.SelectedTab = ctrlBasePrice.PrjSBDriveFee;
            lblPageName.Text = "设备运杂费计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_PRICE_C_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageEngineerPrice;
            // PageEngineerPrice handlers pick the inner tab of
            // ctrlPrjEngineerMain.CrownEngineerMain in the same way.
            ctrlPrjEngineerMain.CrownEngineerMain.SelectedTab = ctrlPrjEngineerMain.PrjFundation;
            lblPageName.Text = "建筑工程单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_PRICE_F_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageEngineerPrice;
            ctrlPrjEngineerMain.CrownEngineerMain.SelectedTab = ctrlPrjEngineerMain.FixturePrice;
            lblPageName.Text = "安装工程单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_PRICESEMI_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageEngineerPrice;
            ctrlPrjEngineerMain.CrownEngineerMain.SelectedTab = ctrlPrjEngineerMain.SemiPrice;
            lblPageName.Text = "中间单价计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_FECHFEE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageEngineerPrice;
            ctrlPrjEngineerMain.CrownEngineerMain.SelectedTab = ctrlPrjEngineerMain.FetchFee;
            lblPageName.Text = "取费管理";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_APPENDRATION_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageEngineerPrice;
            ctrlPrjEngineerMain.CrownEngineerMain.SelectedTab = ctrlPrjEngineerMain.AppenRation;
            lblPageName.Text = "补充定额计算";
            SetCOMMChecked(sender);
        }

        /// <summary>
        /// 施工辅助工程
        /// </summary>
        private void SHOW_COMM_ASSIST_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Acts only for _type 1. For other types the click does nothing, and the check marks
            // are left unchanged as well.
            if (_type == 1)
            {
                tabControl.SelectedTab = PageFbgs;
                ctrlStepGYS.tblStepGys.SelectedTab = ctrlStepGYS.tblpageTempFee;
                lblPageName.Text = "施工辅助工程";
                SetCOMMChecked(sender);
            }
        }

        private void SHOW_COMM_Constuct_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // The top-level tab is switched for every _type, but the inner tab is chosen only for
            // 1 (ctrlStepGYS) or 2 and 4 (ctrlStepGYSSL). Any other value leaves the inner tab as
            // it was.
            tabControl.SelectedTab = PageFbgs;
            if (_type == 1)
                ctrlStepGYS.tblStepGys.SelectedTab = ctrlStepGYS.tblpageFoundation;
            else if (_type == 2 || _type == 4)
                ctrlStepGYSSL.tblStepGys.SelectedTab = ctrlStepGYSSL.tblpageFoundation;

            lblPageName.Text = "建筑工程";
            SetCOMMChecked(sender);
        }

        /// <summary>
        /// 环境保护和水土保护
        /// </summary>
        private void SHOW_COMM_Env_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Like the auxiliary-works handler, does nothing unless _type is 1.
            if (_type == 1)
            {
                tabControl.SelectedTab = PageFbgs;
                ctrlStepGYS.tblStepGys.SelectedTab = ctrlStepGYS.tblEnvProtected;
                lblPageName.Text = "环境保护和水土保持工程";
                SetCOMMChecked(sender);
            }
        }

        private void SHOW_COMM_Fix_JD_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageFbgs;
            if (_type == 1)
                ctrlStepGYS.tblStepGys.SelectedTab = ctrlStepGYS.tblpageMachineFix;
            else if (_type == 2 || _type == 4)
                ctrlStepGYSSL.tblStepGys.SelectedTab = ctrlStepGYSSL.tblpageMachineFix;

            lblPageName.Text = "机电设备安装工程";
            // Type 4 overwrites the caption just set, so only that type shows a different label.
            if (_type == 4)
                lblPageName.Text = "设备及安装工程";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_Fix_JS_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageFbgs;
            if (_type == 1)
                ctrlStepGYS.tblStepGys.SelectedTab = ctrlStepGYS.tblpageSteelFix;
            else if (_type == 2 || _type == 4)
                ctrlStepGYSSL.tblStepGys.SelectedTab = ctrlStepGYSSL.tblpageSteelFix;

            lblPageName.Text = "金属结构安装工程";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_PEOPLEMOVE_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Does nothing unless _type is 1; the same holds for the independent-fee handler
            // below.
            if (_type == 1)
            {
                tabControl.SelectedTab = PageConstructAndMove;
                lblPageName.Text = "建设征地和移民安置工程";
                SetCOMMChecked(sender);
            }
        }

        private void SHOW_COMM_DEPEND_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            if (_type == 1)
            {
                tabControl.SelectedTab = PageFee;
                lblPageName.Text = "独立费用计算";
                SetCOMMChecked(sender);
            }
        }

        private void SHOW_COMM_GysYear_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // _type 1 drives ctrlPrjFinalGYS; 2 and 4 drive ctrlPrjFinalGYSSL. The two-if form in
            // the next two handlers behaves the same, because both conditions cannot hold at once.
            tabControl.SelectedTab = PageTotalGs;
            if (_type == 1)
                ctrlPrjFinalGYS.FinalGYSMain.SelectedTab = ctrlPrjFinalGYS.PageYear;
            else if(_type == 2||_type == 4)
                ctrlPrjFinalGYSSL.FinalGYSMain.SelectedTab = ctrlPrjFinalGYSSL.PageYear;
            lblPageName.Text = "分年度投资计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_CashMove_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageTotalGs;
            if (_type == 1)
                ctrlPrjFinalGYS.FinalGYSMain.SelectedTab = ctrlPrjFinalGYS.PageMoneyFlow;
            if (_type == 2 || _type == 4)
                ctrlPrjFinalGYSSL.FinalGYSMain.SelectedTab = ctrlPrjFinalGYSSL.PageMoneyFlow;
            lblPageName.Text = "资金流计算";
            SetCOMMChecked(sender);
        }

        private void SHOW_COMM_ALLGYS_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            tabControl.SelectedTab = PageTotalGs;
            if (_type == 1)
                ctrlPrjFinalGYS.FinalGYSMain.SelectedTab = ctrlPrjFinalGYS.PageAllGYS;
            if (_type == 2 || _type == 4)
                ctrlPrjFinalGYSSL.FinalGYSMain.SelectedTab = ctrlPrjFinalGYSSL.PageAllGYS; 
            lblPageName.Text = "工程总概算";
            SetCOMMChecked(sender);

        }

        private void SHOW_COMM_REPORT_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // The report page has no inner tab and is selected for every _type.
            tabControl.SelectedTab = PageReport;
            lblPageName.Text = "报表输出";
            SetCOMMChecked(sender);
        }

        /// <summary>
        /// Clears the Checked flag of each page command listed, then checks the sender. A new page
        /// command must be added to this list, or its check mark will stay on after another page is
        /// chosen.
        /// </summary>
        private void SetCOMMChecked(object sender)
        {
            SHOW_COMM_ITEM.Checked = false;
            SHOW_COMM_MANNUAL.Checked = false;
            SHOW_COMM_MATERIAL.Checked = false;
            SHOW_COMM_MATERIAL_DRIVE.Checked = false;
            SHOW_COMM_PEOPLEMOVE.Checked = false;
            SHOW_COMM_DEPEND.Checked = false;
            SHOW_COMM_PRICE_C.Checked = false;
            SHOW_COMM_PRICE_F.Checked = false;
            SHOW_COMM_ASSIST.Checked = false;
            SHOW_COMM_Constuct.Checked = false;
            SHOW_COMM_REPORT.Checked = false;
            SHOW_COMM_GysYear.Checked = false;
            SHOW_COMM_DFS.Checked = false;
            SHOW_COMM_MACHINE.Checked = false;
            SHOW_COMM_SSL.Checked = false;
            SHOW_COMM_SSLPRICE.Checked = false;
            SHOW_COMM_ASSORT.Checked = false;
            SHOW_COMM_SBDrive.Checked = false;
            SHOW_COMM_PRICESEMI.Checked = false;
            SHOW_COMM_FECHFEE.Checked = false;
            SHOW_COMM_APPENDRATION.Checked = false;
            SHOW_COMM_Env.Checked = false;
            SHOW_COMM_Fix_JD.Checked = false;
            SHOW_COMM_Fix_JS.Checked = false;
            SHOW_COMM_CashMove.Checked = false ;
            SHOW_COMM_ALLGYS.Checked = false;
            SHOW_COMM_ASSIST_SL.Checked = false;
            SHOW_COMM_DEPENDSL.Checked = false;
            SHOW_COMM_EV_SL.Checked = false;
            // sender must be a C1Command, or the cast throws InvalidCastException. A sender that
            // is not in the list above is still checked.
            C1.Win.C1Command.C1Command comm = (C1.Win.C1Command.C1Command)sender;

            comm.Checked = true;
        }
    }
}
