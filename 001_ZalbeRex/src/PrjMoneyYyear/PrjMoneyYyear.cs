/*
 * Manages the yearly investment split. The grid loads rows through GS_MoneyYear_selectBegin, saves
 * edited rows through GS_MoneyYear_Update and deletes through GS_MoneyYear_Delete. The 生成 button,
 * wired on first show, compares the year count and part levels on the page with those stored in
 * projtableYearSetup. It then rebuilds the year table through GS_MoneyYear_insert and stores the
 * new settings. Percentage edits recompute that year's amount and re-sum the parents, and a leaf
 * row cannot be left while its percentages total neither 0 nor 100. Rows whose ismoneyYear flag is
 * off are hidden unless 显示已删除 is checked, and 取消删除 sets the flag back.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;
using ZalbeRex.Static;

namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// 水电项目(类型1)的分年度投资：每个末级项目按年度填投资比例(Y1..Y25)，金额(YP1..YP25)=投资合计×比例，
    /// 父项目由子项目汇总。删除只是把项目标为不计入分年度(ismoneyYear)，可以“取消删除”。
    /// Twin of PrjMoneyYyearSL; the page passes the same controls in UserData (0 生成, 1 级别,
    /// 2 年数, 3 显示比例, 4 显示已删除, 5 独立费用级别, 6 枢纽级别, 7 移民级别) and the 取消删除 command
    /// in UserData2.
    /// </summary>
    public class PrjMoneyYyear : PrjDataAccess
    {
        /// <summary>
        /// Set after the first OnBeforeShowGrid wires the handlers, so later shows add no second
        /// copy and a single click does not run the build twice.
        /// </summary>
        bool IsAdvised = false;

        public PrjMoneyYyear()
        {
            m_ColIdex = new ColIdexs();
            m_ColIdex.TreeCode = PrjMoneyYyearCols.colTreecode;
        }

        #region 表格属性
        public override string GridCaption
        {
            get
            {
                string sCaption = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|Y1|YP1|Y2|YP2|Y3|YP3|Y4|YP4|Y5|YP5|Y6|YP6|Y7|YP7|Y8|YP8|Y9|YP9|Y10|YP10|Y11|YP11|Y12|YP12|Y13|YP13|Y14|YP14|Y15|YP15|Y16|YP16|Y17|YP17|Y18|YP18|Y19|YP19|Y20|YP20|Y21|YP21|Y22|YP22|Y23|YP23|Y24|YP24|Y25|YP25|备注|ismoneyYear";
                // A calculation unit of 1 leaves {0} empty; any other unit writes 万, giving
                // 投资合计(万元).
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                    sCaption = String.Format(sCaption, "");
                else
                    sCaption = String.Format(sCaption, "万");

                Control[] sCtrl = TheGrid.UserData as Control[];
                // Without the page controls, only the first amount header is relabelled.
                if (sCtrl == null)
                    return getCaptionMoneyShow(1, sCaption);
                NumericUpDown numUDTheSum = (NumericUpDown)sCtrl[2];
                CheckBox cheBoUnitYear = (CheckBox)sCtrl[3];
                // Example: with 3 years and 显示比例 checked, Y1..Y3 become 第1年..第3年 and the amounts
                // keep YPn. Unchecked, YP1..YP3 are relabelled instead.
                int nTheSum = (int)numUDTheSum.Value;
                // 显示比例 shows the year labels on the percentage columns, otherwise on the
                // amounts.
                if (cheBoUnitYear.Checked)
                    return getCaption(nTheSum, sCaption);
                else
                    return getCaptionMoneyShow(nTheSum, sCaption);
            }
        }

        public override int DataColFrozen
        {
            // Frozen columns: SortID, TreeID, TreeCode, 编号 and the name.
            get { return 5; }
        }
        #endregion

        #region 访问数据库
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand aCommand = new SqlCommand();
            aCommand.Connection = m_Connection;
            aCommand.CommandType = CommandType.StoredProcedure;
            aCommand.CommandText = "GS_MoneyYear_selectBegin";
            return aCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand aCommand = new SqlCommand();
            aCommand.Connection = m_Connection;
            aCommand.CommandType = CommandType.StoredProcedure;
            aCommand.CommandText = "GS_MoneyYear_Update";
            SqlParameter[] sPara = ParameterDefine.get_UPDATE_MoneyYear(row);
            for (int i = 0; i < sPara.Length; i++)
                aCommand.Parameters.Add(sPara[i]);
            return aCommand;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand aCommand = new SqlCommand();
            aCommand.Connection = m_Connection;
            aCommand.CommandType = CommandType.StoredProcedure;
            aCommand.CommandText = "GS_MoneyYear_Delete";
            SqlParameter[] sPara = ParameterDefine.get_DELETE_MoneyYear(row);
            for (int i = 0; i < sPara.Length; i++)
                aCommand.Parameters.Add(sPara[i]);
            return aCommand;
        }
        #endregion

        #region 生成
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // The handlers are attached once, however often the grid is shown.
            if (!IsAdvised)
            {
                // UserData slot 0 is the 生成 button. The other slots are read only when it is
                // clicked.
                Control[] ctrs = TheGrid.UserData as Control[];
                if (ctrs != null)
                {
                    Button btnBuild = (Button)ctrs[0];
                    btnBuild.Click += btnBuild_Click;
                }
                C1Command undo = TheGrid.UserData2 as C1Command;
                if (undo != null)
                    undo.Click += new ClickEventHandler(UnDelete_Click);
                // This row-change guard enforces the percentage-total rule when the user leaves a
                // leaf row.
                TheGrid.BeforeRowColChange += TheGrid_BeforeRowColChange;
                IsAdvised = true;
            }
        }

        private void btnBuild_Click(object sender, EventArgs e)
        {
            // The wait cursor is reset in the finally block, so it is restored even when the build
            // fails.
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                // A direct cast is used here because this handler is attached only when UserData
                // was a Control[].
                Control[] ctrs = (Control[])TheGrid.UserData;
                NumericUpDown numUDTreeLevel = (NumericUpDown)ctrs[1];
                NumericUpDown numUDTheSum = (NumericUpDown)ctrs[2];
                NumericUpDown numUDDependLevel = (NumericUpDown)ctrs[5];
                NumericUpDown numUDFoundationLevel = (NumericUpDown)ctrs[6];
                NumericUpDown numUDPeopleLevel = (NumericUpDown)ctrs[7];
                int foundationlevel = (int)numUDFoundationLevel.Value;
                int peoplelevel = (int)numUDPeopleLevel.Value;
                int dependlevel = (int)numUDDependLevel.Value;
                int theYearSum = (int)numUDTheSum.Value;
                int treeLevel = (int)numUDTreeLevel.Value;

                // No data rows below the fixed rows means nothing has been entered yet, so the
                // build runs without a warning.
                bool row0Falg = TheGrid.Rows.Count <= TheGrid.Rows.Fixed;
                bool yearChangeFlag = true, foundationChange = true, peopleChange = true, dependChange = true;
                // The old values default to the page values. If the stored settings cannot be
                // read, the catch clears every change flag, so a filled grid takes the plain
                // rebuild path and a cancel has nothing different to restore.
                int theYearSumOld = theYearSum, foundationlevelOld = foundationlevel, peoplelevelOld = peoplelevel, dependlevelOld = dependlevel;
                try
                {
                    string sql = "Select top 1 yearSum,Nodelevel,FoundationLevel,PeopleLevel,DependentLevel from projtableYearSetup";
                    DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
                    // Fields are read by position: 0 yearSum, 2 FoundationLevel, 3 PeopleLevel, 4
                    // DependentLevel. Nodelevel at position 1 is not compared, so a change of 级别
                    // alone counts as no change. Example: stored and page year counts both 5,
                    // stored 枢纽 level 2, page 3 gives foundationChange true and the other two
                    // flags false.
                    theYearSumOld = (int)(dt.Rows[0].ItemArray[0]);
                    foundationlevelOld = (int)(dt.Rows[0].ItemArray[2]);
                    peoplelevelOld = (int)(dt.Rows[0].ItemArray[3]);
                    dependlevelOld = (int)(dt.Rows[0].ItemArray[4]);
                    // A changed year count marks all three parts as changed, so a year change
                    // always brings up the prompt.
                    yearChangeFlag = theYearSumOld != theYearSum;
                    foundationChange = yearChangeFlag || foundationlevelOld != foundationlevel;
                    peopleChange = yearChangeFlag || peoplelevelOld != peoplelevel;
                    dependChange = yearChangeFlag || dependlevelOld != dependlevel;
                }
                catch (Exception)
                {
                    yearChangeFlag = foundationChange = peopleChange = dependChange = false;
                }

                // First build: no prompt and no flow clear, and the page settings are saved.
                if (row0Falg)
                {
                    Build(foundationlevel, peoplelevel, dependlevel, theYearSum, false);
                    saveParasInfo(foundationlevel, peoplelevel, dependlevel, theYearSum, treeLevel);
                }
                else if (foundationChange || peopleChange || dependChange)
                {
                    // Cancelling puts the stored values back into the page controls and leaves the
                    // data as it was.
                    if (DialogResult.OK == MessageBox.Show("此操作会导致以前输入无效，是否继续？", "提示！", MessageBoxButtons.OKCancel))
                    {
                        // A changed year count clears the years past it; a changed level resets the
                        // percentages of that part (1 枢纽, 3 移民, 4 独立费用).
                        string updateStr = "";
                        // Example: theYearSum 3 builds "Y4=0,YP4=0,...,Y25=0,YP25=0,", and the
                        // trailing comma is cut before the update runs. With 25 years the string
                        // stays empty and no update runs.
                        for (int i = theYearSum + 1; i <= 25; i++)
                            updateStr += "Y" + i + "=0,YP" + i + "=0,";
                        if (yearChangeFlag && updateStr.Length > 0)
                            TheModule.ExecuteNonQuery(CommandType.Text, "Update dbo.ProjTableYear set " + updateStr.Substring(0, updateStr.Length - 1));
                        // The per-part resets run only when the year count is unchanged, each for
                        // a level that differs, passing the codes 1, 3 and 4.
                        if (!yearChangeFlag)
                        {
                            if (foundationChange)
                                TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_UpdatePercentToZero 1");
                            if (peopleChange)
                                TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_UpdatePercentToZero 3");
                            if (dependChange)
                                TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_UpdatePercentToZero 4");
                        }
                        // This rebuild also clears the cash-flow detail, matching the warning that
                        // earlier input becomes invalid.
                        Build(foundationlevel, peoplelevel, dependlevel, theYearSum, true);
                        saveParasInfo(foundationlevel, peoplelevel, dependlevel, theYearSum, treeLevel);
                    }
                    else
                    {
                        numUDFoundationLevel.Value = foundationlevelOld;
                        numUDPeopleLevel.Value = peoplelevelOld;
                        numUDDependLevel.Value = dependlevelOld;
                        numUDTheSum.Value = theYearSumOld;
                    }
                }
                else
                {
                    // Nothing changed: the table is rebuilt without clearing the flow, the
                    // end-of-table computation runs, and the settings are not saved again.
                    Build(foundationlevel, peoplelevel, dependlevel, theYearSum, false);
                    TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
                }
                // Every path ends here, including the cancelled one, so the grid is reloaded and
                // the deleted rows are hidden again.
                TheGrid.UpdateData(true, null, null);
                ApplyDeleteFilter();
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// The hydropower procedure takes the three part levels (枢纽, 移民, 独立费用), the same call
        /// the whole-project calculation makes.
        /// </summary>
        private void Build(int foundationlevel, int peoplelevel, int dependlevel, int year, bool clearFlow)
        {
            SqlParameter[] levels = {
                new SqlParameter("@FoundationLevel", foundationlevel),
                new SqlParameter("@PeopleLevel", peoplelevel),
                new SqlParameter("@DependentLevel", dependlevel) };
            // Order matters: rows are inserted for the given levels first. Then the rows of
            // summary items (ISSUM=1 in ProjTable) are removed from ProjTableYear, so only
            // non-summary items keep their own year rows.
            TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert @FoundationLevel,@PeopleLevel,@DependentLevel", levels);
            TheModule.ExecuteNonQuery(CommandType.Text, "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)");
            // A one-year plan takes an extra procedure call after the insert and cleanup.
            if (year == 1)
                TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_oneYear100");
            if (clearFlow)
                TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_detail_delete]");
        }

        private void saveParasInfo(int foundationlevel, int peoplelevel, int dependlevel, int year, int level)
        {
            // Writes the page values into the row held by m_PrjMoneyYearInfo and saves it as a
            // modified row.
            DataRow row = TheModule.m_PrjMoneyYearInfo.m_Row;
            row["yearsum"] = year;
            row["FoundationLevel"] = foundationlevel;
            row["PeopleLevel"] = peoplelevel;
            row["DependentLevel"] = dependlevel;
            row["nodelevel"] = level;
            TheModule.m_PrjMoneyYearInfo.UpdateData(true, row, DataRowState.Modified);
        }
        #endregion

        #region 删除与取消删除
        /// <summary>
        /// 隐藏已删除(不计入分年度)的项目
        /// </summary>
        public void showSepecialDelete()
        {
            if (TheGrid == null)
                return;
            // If the grid has no flag column, nothing is hidden.
            int col = TheGrid.ColFixed + PrjMoneyYyearCols.colismoneyYear;
            if (col >= TheGrid.Cols.Count)
                return;
            // This only hides rows. It never sets Visible back to true.
            for (int i = TheGrid.Rows.Fixed; i < TheGrid.Rows.Count; i++)
            {
                if (IsDeleted(TheGrid[i, col]))
                    TheGrid.Rows[i].Visible = false;
            }
        }

        private static bool IsDeleted(object ismoneyYear)
        {
            // Null or DBNull counts as included, so a row with no flag stays visible.
            if (ismoneyYear == null || ismoneyYear is DBNull)
                return false;
            // A row counts as deleted when its flag does not convert to true.
            return !CommonCSharp.Function.ToBool(ismoneyYear, true, false);
        }

        private void ApplyDeleteFilter()
        {
            Control[] ctrs = TheGrid.UserData as Control[];
            // The 显示已删除 box is slot 4. With no controls, or the box unchecked, the deleted rows
            // are hidden.
            CheckBox showDelete = ctrs == null ? null : ctrs[4] as CheckBox;
            if (showDelete == null || !showDelete.Checked)
                showSepecialDelete();
        }

        /// <summary>
        /// 取消删除：所选项目重新计入分年度
        /// </summary>
        private void UnDelete_Click(object sender, ClickEventArgs e)
        {
            try
            {
                if (!TheGrid.IsSelectionValid())
                    return;
                int col = TheGrid.ColFixed + PrjMoneyYyearCols.colismoneyYear;
                // Only a row whose flag marks it deleted is restored; on any other row the command
                // does nothing.
                if (!IsDeleted(TheGrid[TheGrid.Row, col]))
                    return;
                // The flag column is named as the select procedure returns it.
                string column = TheDataTable.Columns[PrjMoneyYyearCols.colismoneyYear].ColumnName.Replace("]", "]]");
                // Closing brackets in the name are doubled so the name stays inside its [...]
                // quoting. The TreeID is passed as a parameter.
                string sql = "UPDATE dbo.ProjTableYear SET [" + column + "]=1 WHERE TreeID=@TreeID";
                TheModule.ExecuteNonQuery(CommandType.Text, sql,
                    new SqlParameter("@TreeID", TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMoneyYyearCols.colTreeID]));
                // The current row index is kept across the reload and restored if the grid still
                // has that many rows.
                int row = TheGrid.Row;
                TheGrid.UpdateData(true, null, null);
                ApplyDeleteFilter();
                if (row < TheGrid.Rows.Count)
                    TheGrid.Row = row;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);
            // After a delete the grid reloads so the changed flags show, and the deleted rows are
            // hidden again.
            TheGrid.UpdateData(true, null, null);
            ApplyDeleteFilter();
        }

        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            C1Command undo = TheGrid.UserData2 as C1Command;
            // The 取消删除 command is enabled only for a valid selection on a row whose flag column
            // exists and marks it deleted.
            if (undo != null)
                undo.Enabled = TheGrid.IsSelectionValid()
                    && TheGrid.ColFixed + PrjMoneyYyearCols.colismoneyYear < TheGrid.Cols.Count
                    && IsDeleted(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMoneyYyearCols.colismoneyYear]);
        }
        #endregion

        #region 编辑与计算
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            // A parent row holds the sums of its children. On a parent, only 编号, the name and 备注
            // stay editable.
            bool canEdit = TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node);
            int base_Col = grid.ColFixed;
            //费用合计只能用公式自动得出
            if (e.Col == base_Col + PrjMoneyYyearCols.coltotalMoney || e.Col == base_Col + PrjMoneyYyearCols.colismoneyYear)
                e.Cancel = true;
            if (!canEdit && e.Col != base_Col + PrjMoneyYyearCols.colMemeo && e.Col != base_Col + PrjMoneyYyearCols.colname && e.Col != base_Col + PrjMoneyYyearCols.colcode)
                e.Cancel = true;
            // Amounts are computed from the percentage just to their left.
            for (int i = base_Col + PrjMoneyYyearCols.colYP1; i <= base_Col + PrjMoneyYyearCols.colYP25; i += 2)
                if (e.Col == i)
                    e.Cancel = true;
        }

        /// <summary>
        /// A percentage edit recomputes that year's amount (合计×比例%) and the parents' sums.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            int base_Col = grid.ColFixed;
            // yearIndex counts columns from Y1. Percentage and amount columns alternate, so even
            // offsets are percentages and odd offsets are amounts, which are skipped along with
            // columns left of Y1 or right of Y25. Example: offset 4 is Y3, and its amount lands in
            // the next column, YP3.
            int yearIndex = e.Col - base_Col - PrjMoneyYyearCols.colY1;
            if (yearIndex < 0 || e.Col > base_Col + PrjMoneyYyearCols.colY25 || yearIndex % 2 != 0)
                return;
            try
            {
                decimal total = Convert.ToDecimal(CommonCSharp.Function.ToDouble(grid[e.Row, base_Col + PrjMoneyYyearCols.coltotalMoney]));
                decimal percent = Convert.ToDecimal(CommonCSharp.Function.ToDouble(grid[e.Row, e.Col]));
                grid[e.Row, e.Col + 1, true] = YearAmount(total, percent);
                // Summing from the topmost ancestor re-adds every level above the edited row in
                // that one amount column.
                Node top = TreeFunction.GetTopMostParent(grid.Rows[e.Row].Node);
                ArrayList affected = new ArrayList();
                TreeFunction.AggreteNode(grid, top, e.Col + 1, 0, true, AggreteFunctionDefine.Sum, ref affected);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 年度金额 = 投资合计 × 比例% ，保留两位，例如 1000 × 33.3333% = 333.33
        /// </summary>
        public static decimal YearAmount(decimal total, decimal percent)
        {
            // Math.Round on a decimal uses banker's rounding by default, so a value exactly
            // halfway goes to the even cent, e.g. 0.125 becomes 0.12.
            return Math.Round(total * percent / 100, 2);
        }

        /// <summary>
        /// 一行各年度比例之和
        /// </summary>
        private decimal GetRowSumPercent(BaseGrid grid, int row)
        {
            decimal sum = 0;
            try
            {
                // The step of 2 visits only percentage columns. A cell that does not parse throws
                // and the whole sum becomes 0, which the row-change guard accepts as not filled
                // in.
                for (int col = grid.ColFixed + PrjMoneyYyearCols.colY1; col <= grid.ColFixed + PrjMoneyYyearCols.colY25; col += 2)
                    sum += decimal.Parse(grid[row, col].ToString());
            }
            catch (Exception)
            {
                sum = 0;
            }
            return sum;
        }

        private void TheGrid_BeforeRowColChange(object sender, RangeEventArgs e)
        {
            if (!TheGrid.IsSelectionValid())
                return;
            // Only a move to a different row triggers the check. Moving across columns of the same
            // row does not.
            if (e.NewRange.r1 == e.OldRange.r1) return;
            if (e.OldRange.r1 < TheGrid.Rows.Fixed || e.OldRange.r1 >= TheGrid.Rows.Count) return;
            bool isLeaf = TreeFunction.NodeIsLeaf(TheGrid.Rows[e.OldRange.r1].Node);
            // Example: 30 + 30 + 30 = 90 blocks the move with a warning, while totals of 0 or 100
            // let it pass.
            decimal dPercentSum = GetRowSumPercent(TheGrid, e.OldRange.r1);
            // A leaf whose percentages total neither 0 nor 100 cannot be left.
            if (isLeaf && Math.Abs(100 - dPercentSum) > 0.00001m && Math.Abs(dPercentSum) > 0.00001m)
            {
                MessageBox.Show("百分比之和不为100%！", "警告！", MessageBoxButtons.OK);
                e.Cancel = true;
            }
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                int Base_Col = grid.ColFixed;
                // Zero values in the total and year columns are drawn blank.
                if (e.Col >= Base_Col + PrjMoneyYyearCols.coltotalMoney && e.Col <= Base_Col + PrjMoneyYyearCols.colYP25
                    && Math.Abs(CommonCSharp.Function.ToDouble(grid[e.Row, e.Col])) < 0.00001)
                    e.Text = "";
            }
            catch (Exception)
            {
            }
        }

        private string getCaption(int year, string oldCaption)
        {
            // The pattern needs a digit right after Y, so YPn and ismoneyYear are not matched and
            // only the percentage headers are relabelled.
            Regex re = new Regex(@"Y[0-9]+", RegexOptions.Compiled);
            MatchCollection mc = re.Matches(oldCaption);
            int count = mc.Count < year ? mc.Count : year;
            for (int i = count - 1; i >= 0; i--)
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, "第" + (i + 1) + "年", mc[i].Index, mc[i].Length);
            return oldCaption;
        }

        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            Regex re = new Regex(@"YP[0-9]+", RegexOptions.Compiled);
            MatchCollection mc = re.Matches(oldCaption);
            int count = mc.Count < year ? mc.Count : year;
            // Same backward replacement as getCaption, applied to the amount headers so earlier
            // match positions stay valid.
            for (int i = count - 1; i >= 0; i--)
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, "第" + (i + 1) + "年", mc[i].Index, mc[i].Length);
            return oldCaption;
        }
        #endregion
    }
}
