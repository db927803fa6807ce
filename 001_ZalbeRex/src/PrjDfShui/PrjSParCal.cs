/*
 * Defines the column offsets of a parameter grid and a data-access class for it. The class loads
 * rows through one stored procedure, saves them through another, and recomputes a water fee
 * whenever a quantity is edited. Rows are found by the value in their spelling column, such as
 * "_K" or "_BengNum", not by position. When the parent grid's selection changes, this grid reloads
 * for the selected row's material code. Editing a quantity calls SetWaterFee, which calls
 * getWaterFee, writes the result into the "_WaterFee" row and, unless the parent row is
 * hand-filled, into the parent row's price columns.
 */
using System;
using System.Data.SqlClient;

namespace ZalbeRex.PrjDfShui
{
    //给水匡算参数透视表
    public class PrjSParCalCols
    {
        /// <summary>
        /// Each offset is added to the grid's fixed column count, so 0 is the first data column,
        /// not the first grid column.
        /// </summary>
        public static int ColparID = 0; //sPear 主键ID

        public static int ColGljCode = 1; //工料机Code
        public static int ColFldEle_ID = 2; //FldEle_ID 要素主键ID
        public static int ColFldEle_Para = 3; //参数名称
        public static int ColFldEle_Unit = 4; //单位
        public static int ColFldEle_Num = 5; //数量
        public static int ColFldEle_Memo = 6; //备注
        public static int ColFldEle_SPell = 7; //FldEle_Spell 要素拼音返回，用作判断查询条件
        public static int Colsort = 8; //排序
    }
    public class PrjSParCal : PrjDataAccess
    {
        public PrjSParCal()
        {
            // The nine pipe-separated captions line up with offsets 0 to 8 of PrjSParCalCols.
            GridCaption = "parID|GljCode|FldEleID|参数名称|单位|数量|备注|FldEleSPell|sort";
            //主键
            m_ColIdex = new ColIdexs();
            // The key column index 0 is the same as PrjSParCalCols.ColparID.
            m_ColIdex.ID = 0;
        }

        public override int DataColFrozen
        {
            //冻结列
            get { return 4; }
        }

        /// <summary>
        /// 生成查询用的Command对象
        /// </summary>
        /// <returns></returns>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;

            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_FSpar_Select]";
            cmd.Connection = m_Connection;

