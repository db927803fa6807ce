/*
 * Serves the manual-item grid: it builds the load and update stored-procedure commands, gives each
 * new row a generated code and defaults, and limits which cells can be edited or deleted. It also
 * formats prices and the last fixed column when cells are drawn. On each row change it stores that
 * row's constants in the row's UserData. Copying collects the selected rows plus their
 * PriceManualCAL formula rows into a two-table DataSet. Pasting reads that DataSet back, adding
 * each row under a suffixed code together with its formula rows.
 */
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using System.Data;
using System;
using System.Drawing;
using VbLibrary;
using ZalbeRex.Static;
using ZalbeRex.Function;
using System.Text;
using System.Collections;

namespace ZalbeRex.PrjManualCal
{
    /// <summary>
    /// 手工项 目输入的手工项数据访问
    /// </summary>
    public class PrjManualAppend : PrjDataAccess
    {
        /// <summary>
        /// Set once the RowColChange handler is attached, so repeated OnBeforeShowGrid calls
        /// subscribe it only once.
        /// </summary>
        bool IsAtatched = false;
        public PrjManualAppend()
        {
        }
        /// <summary>
        /// 冻结列：第一个是复选框，第二、三、四个是ID、名称、单位
        /// </summary>
        public override int DataColFrozen
        {
            get { return 3; }
        }

        public override string GridCaption
        {
            get { return "ID|项目|工长高中级工|初级工"; }
        }
       

        #region select

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand adCmd = new SqlCommand();
            adCmd.Connection = m_Connection;
            adCmd.CommandType = CommandType.StoredProcedure;
            adCmd.CommandText = "get_UPDATE_MANUAL_Append";
            return adCmd;
        }
        #endregion

        #region Update
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand adCmd = new SqlCommand();
            adCmd.Connection = m_Connection;

            adCmd.CommandType = CommandType.StoredProcedure;
            adCmd.CommandText = "[DBO].[Gs_Manual_Append_Update]".Trim();

            // Parameters come from ParameterDefine for the given row and are added in the order
            // returned.
            SqlParameter[] prms = ParameterDefine.get_UPDATE_MANUAL_Append(row);
            for (int i = 0; i < prms.Length; i++)
                adCmd.Parameters.Add(prms[i]);

