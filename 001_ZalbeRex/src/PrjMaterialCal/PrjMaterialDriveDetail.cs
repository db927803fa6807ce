/*
 * Loads, saves and recalculates the transport-fee detail rows shown in a child grid under the
 * drive-condition (main) grid. Selecting a parent row reloads this grid with that row's sort ID
 * and condition ID as conditions. New rows inherit those two IDs before they are inserted. Each
 * row's amount comes from evaluating its formula text. After a formula edit or a row deletion, the
 * amounts stored in the database for the parent's sort and condition IDs are summed and written
 * into the parent grid's condition total. The four command builders only build stored-procedure
 * commands, with parameters from ParameterDefine.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Windows.Forms;
using System.Data.SqlClient;

using C1.Win.C1FlexGrid;



using VbLibrary;

namespace ZalbeRex.PrjMaterialCal
{
    /// <summary>
    /// 定义主表格各列,从0开始
    /// </summary>
    public class PrjMaterialDriveDetailCols
    {
        //显示列
        public static int ColDriveDtailID=0;
        /// <summary>
        /// Indexes are data-column positions: grid code adds grid.ColFixed to reach the grid
        /// column, while DataRow code in OnBeforeInsertFromUI uses them directly.
        /// </summary>
        public static int ColdriveSortID=1;
        public static int ColConditionID=2;
        public static int ColDriveFeeSortName=3;
        public static int ColDriveBEAdress=4;
        public static int ColDriveLenght=5;
        public static int ColDriveFeeFormula=6;
        public static int ColDriveFeeFormulaOther=7; 
		/// <summary>
		/// Read-only in the grid because OnBeforeEdit cancels edits here; ComputeDetailPrice fills
		/// it with the formula result rounded to 2 places.
		/// </summary>
		public static int ColDriveFeeSUM=8;  //运杂费单价=共用些列
    }

    /// <summary>
    /// 材料预算价格-主材料运杂费-运杂费充计算
    /// </summary>
    public class PrjMaterialDriveDetail : PrjDataAccess
    {
        public PrjMaterialDriveDetail()
        {
            // Nine '|'-separated captions map in order onto the nine column indexes above.
            GridCaption = "DriveDtailID|driveSortID|ColConditionID|费用项目|起讫点|距离(km)|计算公式|otherFee|金额";
            m_ColIdex = new ColIdexs();//初始化为不存在
            m_ColIdex.ID = 0;

        }

        /// <summary>
        /// 获取SQL命令对象
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>

        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            // Builds but does not run the command on this object's connection; the parameters are
            // derived from row by ParameterDefine, so row must have the shape that helper expects.
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveDetail_Select";


            SqlParameter[] parms = ZalbeRex.Static.ParameterDefine.get_SELECT_MATERIALDRIVEDETAIL(row);

            for (int i = 0; i < parms.Length; i++)
                cmd.Parameters.Add(parms[i]);

            return cmd;
        }


        /// <summary>
        /// 返回删除的命令对象
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {
            // Same pattern as Get_SelectCommand, with the delete procedure and its own parameter
            // set.
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveDetail_Delete";


            SqlParameter[] parms = ZalbeRex.Static.ParameterDefine.get_DELETE_MATERIALDRIVEDETAIL(row);

            for (int i = 0; i < parms.Length; i++)
                cmd.Parameters.Add(parms[i]);

            return cmd;
        }

        /// <summary>
        /// 
        /// 返回更新的命令对象
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand( object row)
        {
            // Same pattern, with the update procedure.
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveDetail_Update";


            SqlParameter[] parms = ZalbeRex.Static.ParameterDefine.get_UPDATE_MATERIALDRIVEDETAIL(row);

            for (int i = 0; i < parms.Length; i++)
                cmd.Parameters.Add(parms[i]);

            return cmd;
        }

        /// <summary>
        /// 返回插入的命令对象
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>

        public override System.Data.SqlClient.SqlCommand Get_InsertCommand( object row)
        {
            // Same pattern, with the insert procedure; ImportFile in the fee class calls this for
            // each imported detail row.
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveDetail_Insert";


            SqlParameter[] parms = ZalbeRex.Static.ParameterDefine.get_INSERT_MATERIALDRIVEDETAIL(row);

            for (int i = 0; i < parms.Length; i++)
                cmd.Parameters.Add(parms[i]);

            return cmd;
        }
        /// <summary>
        /// 
        /// 禁止输入的判断
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // e.Col is a grid column, so the data index is offset by ColFixed before comparing;
            // cancelling keeps the computed amount from being typed over.
            if (e.Col == grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeSUM)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// 编辑后更新
        /// 计算金额
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            int Col_Formula = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeFormula;
            int COl_Formula2 = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther;
            int Col_Leng = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveLenght;
            // Only edits to either formula column trigger recalculation.
            if (e.Col == Col_Formula || e.Col == COl_Formula2)
            {
                // The row amount is refreshed before the parent total is recomputed.
                ComputeDetailPrice(grid);
                ComputeSumToMain(grid);
            }
        }

        /// <summary>
        /// 删除后重新汇总金额
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // Deleting rows changes the total, so only the parent condition total needs
            // refreshing.
            ComputeSumToMain(grid);
        }

    
        /// <summary>
        /// 计算金额
        /// </summary>
        /// <param name="grid"></param>
        private void ComputeDetailPrice(BaseGrid grid)
        {
           
                // Works on the current grid row only and always reads the main formula column,
                // whichever of the two formula columns was edited.
                int Col_Formula = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeFormula;
                int COl_Formula2 = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther;
                int Col_Price = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeSUM;
                int Col_Leng = grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveLenght;
                // doutmpZ is the value written back; it stays 0 unless evaluation succeeds.
                double douPrice = 0;
                double doutmpZ = 0;
               
                double doutmpShip = 0;
                double doutmpCar = 0;
                try
                {
                   string str = grid[grid.Row, Col_Formula].ToString().Trim();//得到计算公式
                   // Full-width brackets and operators typed with a Chinese input method become
                   // ASCII ones so the evaluator can parse them, e.g. 12＊（3＋4） becomes 12*(3+4).
                   str = str.Replace("（", "(").Replace("）", ")").Replace("＋", "+").Replace("－", "-");
                   str = str.Replace("＊", "*").Replace("／", "/");
				   if(str.Trim().Length<=0) douPrice =0;
				   {
						douPrice=CustomFormula.CalcluteNormalExpress.Calclute(str.ToString());
						
                   		// Rounded to two places, e.g. 3.14159 gives 3.14.
                   		doutmpZ = System.Math.Round(douPrice,2);

					  }


                }
                catch (System.Exception)
                {

                    // On any failure the edited cell (grid.Col) is cleared and a resource message
                    // is shown; douPrice is still 0 here, so the amount becomes 0.
                    grid[grid.Row, grid.Col] = "";
                    VbLibrary.Resource.ShowMessage("FORMULA_CANOT_PARSED");
                    doutmpZ = System.Math.Round(douPrice,2);
                }
                finally
                {
                    // The finally block runs on success and failure, so the amount cell always
                    // gets either the result or 0.
                    grid[grid.Row, Col_Price, true] = doutmpZ;
                }
			
        }


        /// <summary>
        /// 计算主表金额合计.
        /// </summary>
        private void ComputeSumToMain(BaseGrid grid)
        {
            // With no data rows sum stays 0, so an empty detail grid sets the parent total to 0
            // without a query.
            decimal sum=0;
            try
            {
                if (grid.Rows.Count > grid.Rows.Fixed)
                {
                    // Sort and condition IDs come from the parent grid's current row using the
                    // main grid's column layout; int.Parse keeps them numeric before they are
                    // formatted into the SQL text.
                    int sort = int.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveMainCols.ColdriveSortID].ToString());
                    int id = int.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveMainCols.ColConditionID].ToString());
                    // Sums the stored amounts, not the grid cells: e.g. stored 12.5 and 7.5 for
                    // sort 3, condition 2 give 20.
                    string strsql = "SELECT sum(DriveFeeSUM) AS num  FROM {0} where driveSortID={1} and ConditionID={2}";
                    strsql=string.Format(strsql ,"dbo.priceMaterialDriveDetail",sort,id);
                    object sumtmp= TheModule.ExecuteScalar(CommandType.Text, strsql);
                
                    // If the stored total is empty or not numeric, decimal.Parse throws and the
                    // catch leaves the parent total unchanged.
                    sum = decimal.Parse(sumtmp.ToString());
                }
                // Writes the total into the condition-total column of the parent's current row.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjMaterialDriveMainCols.ColConditionNum, true] = sum;
            }
            catch (System.Exception)
            {
               
            }

        }


        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed,Object  UserData)
        {

          
            // A new detail row takes its sort and condition IDs from the selected parent row so
            // that it belongs to that parent's set.
            object     idCondition = parentGridRow[parentColFixed + PrjMaterialDriveMainCols.ColConditionID];
             object    row_sortID = parentGridRow[parentColFixed + PrjMaterialDriveMainCols.ColdriveSortID];
          

            // Either target may be null, and each one is filled only when present; dRow uses raw
            // indexes, while _gridRow adds colFixed.
            if (dRow != null)
            {
                dRow[PrjMaterialDriveDetailCols.ColConditionID] = idCondition;
                dRow[PrjMaterialDriveDetailCols.ColdriveSortID] = row_sortID;
             
            }
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjMaterialDriveDetailCols.ColConditionID] = idCondition;
                _gridRow[colFixed + PrjMaterialDriveDetailCols.ColdriveSortID] = row_sortID;
 
            }
        }

       
        /// <summary>
        /// 设置费用项目下拉列表
        /// </summary>
        /// <param name="grid"></param>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            // Sets the fee-item dropdown choices each time the grid is shown.
            grid.Cols[grid.ColFixed + PrjMaterialDriveDetailCols.ColDriveFeeSortName].ComboList = "||铁路运输费|公路运输费|水路运输费|铁路运输杂费|公路运输杂费|水路运输杂费|转运费|装卸费|场内运杂费";  
        }    


        /// <summary>
        /// 父纪录与子纪录的连接
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="theGrid"></param>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if(grid==null)return;
            // With no valid parent row, such as a header row or an empty grid, TheGrid.UpdateData
            // gets null conditions instead of IDs.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
            {
                TheGrid.UpdateData(true, null, null);
            }
            else
            {
                Row theRow = grid.Rows[grid.Row];

                try
                {
                    // These are column indexes in the parent (main) grid; the condition array is
                    // in sort ID, then condition ID order.
                    int sortId = grid.ColFixed + PrjMaterialDriveMainCols.ColdriveSortID;
                    int conditionId = grid.ColFixed + PrjMaterialDriveMainCols.ColConditionID;
                    object[] conditions = 
						{grid[grid.Row , sortId ],
						 grid[grid.Row , conditionId ]};
                    TheGrid.UpdateData(true, conditions, null);
                }
                catch (System.Exception ex)
                {
                    // Failures in reading the parent IDs or in reloading go to the shared
                    // exception handler and do not propagate.
                    ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex, null);
                }

            }
        }
    }
}
