/*
 * Backs the yearly machine and labour cost grid with two stored procedures: one loads the rows and
 * one saves an edited row, with parameters built from that row. The caption is rebuilt on each
 * read. As many YPn slots as the project's configured year count are relabelled 第n年. Only the
 * yearly value columns accept edits.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using C1.Win.C1FlexGrid;
using ZalbeRex.Static;

namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// 工程总概算中按年度的机械和人工费造价表(水电项目)；结构与 PrjMoneyFinalTime 相同，
    /// 列见 PrjMoneyFinalMachineCol，更新参数见 ParameterDefine.get_UPDATE_MoneyFinal_Machine。
    /// </summary>
    public class PrjMoneyFinalMachine : PrjDataAccess
    {
        public PrjMoneyFinalMachine()
        {
        }

        public override string GridCaption
        {
            get
            {
                // The yearly slots up to the configured year count are relabelled 第n年.
                string oldCaption = "TreeID|项目|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25";
                // Example: with yearsum 3 the caption reads TreeID|项目|第1年|第2年|第3年|YP4|..., and the
                // later slots keep their raw names.
                return getCaptionMoneyShow(GetYear(), oldCaption);
            }
        }

        public override int DataColFrozen
        {
            // The first two data columns, the tree id and the item name, stay frozen while the
            // yearly columns scroll.
            get { return 2; }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFinal_Machine_SELECT";
            return command;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFinal_Machine_Update";
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyFinal_Machine(row);
            for (int i = 0; i < parameters.Length; i++)
                command.Parameters.Add(parameters[i]);
            return command;
        }

        /// <summary>
        /// Only the yearly values are typed in; the id and name are fixed.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Both bounds are offset by ColFixed because the column constants count data columns
            // only. An edit in the id or name column, or past colYP25, is cancelled.
            if (e.Col < grid.ColFixed + PrjMoneyFinalMachineCol.colYP1 || e.Col > grid.ColFixed + PrjMoneyFinalMachineCol.colYP25)
                e.Cancel = true;
        }

        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            Regex rgx = new Regex("YP[0-9]+", RegexOptions.Compiled);
            MatchCollection mc = rgx.Matches(oldCaption);
            // The loop runs from the last match back to the first, so replacing a later match,
            // whose text length changes, never shifts the Index of the earlier matches still to be
            // replaced. The count is capped at the number of matches, so a year count above 25
            // relabels just the 25 slots.
            for (int i = (mc.Count < year ? mc.Count : year) - 1; i >= 0; i--)
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, "第" + (i + 1) + "年", mc[i].Index, mc[i].Length);
            return oldCaption;
        }

        private int GetYear()
        {
            try
            {
                object obj = TheModule.ExecuteScalar(CommandType.Text, "Select top 1 yearsum from DBO.ProjTableYearSetup");
                // A missing row (obj null) or a value that does not parse falls to the catch, and
                // one year is shown.
                return int.Parse(obj.ToString());
            }
            catch (Exception)
            {
                return 1;
            }
        }
    }
}
