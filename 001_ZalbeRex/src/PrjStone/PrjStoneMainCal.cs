/*
 * Maintains price rows whose new entries are filed under the PriceMaterial tree node named 砂石料.
 * PrjStoneMainCols maps row columns to indexes, and PrjStoneMainCal builds the GS_SSLPriceMain
 * stored-procedure commands that the PrjDataAccess base runs to select, insert, update and delete.
 * Grid hooks lock code and price cells, blank zero prices and fill new rows from the NewGljCode
 * dialog. Paste saves each copied row under a fresh code and duplicates its PriceSslTable detail
 * rows. Import and export move a two-table DataSet, main rows first and detail rows second.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using ZalbeRex.Dialog.Common;
namespace ZalbeRex.PrjStone
{
    /// <summary>
    /// These column indexes apply to data rows directly and, offset by the grid's ColFixed, to grid
    /// cells; their order follows the names in GridCaption.
    /// </summary>
    public class PrjStoneMainCols
    {
        public static int ColGljCode = 0;
        public static int ColName = 1;
        public static int ColSpell = 2;
        public static int ColUnit = 3;
        public static int ColPrice = 4;
        public static int ColLimitPrice = 5;
        public static int ColIsMain = 6;
        public static int ColMemo = 7;
        public static int ColAllowdelete = 8;
        public static int colTreeid = 9;
    }

    public class PrjStoneMainCal : PrjDataAccess
    {
        public PrjStoneMainCal()
        {
            //设置行标示区名称
            GridCaption = @"代号|单价名称|spell|单位|单价|基价|是否主材|备注|allowdelete|treeid";
        }

        /// <summary>
        /// Returns 2, which under PrjStoneMainCols covers the code and name columns.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 2; }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            // The select procedure takes no parameters, so row is not used here.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_SSLPriceMain_select";
            return cmd;

        }

        /// <summary>
        /// 	删除
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand deleteCommand = new SqlCommand();
            deleteCommand.Connection = m_Connection;
            deleteCommand.CommandType = CommandType.StoredProcedure;
            deleteCommand.CommandText = "GS_SSLPriceMain_Delete";

            // Parameters come from ParameterDefine for the given row; the delete, update and
            // insert commands follow this same pattern and differ only in procedure name and
            // parameter set.
            SqlParameter[] deleteParameter = ParameterDefine.get_DELETE_StoneMain(row);
            foreach (SqlParameter parameter in deleteParameter)
            {
                deleteCommand.Parameters.Add(parameter);
            }
            return deleteCommand;

        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand updateCommand = new SqlCommand();
            updateCommand.Connection = m_Connection;
            updateCommand.CommandType = CommandType.StoredProcedure;
            updateCommand.CommandText = "GS_SSLPriceMain_update";

            SqlParameter[] updateParameter = ParameterDefine.get_UPDATE_StoneMain(row);
            foreach (SqlParameter parameter in updateParameter)
            {
                updateCommand.Parameters.Add(parameter);
            }
            return updateCommand;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand insertCommand = new SqlCommand();
            insertCommand.Connection = m_Connection;
            insertCommand.CommandType = CommandType.StoredProcedure;
            insertCommand.CommandText = "GS_SSLPriceMain_Insert";

            SqlParameter[] insertParameter = ParameterDefine.get_INSERT_StoneMain(row);
            foreach (SqlParameter parameter in insertParameter)
            {
                insertCommand.Parameters.Add(parameter);
            }

            return insertCommand;
        }


        private string getAutoGljCode()
        {
            // Takes characters 7 to 9 of each code that starts with C06SSL, keeps those between
            // 000 and 999 as text, and reads the largest.
            object oTemp = TheModule.ExecuteScalar(CommandType.Text, @"SELECT max(RIGHT(LEFT(GljCode, 9), 3)) AS num  FROM dbo.PriceMaterial  WHERE RIGHT(LEFT(GljCode, 9),3) BETWEEN '000' and '999' AND LEFT(GljCode, 6)='C06SSL'");
            int result = 0;
            try
            {
                // An empty result or non-numeric text makes the parse fail and leaves result at 0,
                // so the first code is C06SSL001; a maximum of 041 gives C06SSL042 through the 0##
                // pattern.
                result = int.Parse(oTemp.ToString());
            }
            catch (Exception) { }
            return "C06SSL" + (result + 1).ToString("0##");

        }

        private static string EscapeSql(string value)
        {
            // Doubles single quotes so a value can sit inside a quoted SQL or filter literal; null
            // becomes an empty string.
            if (value == null)
                return "";
            return value.Replace("'", "''");
        }

        //初始化
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, Object UserData)
        {
            // A null dRow is ignored; otherwise code, name, unit and tree ID come from the grid
            // row at the colFixed offset, both prices start at 0 and the row is marked deletable.
            if (dRow != null)
            {
                dRow[PrjStoneMainCols.ColGljCode] = _gridRow[colFixed + PrjStoneMainCols.ColGljCode];
                dRow[PrjStoneMainCols.ColName] = _gridRow[colFixed + PrjStoneMainCols.ColName];
                dRow[PrjStoneMainCols.ColUnit] = _gridRow[colFixed + PrjStoneMainCols.ColUnit];
                dRow[PrjStoneMainCols.ColLimitPrice] = 0;
                dRow[PrjStoneMainCols.ColPrice] = 0;
                dRow[PrjStoneMainCols.colTreeid] = _gridRow[colFixed + PrjStoneMainCols.colTreeid];
                dRow[PrjStoneMainCols.ColAllowdelete] = 1;
            }
        }

        public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
        {
            isNeedGljcode = true;
            isAdd = true;
            // The last fixed row holds the new entry's values. It is filled only when the dialog
            // reports isCanAdd, and null is returned on cancel, yet isAdd and isNeedGljcode are
            // set true either way.
            Row itemAdd1 = grid.Rows[grid.Rows.Fixed - 1];
            // 添加记录
            NewGljCode p_newCode = new NewGljCode(TheModule, 8);
            p_newCode.ShowDialog();
            if (p_newCode.isCanAdd)
            {
                itemAdd1[grid.ColFixed + PrjStoneMainCols.ColGljCode] = p_newCode._gljcode;
                itemAdd1[grid.ColFixed + PrjStoneMainCols.ColName] = p_newCode._name;
                itemAdd1[grid.ColFixed + PrjStoneMainCols.ColUnit] = p_newCode._unit;
                itemAdd1[grid.ColFixed + PrjStoneMainCols.ColLimitPrice] = 0;
                itemAdd1[grid.ColFixed + PrjStoneMainCols.ColPrice] = 0;
                // The tree ID comes from the PriceMaterial node named 砂石料, or is -1 if it cannot
                // be read.
                itemAdd1[grid.ColFixed + PrjStoneMainCols.colTreeid] = getSSLtreeId();
                itemAdd1[grid.ColFixed + PrjStoneMainCols.ColAllowdelete] = 1;
                return itemAdd1;
            }
            return null;
        }



        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            BaseGrid tree = TheModule.m_PrjStoneTree.TheGrid;
            bool allowdelete = false;
            try
            {
                // bool.Parse accepts only True or False text; a null cell, 1, 0 or any other text
                // throws and the row is treated as locked.
                allowdelete = bool.Parse(grid[e.Row, grid.ColFixed + PrjStoneMainCols.ColAllowdelete].ToString());
            }
            catch (Exception) { allowdelete = false; }
            if (!allowdelete)    //不允许删除的   都代表不能编辑
            {
                // Both tree row-count branches apply the same rules, so only allowdelete decides.
                // Locked rows block price, name and code; deletable rows block price and code but
                // leave the name editable.
                if (tree.Rows.Count > tree.Rows.Fixed)
                {
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice
                        || e.Col == grid.ColFixed + PrjStoneMainCols.ColName
                        || e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
                else
                {
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice
                        || e.Col == grid.ColFixed + PrjStoneMainCols.ColName
                        || e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
            }
            else
            {
                if (tree.Rows.Count > tree.Rows.Fixed)
                {
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice
                        || e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
                else
                {
                    if (e.Col == grid.ColFixed + PrjStoneMainCols.ColPrice
                        || e.Col == grid.ColFixed + PrjStoneMainCols.ColGljCode)
                        e.Cancel = true;
                }
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // The unit column offers MaterialUnit as its list, and both price columns show three
            // decimals.
            grid.Cols[grid.ColFixed + PrjStoneMainCols.ColUnit].ComboList = "||" + TheModule.m_PrjProperty.MaterialUnit;
            grid.Cols[grid.ColFixed + PrjStoneMainCols.ColPrice].Format = "0.000";
            grid.Cols[grid.ColFixed + PrjStoneMainCols.ColLimitPrice].Format = "0.000";
        }
        //为了美观，把基价为0的行的显示为空
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                // Out-of-range rows and columns, including the fixed header rows, are drawn as
                // they are.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                int col = e.Col - grid.ColFixed;
                if (PrjStoneMainCols.ColPrice == col ||
                    PrjStoneMainCols.ColLimitPrice == col)
                {
                    // A cell whose text is not a number, such as an empty cell, throws here and
                    // goes to HandleOtherExption instead of being blanked; values within 0.0000001
                    // of zero are drawn empty while the stored value stays 0.
                    double d = double.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(d) < 0.0000001)
                        e.Text = "";
                }

            }
            catch (System.Exception exp)
            {
                ExceptionFinction.HandleOtherExption(exp, this);
                return;
            }
        }

        private int getSSLtreeId()
        {
            // A table with no rows, or a treeid that is not an integer, lands in the catch and
            // yields -1, the value that GetGridRowFromAddForm and PasteFrom then store.
            string sqlTxt = "select top 1 [treeid] from [dbo].[pricematerial] where name='砂石料'";
            DataTable dTable = TheModule.ExecuteDataset(CommandType.Text, sqlTxt).Tables[0];
            int value = -1;
            try
            {
                value = int.Parse(dTable.Rows[0].ItemArray[0].ToString());
            }
            catch (System.Exception)
            { value = -1; }
            return value;
        }

        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet dsReturn = new DataSet();
            // Clone copies only the schema; each row in the grid selection, from TopRow to
            // BottomRow, is imported through the DataRowView it is bound to.
            DataTable dt = TheDataTable.Clone();
            ArrayList alDalatedRow = new ArrayList();
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                DataRowView theRow = (DataRowView)TheGrid.Rows[i].DataSource;
                dt.ImportRow(theRow.Row);
            }
            if (dt.Rows.Count <= 0)//如果是删除 则dt为零
                return;
            // With rows present, the copy is returned as a one-table DataSet, the Tables[0] shape
            // that PasteFrom reads.
            dsReturn.Tables.Add(dt);

            copyToData = dsReturn;
        }
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            int treeId = -1;
            // The tree ID is read once and given to every pasted row.
            treeId = getSSLtreeId();
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                string gljcode = dr[PrjStoneMainCols.ColGljCode].ToString().Trim();
                string newGljcode = "";
                #region 生成新的gljcode
                // A code with a dot after its first character loses its last two characters, and
                // one more than the highest two-character ending among codes with that prefix is
                // appended, padded by 0#; pasting C06SSL001.03 when C06SSL001.07 exists gives
                // C06SSL001.08.
                if (gljcode.IndexOf(".", 0) > 0)
                {
                    string sqlValue = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceMaterial where gljcode like '"
                                    + EscapeSql(gljcode.Remove(gljcode.Length - 2, 2)) + "%'";
                    object oTemp = TheModule.ExecuteScalar(CommandType.Text, sqlValue);
                    int temp = CommonCSharp.Function.ToInt(oTemp, -1);
                    temp += 1;
                    newGljcode = gljcode.Remove(gljcode.Length - 2, 2) + temp.ToString("0#");
                }
                else
                {
                    // A code without a dot gets .NN appended, where NN is one more than the
                    // highest ending among codes that start with the code and a dot; if ToInt
                    // returns its -1 fallback, the first copy ends in .00.
                    string sqlValue = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceMaterial where gljcode like '"
                        + EscapeSql(gljcode) + ".%'";
                    object oTemp = TheModule.ExecuteScalar(CommandType.Text, sqlValue);
                    int temp = CommonCSharp.Function.ToInt(oTemp, -1);
                    temp += 1;
                    newGljcode = gljcode + "." + temp.ToString("0#");
                }

                #endregion
                dr[PrjStoneMainCols.ColGljCode] = newGljcode;
                dr[PrjStoneMainCols.ColAllowdelete] = true;
                dr[PrjStoneMainCols.colTreeid] = treeId;
                // The insert goes first so the Modified-state update after it has a record to
                // change; AcceptChanges between the two resets the row state.
                UpdateData(true, dr, DataRowState.Added);
                dr.AcceptChanges();
                UpdateData(true, dr, DataRowState.Modified);//更新数据库  把allowdelete属性更新到数据库
                // Detail rows in PriceSslTable are duplicated with every listed column copied
                // except gljcode, which is set to the new code; this runs only after the main row
                // is saved.
                string copySql = "insert into  dbo.PriceSslTable (gljcode,treecode,usercode,name,unit,amount,price,pricenum,priceid,qcnum,priceql,priceqlid,priceqlnum,totalpercent,total,memo,priceqlcode,pricecode) " +
                     "select '{0}' as gljcode,treecode,usercode,name,unit,amount,price,pricenum,priceid,qcnum,priceql,priceqlid,priceqlnum,totalpercent,total,memo,priceqlcode,pricecode from dbo.PriceSslTable where gljcode='{1}'";
                copySql = string.Format(copySql, EscapeSql(newGljcode), EscapeSql(gljcode));
                TheModule.ExecuteNonQuery(CommandType.Text, copySql);

            }
        }

        /// <summary>
        /// 	导入
        /// </summary>
        /// <param name="RationSort"></param>
        /// <param name="dt"></param>
        /// <param name="ImportOption"></param>
        /// <returns></returns>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            //表1：PriceMaterial
            foreach (DataRow dInfo in dt.Tables[0].Rows)
            {
                // r comes from NewRow of the same table and is never added to it; it only feeds
                // the command builders.
                DataRow r = dt.Tables[0].NewRow();
                r[PrjStoneMainCols.ColAllowdelete] = 1;
                for (int i = 0; i < dInfo.ItemArray.Length; i++)
                    r[i] = dInfo[i];
                // insert1 and update1 are created while r holds the imported code, and insert2
                // after that code is swapped for the next C06SSL one. ImportRecord chooses among
                // them, returns the action taken and may change ImportOption by reference.
                SqlCommand insert1 = Get_InsertCommand(r);
                SqlCommand update1 = Get_UpdateCommand(r);
                string gljcodenew = getAutoGljCode();
                r[PrjStoneMainCols.ColGljCode] = gljcodenew;
                SqlCommand insert2 = Get_InsertCommand(r);
                object MessageResult = null;
                int nAction = ImportExportFunction.ImportRecord(insert1, update1, insert2, ref ImportOption, ref MessageResult);
                // The update uses the code the record was saved under.
                string sqlTxt = string.Format("UPDATE dbo.PROJMATERIAL SET MasterGive=1 WHERE GLJCODE='{0}'", EscapeSql(nAction == ImportAction.New ? gljcodenew : dInfo[PrjStoneMainCols.ColGljCode].ToString()));
                // PROJMATERIAL is marked MasterGive=1 only for Insert, Replace and New; any other
                // action skips the update.
                if (nAction == ImportAction.Insert || nAction == ImportAction.Replace || nAction == ImportAction.New)
                    TheModule.ExecuteNonQuery(CommandType.Text, sqlTxt);//根据相关数据筛选 这里设置为主从表关系

                //表2：PriceSslTable
                DataRow[] drChild = dt.Tables[1].Select("GljCode='" + EscapeSql(dInfo[PrjStoneMainCols.ColGljCode].ToString()) + "'");
                foreach (DataRow dChild in drChild)
                {
                    // Insert adds each detail row as it is. Replace first deletes the stored
                    // detail row with the same code, name and tree code, then inserts. New
                    // rewrites the detail row to the generated code before inserting. Any other
                    // action leaves the details untouched.
                    if (nAction == ImportAction.Insert)//新增行信息
                    {
                        insert1 = TheModule.m_PrjStoneTree.Get_InsertCommand(dChild);
                        ImportExportFunction.ImportRecord(insert1, null, null, ref ImportOption, ref MessageResult);
                    }
                    if (nAction == ImportAction.Replace)
                    {
                        insert1 = TheModule.m_PrjStoneTree.Get_InsertCommand(dChild);

                        string sqltxt = @"delete from [dbo].[PriceSslTable] where GljCode='{0}' and Name='{1}' and TreeCode='{2}'";
                        sqltxt = string.Format(sqltxt, EscapeSql(dInfo[PrjStoneMainCols.ColGljCode].ToString()), EscapeSql(dChild[PrjStoneTreeCols.ColName].ToString()),
                            EscapeSql(dChild[PrjStoneTreeCols.ColTreeCode].ToString()));//先删除原有的那部分  再根据导入项实现。
                        TheModule.ExecuteNonQuery(CommandType.Text, sqltxt);

                        ImportExportFunction.ImportRecord(insert1, null, null, ref ImportOption, ref MessageResult);
                    }
                    if (nAction == ImportAction.New)
                    {
                        dChild[PrjStoneTreeCols.ColGljCode] = gljcodenew;
                        insert1 = TheModule.m_PrjStoneTree.Get_InsertCommand(dChild);
                        ImportExportFunction.ImportRecord(insert1, null, null, ref ImportOption, ref MessageResult);
                    }
                }
                // The detail rows of this record are removed from the second table once they have
                // been handled.
                foreach (DataRow drDel in drChild)
                    dt.Tables[1].Rows.Remove(drDel);
            }
            // Returns true whatever actions were taken; exceptions from the commands propagate to
            // the caller.
            return true;
        }


        /// <summary>
        /// 	指定那个数据库导出
        /// </summary>
        /// <param name="exportDb"></param>
        /// <returns></returns>
        public override DataSet ExportFile(string exportDb)
        {
            string currentDataBase = TheModule.Connection.Database;
            try
            {
                string exportSql = @"{0}.Dbo.GS_SSLPriceMain_select;select TreeID,TreeCode,GljCode,UserCode,Name,Unit,Amount,PriceID,Price,pricenum,PriceCode,QcNum,PriceQlID,PriceQl,PriceQlCode,priceQLNum,PriceZSNum,totalpercent,Total,Memo,LimitPrice,LimitPriceQL,LimitTotal from {0}.Dbo.PriceSslTable";
                string exportDatabase = "";
                // A null or blank exportDb falls back to the connection's current database, and
                // the name fills the database part of both three-part names.
                if (exportDb != null && exportDb.Trim().Length > 0)
                    exportDatabase = exportDb;
                else exportDatabase = TheModule.Connection.Database;
                exportSql = string.Format(exportSql, exportDatabase);

                // The batch yields two tables in order, the procedure's main rows and then the
                // PriceSslTable rows, the layout that ImportFile reads as Tables[0] and Tables[1].
                DataSet ds = TheModule.ExecuteDataset(CommandType.Text, exportSql);

                return ds;
            }
            finally
            {
            }
        }
    }
}
