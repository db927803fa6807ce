/*
 * Shows the tree-shaped cash-flow table. One stored procedure loads the main rows and another
 * saves an edited detail row, and the constructor points the tree-code index at this table's own
 * column. The caption carries the money unit and relabels as many yearly slots as the year count
 * read from ProjTableYearSetup. Drawing blanks zero yearly amounts and turns the total cell of the
 * two summary rows red when the detail table holds a row of certain money sorts with no
 * percentage. Editing is limited to the code and the name.
 */
using System;
using System.Data;
using System.Drawing;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using C1.Win.C1FlexGrid;
using ZalbeRex.Static;

namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// 水电项目(类型1)的资金流量表(树形)，列见 PrjMoneyFlowCols。Twin of PrjMoneyFlowSL: the
    /// same procedures, which the hydropower database holds in their (SD) versions.
    /// </summary>
    public class PrjMoneyFlow : PrjDataAccess
    {
        public PrjMoneyFlow()
            : base()
        {
            m_ColIdex = new ColIdexs();
            // The TreeCode index is set to the flow table's tree-code column rather than any other
            // layout's.
            m_ColIdex.TreeCode = PrjMoneyFlowCols.colTreecode;
        }

        public override string GridCaption
        {
            get
            {
                string mrc = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|somepercent|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                // A calculation unit of 1 means plain 元 and the {0} slot is left empty. Any other
                // unit writes 万, giving 投资合计(万元). The 0.00001 tolerance absorbs tiny decimal
                // differences from 1.
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - Convert.ToDecimal(1)) < Convert.ToDecimal(0.00001))
                    mrc = string.Format(mrc, "");
                else
                    mrc = string.Format(mrc, "万");
                // Defaults to one year. The catch also covers a missing row or an unparseable
                // value, so the caption is still built.
                int year = 1;
                try
                {
                    object obj = TheModule.ExecuteScalar(CommandType.Text, "Select top 1 yearsum from DBO.ProjTableYearSetup");
                    year = int.Parse(obj.ToString());
                }
                catch (Exception)
                {
                    year = 1;
                }
                return getCaptionMoneyShow(year, mrc);
            }
        }

        public override int DataColFrozen
        {
            // Five leading data columns stay frozen: SortID, TreeID, TreeCode, 编号 and the name.
            get { return 5; }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFLow_Main_Select";
            return command;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();
            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFLow_detail_Update";
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyFlow(row);
            for (int i = 0; i < parameters.Length; i++)
                command.Parameters.Add(parameters[i]);
            return command;
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                int iFix = grid.ColFixed;
                // Fixed header rows and indexes past the last row carry no data and are drawn
                // unchanged.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                // Zero yearly amounts are drawn blank.
                if (e.Col >= iFix + PrjMoneyFlowCols.colYP1 && e.Col <= iFix + PrjMoneyFlowCols.colYP25 &&
                    Math.Abs(Convert.ToDecimal(grid[e.Row, e.Col])) < 0.00001M)
                    e.Text = "";

                // A blank or non-numeric TreeID throws here. The empty catch then leaves the cell
                // with its default drawing.
                int treeid = int.Parse(grid[e.Row, iFix + PrjMoneyFlowCols.colTreeID].ToString());
                // The summary rows (TreeID -100 and -200) turn red when a detail of money sorts 4,
                // 5, 7, 9 or 10 has no percentage.
                if (e.Col == iFix + PrjMoneyFlowCols.coltotalMoney && (treeid == -100 || treeid == -200))
                {
                    string sql = "select name, SomePercent, moneysort from dbo.ProjMoneyFlowDetail where treeid=@TreeID and SomePercent=0 and moneysort in (4,5,7,9,10)";
                    // The query runs each time the total cell of either summary row is drawn. Any
                    // matching detail row sets a red back colour on that cell through a new cell
                    // style.
                    if (TheModule.ExecuteDataset(CommandType.Text, sql, new SqlParameter("@TreeID", treeid)).Tables[0].Rows.Count > 0)
                        grid.GetCellRange(e.Row, e.Col).StyleNew.BackColor = Color.Red;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Only the code and name can be edited; the amounts come from the cash-flow computation.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // The base handler runs first. This one only adds cancellation, for every column other
            // than 编号 and the name, so a cancel set by the base stays in force.
            base.OnBeforeEdit(grid, e);
            if (e.Col != grid.ColFixed + PrjMoneyFlowCols.colcode && e.Col != grid.ColFixed + PrjMoneyFlowCols.colname)
                e.Cancel = true;
        }

        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            Regex r = new Regex("YP[0-9]+", RegexOptions.IgnoreCase);
            MatchCollection mc = r.Matches(oldCaption);
            // Example: a year count of 30 against 25 YP matches still relabels just 25. Replacing
            // from the last match back keeps the positions of the earlier matches valid.
            int ilength = mc.Count < year ? mc.Count : year;
            for (int i = ilength - 1; i >= 0; i--)
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, "第" + (i + 1) + "年", mc[i].Index, mc[i].Length);
            return oldCaption;
        }
    }
}