            // The procedure parameters are built from the row passed in, so their values come from
            // that row.
            SqlParameter[] parameters = ZalbeRex.Static.ParameterDefine.get_SELECT_SPar(row);

            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
        }

        /// <summary>
        /// 生成更新用的Command对象
        /// </summary>
        /// <returns></returns>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();

            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_DPar_Update]";
            cmd.Connection = m_Connection;

            SqlParameter[] parameters = ZalbeRex.Static.ParameterDefine.get_UPDATE_DSFPar(row);

            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);

            return cmd;
        }


        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            // A selection on a header row or past the last row is ignored.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;

            C1.Win.C1FlexGrid.Row row = grid.Rows[grid.Row];
            try
            {
                // Reloads the grid for the material code of the newly selected parent row.
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjSTreeCalCols.ColMaterialCode], null);
            }
            catch (Exception ex)
            {
                // The exception is handed to the shared handler, so it does not leave the
                // selection event.
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, null);
            }
        }

        public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // Only a quantity edit starts the recompute. Edits to other columns do not change the
            // fee.
            if (e.Col == grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num)
            {
                SetWaterFee(grid);
            }
        }
        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // When the selected parent row is marked hand-filled, every edit in this grid is
            // cancelled.
            if ((bool)grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.ColIsByHand])
                e.Cancel = true;


            if (e.Col == grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num)//数量列
            {
                // getRow returns -1 when a row is missing, and e.Row is never -1, so a missing
                // computed row locks nothing.
                if (e.Row == getRow("_WaterFee", grid)
                    || e.Row == getRow("_BengMachineFee", grid))
                {
                    e.Cancel = true;//系统计算出的不可编辑
                }
            }
        }




        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            if (grid == null) return;
            grid.Cols[grid.ColFixed + PrjSParCalCols.ColFldEle_Num].Format = "0.000";
        }
        private double getWaterFee(BaseGrid grid)
        {
            double dbRet = 0;

            double dbMachine = 0;
            double dbBengNum = 0;
            double dbK = 0;
            double dbLoseRate = 0;
            double dbBengMachineFee = 0;
            double dbMachineRepareFee = 0;

            // The first matching machine row gives 8 hours when its unit is 台班 and 1 otherwise. 1d
            // is passed as the fallback.
            string strsqlHourNumber = "select top 1 case unit when '台班' then 8 else 1 end as unitnum "
                + " from dbo.PriceMaterialDFSMachine where sort=1 and gljcode like 'C110030%' ";
            double dbHourNumber = CommonCSharp.Function.ToDouble(TheModule.ExecuteScalar(System.Data.CommandType.Text, strsqlHourNumber), 1d, false);

            try
            {
                // Any parse failure, such as an empty cell or a missing row, makes the value 0.
                // The same holds for the reads below.
                dbMachine = double.Parse(grid[getRow("_BengMachineFee", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception)
            {
                dbMachine = 0;
            }
            try
            {
                dbK = double.Parse(grid[getRow("_K", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
                // A K that is zero or does not parse is treated as unset. It becomes 0.8 and is
                // written back into the grid.
                if (Math.Abs(dbK) <= 0.0000001)
                {
                    dbK = 0.8;
                    grid[getRow("_K", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = 0.8;
                }
            }
            catch (Exception)
            {
                dbK = 0.8;
                grid[getRow("_K", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = 0.8;
            }

            try
            {
                dbLoseRate = double.Parse(grid[getRow("_WaterLostNum", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
                // The loss rate is a percentage. At 100 or more the divisor would be zero or
                // negative, so it is treated as 0.
                if (dbLoseRate >= 100)//计算出漏损率为0
                {
                    dbLoseRate = 0;
                }
            }
            catch (Exception)
            {
                dbLoseRate = 0;
            }
            try
            {
                dbBengNum = double.Parse(grid[getRow("_BengNum", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception)
            {
                dbBengNum = 0;
            }
            try
            {
                dbMachineRepareFee = double.Parse(grid[getRow("_MachineRepareFee", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception)
            {
                dbMachineRepareFee = 0;
            }

            // With no pumps the fee is 0, which avoids dividing by zero.
            if (Math.Abs(dbBengNum) <= 0.0000001)
                dbRet = 0;
            else
                dbRet = dbMachine / (dbBengNum * dbK * dbHourNumber) / (1 - dbLoseRate / 100) + dbMachineRepareFee;
            return dbRet;
        }
        private int getRow(string strSpell, BaseGrid grid)
        {
            int iRow = -1;
            // Scans every row, header rows included, and stops at the first match. It returns -1
            // when no row matches.
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                // The match is exact and case-sensitive after trimming, so the spelling values
                // must be stored exactly as they are looked up.
                string strVal = grid[i, grid.Cols.Fixed + PrjSParCalCols.ColFldEle_SPell].ToString().Trim();
                if (strVal.Equals(strSpell))
                {
                    iRow = i;
                    break;
                }
            }
            return iRow;
        }
        public void SetWaterFee(BaseGrid grid)
        {

            double db = getWaterFee(grid);
            // The fee is always stored in the "_WaterFee" row, even when the parent row is
            // hand-filled.
            grid[getRow("_WaterFee", grid), grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = db;
            double dbNewBaseNumber = 0;
            try
            {
                // The parent's base price counts as 0 when it cannot be parsed.
                dbNewBaseNumber = double.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.ColBaseprice].ToString());
            }
            catch (Exception)
            {
                dbNewBaseNumber = 0;
            }
            if (!bool.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.ColIsByHand].ToString()))
            {
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.Colprice, true] = db;
                // Example: fee 40.0625 and base price 10 store 40.0625 as the price and 50.0625 as
                // the combined value.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjSTreeCalCols.ColbaseAndPrice, true] = db + dbNewBaseNumber;
            }
        }
        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {
            try
            {
                // The base drawing runs first, so the blanking below only changes the text it
                // produced.
                base.OnDrawOwnerCell(grid, e);

                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                if (e.Col == grid.ColFixed + PrjSParCalCols.ColFldEle_Num)
                {
                    // Quantities within 0.00001 of zero are shown blank. A cell that does not
                    // parse is left as the base drew it.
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
