using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ZalbeRex.Static;
using ZalbeRex.Function;

namespace ZalbeRex.PrjDfShui
{
    //电价计算参数透视表
    public class PrjDParCalCols
    {
        /// <summary>
        /// Column positions are offsets that are added to Cols.Fixed or ColFixed. Same layout as
        /// PrjSParCalCols and PrjFParCalCols.
        /// </summary>
        public static int ColparID = 0; //Pear 主键ID

        public static int ColGljCode = 1; //工料机Code
        public static int ColFldEle_ID = 2; //FldEle_ID 要素主键ID
        public static int ColFldEle_Para = 3; //参数名称
        public static int ColFldEle_Unit = 4; //单位
        public static int ColFldEle_Num = 5; //数量
        public static int ColFldEle_Memo = 6; //备注
        /// <summary>
        /// The spell value identifies each parameter row, for example _baseDFee or _DFeeAll, for
        /// getRow.
        /// </summary>
        public static int ColFldEle_SPell = 7; //FldEle_Spell 要素拼音
        public static int Colsort = 8; //排序
    }

    /// <summary>
    /// 电价计算参数(PriceMaterialDFSParMain 中 C110010 的参数行)。
    /// 电网供电价格 = 基本电价 ÷ ((1-高压输电线路损耗率)×(1-35kV以下变配电设备及配电线路损耗率)) + 供电设施维修摊销费；
    /// 柴油发电机供电价格 = 柴油发电机组(台)时总费用 ÷ (额定容量之和×K×(台班8小时)×(1-厂用电率)×(1-变配电设备及配电线路损耗率))
    ///                       + 单位循环冷却水费 + 供电设施维修摊销费；
    /// 综合电价 = 电网供电价格×电网供电比例 + 柴油发电机供电价格×自发电比例。
    /// </summary>
    public class PrjDParCal : PrjDataAccess
    {
        public PrjDParCal()
        {
            // The order of the captions must match the indexes in PrjDParCalCols.
            GridCaption = "parID|GljCode|FldEleID|参数名称|单位|数量|备注|FldEleSPell|sort";
            //主键
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
        }

        /// <summary>
        /// The first four data columns stay frozen while scrolling.
        /// </summary>
        public override int DataColFrozen
        {
            //冻结列
            get { return 4; }
        }

        /// <summary>
        /// 生成查询用的Command对象
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSpar_Select]";

            SqlParameter[] parameters = ParameterDefine.get_SELECT_DPar(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }

