/*
 * Manages the material transport-fee category grid. Each row holds a sort ID, a material name and
 * unit, a goods grade and a load factor per transport mode, and a computed fee. New, pasted and
 * renumbered imported categories get a sort ID one higher than the largest in the sort table.
 * Import walks a three-table data set of categories, their conditions and the conditions' detail
 * rows, linked by sort and condition IDs. Export reads the same three sets from a chosen database.
 * Paste inserts each copied row under a fresh sort ID and duplicates its condition and detail rows
 * in SQL.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;

using System.Collections;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

using VbLibrary;


namespace ZalbeRex.PrjMaterialCal
{
    /// <summary>
    /// 定义主表格各列,从0开始
    /// </summary>
    public class PrjMaterialDriveFeeCols
    {
        

        /// <summary>
        /// Data-column positions, offset by ColFixed in grid code; the four load-factor columns
        /// (TranGoodNum to OtherGoodNum) default to 1, which OnDrawOwnerCell shows blank.
        /// </summary>
        public static int ColdriveSortID=0;
        public static int ColdriveCode=1;
        public static int ColdriveSortName=2;
        public static int Coldriveunit=3;
        public static int ColTranGoodGride=4;
        public static int ColCarGoodGrid=5;
        public static int ColBoatGoodGrid=6;
        public static int ColOtherGoodGride=7;
        public static int ColTranGoodNum=8;
        public static int ColCarGoodNum=9;
        public static int ColBoatGoodNum=10;
        public static int ColOtherGoodNum=11;
        public static int ColTranAllPercent=12;
        public static int ColTranPartPercent=13;
        public static int ColPrice=14;


  
    }


   /// <summary>
   /// Data access and grid behaviour for the fee category table; it reaches the main-condition,
   /// detail and material-detail objects through TheModule.
   /// </summary>
   public class PrjMaterialDriveFee:PrjDataAccess
    {
        public PrjMaterialDriveFee()
        {
            // Two caption rows split by '\n': the first groups columns under shared headings such
            // as goods grade and load factor, the second names each mode (train, truck, ship,
            // other).
            GridCaption="driveSortID|材料编号|材料名称|单位|货物等级|货物等级|货物等级|货物等级|装载系数|装载系数|装载系数|装载系数|火车|火车|运杂费合计\ndriveSortID|材料编号|材料名称|单位|火车|汽车|船运|othergrid|火车|汽车|船运|otherNum|整车|零担|运杂费合计";
         
        }

        /// <summary>
        /// 获取SQL命令对象
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            // Takes no parameters, so the whole category table is selected regardless of row.
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveFee_Select";

            return cmd;
        }


        /// <summary>
        /// 返回删除的命令对象
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveFee_delete";


            // Parameters are derived from row by ParameterDefine.
            SqlParameter[] parms = ZalbeRex.Static.ParameterDefine.get_DELETE_MATERIALDRIVEFEE(row);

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
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveFee_update";


            SqlParameter[] parms = ZalbeRex.Static.ParameterDefine.get_UPDATE_MATERIALDRIVEFEE(row);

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
            SqlCommand cmd = new SqlCommand();

            cmd.Connection = this.m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_MaterialDriveFee_Insert";


            SqlParameter[] parms = ZalbeRex.Static.ParameterDefine.get_INSERT_MATERIALDRIVEFEE(row);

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
            // The fee total column is read-only in the grid.
            if (e.Col == grid.ColFixed + PrjMaterialDriveFeeCols.ColPrice)
            {
                e.Cancel = true ;
            }
        }

        /// <summary>
        /// 
        /// 装载系数为1时,单元格为空
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e) 
        {
            // Header rows and out-of-range cells keep default drawing.
            if( e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)return;
            if( e.Col < 0 || e.Col >= grid.Cols.Count)return;

            // Converts the grid column to a data index so it can be compared with the column
            // constants.
            int scrCol = e.Col-grid.ColFixed;
            try
            {
                if (PrjMaterialDriveFeeCols.ColTranGoodNum == scrCol 
                || PrjMaterialDriveFeeCols.ColOtherGoodNum ==scrCol
                || PrjMaterialDriveFeeCols.ColCarGoodNum==scrCol 
                || PrjMaterialDriveFeeCols.ColBoatGoodNum==scrCol)
                {
                    // A load factor within 1e-07 of 1 is drawn blank, e.g. 1 or 0.99999999 shows
                    // nothing while 1.2 shows; non-numeric cells make Parse throw and keep their
                    // normal text.
                    double calRatio = double.Parse(grid[e.Row, e.Col ].ToString());
                    if ( System.Math.Abs( calRatio- 1) < 1e-07)
                        e.Text = "";
                }
            }
            catch (System.Exception)
            {
            }
        }

      
        /// <summary>
        /// 计算材料代码
        /// </summary>
        /// <returns></returns>
        private int getAutoGljCode()
        {
            // The next code is one more than the highest sort ID in priceMaterialDriveSort, e.g.
            // max 7 gives 8.
            object result= TheModule.ExecuteScalar(CommandType.Text,"SELECT max(driveSortID) AS num   FROM dbo.priceMaterialDriveSort" );

            int num=0;
            try
            {
                // If the result cannot be parsed, for instance when no rows exist yet, the handler
                // runs and num stays 0, so the returned code is 1.
                num=int.Parse(result.ToString());
            }
            catch (System.Exception ex)
            {
                ZalbeRex.Function.ExceptionFinction.HandleOtherExption(ex,null);

            }
            return num+1;
        }
    
        private void setmeterialDriveFeeName(BaseGrid grid)
        {
            try
            {
                //根据driveid设置材料明细中的名字

                BaseGrid detailsGrid  = base.TheModule.m_PrjMaterialDetail.TheGrid ;
                // Every material-detail row whose sort ID matches the edited category gets the
                // category name copied into its fee-name column.
                int curSort = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortID].ToString());
                string gridName = grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortName].ToString();
                // A parse failure on any row ends the loop in the catch; rows already visited keep
                // the new name.
                for (int i = detailsGrid.Rows.Fixed; i < detailsGrid.Rows.Count; i++)
                {
                    int setSort = int.Parse(detailsGrid[i,
                        detailsGrid.Cols.Fixed + PrjMaterialDetailCols.ColDriveSortID].ToString());
                    if (curSort == setSort)
                        detailsGrid[i, detailsGrid.Cols.Fixed + PrjMaterialDetailCols.ColDriveSortFeeName] = gridName;
                }
            }
            catch (System.Exception)
            {

            }

        }

        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            base.OnAfterInsertRow(grid, row);
        }
        private void setMeterialDriveFee(BaseGrid grid)
        {
            try
            {
                BaseGrid detailsGrid = base.TheModule.m_PrjMaterialDetail.TheGrid;
                // Copies the category fee, rounded to 3 places (e.g. 12.34567 gives 12.346), into
                // the fee column of each material-detail row with the same sort ID.
                int curSort = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortID].ToString());
                decimal gridPrice = decimal.Parse(grid[grid.Row, grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColPrice].ToString());

                    for (int i = detailsGrid.Rows.Fixed; i < detailsGrid.Rows.Count; i++)
                    {
                        int setSort = int.Parse(detailsGrid[i,
                            detailsGrid.Cols.Fixed + PrjMaterialDetailCols.ColDriveSortID].ToString());
                        if (curSort == setSort)
                            detailsGrid[i, detailsGrid.Cols.Fixed + PrjMaterialDetailCols.ColDriveFee, true] = System.Math.Round(gridPrice, 3);
                    }
            }
            catch (System.Exception)
            {

            }

        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Only a name edit is pushed to the material detail grid.
            if (e.Col == grid.Cols.Fixed + PrjMaterialDriveFeeCols.ColdriveSortName) 
                setmeterialDriveFeeName(grid);
        }

        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed,Object  UserData)
        {
            int genCode;
            // The code is taken from the database at insert time.
            genCode = getAutoGljCode();
        


            if (dRow != null)
            {
                dRow[PrjMaterialDriveFeeCols.ColdriveSortID ] = genCode;
                // New categories start with a zero fee, empty name and percentages, and a load
                // factor of 1 for every mode.
                dRow[PrjMaterialDriveFeeCols.ColTranAllPercent] = "";
                dRow[PrjMaterialDriveFeeCols.ColPrice] = 0;
                dRow[PrjMaterialDriveFeeCols.ColTranGoodNum] = 1;
                dRow[PrjMaterialDriveFeeCols.ColTranPartPercent] = "";
                dRow[PrjMaterialDriveFeeCols.ColCarGoodNum] = 1;
                dRow[PrjMaterialDriveFeeCols.ColOtherGoodNum] = 1;
                dRow[PrjMaterialDriveFeeCols.ColBoatGoodNum] = 1;
				dRow[PrjMaterialDriveFeeCols.ColdriveSortName]="";
                
                
            }
            if (_gridRow != null)
            {
                // The grid row gets the same defaults, offset by colFixed.
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColdriveSortID] = genCode;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColPrice] = 0;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColdriveSortName]="";
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColTranAllPercent] = "";
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColTranGoodNum] = 1;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColTranPartPercent] = "";
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColCarGoodNum] = 1;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColOtherGoodNum] = 1;
                _gridRow[colFixed + PrjMaterialDriveFeeCols.ColBoatGoodNum] = 1;
            }


        }


        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            if (grid == null) return;
            // Selects the first data row when there is one.
            if (grid.Rows.Count > grid.Rows.Fixed)
                grid.Row=grid.Rows.Fixed;

            // Sets dropdown lists for the unit and material-name columns.
            grid.Cols[grid.ColFixed + PrjMaterialDriveFeeCols.Coldriveunit ].ComboList="||\uE000|元|%|根|吨|t|条";

           grid.Cols[grid.ColFixed + PrjMaterialDriveFeeCols.ColdriveSortName].ComboList="||钢材|木材|水泥(袋装)|水泥(散装)|粉煤灰(袋装)|粉煤灰(散装)|汽油|柴油|火工产品";
 
        }


        public override void OnCellChanged(BaseGrid grid, int row, int col)
        {
 
        }
        /// <summary>
        /// Reads categories from Tables[0], conditions from Tables[1] and detail rows from
        /// Tables[2]; ImportOption is passed by ref to every ImportRecord call, so a choice made
        /// for one record can carry into later ones. Always returns true.
        /// </summary>
        public override bool ImportFile(int RationSort,int VerInfo,System.Data.DataSet dt,int ImportOption)
        {

            //处理主材料运杂费系数单价计算主表
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                // Copies the source into a detached row so its sort ID can be rewritten while row
                // keeps the original ID, which is still needed to find its children.
                DataRow insertRow=dt.Tables[0].NewRow();
                for(int i=0;i<row.ItemArray.Length;i++)
                   insertRow[i]=row[i];


                // ImportRecord gets three commands (insert as-is, update, and insert under a new
                // code) and returns the ImportAction that steers the child handling below.
                SqlCommand cmdInsert = Get_InsertCommand(insertRow);

                SqlCommand cmdUpdate = this.Get_UpdateCommand(insertRow);

                int genCode;
                // Fetched before ImportRecord runs, so genCode is the code used by cmdInsertOne
                // and later given to children under New.
                genCode = getAutoGljCode();
             
                insertRow[PrjMaterialDriveFeeCols.ColdriveSortID]=genCode;
                SqlCommand cmdInsertOne = Get_InsertCommand(insertRow);//处理重复代码

                object sqlRes = null;
                int result =
                                ZalbeRex.Function.ImportExportFunction.ImportRecord(cmdInsert, cmdUpdate,cmdInsertOne, ref ImportOption, ref sqlRes);
                // Conditions are matched by the category's original sort ID, quoted in the filter
                // text.
                DataRow [] findRows=dt.Tables[1].Select("driveSortID='"+row[PrjMaterialDriveFeeCols.ColdriveSortID].ToString()+"'");
                //实施更新操作,的清除钢材教材表的记录
                if(result==ZalbeRex.Function.ImportAction.Replace)
                {
                    // For Replace, stored condition rows of that sort ID are deleted before the
                    // imported ones are inserted.
                    string strsql="delete from [dbo].[priceMaterialDriveMain] where driveSortID=@driveSortID" ;
                    TheModule.ExecuteNonQuery(CommandType.Text, strsql,
                        new SqlParameter[] { new SqlParameter("@driveSortID", row[PrjMaterialDriveFeeCols.ColdriveSortID]) });

                }
                foreach (DataRow findRow in findRows)
                {
                       // Skip is the default, so for a skipped category neither its condition rows
                       // nor its detail rows are inserted.
                       int resultMain =ZalbeRex.Function.ImportAction.Skip;
                        // Replace and Insert keep the original sort ID for conditions, while New
                        // rewrites it to genCode, e.g. sort 5 imported as New with max 9 puts its
                        // children under 10.
                        if(result==ZalbeRex.Function.ImportAction.Replace||
                            result==ZalbeRex.Function.ImportAction.Insert)
                        {
                            cmdInsert=  base.TheModule.m_PrjMaterialDriveMain.Get_InsertCommand(findRow);
                            ZalbeRex.Function.ImportExportFunction.ImportRecord(cmdInsert, null,null, ref ImportOption, ref sqlRes);
                            resultMain=ZalbeRex.Function.ImportAction.Insert;
                        }

                        if(result==ZalbeRex.Function.ImportAction.New)
                        {
                            findRow[PrjMaterialDriveMainCols.ColdriveSortID]=genCode;                           
                            cmdInsert=  base.TheModule.m_PrjMaterialDriveMain.Get_InsertCommand(findRow);
                            ZalbeRex.Function.ImportExportFunction.ImportRecord(cmdInsert, null,null, ref ImportOption, ref sqlRes);
                            resultMain=ZalbeRex.Function.ImportAction.New;


                        }

                        //导入详细在材料费表
                        string selectCondition="[driveSortID]={0} and [ConditionID]={1}";

                        // Detail rows are found by the original sort ID from row and the condition
                        // ID, e.g. [driveSortID]=5 and [ConditionID]=2.
                        selectCondition=string.Format(selectCondition,row[PrjMaterialDriveFeeCols.ColdriveSortID],findRow[PrjMaterialDriveMainCols.ColConditionID]);
                        DataRow [] detailrows=dt.Tables[2].Select(selectCondition);
                    
                        foreach(DataRow detailrow in detailrows)
                        {
                            // A skipped condition imports none of its detail rows.
                            if(resultMain==ZalbeRex.Function.ImportAction.Skip)
                                break;
                            if(resultMain==ZalbeRex.Function.ImportAction.New)
                                    detailrow[PrjMaterialDriveDetailCols.ColdriveSortID]=genCode;


                                cmdInsert= base.TheModule.m_PrjMaterialDriveDetail.Get_InsertCommand(detailrow);
                            ZalbeRex.Function.ImportExportFunction.ImportRecord(cmdInsert, null,null, ref ImportOption, ref sqlRes);

                        }
                    

                        // Processed detail rows are removed from Tables[2] in a separate pass
                        // after the inserts.
                        foreach(DataRow detailrow in detailrows)
                        {
                            dt.Tables[2].Rows.Remove(detailrow);
                        }

                }

                // findRows is an array, so removing its rows from Tables[1] does not disturb the
                // outer loop over Tables[0].
                foreach (DataRow removerow in findRows)
                   dt.Tables[1].Rows.Remove(removerow);
            }
            return true;
        }

        public override System.Data.DataSet ExportFile(string exportDb)
        {
            
            string bakdb=TheModule.Connection.Database ;

            try
            {


                // Three result sets in one batch: categories through the select procedure, then
                // all condition rows, then all detail rows in PrjMaterialDriveDetailCols order,
                // matching what ImportFile reads from Tables[1] and Tables[2].
                string strsql="{0}.Dbo.GS_MaterialDriveFee_Select;"+
                    "select [driveSortID],[ConditionID],[ConditionCode],[Condition],[ConditionAdress],[ConditionPercent],[ConditionNum] from {0}.dbo.priceMaterialDriveMain;"+
                    "select [DriveDtailID],[driveSortID],[ConditionID],[DriveFeeSortName],[DriveBEAdress],[DriveLenght],[DriveFeeFormula],[DriveFeeFormulaOther],[DriveFeeSUM] from {0}.dbo.priceMaterialDriveDetail";
                string targetdb="";
                // A null or blank exportDb means the current connection's database.
                if(exportDb==null||exportDb.Trim().Length<=0)targetdb=TheModule.Connection.Database ;
                else targetdb=exportDb;
                // Brackets the name and doubles any ']' so it is read as one identifier, e.g. a]b
                // becomes [a]]b].
                strsql=string.Format(strsql,"[" + targetdb.Replace("]", "]]") + "]");
          
                DataSet result=TheModule.ExecuteDataset(CommandType.Text,strsql);
                return result;
            }
            finally
            {
            }

        }

        /// <summary>
        /// 复制到指定表
        /// </summary>
        /// <param name="copyToData"></param>

        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            System.Data.DataSet result=new System.Data.DataSet();
            // Clone copies the schema only; rows are imported one by one from the selection's top
            // to bottom row.
            DataTable tableResult=TheDataTable.Clone();
            ArrayList arrResult=new ArrayList();
            for(int i=TheGrid.Selection .TopRow ;i<=TheGrid.Selection.BottomRow ;i++)
            {
                DataRowView   t=(DataRowView )TheGrid.Rows[i].DataSource  ;

                tableResult.ImportRow(t.Row);
            }
            // With no selected rows copyToData keeps whatever the base call left.
            if(tableResult.Rows .Count <=0) return;
            result.Tables.Add(tableResult );
            copyToData=result;
        }

        /// <summary>
        /// 粘贴格式到本Grid
        /// </summary>
        /// <param name="dt"></param>

        public override void PasteFrom(System.Data.DataSet dt)
        {
            base.PasteFrom(dt);
            if(dt.Tables.Count <1) return ;
            if(dt.Tables[0].Rows.Count <=0) return ;

            foreach(System.Data.DataRow row in dt.Tables[0].Rows)
            {
                object codeValue=null;
                object codeOld=null;
                // The old sort ID is kept to find the children to copy, and the pasted row is
                // inserted under the next code.
                codeOld=row["driveSortID"];

                codeValue= getAutoGljCode();
                row["driveSortID"]=codeValue;


                SqlParameter []parms=ZalbeRex.Static.ParameterDefine.get_INSERT_MATERIALDRIVEFEE (row);
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_MaterialDriveFee_Insert",parms);
               
                // glIndex offsets each copied ConditionID; e.g. codeValue 12 and glIndex 4 turn
                // condition 1 of sort 3 into condition 5 of sort 12.
                int glIndex=TheModule.m_PrjMaterialDriveMain.GetCopyAddGlicode(codeOld);
                string strsql = "insert into dbo.priceMaterialDriveMain "+
                                "(driveSortID, ConditionID, ConditionCode, Condition, ConditionAdress, ConditionPercent, ConditionNum)"+
                                "select {0},ConditionID+{1},ConditionCode, Condition, ConditionAdress, ConditionPercent, ConditionNum "+
                                "from dbo.priceMaterialDriveMain where driveSortID=@oldSortID order by ConditionID";
                // codeValue and glIndex are integers formatted into the text, while the old sort
                // ID is passed as a parameter.
                strsql = string.Format(strsql, codeValue,glIndex);
               TheModule.ExecuteNonQuery(CommandType.Text, strsql,
                   new SqlParameter[] { new SqlParameter("@oldSortID", codeOld) });
                 // Detail rows are copied after conditions with the same offset, so each copied
                 // detail still matches its copied condition.
                 strsql= "insert into dbo.priceMaterialDriveDetail( "+
                            "driveSortID, ConditionID, DriveFeeSortName, DriveBEAdress, DriveLenght, DriveFeeFormula, DriveFeeFormulaOther, DriveFeeSUM)"+
                            "select {0},ConditionID+{1}, DriveFeeSortName, DriveBEAdress, DriveLenght, DriveFeeFormula, DriveFeeFormulaOther, DriveFeeSUM "+
                            "from priceMaterialDriveDetail where driveSortID=@oldSortID  order by ConditionID";
               strsql = string.Format(strsql, codeValue, glIndex);
               TheModule.ExecuteNonQuery(CommandType.Text, strsql,
                   new SqlParameter[] { new SqlParameter("@oldSortID", codeOld) });
            }
        }       
   } 
}