            return adCmd;
        }

        #endregion

        #region insert
        /// <summary>
        /// 获得自动编号，规则：格式是Axxxx，后面4位：从0000-9999对应1-10000
        /// 序号1-1000被PriceManual中初建的手工项占用
        /// </summary>
        /// <returns></returns>
        private string getAutoGljCode()
        {
            // RIGHT(LEFT(GljCode, 5), 4) takes characters two to five, so A0042 yields 0042. MAX
            // compares these as text, which for four-digit strings matches numeric order.
            string sql = @"SELECT max(RIGHT(LEFT(GljCode, 5), 4)) AS num " +
                                 " FROM PriceManual  WHERE RIGHT(LEFT(GljCode, 5),4) BETWEEN '0000' and '9999'";
            object autoID = TheModule.ExecuteScalar(CommandType.Text, sql);
            int id = 0;
            try
            {
                // If the result cannot be parsed, the error goes to the handler and id stays 0, so
                // the code becomes A0001.
                id = int.Parse(autoID.ToString());
            }
            catch (Exception err)
            {
                ExceptionFinction.HandleOtherExption(err, null);
            }
            // Adds one to the highest number and pads it to four digits via the leading 0 of the
            // format: a maximum of 0042 gives A0043.
            return "A" + ((int)(id + 1)).ToString("0###");
        }
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // One code is generated and written to both the grid row and the data row so they
            // agree; a null row is simply skipped.
            string gljcode = getAutoGljCode();

            //设置新行的默认值
            if (_gridRow != null)
            {
                // Grid cells are offset by colFixed, while the DataRow below is indexed by bare
                // column positions. isbyhand false keeps the price locked in OnBeforeEdit.
                _gridRow[colFixed + PrjManualCols.AllowDelete] = true;
                _gridRow[colFixed + PrjManualCols.GljCode] = gljcode;
                _gridRow[colFixed + PrjManualCols.isbyhand] = false;
                _gridRow[colFixed + PrjManualCols.LimitPrice] = 0;
                _gridRow[colFixed + PrjManualCols.Price] = 0;
                _gridRow[colFixed + PrjManualCols.AreaKind] = 1;
                _gridRow[colFixed + PrjManualCols.EngineeType] = 1;
                _gridRow[colFixed + PrjManualCols.Grade] = 1;

            }
            if (dRow != null)
            {
                dRow[PrjManualCols.isbyhand] = false;
                dRow[PrjManualCols.AllowDelete] = true;
                dRow[PrjManualCols.GljCode] = gljcode;
                dRow[PrjManualCols.LimitPrice] = 0;
                dRow[PrjManualCols.Price] = 0;
                dRow[PrjManualCols.AreaKind] = 1;
                dRow[PrjManualCols.EngineeType] = 1;
                dRow[PrjManualCols.Grade] = 1;

            }
        }

        #endregion

        /// <summary>
        /// 根据行是否被锁定来设置显示风格
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            decimal dTemp = 0;
            // Any failure while drawing is swallowed, so the cell keeps what the base call set.
            try
            {
                base.OnDrawOwnerCell(grid, e);

                // Skips fixed header rows and out-of-range cells.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;

                // Converts the grid column to a data column position; -1 is the fixed column just
                // left of the data.
                int NonFixedCol = e.Col - grid.ColFixed;

                //修改1：只对第一个固定列有效
                if (-1 == NonFixedCol)
                    if ((bool)grid[e.Row, grid.ColFixed + PrjManualCols.AllowDelete])
                    {
                        // Rows whose AllowDelete is true get a blue asterisk there.
                        e.Text = "*";
                        e.Style = grid.Styles.Add("new");
                        e.Style.ForeColor = Color.Blue;
                    }

                // Price and limit price within 0.0001 of zero, or not parseable as decimal, are
                // drawn blank; for example, 0.00004 shows nothing.
                if (NonFixedCol == PrjManualCols.Price || NonFixedCol == PrjManualCols.LimitPrice)
                {
                    try
                    {
                        dTemp = decimal.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception) { dTemp = 0; }
                    if (Math.Abs(dTemp) < 0.0001m)
                        e.Text = "";
                }

            }
            catch (Exception) { }
        }

        /// <summary>
        /// 不能删除非手工的
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        /// <param name="canDelete"></param>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            bool b = false;
            try
            {
                // If the cell cannot be read as a bool, the exception is swallowed and canDelete
                // keeps the value passed in.
                b = (bool)grid[row, grid.ColFixed + PrjManualCols.AllowDelete];
                if (!b) VbLibrary.Resource.ShowWarning("WAR_CANNOT_DELETE");
                canDelete = b;

            }
            catch (Exception) { }

        }

        /// <summary>
        /// Sets the unit choices and the two-decimal price formats. It also sets the data maps that
        /// translate stored area kind, grade and engineering type values for display. The area and
        /// grade maps are loaded for the project's RationSortID.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualCols.Unit]).ComboList = "工日|工时|组班|组日|%|元";

            ((RowCol)grid.Cols[grid.ColFixed + PrjManualCols.LimitPrice]).Format = "0.00";
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualCols.Price]).Format = "0.00";
            //获取地区类别
            Static.ManualAreaDic dic = new ManualAreaDic(TheModule, TheModule.m_PrjProperty.RationSortID);
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualCols.AreaKind]).DataMap = dic.dic;
            //获取定额等级
            Static.ManualGradeDic dic2 = new ManualGradeDic(TheModule, TheModule.m_PrjProperty.RationSortID);
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualCols.Grade]).DataMap = dic2.dic;
            Static.EngineeType dic3 = new EngineeType();
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualCols.EngineeType]).DataMap = dic3.dic;
            if (!IsAtatched)
            {
                TheGrid.RowColChange += new EventHandler(TheGrid_RowColChange);
                IsAtatched = true;
            }

        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Edits to AllowDelete, GljCode and Spell are always cancelled. Price is editable only
            // when isbyhand is true, so new rows, which default isbyhand to false, start with a
            // locked price.
            int nFixed = grid.Cols.Fixed;

            if (e.Col == nFixed + PrjManualCols.AllowDelete || e.Col == nFixed + PrjManualCols.GljCode || e.Col == nFixed + PrjManualCols.Spell) //第一个或定额号不可修改
                e.Cancel = true;
            else if (e.Col == nFixed + PrjManualCols.Price)                                     //非手调价时不可修改单价
            {
                if (!(bool)grid[e.Row, nFixed + PrjManualCols.isbyhand])
                    e.Cancel = true;
            }
        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
        }

        /// <summary>
        /// 获取选中的行数量
        /// </summary>
        /// <returns></returns>
        private int getselectRow(BaseGrid grid)
        {
            int rows = 1;

            return rows;
        }

        private void TheGrid_RowColChange(object sender, EventArgs e)
        {
            try
            {
                // Grade, area kind and engineering type of the current row select the constants.
                // If any of them is empty or not an integer, the catch leaves the row's UserData
                // unchanged.
                int greadekind = int.Parse(this.TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.Grade].ToString());

                int areakind = int.Parse(this.TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.AreaKind].ToString());

                int engineeType = int.Parse(this.TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjManualCols.EngineeType].ToString());

                ManualConst c = new ManualConst(this.TheModule, greadekind, areakind,engineeType);

                // The constant table replaces any earlier one each time the row becomes current.
                this.TheGrid.Rows[TheGrid.Row].UserData = c.ConstTable;

            }
            catch (Exception)
            {

            }

        }

        #region //复制，粘贴
        /// <summary>
        /// 复制选中的行
        /// </summary>
        /// <param name="copyToData"></param>
        public override void CopyTo(ref object copyToData)
        {
            // The base copy runs first; if no rows are gathered below, copyToData keeps what it
            // set.
            base.CopyTo(ref copyToData);
            System.Data.DataSet dataSetTotal = new DataSet();
            //复制第一个表
            System.Data.DataTable dtresult = TheDataTable.Clone();
            System.Collections.ArrayList alItemID = new ArrayList();
            //获取所有选中记录
            int rowindex = this.TheGrid.Selection.TopRow;
            DataRowView row;
            // Walks the selection from top row to bottom row, importing each bound DataRow.
            for (; rowindex <= this.TheGrid.Selection.BottomRow; rowindex++)
            {
                row = (DataRowView)TheGrid.Rows[rowindex].DataSource;
                dtresult.ImportRow(row.Row);
            }
            if (dtresult.Rows.Count <= 0)
                return;
            //查询一份记录
            StringBuilder sql = new StringBuilder();
            sql.Append(@"SELECT TreeID, TreeCode, GLjCode, UserCode, Name, Unit, Formula,Price,IsPrice,Memo FROM PriceManualCAL ");
            // The 'Unknown' entry keeps the IN list valid and lets each code be appended with a
            // leading comma. Quotes in codes are doubled.
            sql.Append("where GLjCode in('Unknown'");
            object id;
            foreach (DataRow dr in dtresult.Rows)
            {
                id = dr[PrjManualCols.GljCode];
                sql.Append(@",'" + Convert.ToString(id).Replace("'", "''") + @"'");
            }
            sql.Append(")");

            string strsql = sql.ToString();

            DataSet ds = null;
            ds = TheModule.ExecuteDataset(CommandType.Text, strsql);
            // AcceptChanges marks the imported rows unchanged before they go into the result set.
            dtresult.AcceptChanges();
            dataSetTotal.Tables.Add(dtresult);

            if (ds.Tables.Count > 0)
            {
                DataTable dtcalformu = ds.Tables[0];
                // A DataTable can belong to only one DataSet, so the formula table leaves the
                // query result before being added.
                ds.Tables.Remove(dtcalformu);
                dataSetTotal.Tables.Add(dtcalformu);
            }
            // Table 0 holds the copied rows and table 1, when the query returned one, their
            // formula rows; PasteFrom reads them by those positions.
            copyToData = dataSetTotal;
        }
        /// <summary>
        /// 粘贴复制的行
        /// </summary>
        /// <param name="dt"></param>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            // Needs both tables and at least one row; otherwise only the base paste happens.
            if (dt.Tables.Count < 2)
                return;
            if (dt.Tables[0].Rows.Count <= 0)
                return;
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                // The old code is kept before renaming so the formula rows in table 1 can still be
                // matched to it.
                string oldCode = Convert.ToString(dr[PrjManualCols.GljCode]);
                // The suffix keeps pasted codes apart from the originals, e.g. "A0043" becomes
                // "A0043_复制". It falls outside the four-digit automatic numbering.
                dr[PrjManualCols.GljCode] = dr[PrjManualCols.GljCode] + "_复制";
                dr[PrjManualCols.AllowDelete]=true;
                // The renamed row is saved as a new, deletable row, whatever its source row
                // allowed.
                this.UpdateData(true, dr, DataRowState.Added);
                // Its formula rows from table 1 follow it under the pasted code.
                PrjManual.PasteFormulaRows(TheModule, dt.Tables[1], oldCode, dr[PrjManualCols.GljCode]);
            }

        }
        #endregion
    }
}