        /// <summary>
        /// 生成更新用的Command对象
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DPar_Update]";
            cmd.Connection = m_Connection;

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_DSFPar(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Only edits to the quantity column trigger a recalculation.
            if (e.Col == grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num)
                ComputeDfee(grid);
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Col == grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num)//数量列
            {
                // The prices are computed here and the machine fee comes from the diesel grid, so
                // their quantity cells stay read-only.
                if (e.Row == getRow("_DnetFee", grid)
                    || e.Row == getRow("_EngineDfee", grid)
                    || e.Row == getRow("_DFeeAll", grid)
                    || e.Row == getRow("_EngineTotalFee", grid))
                {
                    e.Cancel = true;//系统计算出的不可编辑
                }
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            if (grid == null) return;
            grid.Cols[grid.ColFixed + PrjDParCalCols.ColFldEle_Num].Format = "0.000";
        }

        /// <summary>
        /// Returns the first row whose spell column, trimmed, matches exactly, or -1 when no row
        /// matches; the caller must handle -1.
        /// </summary>
        public int getRow(string strSpell, BaseGrid grid)
        {
            int iRow = -1;
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                object o = grid[i, grid.Cols.Fixed + PrjDParCalCols.ColFldEle_SPell];
                string strVal = o == null ? "" : o.ToString().Trim();
                if (strVal.Equals(strSpell))
                {
                    iRow = i;
                    break;
                }
            }
            return iRow;
        }

        /// <summary>
        /// Reads a parameter value by its spell; a missing row or an unreadable value gives 0.
        /// </summary>
        private double getValue(string strSpell, BaseGrid grid)
        {
            try
            {
                return double.Parse(grid[getRow(strSpell, grid), grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception)
            {
                return 0;
            }
        }

        private void setValue(string strSpell, BaseGrid grid, double value)
        {
            int row = getRow(strSpell, grid);
            if (row < grid.Rows.Fixed)
                return;
            grid[row, grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num, true] = value;
        }

        /// <summary>
        /// 电网供电价格。损耗率为百分数，达到或超过100时按无损耗计算。
        /// 例如 0.5÷((1-5%)×(1-3%))+0.02 = 0.5626
        /// </summary>
        private static double NetDFee(double baseDFee, double highpressLineLost, double change35KVLost, double repareFee)
        {
            if (highpressLineLost >= 100) highpressLineLost = 0;
            if (change35KVLost >= 100) change35KVLost = 0;
            return baseDFee / ((1 - highpressLineLost / 100) * (1 - change35KVLost / 100)) + repareFee;
        }

        /// <summary>
        /// 柴油发电机供电价格。hour 为台班折算的小时数(台班为8，否则为1)；额定容量之和为0时电价为0。
        /// 例如 1000÷(2×0.8×8×(1-5%)×(1-3%))+0.1+0.05 = 84.93
        /// </summary>
        private static double EngineDFee(double engineTotalFee, double engineSelfNumber, double k, double hour,
            double factoryUsed, double changeLost, double coolingFee, double repareFee)
        {
            if (Math.Abs(engineSelfNumber) <= 0.0000001)
                return 0;
            if (factoryUsed >= 100) factoryUsed = 0;
            if (changeLost >= 100) changeLost = 0;
            return engineTotalFee / (engineSelfNumber * k * hour * (1 - factoryUsed / 100) * (1 - changeLost / 100))
                + coolingFee + repareFee;
        }

        /// <summary>
        /// 综合电价 = 电网供电价格×电网供电比例% + 柴油发电机供电价格×自发电比例%
        /// </summary>
        private static double AllDFee(double netDFee, double netPercent, double engineDFee, double enginePercent)
        {
            return netDFee * netPercent / 100 + engineDFee * enginePercent / 100;
        }

        /// <summary>
        /// 计算电价：依次写入 _DnetFee、_EngineDfee、_DFeeAll；不是手填电价时，把综合电价放到页面的电价总费用框
        /// (grid.UserData)，由页面保存为电价。
        /// </summary>
        public void ComputeDfee(BaseGrid grid)
        {
            if (grid == null) return;

            // A machine unit of 台班 means the machine fee covers 8 hours.
            string strsqlHourNumber = "select top 1 case unit when '台班' then 8 else 1 end as unitnum "
                + " from dbo.PriceMaterialDFSMachine where sort=@Sort";
            double dbHourNumber = CommonCSharp.Function.ToDouble(TheModule.ExecuteScalar(CommandType.Text, strsqlHourNumber,
                new SqlParameter("@Sort", DFSMachine.CYJ)), 1d, false);

            double k = getValue("_K", grid);
            // K is a divisor, so a zero or unreadable K becomes 0.8 and 0.8 is also written back
            // into the grid.
            if (Math.Abs(k) <= 0.0000001)
            {
                k = 0.8;
                setValue("_K", grid, k);
            }

            double dnetFee = NetDFee(getValue("_baseDFee", grid), getValue("_HighpressLineLost", grid),
                getValue("_Change35KVLost", grid), getValue("_RepareFeeWithoutChanged", grid));
            double engineDfee = EngineDFee(getValue("_EngineTotalFee", grid), getValue("_EngineSelfNumber", grid), k,
                dbHourNumber, getValue("_FactoryUsedNum", grid), getValue("_ChangeLost", grid),
                getValue("_DfeeforCooling", grid), getValue("_RepareFeeWithChanged", grid));
            double dfeeAll = AllDFee(dnetFee, getValue("_DnetFeeNum", grid), engineDfee, getValue("_EngineDFeeNum", grid));

            setValue("_DnetFee", grid, dnetFee);
            setValue("_EngineDfee", grid, engineDfee);
            setValue("_DFeeAll", grid, dfeeAll);

            // The page keeps the total box in UserData and the by-hand check box in UserData2. The
            // computed price only reaches the box while the price is not entered by hand; the box's
            // own handler saves it.
            CheckBox byHand = grid.UserData2 as CheckBox;
            Control total = grid.UserData as Control;
            if (total != null && (byHand == null || !byHand.Checked))
                total.Text = Math.Round(dfeeAll, 3).ToString();
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                base.OnDrawOwnerCell(grid, e);

                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                if (e.Col == grid.ColFixed + PrjDParCalCols.ColFldEle_Num)
                {
                    // Quantities near zero are drawn blank; text that cannot be parsed is left as
                    // is, because the exception is swallowed.
                    decimal dbNum = decimal.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(dbNum) <= (decimal)(0.00001))
                        e.Text = "";
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
