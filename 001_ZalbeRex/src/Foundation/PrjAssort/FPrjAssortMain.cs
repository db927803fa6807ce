/*
 * Backs the detail grid of GljAssort records that sits under a parent category tree grid. Each
 * insert, update, delete and select goes through a stored-procedure SqlCommand whose parameters
 * come from ParameterDefine; the writes also pass the current WorldSelectRationsort. When the
 * parent selection changes, FilterRows looks up the tree IDs of the selected node and all nodes
 * under it, then sets a RowFilter on the loaded DataTable, so no rows are fetched again. An
 * "unsorted" toggle switches that filter to rows whose TREEID is -1. Cancel-sort and drag-move
 * write TREEID straight to the table, then refresh the grid and filter again.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Windows.Forms;
using BaseSd.Grid;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using ZalbeRex.Function;
using VbLibrary;
using ZalbeRex.Foundation.Dialog;
using ZalbeRex.Static;

namespace ZalbeRex.Foundation.PrjAssort
{
    public class FPrjAssortMain : PrjDataAccess
    {
        #region 变量定义
        /// <summary>
        /// When true, FilterRows shows only rows with TREEID -1 instead of the selected subtree;
        /// COMM_UNSort_Click flips it and UpdateCommandsStatus mirrors it onto the menu check.
        /// </summary>
        bool IsClikedUnSort = false;
        bool _isneedInsertdetail = false;
        /// <summary>
        /// Reused buffer for the RowFilter text; FilterRows clears it at the start of every run, so
        /// no filter text carries over.
        /// </summary>
        private StringBuilder m_Filter = new StringBuilder();
        #endregion 变量定义

        #region 自动生成的方法
        public FPrjAssortMain()
        {
            // Pipe-separated headers, one per data column, in column order.
            GridCaption = "配合比代号|TreeID|名称|Spell|单位|强度等级|水泥强度|水灰比|级配|最大粒径|配合比|龄期|水胶比|砂率|容重";
        }

        public override int DataColFrozen
        {
            // Returns 4 as the count of frozen data columns; by the caption these are the code,
            // TreeID, name and Spell columns.
            get { return 4; }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_FConnection;
            cmd.CommandType = CommandType.StoredProcedure;
            // Unlike the write commands, the select passes only the row to ParameterDefine, with
            // no ration-sort argument.
            cmd.CommandText = "PR_GljAssort_SelectAllWRationSortLogic";
            SqlParameter[] selectParam = ParameterDefine.get_SELECT_AssortMain_Foundation(row);
            for (int i = 0; i < selectParam.Length; i++)
            {
                cmd.Parameters.Add(selectParam[i]);
            }
            return cmd;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_FConnection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "dbo.PR_GljAssort_Delete";
            // Delete, update and insert all pass WorldSelectRationsort, so each write is scoped to
            // the ration sort selected in the module.
            SqlParameter[] updateParam = ParameterDefine.get_DELETE_AssortMain_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
            for (int i = 0; i < updateParam.Length; i++)
            {
                cmd.Parameters.Add(updateParam[i]);
            }
            return cmd;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_FConnection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "PR_GljAssort_Update";
            SqlParameter[] updateParam = ParameterDefine.get_UPDATE_AssortMain_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
            for (int i = 0; i < updateParam.Length; i++)
            {
                cmd.Parameters.Add(updateParam[i]);
            }
            return cmd;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_FConnection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "PR_GljAssort_Insert";
            SqlParameter[] insertParam = ParameterDefine.get_INSERT_AssortMain_Foundation(row, TheModuleFoundation.WorldSelectRationsort);
            for (int i = 0; i < insertParam.Length; i++)
            {
                cmd.Parameters.Add(insertParam[i]);
            }
            return cmd;
        }

        //父表改变事件
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            // Skip filtering when there is no parent grid, or when its cursor is on a fixed header
            // row or past the last row; the detail view then keeps its previous filter.
            if (grid == null)
                return;
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;
            FilterRows(theGrid);
        }

        //添加行
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // Grid cells are indexed from colFixed because the grid's columns include its fixed
            // columns, while DataRow columns start at 0; only the columns listed here are copied.
            if (dRow != null) //插入从UI上填写好的行
            {
                dRow[FPrjAssortMainCols.ColGljCode] = _gridRow[colFixed + FPrjAssortMainCols.ColGljCode];
                dRow[FPrjAssortMainCols.ColTreeId] = _gridRow[colFixed + FPrjAssortMainCols.ColTreeId];
                dRow[FPrjAssortMainCols.ColName] = _gridRow[colFixed + FPrjAssortMainCols.ColName];
                dRow[FPrjAssortMainCols.ColUnit] = _gridRow[colFixed + FPrjAssortMainCols.ColUnit];
                dRow[FPrjAssortMainCols.ColShuiNiQiangDu] = _gridRow[colFixed + FPrjAssortMainCols.ColShuiNiQiangDu];
                dRow[FPrjAssortMainCols.ColShuiJiaoBi] = _gridRow[colFixed + FPrjAssortMainCols.ColShuiJiaoBi];
                dRow[FPrjAssortMainCols.ColShuiHueiBi] = _gridRow[colFixed + FPrjAssortMainCols.ColShuiHueiBi];
                dRow[FPrjAssortMainCols.ColShaLv] = _gridRow[colFixed + FPrjAssortMainCols.ColShaLv];
                dRow[FPrjAssortMainCols.ColQiangDuDengJi] = _gridRow[colFixed + FPrjAssortMainCols.ColQiangDuDengJi];
                dRow[FPrjAssortMainCols.ColPeiHeBi] = _gridRow[colFixed + FPrjAssortMainCols.ColPeiHeBi];
                dRow[FPrjAssortMainCols.ColMaxLiJing] = _gridRow[colFixed + FPrjAssortMainCols.ColMaxLiJing];
                dRow[FPrjAssortMainCols.ColJiPei] = _gridRow[colFixed + FPrjAssortMainCols.ColJiPei];
                dRow[FPrjAssortMainCols.ColChiQi] = _gridRow[colFixed + FPrjAssortMainCols.ColChiQi];
                dRow[FPrjAssortMainCols.ColCapability] = _gridRow[colFixed + FPrjAssortMainCols.ColCapability];
            }
        }
        public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
        {
            // Both flags are set to true before the dialog opens, so they are true even when the
            // user cancels.
            isNeedGljcode = true;
            isAdd = true;
            // The last fixed row, just above the first data row, is filled in and returned as the
            // source of the new record.
            Row gridRow = grid.Rows[grid.Rows.Fixed - 1];
            NewGljCode frm_AddClient = new NewGljCode(TheModuleFoundation, 16);
            frm_AddClient.ShowDialog();
            // If the dialog does not allow the add, null is returned and nothing is inserted.
            if (frm_AddClient.isCanAdd)
            {
                int colfixed = grid.ColFixed;
                // The new record takes the TreeID of the parent grid's current row, so it lands in
                // the selected category.
                object obj = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + FPrjAssortSortCols.ColTreeID];
                gridRow[colfixed + FPrjAssortMainCols.ColName] = frm_AddClient._name;
                gridRow[colfixed + FPrjAssortMainCols.ColUnit] = frm_AddClient._unit;
                gridRow[colfixed + FPrjAssortMainCols.ColGljCode] = frm_AddClient._gljcode;
                gridRow[colfixed + FPrjAssortMainCols.ColTreeId] = obj;
                gridRow[colfixed + FPrjAssortMainCols.ColQiangDuDengJi] = "";
                // Numeric fields start at 0, which OnDrawOwnerCell then shows as a blank cell.
                gridRow[colfixed + FPrjAssortMainCols.ColShuiNiQiangDu] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColShuiJiaoBi] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColShuiHueiBi] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColShaLv] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColPeiHeBi] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColMaxLiJing] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColJiPei] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColChiQi] = 0;
                gridRow[colfixed + FPrjAssortMainCols.ColCapability] = 0;                   
                return gridRow;
            }
            else
                return null;

        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {

        }
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {

            try
            {
                // Column relative to the data columns; every column from ColShuiNiQiangDu onward
                // is treated as numeric.
                int col = e.Col - grid.ColFixed;
                if (col >= FPrjAssortMainCols.ColShuiNiQiangDu)
                {
                    double v = 0;
                    try
                    {
                        // A cell that is null or not numeric makes this throw; v then stays 0 and
                        // the cell is blanked.
                        v = double.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception) { }
                    // Values within 1e-7 of zero show as empty text: 0.00000005 is blanked, while
                    // 0.001 is shown.
                    if (Math.Abs(v) < 1e-07)
                        e.Text = "";
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(grid, ex);
            }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            string strunit = UnitDefine.UnitType.Unit_Ratio;
            // The unit column's drop-down list is filled from the ratio unit definition.
            grid.Cols[grid.ColFixed + FPrjAssortMainCols.ColUnit].ComboList = strunit;
        }

        /// <summary>
        /// 删除前事件
        /// </summary>
        /// <param name="grid">触发此事件的表格对象</param>
        /// <param name="row">将要被删除的行索引</param>
        /// <param name="canDelete">是否允许删除。默认true.</param>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
            // Forced to true after the base call, which overrides any refusal the base handler
            // set.
            canDelete = true;
        }
        #endregion 自动生成的方法

        #region 自定义方法

        private void FilterRows(BaseGrid grid)
        {
            try
            {
                m_Filter.Length = 0;
                // The tree code of the category selected in the parent grid.
                string treeCode = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + FPrjAssortSortCols.ColTreeCode].ToString();
                // Selects the treeid of each node in the current ration sort whose treecode starts
                // with the selected code, which is the node itself and its descendants: for "01"
                // it matches "01", "0101" and "010203".
                string sql = " select treeid FROM [GljAssortSort] WHERE  RationSort=@RationSort AND  [treecode] IN (SELECT [treecode] FROM [GljAssortSort]  WHERE RationSort=@RationSort AND  LEFT([treecode], Len(@TreeCode)) =@TreeCode) ";
                DataTable dt = TheModuleFoundation.ExecuteDataset(CommandType.Text, sql,
                    new SqlParameter("@RationSort", TheModuleFoundation.WorldSelectRationsort),
                    new SqlParameter("@TreeCode", treeCode)).Tables[0];
                string strid = "";
                // Builds a comma list such as "3,7,12,"; the trailing comma is cut off below.
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    strid += dt.Rows[i][0].ToString() + ",";
                }
                // With no rows this Substring throws, the catch reports it and the previous
                // RowFilter stays.
                strid = strid.Substring(0, strid.Length - 1);
                // In unsorted mode the subtree query still runs, but its result is ignored. The
                // filter instead keeps TREEID -1, the same value COMM_CancelSort_Click writes.
                if (!IsClikedUnSort)
                    m_Filter.Append(" TREEID in (" + strid + ")");
                else
                    m_Filter.Append(" TREEID = -1 ");


                // The filter acts on the DataTable's default view, so the change takes effect
                // without fetching data again.
                this._set.Tables[0].DefaultView.RowFilter = m_Filter.ToString();
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(grid, ex);
            }
        }
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();

            // Cancel-sort is only enabled outside unsorted mode and with a valid selection. Adding
            // needs a valid parent selection, because the new row takes its TreeID from the parent
            // grid.
            TheGrid.UIElement.COMM_UNSort.Checked = IsClikedUnSort;
            TheGrid.UIElement.COMM_CancelSort.Enabled = !IsClikedUnSort && TheGrid.IsSelectionValid();
            TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.ParentGrid.IsSelectionValid();
            
        }
        public DataTable DtgetDetail(string gljcode)
        {
            return null;
        }
        public void COMM_UNSort_Click(object sender, ClickEventArgs e)
        {
            if (IsClikedUnSort)
                IsClikedUnSort = false;
            else
                IsClikedUnSort = true;
            // Flip the mode, then refilter at once so the view matches the menu check.
            FilterRows(TheGrid);
        }
        public void COMM_Drag_Click(object sender, ClickEventArgs e)
        {

        }
        public void COMM_CancelSort_Click(object sender, ClickEventArgs e)
        {

            Cursor.Current = Cursors.WaitCursor;
            string strgljCode="";
            List<SqlParameter> gljParams = new List<SqlParameter>();
            // One SQL parameter per selected row: selecting rows 5 to 7 gives @GljCode0, @GljCode1
            // and @GljCode2, and the IN list "(@GljCode0,@GljCode1,@GljCode2)".
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                string paramName = "@GljCode" + gljParams.Count;
                strgljCode = strgljCode + paramName + ",";
                gljParams.Add(new SqlParameter(paramName, TheGrid[i, TheGrid.ColFixed + FPrjAssortMainCols.ColGljCode].ToString()));
            }

            // The ration sort is formatted into the SQL text, while the codes are passed as
            // parameters; TREEID -1 marks the records as unsorted.
            string sql = "UPDATE dbo.GljAssort SET TREEID=-1 WHERE Rationsort={0} AND GLJCODE IN (" + strgljCode.Substring(0,strgljCode.Length-1) + ")";
            TheModuleFoundation.ExecuteNonQuery(CommandType.Text, string.Format(sql, TheModuleFoundation.WorldSelectRationsort), gljParams.ToArray());

            // After the write, the grid data is updated and the filter is rebuilt from the current
            // parent selection.
            TheGrid.UpdateData(true, null, null);
            FilterRows(TheGrid);

            Cursor.Current = Cursors.Default;
        }
        public void DragGrid(DragBetweenGrids.DragInfo info)
        {

            // The target category's TreeID is read from the DataRow held in the UserData of the
            // parent-grid row the items were dropped on.
            object treeid = ((DataRow)TheGrid.ParentGrid.Rows[info.RowTarget].UserData)[FPrjAssortSortCols.ColTreeID];

            switch (info.DropStyle)
            {
                case DragDropEffects.Copy:   //复制
                    for (int iRowOld = info.RowFirst; iRowOld <= info.RowLast; iRowOld++)
                    {
                    }
                    break;
                // Move builds the same parameter list as COMM_CancelSort_Click. The target TreeID
                // and the ration sort are formatted into the text, and the codes are passed as
                // parameters.
                case DragDropEffects.Move:   //移动
                    string strgljCode = "";
                    List<SqlParameter> gljParams = new List<SqlParameter>();
                    for (int i = info.RowFirst; i <= info.RowLast; i++)
                    {
                        string paramName = "@GljCode" + gljParams.Count;
                        strgljCode = strgljCode + paramName + ",";
                        gljParams.Add(new SqlParameter(paramName, TheGrid[i, TheGrid.ColFixed + FPrjAssortMainCols.ColGljCode].ToString()));
                    }

                    string sql = "UPDATE dbo.GljAssort SET TREEID={0} WHERE Rationsort={1} AND GLJCODE IN (" + strgljCode.Substring(0, strgljCode.Length - 1) + ")";
                    TheModuleFoundation.ExecuteNonQuery(CommandType.Text,string.Format( sql,treeid, TheModuleFoundation.WorldSelectRationsort), gljParams.ToArray());

                    break;
            }
            // In either case the grid is refreshed and filtered again afterwards.
            TheGrid.UpdateData(true, null, null);
            FilterRows(TheGrid);
        }

        #endregion 自定义方法
    }
}
