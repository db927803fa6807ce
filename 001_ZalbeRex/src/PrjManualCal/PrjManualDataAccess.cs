/*
 * PrjManual drives the editable grid of labor price items. It supplies the twelve column captions
 * and the frozen count, builds the select, insert, update and delete stored-procedure commands
 * with parameters from ParameterDefine, and controls which cells and rows may change. New rows get
 * an automatic code from the PriceManual table and default values. Copy gathers the selected rows
 * plus their PriceManualCAL formula rows into a two-table DataSet, and paste writes both back
 * under codes with a suffix added. Grid cells are addressed as the fixed column count plus a
 * PrjManualCols index, while DataRow cells use the index alone.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.Function;
using VbLibrary;
using ZalbeRex.Static;
using System.Text;

namespace ZalbeRex.PrjManualCal 
{
    public class PrjManualCols
    {
        /// <summary>
        /// Indices into the DataRow; the grid column is this index plus the grid's fixed column
        /// count. Their order matches the captions in GridCaption.
        /// </summary>
        public static readonly int AllowDelete = 0;
        public static readonly int GljCode = 1;
        public static readonly int Name = 2;
        public static readonly int Spell = 3;
        public static readonly int AreaKind = 4;
        public static readonly int EngineeType = 5;
        public static readonly int Grade = 6;
        public static readonly int Unit = 7;
        public static readonly int Price = 8;
        public static readonly int LimitPrice = 9;
        public static readonly int isbyhand = 10;
        public static readonly int Memo = 11;

    }
    public class PrjManual : PrjDataAccess
    {
       
        public PrjManual()
        {
        }
         
        public override int DataColFrozen
        {
            get
            {
                // The first three indices are AllowDelete, GljCode and Name.
                return 3;
            }
        }
        public override string GridCaption
        {
            get
            {
                string GridCaption;
                // Twelve captions in PrjManualCols order, separated by "|". Changing one list
                // without the other shifts every later column.
                GridCaption = "" +
                    "allowEdit|" +
                    "编号|" +
                    "名称|" +
                    "Spell|" +
                    "areanum|" +
                    "engeertype|" +
                    "type|" +
                    "单位|" +
                    "预算单价|" +
                    "基价|" +
                    "是否手算|" +
                    "备注";
                return GridCaption;
            }
           
        }
        
        /// <summary>
        /// 定义更新记录集的方法。该方法必须根据实际情况
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_SelectCommand(object row)
        {
            // The row argument is not used and no parameters are added.
            SqlCommand myCommand = new SqlCommand();
            //--查询
            myCommand.Connection = this.m_Connection;
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText = "GS_Manual_Select";
            return myCommand;
        }
        /// <summary>
        /// 定义更新记录集的方法。该方法必须根据实际情况
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_UpdateCommand(object row)
        {
    
            SqlCommand myCommand = new SqlCommand();
            //--更新
            myCommand.Connection = this.m_Connection;
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText = "[DBO].[GS_Manual_Update]".Trim();
            // The update, delete and insert commands all take their parameters from
            // ParameterDefine for the given row, which decides their names and order.
            SqlParameter[] myParams = ParameterDefine.get_UPDATE_MANUAL(row);
            for (int i = 0; i < myParams.Length; i++)
                myCommand.Parameters.Add(myParams[i]);
            return myCommand;
        }
        /// <summary>
        /// 定义更新记录集的方法。该方法必须根据实际情况
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand myCommand = new SqlCommand();
            //--删除
            myCommand.Connection = this.m_Connection;
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText = "[DBO].[GS_Manual_Delete]";
            SqlParameter[] myParams = ParameterDefine.get_DELETE_MANUAL(row);
            for (int i = 0; i < myParams.Length; i++)
                myCommand.Parameters.Add(myParams[i]);
            return myCommand;
        }
        /// <summary>
        /// 定义更新记录集的方法。该方法必须根据实际情况
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand myCommand = new SqlCommand();
            //--插入
            myCommand.Connection = this.m_Connection;
            myCommand.CommandType = System.Data.CommandType.StoredProcedure;
            myCommand.CommandText = "[DBO].[GS_Manual_Insert]";
            SqlParameter[] myParams = ParameterDefine.get_INSERT_MANUAL(row);
            for (int i = 0; i < myParams.Length; i++)
                myCommand.Parameters.Add(myParams[i]);
            return myCommand;
        }
        private string getAutoGljCode()
        {
            string strGljCode="A1000";
            // Takes characters 2 to 5 of each code, keeps those lying between '0000' and '9999' as
            // text, and returns the largest as text. For codes A0007 and A0041 it returns "0041".
            object objCode = this.TheModule.ExecuteScalar(CommandType.Text, "SELECT max(RIGHT(LEFT(GljCode, 5), 4)) AS num  FROM PriceManual  WHERE RIGHT(LEFT(GljCode, 5),4) BETWEEN '0000' and '9999'");
            int num = 0;
            try
            {
                num = int.Parse(objCode.ToString());
            }
            catch (Exception e)
            {
                // A null result (no matching codes) or a non-integer value fails here. The error
                // goes to the handler and num stays 0, so the next code becomes A0001.
                ExceptionFinction.HandleOtherExption(e, null);
            }
            // Example: a largest number of 41 gives "A" followed by 42 formatted through "0###",
            // which pads to four digits: A0042.
            strGljCode = "A" + (num + 1).ToString("0###");
           

            return strGljCode;
        }
        /// <summary>
        /// 插入前赋值
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            // One code is fetched and written to both rows, so the grid row and the data row carry
            // the same code.
            string strGljCode = getAutoGljCode();
           
            if (_gridRow != null)
            {
                // Grid cells are offset by colFixed, and the same defaults go into dRow below
                // without the offset. AllowDelete true makes the row deletable, and isbyhand false
                // keeps Price locked in OnBeforeEdit.
                _gridRow[colFixed + PrjManualCols.AllowDelete] = true;
                _gridRow[colFixed + PrjManualCols.GljCode] = strGljCode ;
                _gridRow[colFixed + PrjManualCols.isbyhand] = false;
                _gridRow[colFixed + PrjManualCols.LimitPrice] = 0;
                _gridRow[colFixed + PrjManualCols.Price] = 0;
                _gridRow[colFixed + PrjManualCols.AreaKind] =6;
                _gridRow[colFixed + PrjManualCols.EngineeType] = 0;
                _gridRow[colFixed + PrjManualCols.Grade] = 0;
                _gridRow[colFixed + PrjManualCols.Unit] = "工时";
            }
            if (dRow != null)
            {
                dRow[PrjManualCols.isbyhand] = false;
                dRow[PrjManualCols.AllowDelete] = true;
                dRow[PrjManualCols.GljCode] = strGljCode ;
                dRow[PrjManualCols.LimitPrice] = 0;
                dRow[PrjManualCols.Price] = 0;
                dRow[PrjManualCols.AreaKind] = 6;
                dRow[PrjManualCols.EngineeType] = 0;
                dRow[PrjManualCols.Grade] = 0;
                dRow[PrjManualCols.Unit] = "工时";
            }

        }
        /// <summary>
        /// 绘制单元格之前发生
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {
            decimal dec = 0;
            // Any failure while drawing is swallowed, so one bad cell does not stop the grid from
            // painting.
            try
            {
                base.OnDrawOwnerCell(grid, e);

                #region 
                // Skips fixed header rows and any row or column index outside the grid.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                // col is the data-column index; -1 is the fixed column just before AllowDelete,
                // where rows with AllowDelete set show a blue asterisk.
                int col = e.Col - grid.ColFixed;
                if (-1 == col)
                    if ((bool)grid[e.Row, grid.ColFixed + PrjManualCols.AllowDelete])
                    {
                        e.Text = "*";
                        e.Style = grid.Styles.Add("new");
                        e.Style.ForeColor = System.Drawing.Color.Blue;
                    }
                // A price whose magnitude is below 0.0001, or that does not parse, is drawn blank.
                // For example, 0.00005 shows nothing, while 0.01 is drawn under the "0.00" format.
                if (col == PrjManualCols.Price || col == PrjManualCols.LimitPrice)
                {
                    try
                    {
                        dec = decimal.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception)
                    {
                        dec = 0;
                    }
                    if (Math.Abs(dec) < (decimal)0.0001)
                        e.Text = "";
                }
                #endregion
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// 删除记录时的处理
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            bool myDelete = false;
            try
            {
                // Only rows whose AllowDelete cell is true may be deleted. If the cell is not a
                // bool the cast throws, the catch swallows it, and canDelete keeps the value it
                // came in with.
                myDelete = (bool)grid[row, grid.ColFixed + PrjManualCols.AllowDelete];
                if (!myDelete)
                    Resource.ShowWarning("WAR_CANNOT_DELETE");
                canDelete = myDelete;
            }
            catch (Exception)
            {
            }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            // Offers the allowed unit names as a drop-down and shows both prices with two
            // decimals.
            grid.Cols[grid.ColFixed + PrjManualCols.Unit].ComboList = "工日|工时|组班|组日|%|元|元/人年";
            grid.Cols[grid.ColFixed + PrjManualCols.LimitPrice].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjManualCols.Price].Format = "0.00";
            // IsAtatched makes the RowColChange handler attach only once, however often the grid
            // is shown again.
            if (!IsAtatched)
            {
                TheGrid.RowColChange += new EventHandler(TheGrid_RowColChange);
                IsAtatched = true;
            }
        }
        /// <summary>
        /// 编辑前发生
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // Uses grid.Cols.Fixed as the column offset, here and in AfterEdit.
            int colFixed = grid.Cols.Fixed;
            #region
            // AllowDelete, GljCode and Spell can never be edited.
            if (e.Col == colFixed + PrjManualCols.AllowDelete
                || e.Col == colFixed + PrjManualCols.GljCode
                || e.Col == colFixed + PrjManualCols.Spell
                )
            {   //这些列不可编辑
                e.Cancel = true;
            }
            else if (e.Col == colFixed + PrjManualCols.GljCode && !(bool)grid[e.Row, colFixed + PrjManualCols.AllowDelete])
            {   //不可编辑行
                e.Cancel = true;
            }
            else
            {
                // Price can be typed only on rows marked isbyhand; on other rows the edit is
                // refused.
                if (e.Col == colFixed + PrjManualCols.Price)
                    if (!(bool)grid[e.Row, colFixed + PrjManualCols.isbyhand])
                    {
                        e.Cancel = true;  
                        return ;
                    }
                // The area, type, grade and unit cells lock when the unit is "%" or "元" or the
                // code is A5000. Equals compares against the cell object, so only a string cell
                // holding exactly that text matches.
                if (e.Col == colFixed + PrjManualCols.AreaKind
                    || e.Col == colFixed + PrjManualCols.EngineeType
                    || e.Col == colFixed + PrjManualCols.Grade
                    || e.Col == colFixed + PrjManualCols.Unit
                    )
                    if ("%".Equals(grid[e.Row, colFixed + PrjManualCols.Unit])
                        || "元".Equals(grid[e.Row, colFixed + PrjManualCols.Unit])
                        || "A5000".Equals(grid[e.Row, colFixed + PrjManualCols.GljCode])
                    ) 
                    e.Cancel = true;  //单位为%，禁止修改属性类别
            }
            #endregion
        }
        public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            int colFixed = grid.Cols.Fixed;
            bool isbyhand = true;
            #region
            // Only an edit of the isbyhand cell has an effect. Switching it to false makes the
            // formula module recalculate through calprice, while text that does not parse counts
            // as true and triggers nothing.
            if (e.Col == colFixed + PrjManualCols.isbyhand)
            {
                try
                {
                    isbyhand =bool.Parse(grid[e.Row, e.Col].ToString());
                }
                catch (Exception)
                {
                    isbyhand =true;
                }
                if (!isbyhand)
                    this.TheModule.m_PrjManualCal.calprice();
            }
            #endregion
        }

        private int getselectRow(BaseGrid grid)
        {
            int row = 1;
            return row;
       }

        void TheGrid_RowColChange(object sender, EventArgs e)
        {
            
        }

        private void RefreshManualOption()
        {
        }
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            // Selects the first grid row whose GljCode equals the inserted row's code, which
            // highlights the new row. object.Equals needs both values to be of the same type, for
            // example two strings.
            base.OnAfterInsertRow(grid, row);

            //（插入后）选中新增行
            object objcode = row[PrjManualCols.GljCode];

            object objrowCode;
            foreach (Row _row in this.TheGrid.Rows)
            {
                objrowCode = _row[this.TheGrid.ColFixed + PrjManualCols .GljCode];
                if (objcode.Equals(objrowCode))
                {
                    this.TheGrid.Row = _row.Index;
                    break;
                }
            }
        }
        /// <summary>
        /// 重新计算所有人工单价
        /// </summary>
        public void CalaclateAllPrice()
        {
            // Each grid row is made current first. Then every non-fixed row of the formula grid
            // held by m_PrjManualCal is passed to FormulaChanged. The loop starts at 0, so fixed
            // rows are made current too.
            for (int i = 0; i < this.TheGrid.Rows.Count; i++)
            {
                this.TheGrid.Row = i;
                BaseTree theTree = (BaseTree)this.TheModule.m_PrjManualCal.TheGrid;
                for (int p = theTree.Rows.Fixed; p < theTree.Rows.Count; p++)
                    theTree.PrjDataAccess.TheModule.m_PrjManualCal.FormulaChanged(theTree, p);

            }

        }
        /// <summary>
        /// 复制
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);

            // 创建目标 DataSet。
            DataSet copy = new DataSet();
            DataTable dt = new DataTable();
            // Clone copies only the schema, so dt starts empty and receives only the rows from the
            // selection's top row to its bottom row.
            dt = this.TheDataTable.Clone();
            ArrayList list = new ArrayList();
            for (int row = this.TheGrid.Selection.TopRow; row <= this.TheGrid.Selection.BottomRow; row++)
            {
                DataRowView rowview = (DataRowView)this.TheGrid.Rows[row].DataSource;
                dt.ImportRow(rowview.Row);
            }
            // With no rows selected, copyToData keeps whatever the base call left in it.
            if (dt.Rows.Count <= 0)
            {
                return;
            }

                //从附表取计算式的详细信息
            StringBuilder strSql = new StringBuilder();
            strSql.Append("SELECT TreeID, TreeCode, GLjCode, UserCode, Name, Unit, Formula,Price,IsPrice,Memo FROM PriceManualCAL ");
            // The list opens with the literal 'Unknown' so the IN clause is valid even before any
            // code is added. Each code has its quotes doubled, so codes A0001 and A0002 give
            // in('Unknown','A0001','A0002').
            strSql.Append("where GLjCode in('Unknown'");
            foreach (DataRow dataRow in dt.Rows)
            {
                object objGljcode = dataRow[PrjManualCols.GljCode];
                strSql.Append(",'" + Convert.ToString(objGljcode).Replace("'", "''") + "'");
            }
            strSql.Append(")");

            string strEnd = strSql.ToString();
            DataSet dsWbsDetail = null;
            dsWbsDetail = this.TheModule.ExecuteDataset(CommandType.Text, strEnd);
             
            // Marks the imported rows as unchanged before the table is handed on.
            dt.AcceptChanges();
            //造科目数据集
            copy.Tables.Add(dt);
            if (dsWbsDetail.Tables.Count > 0)
            {
                DataTable newTable = dsWbsDetail.Tables[0];
                // A DataTable can belong to only one DataSet, so it is removed from the query
                // result before being added. It becomes table 1 beside the items in table 0.
                dsWbsDetail.Tables.Remove(newTable);
                copy.Tables.Add(newTable);
            }
                     
            copyToData = copy;
           
        }
        /// <summary>
        /// 粘贴
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            // Expects the layout CopyTo builds: items in table 0 and formula rows in table 1.
            if (dt.Tables.Count < 2)
                return;
            if (dt.Tables[0].Rows.Count <= 0)
            {
                return;
            }
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                // The old code is saved before the suffix is added, because the formula rows are
                // still stored under it.
                string oldCode = Convert.ToString(row[PrjManualCols.GljCode]);
                // Adds the suffix "_复制" so the pasted code does not clash with the code it was
                // copied from.
                row[PrjManualCols.GljCode] = row[PrjManualCols.GljCode] + "_复制";
                // Pasted rows are always marked deletable and are saved through UpdateData as
                // added rows.
                row[PrjManualCols.AllowDelete] = true;
                this.UpdateData(true, row, DataRowState.Added);
                // Its formula rows from table 1 follow it under the pasted code.
                PasteFormulaRows(TheModule, dt.Tables[1], oldCode, row[PrjManualCols.GljCode]);
            
            }
        }

        /// <summary>
        /// Writes the copied formula rows (table 1 of a paste) of the item copied as oldCode under
        /// its pasted code. The copies take the new code, so a second paste of the same copy finds
        /// them again.
        /// </summary>
        internal static void PasteFormulaRows(PrjModule module, DataTable formulaRows, string oldCode, object newCode)
        {
            foreach (DataRow cal in formulaRows.Rows)
            {
                // Both codes are trimmed before comparing, so padding on either side still
                // matches.
                if (!oldCode.Trim().Equals(Convert.ToString(cal["GLjCode"]).Trim()))
                    continue;
                // The new code is written into the source row before the parameters read it, so
                // the insert stores it. TreeID is not in the column list.
                cal["GLjCode"] = newCode;
                module.ExecuteNonQuery(CommandType.Text,
                    "insert into dbo.PriceManualCAL (TreeCode, GLjCode, UserCode, Name, Unit, Formula, Price, IsPrice, Memo)" +
                    " values (@TreeCode, @GLjCode, @UserCode, @Name, @Unit, @Formula, @Price, @IsPrice, @Memo)",
                    new SqlParameter("@TreeCode", cal["TreeCode"]), new SqlParameter("@GLjCode", cal["GLjCode"]),
                    new SqlParameter("@UserCode", cal["UserCode"]), new SqlParameter("@Name", cal["Name"]),
                    new SqlParameter("@Unit", cal["Unit"]), new SqlParameter("@Formula", cal["Formula"]),
                    new SqlParameter("@Price", cal["Price"]), new SqlParameter("@IsPrice", cal["IsPrice"]),
                    new SqlParameter("@Memo", cal["Memo"]));
            }
        }

        /// <summary>
        /// Set to true once OnBeforeShowGrid has attached the RowColChange handler.
        /// </summary>
        private bool IsAtatched=false;
      
    }
}
