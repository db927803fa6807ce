/*
 * Grid data access for the delivery-condition rows that belong to the row selected in a parent
 * drive-fee grid, linked through driveSortID. Selecting a parent row reloads this grid for that
 * driveSortID, and the four commands are built the same way with parameters from ParameterDefine.
 * After a percent edit or any cell change, the parent row's price is recomputed from every stored
 * condition row with that driveSortID. New rows get a ConditionID one above the table maximum.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient; 
using System.Data ;
using ZalbeRex.Function;
using ZalbeRex.Static  ;

using C1.Win.C1FlexGrid;

namespace ZalbeRex.PrjMaterialCal
{
    /// <summary>
    /// Column offsets counted from the first non-fixed grid column, in GridCaption order;
    /// OnBeforeInsertFromUI also uses them as DataRow column indexes.
    /// </summary>
    public class PrjMaterialDriveMainCols
    {
        public static int ColdriveSortID = 0;
        public static int ColConditionID = 1;
        public static int ColConditionCode = 2;
        public static int ColCondition = 3;
        public static int ColConditionAdress = 4;
        public static int ColConditionPercent = 5;
        public static int ColConditionNum = 6;
    }
    public class PrjMaterialDriveMain : PrjDataAccess
    {
        #region 构造函数
        public PrjMaterialDriveMain()
        {
            // One pipe-separated caption per column, matching the offsets in
            // PrjMaterialDriveMainCols.
            GridCaption = "driveSortID|ColConditionID|编号|交货条件|采购地点|比例(%)|money";
 
        }
        #endregion
        #region 自定义方法
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = base.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveMain_Select";
            SqlParameter[] pars = ParameterDefine.get_SELECT_MATERIALDRIVEMAIN((object)row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)

        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = base.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveMain_Delete";
            SqlParameter[] pars = ParameterDefine.get_DELETE_MATERIALDRIVEMAIN(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = base.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveMain_Update";
            SqlParameter[] pars = ParameterDefine.get_UPDATE_MATERIALDRIVEMAIN(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = base.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveMain_Insert";
            SqlParameter[] pars = ParameterDefine.get_INSERT_MATERIALDRIVEMAIN(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);
            return cmd;
        }
        private void ComputeAllFee(BaseGrid grid)
        {
            try
            {
                // driveSortID comes from the parent grid's current row and is parsed to int before
                // being formatted into the SQL.
                int driveSortID = int.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortID].ToString());

                // Example: conditions of 60% at 100 and 40% at 110 give 60 + 44 = 104, written to
                // the parent price rounded to 3 decimals.
                string sql = "SELECT sum(ConditionPercent*ConditionNum/100) AS num  FROM {0} where driveSortID={1}";
                sql = string.Format(sql, "dbo.priceMaterialDrivemain", driveSortID);
                object num = TheModule.ExecuteScalar(System.Data.CommandType.Text, sql);
                // With no rows the sum is NULL and parsing fails; this and any other error is
                // swallowed, leaving the parent price unchanged.
                decimal aggr = decimal.Parse(num.ToString());

                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveFeeCols.ColPrice, true] = Math.Round(aggr, 3);
            }
            catch (Exception ex)
            {
            }
        }

        private int getAutoGljCode()
        {
            // The maximum is taken over the whole table, not over one driveSortID group.
            string sql = "SELECT max(ConditionID) AS num   FROM dbo.priceMaterialDriveMain";
            object num = TheModule.ExecuteScalar(System.Data.CommandType.Text, sql);

            int aggr = 0;
            try
            {
                // An empty table yields NULL, so the parse fails, the handler is called and the
                // method returns 1.
                aggr = int.Parse(num.ToString());
            }
            catch (Exception ex)
            {

                ExceptionFinction.HandleOtherExption(ex, null);
            }
            return aggr + 1;
        }
        public int GetCopyAddGlicode(object DriveSortID)
        {
            int ToBeSet = getAutoGljCode();
            string sql = "select min(ConditionID) AS num   FROM dbo.priceMaterialDriveMain where driveSortID=@DriveSortID";
            object num = TheModule.ExecuteScalar(System.Data.CommandType.Text, sql, new SqlParameter("@DriveSortID", DriveSortID ?? DBNull.Value));
            int result = 0;
            try
            {
                // Example: a table maximum of 20 gives ToBeSet 21; with a group minimum of 5 the
                // result is 16, and 5 + 16 = 21. An empty group makes the parse fail and returns
                // ToBeSet itself.
                result = ToBeSet - int.Parse(num.ToString());
            }
            catch (Exception ex)
            {
                return ToBeSet;
            }
            return result;
        }
        #endregion

        #region 重写方法自定义实现的方法

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // The ConditionNum column can never be edited in this grid.
            if (e.Col == grid.ColFixed + PrjMaterialDriveMainCols.ColConditionNum)
            {
                e.Cancel = true;
            }
        }
        /// <summary>
        /// 重写该方法，在编辑比例后重新计算费用
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Col == grid.Cols.Fixed + PrjMaterialDriveMainCols.ColConditionPercent)
            {
                ComputeAllFee(grid);
            }
        }
        

        public override void OnCellChanged(BaseGrid grid, int row, int col)
        {
            // Recomputes after a change in any column, not only the percent column.
            ComputeAllFee(grid);
        }

        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // The same new ID goes to both the data row and the grid row; the data row uses the
            // raw offsets while the grid row adds colFixed.
            int tmp = getAutoGljCode();
            if (dRow != null)
            {
                dRow[PrjMaterialDriveMainCols.ColConditionID] = tmp;
                // Links the new row to the given parent grid row through its driveSortID.
                dRow[PrjMaterialDriveMainCols.ColdriveSortID] = parentGridRow[parentColFixed + PrjMaterialDriveFeeCols.ColdriveSortID];
            }
            if (_gridRow != null)
                _gridRow[colFixed + PrjMaterialDriveMainCols.ColConditionID] = tmp;
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            if (grid == null)
                return;
            // Row index 1 is selected only when at least one non-fixed row exists.
            if (grid.Rows.Count > grid.Rows.Fixed)
            grid.Row = 1;
        }
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null)
                return;
 
            // Reloads only when the parent selection is on a data row, filtering by that row's
            // driveSortID; load errors go to the shared handler.
            if (grid.Row >= grid.Rows.Fixed && grid.Row < grid.Rows.Count)
            {
                Row gridRow = grid.Rows[grid.Row];
                try
                {  
                    this.TheGrid.UpdateData(true, gridRow[grid.ColFixed + PrjMaterialDriveFeeCols.ColdriveSortID], null);
 
                    
                }
                catch (Exception ex)
                {
                    ExceptionFinction.HandleOtherExption(ex, null);
                }
            }

        }


        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
        }

        #endregion
    }
}
