/*
 * Shows and recomputes the final investment table in DBO.PrjMoneyfinal. Each row there is
 * addressed by treeid and holds a total column plus one YPn column per year, and the year count
 * comes from ProjTableYearSetup.yearsum. On the grid side it builds the year captions, picks the
 * select and update procedures, and locks rows by the IsByhand flag of the parameter row that
 * getPars loads. ComputEnd and ComputEnd1 run server procedures chosen by IsByhand and
 * Gys2007NewWay. In automatic mode they then iterate in C#, reading rows through GetRow and
 * writing rows 4, 5 and 6 back, so each pass sees what the previous pass stored.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;

using C1.Win.C1FlexGrid;

using System.Text.RegularExpressions;
using System.Collections.Generic;

using ZalbeRex;
using ZalbeRex.Static;
namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// Grid hooks here override PrjDataAccess members, and all table reads and writes go through
    /// TheModule.
    /// </summary>
    public class PrjMoneyFinalSL : PrjDataAccess
    {
        public PrjMoneyFinalSL()
            : base()
        {
            
        }
        /// <summary>
        /// Builds the pipe-separated caption. The total column gets no unit prefix when
        /// CalcluteUnit is 1 (within 0.00001) and "万" otherwise, and getCaptionMoneyShow then
        /// renames the leading YPn entries to year labels.
        /// </summary>
        public override string GridCaption
        {
            get
            {
                string mrc = "TreeID|编号|工程或费用名称|投资合计({0}元)|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|备注";
                if (Math.Abs(TheModule.m_PrjProperty.CalcluteUnit - Convert.ToDecimal(1)) < Convert.ToDecimal(0.00001))
                {
                    mrc = string.Format(mrc, "");
                }
                else
                {
                    mrc = string.Format(mrc, "万");
                }
                // With yearsum 3, the entries YP1 to YP3 become 第1年, 第2年 and 第3年, while YP4 to
                // YP25 keep their placeholder text.
                return getCaptionMoneyShow(GetYear(), mrc);
            }
        }
        /// <summary>
        /// The first three caption entries are TreeID, the code and the name.
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                return 3;
            }
        }

        #region 数据库职能操作(抽象成员重写)

        /// <summary>
        /// The row argument is not used and no parameters are added. The procedure depends only on
        /// the form type, and type 4 selects the _FD variant.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = m_Connection;
            mSelectCommand.CommandType = CommandType.StoredProcedure;
            mSelectCommand.CommandText = "GS_MoneyFinal_Select";
            if (TheItemForm._type == 4)
            {
                mSelectCommand.CommandText = "GS_MoneyFinal_Select_FD";
            }
            return mSelectCommand;
        }

        /// <summary>
        /// Parameters come entirely from ParameterDefine.get_UPDATE_MoneyFinal for the given row
        /// and are added in the order it returns them.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.Connection = m_Connection;
            mUpdateCommand.CommandType = CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "GS_MoneyFinal_Update";
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyFinal(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                mUpdateCommand.Parameters.Add(parameters[i]);
            }
            return mUpdateCommand;
        }

        /// <summary>
        /// Blanks the text of total and year cells whose value is within 0.00001 of zero. A null or
        /// non-decimal cell makes the unboxing cast throw, and the empty catch leaves that cell
        /// with its normal text.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                int iFix = grid.ColFixed;
                if (e.Col >= iFix + PrjMoneyFinalCol.coltotalMoney && e.Col <= iFix + PrjMoneyFinalCol.colYP25)
                {
                    if (Math.Abs((decimal)((C1.Win.C1FlexGrid.C1FlexGridBase)grid)[e.Row, e.Col]) < 0.00001M)
                    {
                        e.Text = "";
                    }
                }


            }
            catch (Exception)
            {
            }

        }
        /// <summary>
        /// Replaces the leading YPn placeholders with year labels 第n年, renaming at most as many as
        /// the year count.
        /// </summary>
        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            string pattern = "YP[0-9]+";
            Regex r = new Regex(pattern, RegexOptions.IgnoreCase);
            MatchCollection mc = r.Matches(oldCaption);
            // ilength is the smaller of the match count and the year count. A yearsum of 30 still
            // renames only the 25 placeholders, and a yearsum of 0 or less renames none.
            int ilength = mc.Count < year ? mc.Count : year;
            // Going from the last match back means each replacement lies after every position
            // still to be used. Earlier match indexes therefore stay valid even if a label's
            // length differs from its placeholder.
            for (int i = ilength - 1; i >= 0; i--)
            {
                string sconew = "第" + (i + 1) + "年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, sconew, mc[i].Index, mc[i].Length);
            }
            return oldCaption;

        }
        #endregion
        /// <summary>
        /// Only ever sets e.Cancel to true, so a cancel already set by the base call is kept.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);

            // The parameter row is loaded on every edit start, so a changed IsByhand applies
            // without reloading the grid.
            DataRow pardr = getPars();
            bool IsByhand = (bool)pardr["IsByhand"];
            // The TreeID cell must hold an integer string; otherwise int.Parse throws and nothing
            // here catches it.
            int itreeid = int.Parse(grid[e.Row, grid.ColFixed + PrjMoneyFinalCol.colTreeID].ToString());

            // In automatic mode only the treeid 7 row stays editable, the row ComputEnd1 uses as a
            // per-year multiplier in its interest formula.
            if (!IsByhand)
            {   
                if(itreeid != 7)
                    e.Cancel = true;
            }
            else
            {
                // In manual mode rows 0, 1, 2, 3, 5 and 6 are locked. Row 4, row 7 and any other
                // treeid fall through the default branch and stay editable.
                switch (itreeid)
                {
                    case 0:
                    case 1:
                    case 2:
                    case 3:
                    case 5:
                    case 6:
                        e.Cancel = true;
                        break;
                    default:
                        break;
                }
            }

            // The total column is locked for every row in both modes.
            if (e.Col == grid.ColFixed + PrjMoneyFinalCol.coltotalMoney)
                e.Cancel = true;

        }

        /// <summary>
        /// Returns the total column and then YP1 to YPn for one treeid, so index 0 is the total and
        /// index i is year i. Any failure, including an empty result where Rows[0] throws, is
        /// swallowed and null is returned.
        /// </summary>
        private DataRow GetRow(int treeid)
        {
            DataRow row = null;
            try
            {
                string strsql = "Select top 1 {0} from DBO.PrjMoneyfinal where treeid={1}";
                strsql = string.Format(strsql, GetyearCols(GetYear()), treeid);
                row = TheModule.ExecuteDataset(CommandType.Text, strsql).Tables[0].Rows[0];
            }
            catch (Exception)
            {
            }
            return row;
        }

        /// <summary>
        /// Returns 0 when PrjMoneyFinalPar.Gys2007NewWay parses as true and 1 otherwise; any
        /// exception leaves the default 1. The compute methods call it inside per-index loops, so
        /// it runs one query per call.
        /// </summary>
        private int FinalGysComputeType()
        {
            int i = 1;
            try
            {                
                if (bool.Parse(TheModule.ExecuteScalar(CommandType.Text, "select  Gys2007NewWay   from PrjMoneyFinalPar ").ToString()))
                    i = 0;
            }
            catch (Exception)
            {
            }
            return i;
             
        }
        /// <summary>
        /// Returns the year count from ProjTableYearSetup.yearsum. Any failure, such as no row or a
        /// non-integer value, gives 1.
        /// </summary>
        private int GetYear()
        {
            int i = 1;
            try
            {
                string sqlcmdText = "Select top 1 yearsum from DBO.ProjTableYearSetup";
                object obj = TheModule.ExecuteScalar(CommandType.Text, sqlcmdText);
                i = int.Parse(obj.ToString());
            }
            catch (Exception)
            {
                i = 1;
            }
            return i;
        }

        /// <summary>
        /// For year 3 the loop builds "YP1,YP2,YP3,", and the prefix plus trailing-comma removal
        /// turn it into "total,YP1,YP2,YP3". With year 0 or less the result is just "total".
        /// </summary>
        private string GetyearCols(int year)
        {
            string str = "";
            for (int i = 1; i <= year; i++)
            {
                str += "YP" + i.ToString() + ",";
            }
            str = "total," + str;
            str = str.Remove(str.Length - 1, 1);
            return str;
        }

        /// <summary>
        /// Loads the first row of GS_MoneyFinalInfor_Select, the procedure PrjAllGysinforSL also
        /// uses for its select. The name is sent as CommandType.Text, and SQL Server runs a batch
        /// that is only a procedure name as a call to it. An empty result makes Rows[0] throw,
        /// uncaught by callers.
        /// </summary>
        private DataRow getPars()
        {
            DataRow row = null;
            row = TheModule.ExecuteDataset(CommandType.Text, "GS_MoneyFinalInfor_Select").Tables[0].Rows[0];

            return row;
        }

        /// <summary>
        /// Recomputes rows 4, 5 and 6 for all years at once. Manual mode only runs the manual
        /// procedure. Automatic mode runs its procedure, then repeats the C# calculation until the
        /// stored row-4 year sum settles, for at most 50 passes.
        /// </summary>
        public void ComputEnd1()
        {
            int j = 0;
            decimal bankpercent = 0.0612M;
            decimal moneyVariance = 0.2M;
            bool isByHand = false;
            DataRow parRow = getPars();

            // BankMoneyPercent is a percentage, so 6.12 becomes the rate 0.0612, while
            // CaptionPercent is divided by 100 where it is used. These values replace the initial
            // defaults, and the casts need decimal and bit columns.
            bankpercent = (decimal)parRow["BankMoneyPercent"] / 100;
            moneyVariance = (decimal)parRow["CaptionPercent"];
            isByHand = (bool)parRow["IsByhand"];

            int iyear = GetYear();
            decimal Variance = 0;
            decimal effectmoney = 0.01M;
            // FinalGysComputeType picks the procedure in each mode: 0 selects the plain name and 1
            // the _OLD name.
            if (isByHand)
            {
                if (FinalGysComputeType() == 0)
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_IsByhand_comput");
                else
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_IsByhand_comput_OLD");
            }
            else
            {

                if (FinalGysComputeType() == 0)
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_NotByhand_comput");
                else
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_NotByhand_comput_OLD");

                // Each pass re-reads its rows through GetRow, so it sees rows 4, 5 and 6 as the
                // previous pass wrote them.
                while (true)
                {
                    j++;
                    DataRow row_0 = GetRow(0);  //工程费用
                    DataRow row_1 = GetRow(1);   //工程监理费
                    DataRow row_2 = GetRow(2);   //设计费
                    DataRow row_4 = GetRow(4);   //总和
                    DataRow row_5 = GetRow(5);   //建设期贷款利息
                    DataRow row_6 = GetRow(6);   //建设期贷款
                    DataRow row_7 = GetRow(7);   //建设期贷款期数


                    // rowvalue holds the base amount per index: index 0 from the total column and
                    // index i from year i. Under the Gys2007NewWay rule it is rows 1 plus 2, or
                    // rows 0, 1 and 2 when ComputeByMoneyYear is false. Under the other rule it is
                    // rows 1 plus 2.
                    decimal[] rowvalue = new decimal[iyear + 1];
                    for (int i = 0; i < iyear + 1; i++)
                    {
                        if (FinalGysComputeType() == 0)  //新规则
                        {
                            if (bool.Parse(parRow["ComputeByMoneyYear"].ToString().ToString()))
                            {
                                rowvalue[i] = (decimal)row_2[i] + (decimal)row_1[i];
                            }
                            else
                            {
                                rowvalue[i] = (decimal)row_0[i] + (decimal)row_1[i] + (decimal)row_2[i];//投资合计
                            }
                        }
                        else                                      //历史规则
                        {
                            rowvalue[i] = (decimal)row_2[i] + (decimal)row_1[i];
                        }
                    }

                    decimal[] rowvalue_gssum = new decimal[iyear + 1];
                    for (int i = 0; i < iyear + 1; i++)
                    {
                        rowvalue_gssum[i] = 0;
                    }
                    decimal[] rowvalue_gz = new decimal[iyear + 1];
                    for (int i = 0; i < iyear + 1; i++)
                    {
                        rowvalue_gz[i] = 0;
                    }
                    decimal[] rowvalue_gzdk = new decimal[iyear + 1];
                    for (int i = 0; i < iyear + 1; i++)
                    {
                        rowvalue_gzdk[i] = 0;
                    }
                    // total divides every year's share below, so it must be nonzero or the
                    // division throws.
                    decimal total = (decimal)rowvalue[0];
                    decimal total7 = total * 0.07M;
                    decimal totalall = 0;
                    // totalall is the sum of the stored row-4 year values, compared against the
                    // running estimate Variance.
                    for (int i = 1; i <= iyear; i++)
                    {
                        totalall += (decimal)row_4[i];
                    }
                    decimal totalsum = Variance - totalall;
                    // Stops when the estimate is within 0.01 of that sum and the sum is nonzero,
                    // or on the 50th pass. Both checks come before the writes, so the last pass
                    // writes nothing and the stored rows are those of the pass before.
                    if (Math.Abs(totalsum) <= effectmoney && !(Math.Abs(totalall) <= 0.00001M))
                    {
                        break;
                    }
                    if (j >= 50)
                    {
                        break;
                    }
                    else
                    {
                        // Variance moves halfway toward the stored sum: with Variance 70 and
                        // totalall 80, totalsum is -10 and Variance becomes 75. While the stored
                        // sum is zero the estimate is reset to 7% of total, so with total 1000 it
                        // starts at 70.
                        Variance = Variance - totalsum / 2;
                        if (Math.Abs(totalall) <= 0.00001M)
                            Variance = total7;
                    }

                    decimal a = 0;

                    decimal b = 0;
                    // less1 is CaptionPercent percent of total plus the estimate: with total 1000,
                    // Variance 70 and CaptionPercent 0.2 it is 1070 × 0.2 / 100 = 2.14. Each
                    // year's row-6 value is this split in proportion to that year's base amount.
                    decimal less1 = (total + Variance) * moneyVariance / 100;
                    less1 = Math.Round(less1, 4);
                    rowvalue_gz[1] = less1 * ((decimal)rowvalue[1] / total);
                    a = rowvalue[1] - rowvalue_gz[1];
                    // Year 1 takes half a year of interest on the base amount less its share (a ×
                    // rate × row-7 value / 2). Here rowvalue_gssum includes the base amount, and
                    // rowvalue_gzdk is the interest alone.
                    rowvalue_gssum[1] = a * bankpercent * (decimal)row_7[1] / 2 + (decimal)rowvalue[1];
                    rowvalue_gzdk[1] = rowvalue_gssum[1] - (decimal)rowvalue[1];
                    rowvalue_gzdk[1] = Math.Round(rowvalue_gzdk[1], 4);
                    rowvalue_gssum[1] = Math.Round(rowvalue_gssum[1], 4);
                    rowvalue_gz[1] = Math.Round(rowvalue_gz[1], 4);
                    a = 0;

                    // Later years carry a balance a, built from the previous year's rowvalue_gzdk
                    // less that year's share. Each year then takes a full year of interest on that
                    // balance and half a year on its own base less its share, scaled by the row-7
                    // value.
                    for (int i = 2; i < iyear + 1; i++)
                    {
                        rowvalue_gz[i] = less1 * ((decimal)rowvalue[i] / total);
                        a = a + (decimal)rowvalue_gzdk[i - 1] - less1 * ((decimal)rowvalue[i - 1] / total);
                        rowvalue_gssum[i] = (a * bankpercent + ((decimal)rowvalue[i] - less1 * ((decimal)rowvalue[i] / total)) * bankpercent / 2)
                            * (decimal)row_7[i];
                        rowvalue_gzdk[i] = (decimal)rowvalue_gssum[i] + (decimal)rowvalue[i];
                        // b sums the unrounded interest of year 2 onward; it becomes the row-4
                        // total, and b plus total becomes the row-5 total.
                        b += rowvalue_gssum[i];
                        // a is rounded only after this year has used it, so the rounding affects
                        // the following years.
                        a = Math.Round(a, 4);
                        rowvalue_gssum[i] = Math.Round(rowvalue_gssum[i], 4);
                        rowvalue_gzdk[i] = Math.Round(rowvalue_gzdk[i], 4);
                    }
                    decimal total8 = b + total;
                    string spcmd1 = "";
                    string spcmd2 = "";
                    string spcmd3 = "";
                    // For iyear 2 each list becomes like "YP1=x,YP2=y" once the trailing comma is
                    // dropped.
                    for (int i = 1; i <= iyear; i++)
                    {
                        spcmd1 += "YP" + i + "=" + (decimal)rowvalue_gssum[i] + ",";
                        spcmd2 += "YP" + i + "=" + (decimal)rowvalue_gzdk[i] + ",";
                        spcmd3 += "YP" + i + "=" + (decimal)rowvalue_gz[i] + ",";
                    }
                    spcmd1 = spcmd1.Remove(spcmd1.Length - 1, 1);
                    spcmd2 = spcmd2.Remove(spcmd2.Length - 1, 1);
                    spcmd3 = spcmd3.Remove(spcmd3.Length - 1, 1);

                    // Row 4 receives rowvalue_gssum with total b, row 5 receives rowvalue_gzdk
                    // with total b + total, and row 6 receives the shares with total less1. The
                    // next pass reads row 4 back for its check.
                    spcmd1 = "update DBO.PrjMoneyfinal set total=" + b + "," + spcmd1
                        + " where treeid=4";
                    spcmd2 = "update DBO.PrjMoneyfinal set total=" + total8 + "," + spcmd2
                        + " where treeid=5";
                    spcmd3 = "update DBO.PrjMoneyfinal set total=" + less1 + "," + spcmd3
                        + " where treeid=6";
                    TheModule.ExecuteNonQuery(CommandType.Text, spcmd1);
                    TheModule.ExecuteNonQuery(CommandType.Text, spcmd2);
                    TheModule.ExecuteNonQuery(CommandType.Text, spcmd3);

                }

            }
        }

        /// <summary>
        /// Per-year variant that runs GS_MoneyFinal_Compute_Before before either mode's procedure.
        /// In automatic mode it loops each year separately, up to 50 passes per year, then runs
        /// GS_MoneyFinal_NotByhand_Other. Variance is declared outside the year loop, so each
        /// year's search starts where the previous year's ended.
        /// </summary>
        public void ComputEnd()
        {

            decimal bankpercent = 0.0612M;
            decimal moneyVariance = 0.2M;
            bool isByHand = false;
            DataRow parRow = getPars();

            bankpercent = (decimal)parRow["BankMoneyPercent"] / 100;
            moneyVariance = (decimal)parRow["CaptionPercent"];
            isByHand = (bool)parRow["IsByhand"];

            int iyear = GetYear();
            decimal Variance = 0;
            decimal effectmoney = 0.01M;
            TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_Compute_Before");
            if (isByHand)
            {
                if (FinalGysComputeType() == 0)
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_IsByhand_comput");
                else
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_IsByhand_comput_OLD");
            }
            else
            {

                decimal[] totals = new decimal[iyear + 1];
                if (FinalGysComputeType() == 0)
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_NotByhand_comput");
                else
                    TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_NotByhand_comput_OLD");

                DataRow row_0 = GetRow(0);  //工程费用
                DataRow row_1 = GetRow(1);   //工程监理费
                DataRow row_2 = GetRow(2);   //设计费
                DataRow pRow_bankfixNum = GetRow(7); //年限
                

                // dprimalDecimal uses the same base-amount rule as rowvalue in ComputEnd1. It is
                // computed once before the year loop and is not refreshed inside the passes.
                decimal[] dprimalDecimal = new decimal[iyear + 1];
                for (int i = 0; i < iyear + 1; i++)
                {
                    if (FinalGysComputeType() == 0)  //新规则
                    {
                        if (bool.Parse(parRow["ComputeByMoneyYear"].ToString().ToString()))
                        {
                            dprimalDecimal[i] = (decimal)row_2[i] + (decimal)row_1[i];
                        }
                        else
                        {
                            dprimalDecimal[i] = (decimal)row_0[i] + (decimal)row_1[i] + (decimal)row_2[i];//投资合计
                        }
                    }
                    else                                      //历史规则
                    {
                        dprimalDecimal[i] = (decimal)row_2[i] + (decimal)row_1[i];
                    }
                }


                for (int iYearIndex = 1; iYearIndex < iyear + 1; iYearIndex++)
                {
                    int j = 0;

                    while (true)
                    {
                        j++;

                        // Rows 4, 5 and 6 are re-read every pass, so totalall below is the stored
                        // row-4 value for this year alone, not a sum over years.
                        DataRow row_gzdk = GetRow(4);
                        DataRow row_jsqdk = GetRow(5);
                        DataRow row_qs = GetRow(6);

                        decimal[] rowvalue_gssum = new decimal[iyear + 1];
                        for (int i = 0; i < iyear + 1; i++)
                        {
                            rowvalue_gssum[i] = 0;
                        }
                        decimal[] rowvalue_gz = new decimal[iyear + 1];
                        for (int i = 0; i < iyear + 1; i++)
                        {
                            rowvalue_gz[i] = 0;
                        }

                        decimal[] rowvalue_gzdk = new decimal[iyear + 1];
                        for (int i = 0; i < iyear + 1; i++)
                        {
                            rowvalue_gzdk[i] = 0;
                        }

                        decimal total = dprimalDecimal[iYearIndex];
                        decimal total7 = total * 0.07M;
                        decimal totalall = (decimal)row_gzdk[iYearIndex];

                        decimal totalsum = Variance - totalall;
                        // Applies ComputEnd1's stopping rule to the single year: within 0.01 and
                        // nonzero, or the 50th pass. The last pass again writes nothing.
                        if (Math.Abs(totalsum) <= effectmoney && !(Math.Abs(totalall) <= 0.00001M))
                        {
                            break;
                        }
                        if (j >= 50)
                        {
                            break;
                        }
                        else
                        {
                            Variance = Variance - totalsum / 2;
                            if (Math.Abs(totalall) <= 0.00001M)
                                Variance = total7;
                        }

                        decimal a = 0;

                        decimal b = 0;
                        // The share base here is this year's base amount plus its stored row-4
                        // value. For example, 1000 + 50 with CaptionPercent 0.2 gives a row-6
                        // value of 2.1.
                        decimal less1 = (total + totalall) ;
                        less1 = Math.Round(less1, 4);
                        rowvalue_gz[1] = less1 * moneyVariance / 100;
                        // The year-1 figures are computed on every pass for whichever year is
                        // current, since the balance for later years starts from them.
                        a = dprimalDecimal[1] - rowvalue_gz[1];
                        rowvalue_gssum[1] = a * bankpercent * (decimal)pRow_bankfixNum[1] / 2 + (decimal)dprimalDecimal[1];
                        rowvalue_gzdk[1] = rowvalue_gssum[1] - (decimal)dprimalDecimal[1];
                        rowvalue_gzdk[1] = Math.Round(rowvalue_gzdk[1], 4);
                        rowvalue_gssum[1] = Math.Round(rowvalue_gssum[1], 4);
                        rowvalue_gz[1] = Math.Round(rowvalue_gz[1], 4);
                        rowvalue_gz[iYearIndex] = less1 * moneyVariance / 100;
                        a = 0;

                        // For year 2 or later, a sums rowvalue_gzdk less rowvalue_gz over the
                        // earlier indexes of this pass's arrays. The interest formula mirrors
                        // ComputEnd1's later-year one, with rowvalue_gz as the share.
                        if (iYearIndex >= 2)
                        {
                            for (int i = 2; i <= iYearIndex; i++)
                            {
                                a = a + (decimal)rowvalue_gzdk[i - 1] - (decimal)rowvalue_gz[i - 1]; 
                            }
                            rowvalue_gz[iYearIndex] = less1 * moneyVariance / 100;

                            rowvalue_gssum[iYearIndex] = (a * bankpercent + (dprimalDecimal[iYearIndex] - rowvalue_gz[iYearIndex]) * bankpercent / 2)
                                * (decimal)pRow_bankfixNum[iYearIndex];
                            rowvalue_gzdk[iYearIndex] = (decimal)rowvalue_gssum[iYearIndex] + (decimal)dprimalDecimal[iYearIndex];
                            b += rowvalue_gssum[iYearIndex];
                            a = Math.Round(a, 4);
                            rowvalue_gssum[iYearIndex] = Math.Round(rowvalue_gssum[iYearIndex], 4);
                            rowvalue_gzdk[iYearIndex] = Math.Round(rowvalue_gzdk[iYearIndex], 4);
                        }

                        string spcmd1 = "";
                        string spcmd2 = "";
                        string spcmd3 = "";
                        // Only the current year's column is updated and the totals are left as
                        // they are. rowvalue_gssum goes to row 4, rowvalue_gz to row 5 and
                        // rowvalue_gzdk to row 6.
                        spcmd1 += "YP" + iYearIndex + "=" + (decimal)rowvalue_gssum[iYearIndex] ;
                        spcmd2 += "YP" + iYearIndex + "=" + (decimal)rowvalue_gz[iYearIndex] ;
                        spcmd3 += "YP" + iYearIndex + "=" + (decimal)rowvalue_gzdk[iYearIndex] ;

                        spcmd1 = "update DBO.PrjMoneyfinal set " + spcmd1
                            + " where treeid=4";
                        spcmd2 = "update DBO.PrjMoneyfinal set  " + spcmd2
                            + " where treeid=5";
                        spcmd3 = "update DBO.PrjMoneyfinal set   " + spcmd3
                            + " where treeid=6";
                        TheModule.ExecuteNonQuery(CommandType.Text, spcmd1);
                        TheModule.ExecuteNonQuery(CommandType.Text, spcmd2);
                        TheModule.ExecuteNonQuery(CommandType.Text, spcmd3);

                    }
                }

                // Runs once after every year has been processed, and only in automatic mode.
                TheModule.ExecuteNonQuery(CommandType.Text, "GS_MoneyFinal_NotByhand_Other");
            }

        }

        private void updateEndTable()
        {
        }

        private void tempCompute()
        {
        }
    }
}
