/*
 * Serves the grid that spreads each cost row's total investment over up to 25 years. Each year has
 * a Y column that holds a percentage and a YP column that holds the amount. Select, update and
 * delete go through stored procedures, and the build button decides how to rebuild the rows. It
 * compares the year count and levels entered in the UI with the stored setup row, then zeroes,
 * regenerates and saves them. Edit hooks lock the totals and amounts, and fees are derived as
 * total × percent / 100. Results are summed into parent rows and into a summary row whose SortID
 * is 90.
 */
using System;
using System.Data;
using System.Drawing;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using C1.Win.C1FlexGrid;
using UI;
using ZalbeRex.Static;
using ZalbeRex.Function;
using System.Collections;

namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// 建安，设备，其他费用 之间的数据访问类（费用表属性）
    /// </summary>
    public class PrjMoneyYyearSL : PrjDataAccess
    {
        /// <summary>
        /// Set after the first OnBeforeShowGrid, so the button and grid handlers are attached only
        /// once however often the grid is shown.
        /// </summary>
        bool IsAdvised = false;
        #region 构造函数
        /// <summary>
        /// 构造函数
        /// </summary>
        public PrjMoneyYyearSL()
        {
            // The base class finds the TreeCode column through m_ColIdex, so the column index must
            // be set before any tree operation.
            m_ColIdex = new ColIdexs();
            m_ColIdex.TreeCode = PrjMoneyYyearSLCols.colTreecode;
        }
        #endregion

        #region 表格属性
        /// <summary>
        /// 表格标题
        /// </summary>
        public override string GridCaption
        {
            get
            {
                // Pipe-separated headers, one per column, with Y/YP pairs for years 1 to 25; the
                // {0} placeholder takes the unit prefix.
                string sCaption = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|Y1|YP1|Y2|YP2|Y3|YP3|Y4|YP4|Y5|YP5|Y6|YP6|Y7|YP7|Y8|YP8|Y9|YP9|Y10|YP10|Y11|YP11|Y12|YP12|Y13|YP13|Y14|YP14|Y15|YP15|Y16|YP16|Y17|YP17|Y18|YP18|Y19|YP19|Y20|YP20|Y21|YP21|Y22|YP22|Y23|YP23|Y24|YP24|Y25|YP25|备注";
                // A calculation unit equal to 1 (within 0.00001) shows plain yuan, and any other
                // unit shows the "万" prefix.
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - 1) < 0.00001m)
                    sCaption = String.Format(sCaption, "");
                else
                    sCaption = String.Format(sCaption, "万");

                // UserData is the shared control array: index 2 is the year-count spinner and
                // index 3 the check box that picks which header set is relabelled. For example, a
                // count of 3 with the box checked renames Y1 to Y3 to year labels, while unchecked
                // it renames YP1 to YP3.
                Control[] sCtrl = (Control[])TheGrid.UserData;
                NumericUpDown numUDTheSum = (NumericUpDown)sCtrl[2];
                CheckBox cheBoUnitYear = (CheckBox)sCtrl[3];
                int nTheSum = (int)numUDTheSum.Value;

                if (cheBoUnitYear.Checked)
                    return getCaption(nTheSum, sCaption);
                else
                    return getCaptionMoneyShow(nTheSum, sCaption);
            }
        }

        /// <summary>
        /// 数据列开始列
        /// </summary>
        public override int DataColFrozen
        {
            // Matches the first five caption entries (SortID, TreeID, TreeCode, code, name), which
            // stay fixed while the year columns scroll.
            get { return 5; }
        }
        #endregion

        #region 访问数据库
        /// <summary>
        /// SelectCommand
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            // The select procedure takes no parameters, so the row argument is ignored and the
            // whole table is loaded.
            SqlCommand aCommand = new SqlCommand();
            aCommand.Connection = m_Connection;

            aCommand.CommandType = CommandType.StoredProcedure;
            aCommand.CommandText = "GS_MoneyYear_selectBegin";

            return aCommand;
        }
        // Get UpdateCommand
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand aCommand = new SqlCommand();
            aCommand.Connection = m_Connection;

            aCommand.CommandType = CommandType.StoredProcedure;
            aCommand.CommandText = "GS_MoneyYear_Update";
            // ParameterDefine builds the parameters from the edited row, and they are added in the
            // order it returns them.
            SqlParameter[] sPara = ParameterDefine.get_UPDATE_MoneyYear(row);
            for (int i = 0; i < sPara.Length; i++)
                aCommand.Parameters.Add(sPara[i]);

            return aCommand;
        }
        // Get DeleteCommand
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand aCommand = new SqlCommand();
            aCommand.Connection = m_Connection;

            aCommand.CommandType = CommandType.StoredProcedure;
            aCommand.CommandText = "GS_MoneyYear_Delete";
            // Same pattern as the update command, using the delete procedure and parameters taken
            // from the row being removed.
            SqlParameter[] sPara = ParameterDefine.get_DELETE_MoneyYear(row);
            for (int i = 0; i < sPara.Length; i++)
                aCommand.Parameters.Add(sPara[i]);

            return aCommand;
        }
        #endregion

        /// <summary>
        /// Runs before every display, but the guard below limits the wiring of events to the first
        /// call.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            if (!IsAdvised)
            {
                // Index 0 of the control array is the build button, and it is wired to
                // btnBuild_Click.
                Control[] ctrs = (Control[])TheGrid.UserData;
                Button btnBuild = (Button)ctrs[0];
                btnBuild.Click += btnBuild_Click;

                // Lets a row change be vetoed while the percentages of the row being left do not
                // add up.
                TheGrid.BeforeRowColChange += TheGrid_BeforeRowColChange;

                IsAdvised = true;
            }
        }

        /// <summary>
        /// Rebuild that looks only at year count and node level, reading its spinners from
        /// UserData2 and UserData3. An empty grid is generated directly. A changed setting asks for
        /// confirmation, zeroes percentages, regenerates, saves and recomputes totals. An unchanged
        /// setting regenerates and runs the end computation.
        /// </summary>
        private void btnBuild_Click_1(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            bool levelChangeFlag = true;
            bool foundationLevelChangeFlag = true;
            bool row0Falg = false;

            NumericUpDown numUDTheSum = (NumericUpDown)TheGrid.UserData2;
            NumericUpDown numUDTreeLevel = (NumericUpDown)TheGrid.UserData3;
            int treeLevel = (int)numUDTheSum.Value ;
            int theYearSum = (int)numUDTreeLevel.Value;

            int theYearSumOld = theYearSum;
            int treeLevelOld = treeLevel;
            try
            {
                // If the setup table has no row, Rows[0] throws, and the catch treats both
                // settings as changed.
                string sql = "Select top 1 yearSum,Nodelevel from projtableYearSetup";
                DataTable dt = TheModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
                theYearSumOld = (int)(dt.Rows[0].ItemArray[0]);
                treeLevelOld = (int)(dt.Rows[0].ItemArray[1]);
                if (theYearSumOld == theYearSum && treeLevelOld == treeLevel)
                    levelChangeFlag = false;
                if (theYearSumOld == theYearSum)
                    foundationLevelChangeFlag = false;
            }
            catch(Exception ex)
            {
                levelChangeFlag = true;
                foundationLevelChangeFlag = true;
            }

            // The grid has no data rows beyond the fixed header, so this is the first generation
            // and no confirmation is needed.
            if ((TheGrid.Rows.Count <= TheGrid.Rows.Fixed))
                row0Falg = true;

            if (row0Falg)
            {
                #region 表格里面没有行, 即第一次生成
                // The only procedure argument is @level, which carries the tree level as an Int
                // input.
                SqlParameter[] sqlParams = { new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, true,
                                                  (byte)0, (byte)0, "", DataRowVersion.Proposed,  treeLevel) };
                // When _type is 4, the _FD insert procedure runs instead of the general one.
                if (TheItemForm._type == 4)
                    TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert_FD", sqlParams);
                else
                    TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert", sqlParams);

                // The chosen year count and level are written to the shared setup row and
                // committed, so the next build compares against them.
                DataRow row = TheModule.m_PrjMoneyYearInfoSL.m_Row;
                row["yearsum"] = theYearSum;
                row["nodelevel"] = treeLevel;
                TheModule.m_PrjMoneyYearInfoSL.UpdateData(true, row, DataRowState.Modified);

                // For a single year an extra statement runs before the grid is reloaded.
                if (theYearSum == 1)
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_oneYear100");

                TheGrid.UpdateData(true, null, null);
                #endregion
            }
            else
            {
                #region 表格里面有行
                if (levelChangeFlag)
                {
                    // Cancelling writes the stored values back into the spinners, so the UI again
                    // matches the database.
                    if (DialogResult.OK == MessageBox.Show("生成级别会导致以前输入无效，是否继续？", "提示！", MessageBoxButtons.OKCancel))
                    {
                        TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_UpdatePercentToZero");
                        SqlParameter[] sqlParams = { new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, true,
                                                          (byte)0, (byte)0, "", DataRowVersion.Proposed,  treeLevel) };
                        if (TheItemForm._type == 4)
                            if (TheModule.m_PrjProperty.RationSortID == 90022)
                                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert_GF", sqlParams);
                            else
                                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert_FD", sqlParams);
                        else
                            TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert", sqlParams);

                        DataRow row = TheModule.m_PrjMoneyYearInfoSL.m_Row;
                        row["yearsum"] = theYearSum;
                        row["nodelevel"] = treeLevel;
                        TheModule.m_PrjMoneyYearInfoSL.UpdateData(true, row, DataRowState.Modified);

                        if (theYearSum == 1)
                            TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_oneYear100");
                        // Detail rows are deleted, then the total column is re-aggregated for
                        // every root and the summary row is refreshed before the reload.
                        TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_detail_delete]");
                        computeALLTOTALFee(TheGrid, TheGrid.ColFixed + PrjMoneyYyearSLCols.coltotalMoney);
                        SumToOneYear(TheGrid, TheGrid.ColFixed + PrjMoneyYyearSLCols.coltotalMoney);

                        TheGrid.UpdateData(true, null, null);
                    }
                    else
                    {
                        numUDTheSum.Value = treeLevelOld;
                        numUDTreeLevel.Value = theYearSumOld;
                    }
                }
                else
                {
                    SqlParameter[] sqlParams = { new SqlParameter("@level", SqlDbType.Int, 4, ParameterDirection.Input, true,
                                                          (byte)0, (byte)0, "", DataRowVersion.Proposed,  treeLevel) };
                    if (TheItemForm._type == 4)
                        TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert_FD", sqlParams);
                    else
                        TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MoneyYear_insert", sqlParams);
                    // Errors from the end computation are swallowed, and the grid is still
                    // reloaded.
                    try
                    { TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]"); }
                    catch(Exception ex)
                    { }

                    TheGrid.UpdateData(true, null, null);
                }
                #endregion
            }
            Cursor.Current = Cursors.Default;

        }

        private void btnBuild_Click(object sender, EventArgs e)
        {
            // The active build handler. It tracks five settings: year count, tree level and three
            // further levels. It chooses between first generation, a confirmed destructive rebuild
            // and a plain regeneration.
            Cursor.Current = Cursors.WaitCursor;
            bool foundationLevelChangeFlag = true;
            bool dependLevelChangeFlag = true;
            bool peopleLevelChangeFlag = true;
            bool levelChangeFlag = true;
            bool yearChangeFlag = true;
            bool row0Falg = false;

            // A grid with only fixed rows has never been generated.
            if ((TheGrid.Rows.Count <= TheGrid.Rows.Fixed))
                row0Falg = true;

            // Control array indexes: 1 tree level, 2 year count, 5 dependent level, 6 foundation
            // level, 7 people level.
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

            int theYearSumOld = theYearSum;
            int foundationlevelOld = foundationlevel;
            int peoplelevelOld = peoplelevel;
            int dependlevelOld = dependlevel;
            int treeLevelOld = treeLevel;
            try
            {
                // The stored settings come from the first setup row, in the column order read
                // below.
                string sql = "Select top 1 yearSum,Nodelevel,FoundationLevel,PeopleLevel,DependentLevel from projtableYearSetup";
                DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
                theYearSumOld = (int)(dt.Rows[0].ItemArray[0]);
                treeLevelOld = (int)(dt.Rows[0].ItemArray[1]);
                foundationlevelOld = (int)(dt.Rows[0].ItemArray[2]);
                peoplelevelOld = (int)(dt.Rows[0].ItemArray[3]);
                dependlevelOld = (int)(dt.Rows[0].ItemArray[4]);
                // A change in year count alone marks all four level flags as changed. For example,
                // stored year 5 and level 3 against entered year 6 and level 3 sets yearChangeFlag
                // and every level flag.
                if (theYearSumOld == theYearSum)
                    yearChangeFlag = false;
                if (theYearSumOld == theYearSum && foundationlevelOld == foundationlevel)
                    foundationLevelChangeFlag = false;
                if (theYearSumOld == theYearSum && peoplelevelOld == peoplelevel)
                    peopleLevelChangeFlag = false;
                if (theYearSumOld == theYearSum && dependlevelOld == dependlevel)
                    dependLevelChangeFlag = false;
                if (theYearSumOld == theYearSum && treeLevelOld == treeLevel)
                    levelChangeFlag = false;
            }
            catch (Exception ex)
            {
                // When the setup row cannot be read, every flag is false, so a grid that has rows
                // takes the no-change path without asking.
                foundationLevelChangeFlag = false;
                dependLevelChangeFlag = false;
                peopleLevelChangeFlag = false;
                yearChangeFlag = false;
                levelChangeFlag = false;
            }

            // First generation also saves the settings so later builds have something to compare
            // against.
            if (row0Falg)
            {
                BuildHaveNoRow(foundationlevel, peoplelevel, dependlevel, theYearSum, treeLevel);
                saveParasInfo(foundationlevel, peoplelevel, dependlevel, theYearSum, treeLevel);
            }
            else if (foundationLevelChangeFlag || peopleLevelChangeFlag || dependLevelChangeFlag || levelChangeFlag)
            {
                // Confirmation is asked only when at least one level flag is set; the year flag
                // alone never reaches this branch.
                if (DialogResult.OK == MessageBox.Show("此操作会导致以前输入无效，是否继续？", "提示！", MessageBoxButtons.OKCancel))
                {
                    // Builds an UPDATE that zeroes Y and YP for every year after the new count.
                    // For example, a count of 23 gives "Y24=0,YP24=0,Y25=0,YP25=0" once the
                    // trailing comma is trimmed. A count of 25 or more leaves it empty, and it is
                    // then skipped.
                    string sUpdate = "Update dbo.ProjTableYear set  ";
                    string updateStr = "";
                    for (int i = theYearSum + 1; i <= 25; i++)
                        updateStr += "Y" + i + "=0,YP" + i + "=0,";
                    if (updateStr.EndsWith(","))
                        updateStr = updateStr.Substring(0, updateStr.Length - 1);
                    sUpdate = sUpdate + updateStr;
                    // For each changed level: if the year count changed, the trailing years are
                    // zeroed; otherwise UpdatePercentToZero runs with a code for that level. The
                    // codes are 1 foundation, 2 node level, 3 people and 4 dependent. With a year
                    // change all four flags are set, so the same zeroing UPDATE can run up to four
                    // times with the same result.
                    if (foundationLevelChangeFlag)
                        if (yearChangeFlag)
                        {
                            if (updateStr.Length > 0)
                                TheModule.ExecuteNonQuery(CommandType.Text, sUpdate);
                        }
                        else
                            TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_UpdatePercentToZero 1");
                    if (levelChangeFlag)
                        if (yearChangeFlag)
                        {
                            if (updateStr.Length > 0)
                                TheModule.ExecuteNonQuery(CommandType.Text, sUpdate);
                        }
                        else
                            TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_UpdatePercentToZero 2");
                    if (peopleLevelChangeFlag)
                        if (yearChangeFlag)
                        {
                            if (updateStr.Length > 0)
                                TheModule.ExecuteNonQuery(CommandType.Text, sUpdate);
                        }
                        else
                            TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_UpdatePercentToZero 3");
                    if (dependLevelChangeFlag)
                        if (yearChangeFlag)
                        {
                            if (updateStr.Length > 0)
                                TheModule.ExecuteNonQuery(CommandType.Text, sUpdate);
                        }
                        else
                            TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_UpdatePercentToZero 4");

                    // Regeneration comes after the zeroing, and the new settings are saved only
                    // when the user confirmed.
                    BuildHaveRowChange(foundationlevel, peoplelevel, dependlevel, theYearSum, treeLevel);
                    saveParasInfo(foundationlevel, peoplelevel, dependlevel, theYearSum, treeLevel);
                }
                else
                {
                    // On cancel every spinner returns to its stored value.
                    numUDFoundationLevel.Value = foundationlevelOld;
                    numUDPeopleLevel.Value = peoplelevelOld;
                    numUDDependLevel.Value = dependlevelOld;
                    numUDTheSum.Value = theYearSumOld;
                    numUDTreeLevel.Value = treeLevelOld;
                }
            }
            else
                BuildHaveRowNoChange(foundationlevel, peoplelevel, dependlevel, treeLevel); //等于， 不重新删除， 生成节点
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Picks the insert procedure from _type and RationSortID: _GF when RationSortID is 90022,
        /// _FD otherwise for type 4, and the general one for other types. The four levels are
        /// passed as a text exec. The year count is not passed.
        /// </summary>
        private void BuildHaveRowNoChange(int foundationlevel, int peoplelevel, int dependlevel, int level)
        {
            if (TheItemForm._type == 4)
                if (TheModule.m_PrjProperty.RationSortID == 90022)
                    TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_GF " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
                else
                    TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_FD " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
            else
                TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
            // After insertion, year rows belonging to ProjTable nodes with ISSUM=1 are deleted, so
            // summary nodes hold no year data of their own.
            string sql = "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
            TheModule.ExecuteNonQuery(CommandType.Text, sql);
            // The end computation runs after the deletion, and the grid is then reloaded from the
            // database.
            TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
            
            TheGrid.UpdateData(true, null, null);
        }

        /// <summary>
        /// Same regeneration as the no-change path, followed by the one-year statement, the detail
        /// delete and an in-grid recomputation of totals before the reload.
        /// </summary>
        private void BuildHaveRowChange(int foundationlevel, int peoplelevel, int dependlevel, int year, int level)
        {
            if (TheItemForm._type == 4)
                if (TheModule.m_PrjProperty.RationSortID == 90022)
                    TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_GF " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
                else
                    TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_FD " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
            else
                TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
            string sql = "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
            TheModule.ExecuteNonQuery(CommandType.Text, sql);
            // The year argument is used only for this single-year check.
            if (year == 1)
                TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_oneYear100");
            // The in-grid totals use the coltotalMoney index from PrjMoneyYyearCols.
            TheModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyFLow_detail_delete]");
            computeALLTOTALFee(TheGrid, TheGrid.ColFixed + PrjMoneyYyearCols.coltotalMoney);
            SumToOneYear(TheGrid, TheGrid.ColFixed + PrjMoneyYyearCols.coltotalMoney);
            TheGrid.UpdateData(true, null, null);
        }

        /// <summary>
        /// First-generation variant: it inserts, deletes the summary-node rows and applies the
        /// one-year statement, but runs no end computation or total recomputation.
        /// </summary>
        private void BuildHaveNoRow(int foundationlevel, int peoplelevel, int dependlevel, int year, int level)
        {
            if (TheItemForm._type == 4)
                if (TheModule.m_PrjProperty.RationSortID == 90022)
                    TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_GF " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
                else
                    TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert_FD " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
            else
                TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_MoneyYear_insert " + foundationlevel + "," + peoplelevel + "," + dependlevel + "," + level);
            string sql = "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
            TheModule.ExecuteNonQuery(CommandType.Text, sql);
            if (year == 1)
                TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyYear_oneYear100");
            TheGrid.UpdateData(true, null, null);
        }

        /// <summary>
        /// Writes all five settings into the shared setup row held by m_PrjMoneyYearInfoSL and
        /// commits it as Modified.
        /// </summary>
        private void saveParasInfo(int foundationlevel, int peoplelevel, int dependlevel, int year, int level)
        {
            DataRow row = TheModule.m_PrjMoneyYearInfoSL.m_Row;
            row["yearsum"] = year;
            row["FoundationLevel"] = foundationlevel;
            row["PeopleLevel"] = peoplelevel;
            row["DependentLevel"] = dependlevel;
            row["nodelevel"] = level;
            TheModule.m_PrjMoneyYearInfoSL.UpdateData(true, row, DataRowState.Modified);
        }

        /// <summary>
        /// Finds every "Y" followed by digits; "YP" headers do not match because P is not a digit.
        /// The matches are Y1 to Y25 in caption order.
        /// </summary>
        private string getCaption(int year, string oldCaption)
        {
            string pattern = @"Y[0-9]+";
            Regex re = new Regex(pattern, RegexOptions.Compiled);
            MatchCollection mc = re.Matches(oldCaption);

            // Caps the replacements at the number of matches, so a count above 25 relabels all 25.
            int count = mc.Count < year ? mc.Count : year;
            // Replaces from last to first so the lengths changing at later positions do not shift
            // the stored indexes of earlier matches. For a count of 3, Y3, Y2 and Y1 become the
            // labels for years 3, 2 and 1, and Y4 onward keep their raw names.
            for (int i = count - 1; i >= 0; i--)
            {
                string value = "第" + (i + 1) + "年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, value, mc[i].Index, mc[i].Length);
            }
            return oldCaption;
        }
        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            // Same relabelling applied to the YP headers only.
            string pattern = @"YP[0-9]+";
            Regex re = new Regex(pattern, RegexOptions.Compiled);
            MatchCollection mc = re.Matches(oldCaption);

            int count = mc.Count < year ? mc.Count : year;
            for (int i = count - 1; i >= 0; i--)
            {
                string value = "第" + (i + 1) + "年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, value, mc[i].Index, mc[i].Length);
            }
            return oldCaption;
        }

        /// <summary>
        /// Every YP amount column and the total column are always read-only. On non-leaf rows only
        /// the memo, name and code stay editable, so percentages can be typed only on leaf rows.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            bool canEdit = TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node);
            int base_Col = grid.ColFixed;
            //费用合计只能用公式自动得出
            if (e.Col == base_Col + PrjMoneyYyearSLCols.coltotalMoney)
                e.Cancel = true;
            if (!canEdit && e.Col != base_Col + PrjMoneyYyearSLCols.colMemeo && e.Col != base_Col + PrjMoneyYyearSLCols.colname && e.Col != base_Col + PrjMoneyYyearSLCols.colcode)
                e.Cancel = true;
            // Starts at YP1 and steps by 2, hitting each YP column because the Y and YP columns
            // alternate.
            for (int i = base_Col + PrjMoneyYyearSLCols.colYP1; i <= base_Col + PrjMoneyYyearSLCols.colYP25; i += 2)
                if (e.Col == i)
                    e.Cancel = true;
        }

        /// <summary>
        /// No recomputation runs after an edit here.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
        }

        /// <summary>
        /// Fills amounts from percentages for every leaf row. It then corrects rounding on rows
        /// whose percentages total 100 and aggregates each amount column into the parents and the
        /// summary row.
        /// </summary>
        public void ComputeAllPercent(BaseGrid grid)
        {
            //先计算每个子项的费用
            computeALLRowFee(grid);
            //计算每行百分比之和
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
                if (TreeFunction.NodeIsLeaf(grid.Rows[i].Node))
                {
                    // Only rows whose percentages total 100 within 0.00001 are corrected; other
                    // rows keep their rounded amounts.
                    decimal dPercentSum = GetRowSumPercent(grid, i);
                    if (Math.Abs(100 - dPercentSum) <= (decimal)0.00001)
                    {
                        //百分比和为100%时在最后一个大于0的位置调整费用，使费用和等于合计
                        int col = getColLastBig0(grid, i);
                        // The rounding residue goes into the last nonzero amount. For example, a
                        // total of 1 with 33.33/33.33/33.34 percent gives 0.33 each, so the
                        // difference of 0.01 makes the third amount 0.34.
                        decimal diff = GetrowSumFeeDiff(grid, i);
                        decimal value = decimal.Parse(grid[i, col].ToString());
                        grid[i, col, true] = value + diff;
                    }
                }
            //计算结束
            //计算最下面的合计费用
            for (int i = grid.ColFixed + PrjMoneyYyearSLCols.colYP1; i <= grid.ColFixed + PrjMoneyYyearSLCols.colYP25; i = i + 2)
            {
                // The columns are processed one at a time: parents are aggregated first, then the
                // summary row takes the root sums of the same column.
                computeALLTOTALFee(grid, i);
                SumToOneYear(grid, i);
            }
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {

                int Base_Col = grid.ColFixed;
                // Values within 0.00001 of zero, from the total column through Y25, are drawn
                // blank.
                if (e.Col >= Base_Col + PrjMoneyYyearSLCols.coltotalMoney && e.Col <= Base_Col + PrjMoneyYyearSLCols.colY25 && Math.Abs((decimal)grid[e.Row, e.Col]) < (decimal)0.00001)
                    e.Text = "";

                // Steps over the Y columns only; for rows whose TreeID is -900, the Y column shows
                // a percentage derived from the amount beside it.
                for (int k = Base_Col + PrjMoneyYyearSLCols.colY1; k <= Base_Col + PrjMoneyYyearSLCols.colY25; k = k + 2)
                    if (e.Col == k)
                    {
                        int colnum = int.Parse(grid[e.Row, Base_Col + PrjMoneyYyearSLCols.colTreeID].ToString());
                        if (colnum == -900)
                        {
                            decimal totalvalue = decimal.Parse(grid[e.Row, Base_Col + PrjMoneyYyearSLCols.coltotalMoney].ToString());
                            decimal yearValue = decimal.Parse(grid[e.Row, e.Col + 1].ToString());
                            // Percentage = 100 × amount / total, rounded to 2 places. For example,
                            // an amount of 50 on a total of 200 shows 25.
                            decimal value = 100 * yearValue / totalvalue;
                            value = decimal.Round(value, 2);
                            // The format string is the number's own text and has no placeholders,
                            // so the text stays the rounded number.
                            e.Text = string.Format(value.ToString(), 0);
                        }
                    }
                //生成层次不够的
                if (e.Col == Base_Col + PrjMoneyYyearSLCols.colcode && int.Parse(grid[e.Row, Base_Col + PrjMoneyYyearSLCols.colSortID].ToString()) == 90)
                    e.Image = UI.UIResource.ImageList.Images[UIResourceIndex.综合流量];
            }
            catch (Exception ex)
            {
            }
            
        }

        private void TheGrid_BeforeRowColChange(object sender, RangeEventArgs e)
        {
            // Only an actual row change is checked; moving between columns of the same row passes.
            if (!TheGrid.IsSelectionValid())
                return;
            if (e.NewRange.r1 == e.OldRange.r1) return;
            // hasNoLeaf is true when the row being left is a leaf, so only leaf rows are
            // validated.
            bool hasNoLeaf = TreeFunction.NodeIsLeaf(TheGrid.Rows[e.OldRange.r1].Node);
            decimal dPercentSum = GetRowSumPercent(TheGrid, e.OldRange.r1);
            // A sum of 0 is allowed for unfilled rows; any other sum not within 0.00001 of 100
            // keeps the user on the row.
            if ((hasNoLeaf) && (Math.Abs(100 - dPercentSum) > (decimal)0.00001) && (Math.Abs(dPercentSum) > (decimal)0.00001))
            {
                MessageBox.Show("百分比之和不为100%！", "警告！", MessageBoxButtons.OK);
                e.Cancel = true;
            }
        }
        //删除子孙节点，包括自身
        private void RemoveAllBrother(BaseGrid grid, int row)
        {
            // Starts at the last sibling of the node on the given row and removes rows while
            // NextSibling still returns a node.
            Node TheTopNode = grid.Rows[row].Node;
            Node TheNodeFirst = TheTopNode.GetNode(NodeTypeEnum.LastSibling);
            while (true)
            {
                grid.RemoveItem(TheNodeFirst.Row.Index);
                TheNodeFirst = TheNodeFirst.GetNode(NodeTypeEnum.NextSibling);
                if (TheNodeFirst == null)
                    break;
            }
        }

        /// <summary>
        /// Reloads the grid after the base class processes the deletion.
        /// </summary>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);

            TheGrid.UpdateData(true, null, null);
        }

        private void computeAllEndFee(BaseGrid grid)
        {
            //父节点的位置肯定已经明确了
            int Base_Col = grid.ColFixed;
            //必须是在原grid里添加的
            Node TopNode = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);
            ArrayList SumNodeList = new ArrayList();
            // Sums each YP column up the tree under the current row's top-most parent, reusing one
            // list for every column.
            for (int col = Base_Col + PrjMoneyYyearSLCols.colYP1; col <= Base_Col + PrjMoneyYyearSLCols.colYP25; col = col + 2)
            {
                TreeFunction.AggreteNode(grid, TopNode, col, 0, true, AggreteFunctionDefine.Sum, ref SumNodeList);
            }
        }
        

        private void computeOneEndFee(BaseGrid grid, int col)
        {
            //父节点的位置肯定已经明确了
            int Base_Col = grid.ColFixed;
            //必须是在原grid里添加的
            Node TopNode = TreeFunction.GetTopMostParent(grid.Rows[grid.Row].Node);
            ArrayList SumNodeList = new ArrayList();
            // Single-column form of the aggregation under the current row's top-most parent.
            TreeFunction.AggreteNode(grid, TopNode, col, 0, true, AggreteFunctionDefine.Sum, ref SumNodeList);
        }

        private void computeALLTOTALFee(BaseGrid grid, int col)
        {
            //父节点的位置肯定已经明确了
            int Base_Col = grid.ColFixed;
            //必须是在原grid里添加的
            ArrayList SumNodeList = TreeFunction.GetAllRootNode(grid);
            foreach (Row r in SumNodeList)
            {
                Node TopNode = r.Node;
                ArrayList SumNodeList1 = new ArrayList();
                TreeFunction.AggreteNode(grid, TopNode, col, 0, true, AggreteFunctionDefine.Sum, ref SumNodeList1);
            }
        }

        /// <summary>
        /// For each leaf row, amount = total × percent / 100, rounded to 2 places with Math.Round's
        /// default to-even rounding. For example, a total of 1234.5 at 10 percent gives 123.45.
        /// </summary>
        private void computeALLRowFee(BaseGrid grid)
        {
            int Base_Col = grid.ColFixed;
            int row = grid.Rows.Fixed;
            decimal feeValue = 0;
            decimal PercentValue = 0;
            decimal RowTOTALFee = 0;
            bool f = false;
            for (int i = row; i < grid.Rows.Count; i++)
            {
                try
                {
                    f = TreeFunction.NodeIsLeaf(grid.Rows[i].Node);
                    // A total that fails to parse marks the row as a non-leaf, so it is skipped
                    // entirely.
                    RowTOTALFee = decimal.Parse(grid[i, Base_Col + PrjMoneyYyearSLCols.coltotalMoney].ToString());
                }
                catch (Exception ex)
                {
                    f = false;
                    RowTOTALFee = 0;
                }
                if (!f) continue;//不是叶子节点 的不计算百分比，上面自动生成
                for (int col = Base_Col + PrjMoneyYyearSLCols.colYP1; col <= Base_Col + PrjMoneyYyearSLCols.colYP25; col = col + 2)
                {
                    // The percentage sits one column left of its amount. Its parse is outside the
                    // try, so a failing value propagates to the caller.
                    PercentValue = decimal.Parse(grid[i, col - 1].ToString());
                    //After having trans total fee, then compute current’s fee.
                    feeValue = RowTOTALFee * PercentValue / 100;
                    grid[i, col, true] = Math.Round(feeValue, 2);
                }
            }
        }

        /// <summary>
        /// Single-row form that writes unrounded amounts and does not check for a leaf; a total
        /// that fails to parse gives all-zero amounts.
        /// </summary>
        private void computeRowFee(BaseGrid grid, int row)
        {
            int Base_Col = grid.ColFixed;
            decimal feeValue = 0;
            decimal PercentValue = 0;
            decimal RowTOTALFee = 0;
            try
            {
                RowTOTALFee = decimal.Parse(grid[row, Base_Col + PrjMoneyYyearSLCols.coltotalMoney].ToString());
            }
            catch (Exception ex)
            {
                RowTOTALFee = 0;
            }

            for (int col = Base_Col + PrjMoneyYyearSLCols.colYP1; col <= Base_Col + PrjMoneyYyearSLCols.colYP25; col = col + 2)
            {
                PercentValue = decimal.Parse(grid[row, col - 1].ToString());
                //After having trans total fee, then compute current’s fee.
                feeValue = RowTOTALFee * PercentValue / 100;
                grid[row, col, true] = feeValue;
            }
        }
        //得到行的最后一个 大于0的列，用来增减一定的费用以满足和为100
        private int getColLastBig0(BaseGrid grid, int row)
        {
            int Base_Col = grid.ColFixed;
            int colrt = Base_Col + PrjMoneyYyearSLCols.colYP1;
            decimal value = 0;
            // Scans from YP25 back to YP1 and returns the first nonzero amount. If every amount is
            // zero, the loop ends on YP1, which is then returned.
            for (int col = Base_Col + PrjMoneyYyearSLCols.colYP25; col >= Base_Col + PrjMoneyYyearSLCols.colYP1; col = col - 2)
            {
                value = decimal.Parse(grid[row, col].ToString());
                colrt = col;
                if (Math.Abs(value) > 0)
                    break;
            }
            return colrt;
        }
        //合计费用和第一页费用合计的差
        private decimal GetrowSumFeeDiff(BaseGrid grid, int row)
        {
            // Returns total minus the sum of the YP amounts, which is positive when rounding left
            // the amounts short; parse failures are not caught.
            int Base_Col = grid.ColFixed;
            decimal feeValue = 0;
            decimal CurrentValue = 0;
            decimal RowTOTALFee = decimal.Parse(grid[row, Base_Col + PrjMoneyYyearSLCols.coltotalMoney].ToString());
            for (int col = Base_Col + PrjMoneyYyearSLCols.colYP1; col <= Base_Col + PrjMoneyYyearSLCols.colYP25; col = col + 2)
            {
                CurrentValue += decimal.Parse(grid[row, col].ToString());
            }
            feeValue = RowTOTALFee - CurrentValue;
            return feeValue;
        }
        //得到一行百分比的和
        private decimal GetRowSumPercent(BaseGrid grid, int row)
        {
            // Sums the Y percentages; one cell that fails to parse makes the whole result 0.
            int Base_Col = grid.ColFixed;
            decimal dPercentSum = 0;
            try
            {
                for (int col = Base_Col + PrjMoneyYyearSLCols.colYP1; col <= Base_Col + PrjMoneyYyearSLCols.colYP25; col = col + 2)
                {
                    dPercentSum += decimal.Parse(grid[row, col - 1].ToString());
                }
            }
            catch (Exception ex)
            {
                dPercentSum = 0;
            }
            return dPercentSum;
        }

        public void SumToOneYear(BaseGrid grid, int col)
        {
            int Base_Col = grid.ColFixed;
            // Rows.Count minus Rows.Fixed is the index of the last row when there is one fixed
            // row; that row is treated as the summary row.
            int rowCount = grid.Rows.Count - grid.Rows.Fixed;
            // Only a last row with SortID 90 is filled; otherwise nothing is written.
            int type = int.Parse(grid[rowCount, Base_Col + PrjMoneyYyearSLCols.colSortID].ToString());
            if (type != 90)
                return;
            ArrayList SumNodeList = TreeFunction.GetAllRootNode(grid);

            decimal totalMoney = 0;
            decimal rowTotal = 0;

            for (int i = 0; i < SumNodeList.Count; i++)
            {
                Row row = (Row)SumNodeList[i];
                // Root rows with SortID 90 are excluded, so the summary row never adds itself.
                // Values that fail to parse count as 0.
                int type1 = int.Parse(row[Base_Col + PrjMoneyYyearSLCols.colSortID].ToString());
                if (type1 == 90)
                    continue;
                try
                {
                    totalMoney = decimal.Parse(row[col].ToString());
                }
                catch (Exception ex)
                {
                    totalMoney = 0;
                }
                rowTotal = rowTotal + totalMoney;
            }
            // The sum of the other roots' values in this column is written into the summary row.
            grid[rowCount, col, true] = rowTotal;
        }

        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
            int type = int.Parse(grid[row, grid.ColFixed + PrjMoneyYyearSLCols.colSortID].ToString());
            // Rows with SortID 90 cannot be deleted, whatever the base class decided.
            if (type == 90)
                canDelete = false;
        }
    }
}
