/*
 * Supplies the grid setup and the database commands for a money table that has per-year YP
 * columns. It gives a caption string, a frozen column count, and select and update commands that
 * run stored procedures on the inherited connection. GetYear reads the year count from
 * ProjTableYearSetup. The caption, GetRow and GetyearCols all take that count from GetYear, so
 * they stay in step with the stored value.
 */
using System;
using System.Text.RegularExpressions;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;


namespace ZalbeRex.PrjMoneyYyear
{

    /// <summary>
    /// ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝยผ
    /// </summary>
    public class PrjMoneyFinalTime : PrjDataAccess
    {
        public PrjMoneyFinalTime()
        {

        }

        public override string GridCaption
        {
            get
            {
               
                // Pipe-separated captions: TreeID, then 分期选项, then YP1 to YP25. Only the first
                // year-count YP entries are relabelled; the rest keep their YP names.
                string oldCaption = "TreeID|分期选项|YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25";
                
                // Each read of this property runs the year query again.
                return getCaptionMoneyShow(GetYear(), oldCaption);
            }
        }

        public override int DataColFrozen
        {
            get { return 3; }
        }

        /// <summary>
        /// The row argument is ignored, and the procedure runs with no parameters.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand command = new SqlCommand();

            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFinal_Group_SELECT";

            return command;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand command = new SqlCommand();

            command.Connection = m_Connection;
            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = "GS_MoneyFinal_Group_Update";

            // ParameterDefine builds the parameters from the row, and they are added in array
            // order.
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MoneyFinal_Group(row);

            for (int i = 0; i < parameters.Length; i++)
                command.Parameters.Add(parameters[i]);
            return command;
        }

        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {

        }
        /// <summary>
        /// ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝฤป๏ฟฝ
        /// </summary>
        /// <param name="year"></param>
        /// <returns></returns>
        #region ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝฤป๏ฟฝ
        private string getCaptionMoneyShow(int year, string oldCaption)
        {
            // The greedy [0-9]+ takes YP10 whole, so it never matches as YP1; the 25 matches come
            // back left to right.
            string pattern = "YP[0-9]+";
            Regex rgx = new Regex(pattern, RegexOptions.Compiled);
            MatchCollection mc = rgx.Matches(oldCaption);

            // The loop is clamped to the matches found, so a year count of 30 relabels 25 entries
            // and a count of 0 or less relabels none. Going from the last match backward keeps the
            // indexes of earlier matches valid, even though the replacement text is a different
            // length from YP text.
            for (int i = (mc.Count < year ? mc.Count : year) - 1; i >= 0; i--)
            {
                // With year 3, YP3, then YP2, then YP1 become 第3年, 第2年 and 第1年.
                string txt = "第" + (i + 1) + "年";
                oldCaption = CommonCSharp.Function.ReplaceStringRange(oldCaption, txt, mc[i].Index, mc[i].Length);
            }
            return oldCaption;
        }
        #endregion
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            
        }
        
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
          
            
           
        }

        #region ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        /// <summary>
        /// ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        /// </summary>
        /// <returns></returns>
        private int GetYear()
        {
            int res = 1;
            try
            {
                string sql = @"Select top 1 yearsum from DBO.ProjTableYearSetup";
                // A null result fails at ToString and a non-numeric one fails at int.Parse; both,
                // like a query error, leave the fallback of 1.
                object obj = TheModule.ExecuteScalar(CommandType.Text, sql);
                res = int.Parse(obj.ToString());
            }
            catch (Exception)
            {
                res = 1;
            }
            return res;
        }
        /// <summary>
        /// ๏ฟฝ๏ฟฝสฑ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        /// </summary>
        /// <param name="treeid"></param>
        /// <returns></returns>
        private DataRow GetRow(int treeid)
        {
            DataRow res = null;
            try
            {
                string sql = @"Select top 1 {0} from DBO.PrjMoneyfinal where treeid={1}";
                // With a year count of 2 the text becomes Select top 1 total,YP1,YP2 from
                // DBO.PrjMoneyfinal where treeid=5 for treeid 5.
                sql = string.Format(sql, GetyearCols(GetYear()), treeid);

                // If no row matches, Rows[0] throws, and the empty catch returns null, as it does
                // for any query error.
                res = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0].Rows[0];
            }
            catch (Exception)
            {
            }
            return res;
        }
        /// <summary>
        /// ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝิน๏ฟฝ๏ฟฝ๏ฟฝะฏ๏ฟฝ๏ฟฝ
        /// </summary>
        /// <param name="year"></param>
        /// <returns></returns>
        private string GetyearCols(int year)
        {
            string resrevnue = "";
            for (int i = 1; i <= year; i++)
            {
                // For year 3 this gives YP1,YP2,YP3, with total prefixed and the trailing comma
                // dropped; for 0 or less only total remains.
                resrevnue += "YP" + i.ToString() + ",";
            }
            resrevnue = "total," + resrevnue;
            resrevnue = resrevnue.Remove(resrevnue.Length - 1, 1);

            return resrevnue;
        }
        /// <summary>
        /// ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        /// </summary>
        /// <returns></returns>
        private DataRow getPars()
        {
            DataRow res = null;

            // There is no catch here, so an empty result or a query error reaches the caller,
            // unlike in GetRow.
            res = TheModule.ExecuteDataset(CommandType.Text, "GS_MoneyFinalInfor_Select").Tables[0].Rows[0];

            return res;
        }
        /// <summary>
        /// ๏ฟฝ๏ฟฝ๏ฟฝยน๏ฟฝฬถ๏ฟฝ๏ฟฝ๏ฟฝ
        /// </summary>
        public void ComputEnd()
        {
          
        }
        /// <summary>
        /// ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        /// </summary>
        private void updateEndTable()
        {
         
        }
        /// <summary>
        /// ๏ฟฝ๏ฟฝ๏ฟฝ๏ฟฝ
        /// </summary>
        private void tempCompute()
        {
            
        }
        #endregion


    }
}
