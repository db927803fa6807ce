/*
 * Drives the investment flow grid. PrjMoneyFlowColSLs holds each column's position, and
 * PrjMoneyFlowSL builds the caption with year labels and names the select and update procedures.
 * It also blanks zero year amounts and paints the total cell red for two special tree rows when
 * matching detail rows exist. The year count is read from ProjTableYearSetup.yearsum as in
 * PrjMoneyFinalSL. Editing is limited to the code and name columns.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Drawing;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex;
using ZalbeRex.Static;
using System.Text.RegularExpressions;

namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// Zero-based positions in GridCaption's entry order, from SortID at 0 through YP1 at 8 and
    /// YP25 at 32 to the memo at 34. Callers add grid.ColFixed before using them.
    /// </summary>
    public class PrjMoneyFlowColSLs
    {
        public  static int colSortID = 0;
        public  static int colTreeID = 1;
        public  static int colTreecode = 2;
        public  static int colcode = 3;
        public  static int colname = 4;
        public  static int coltotalMoney = 5;
        public  static int colSomeperccent = 6;
        public  static int colfitureyear = 7;

        public  static int colYP1 = 8;
        public  static int colYP2 = 9;
        public  static int colYP3 = 10;
        public  static int colYP4 = 11;
        public  static int colYP5 = 12;

        public  static int colYP6 = 13;
        public  static int colYP7 = 14;
        public  static int colYP8 = 15;
        public  static int colYP9 = 16;
        public  static int colYP10 = 17;

        public  static int colYP11 = 18;
        public  static int colYP12 = 19;
        public  static int colYP13 = 20;
        public  static int colYP14 = 21;
        public  static int colYP15 = 22;

        public  static int colYP16 = 23;
        public  static int colYP17 = 24;
        public  static int colYP18 = 25;
        public  static int colYP19 = 26;
        public  static int colYP20 = 27;

        public  static int colYP21 = 28;
        public  static int colYP22 = 29;
        public  static int colYP23 = 30;
        public  static int colYP24 = 31;
        public  static int colYP25 = 32;

        public  static int colmoneysort = 33;
        public  static int colMemo = 34;
    }
    public class PrjMoneyFlowSL : PrjDataAccess
    {
        public PrjMoneyFlowSL()
            : base()
        {            
            // Records the tree-code column position in m_ColIdex.
            m_ColIdex = new ColIdexs();
            m_ColIdex.TreeCode = PrjMoneyFlowCols.colTreecode;
        }

        /// <summary>
        /// Uses the same unit rule as PrjMoneyFinalSL: no prefix when CalcluteUnit is 1 (within
        /// 0.00001), "万" otherwise. The leading yearsum YPn entries are then renamed.
        /// </summary>
        public override string GridCaption
        {
            get
            {
                string mrc = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|somepercent|fixturenum|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|moneysort|备注";
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - Convert.ToDecimal(1)) < Convert.ToDecimal(0.00001))
                {
                    mrc = string.Format(mrc, "");
                }
                else
                {
                    mrc = string.Format(mrc, "万");
                }
                // The year count is queried inline, with 1 as the fallback on any failure.
                int year = 1;
                try
                {
                    string sqlcmdText = "Select top 1 yearsum from DBO.ProjTableYearSetup";
                    object obj = TheModule.ExecuteScalar(CommandType.Text, sqlcmdText);
                    year = int.Parse(obj.ToString());
                }
                catch (Exception)
                {
                    year = 1;
                }
                return getCaptionMoneyShow(year, mrc);
            }
        }
        /// <summary>
        /// The first five caption entries are SortID, TreeID, TreeCode, the code and the name.
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                return 5;
            }
        }
        #region 数据库职能操作(抽象成员重写)

        /// <summary>
        /// Ignores row and adds no parameters.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = m_Connection;
            mSelectCommand.CommandType = CommandType.StoredProcedure;
            mSelectCommand.CommandText = "GS_MoneyFLow_Main_Select";
            return mSelectCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.Connection = m_Connection;
            mUpdateCommand.CommandType = CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "GS_MoneyFLow_detail_Update";
            // Parameters come from ParameterDefine.get_UPDATE_MoneyFlow for the row being saved.
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyFlow(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                mUpdateCommand.Parameters.Add(parameters[i]);
            }

            return mUpdateCommand;
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            int iFix = grid.ColFixed;
            // Blanks zero year amounts. Unlike PrjMoneyFinalSL there is no try block; cells that
            // do not hold a decimal are left as they are.
            if (e.Col >= iFix + PrjMoneyFlowColSLs.colYP1 && e.Col <= iFix + PrjMoneyFlowColSLs.colYP25 &&
                ((C1.Win.C1FlexGrid.C1FlexGridBase)grid)[e.Row, e.Col] is decimal &&
                Math.Abs((decimal)((C1.Win.C1FlexGrid.C1FlexGridBase)grid)[e.Row, e.Col]) < 0.00001M)
            {
                e.Text = "";
            }

            // Rows whose TreeID is empty or non-numeric are treated as TreeID 0.
            int treeid;
            int.TryParse(Convert.ToString(((C1.Win.C1FlexGrid.C1FlexGridBase)grid)[e.Row, iFix + PrjMoneyFlowColSLs.colTreeID]), out treeid);
            // For the total column of rows with treeid -100 or -200, a query runs on every paint
            // of that cell. The cell turns red when ProjMoneyFlowDetail has a row for that treeid
            // with SomePercent 0 and moneysort 4, 5, 7, 9 or 10. StyleNew changes the cell's own
            // style, and nothing here sets it back.
            if (e.Col == iFix + PrjMoneyFlowColSLs.coltotalMoney)
            {
                if (treeid == -100 || treeid == -200)
                {
                    string strtreeid = "select  name,SomePercent ,moneysort from dbo.ProjMoneyFlowDetail where treeid ={0} and SomePercent=0 and moneysort in (4,5,7 ,9,10) ";
                    if (TheModule.ExecuteDataset(System.Data.CommandType.Text, string.Format(strtreeid, treeid)).Tables[0].Rows.Count > 0)

                        ((C1.Win.C1FlexGrid.C1FlexGridBase)grid).GetCellRange(e.Row, e.Col).StyleNew.BackColor = Color.Red;
                }

            }

        }
        /// <summary>
        /// Same renaming as in PrjMoneyFinalSL: the first min(matches, year) YPn placeholders
        /// become 第n年, replaced from the last one back so earlier match positions stay valid.
        /// </summary>
        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            string pattern = "YP[0-9]+";
            Regex r = new Regex(pattern, RegexOptions.IgnoreCase);

            MatchCollection mc = r.Matches(oldCaption);
            int ilength = mc.Count < year ? mc.Count : year;
            for (int i = ilength - 1; i >= 0; i--)
            {
                string sconew = "第" + (i + 1) + "年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, sconew, mc[i].Index, mc[i].Length);
            }
            return oldCaption;

        }
        #endregion
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Every column other than the code and name columns is cancelled after the base check.
            base.OnBeforeEdit(grid, e);

            //判断当前可编辑列
            if (e.Col != grid.ColFixed + PrjMoneyFlowColSLs.colcode && e.Col != grid.ColFixed + PrjMoneyFlowColSLs.colname)
            {
                e.Cancel = true;
            }
        }



    }
}
