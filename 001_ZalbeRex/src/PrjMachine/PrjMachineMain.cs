/*
 * Drives the machine price list grid over the PriceMachine table. It supplies the stored-procedure
 * commands that the PrjDataAccess base uses to select, insert, update and delete rows, and it
 * handles the grid's edit, draw, delete and add events. Selecting a node in the parent tree grid
 * reloads the rows for that node, then narrows them with a RowFilter built from the search
 * controls held in TheGrid.UserData. Fee edits recompute a row's price and limit price, while
 * coefficient edits make the detail module recompute its sums. Other commands write directly
 * through SQL: interpolating a machine between two sizes, pasting copies, importing files and
 * running the DFS price procedures.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using ZalbeRex.Dialog;
using ZalbeRex.Dialog.Common;
using ZalbeRex.Dialog.Machine;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using VbLibrary;

using ZalbeRex.Dialog.DlgInsertDetail;

namespace ZalbeRex.PrjMachine
{
    /// <summary>
    /// 机械类主表操作类
    /// </summary>
    public class PrjMachineMain
        : PrjDataAccess
    {
        public PrjMachineMain()
            :
            base()
        {
            // Two caption rows are separated by a newline and columns by '|', with 22 entries per
            // row. On the first row, 一类费用 is repeated above the 费用, 系数 and OneLimit captions of
            // the second row.
            GridCaption =
                "TreeId|AllowDelete|代号|名称|Spell|单位|ColGGName|ColGGNumeric|一类费用|一类费用|一类费用|二类费用|TwoNum|TwoLimit|三类费用|threenum|ThreeLimit|单价|基价|备注|高程调整|used\nTreeId|AllowDelete|代号|名称|Spell|单位|ColGGName|ColGGNumeric|费用|系数|OneLimit|二类费用|TwoNum|TwoLimit|三类费用|threenum|ThreeLimit|单价|基价|备注|高程调整|used";
        }



        /// <summary>
        /// Returns a fixed 4 to the base class for its frozen data column setting.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 4; }
        }
        
        /// <summary>
        /// Passes straight through to the base, so the constructor's assignment is stored by the
        /// base property.
        /// </summary>
        public override string GridCaption
        {
            get { return base.GridCaption; }
            set { base.GridCaption = value; }
        }
        /// <summary>
        /// Builds a stored-procedure command on the shared m_Connection. ParameterDefine turns the
        /// row argument into the parameter list for GS_Machine_Select. The command is returned
        /// without being executed.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Select";

            SqlParameter[] pars = ParameterDefine.get_SELECT_MACHINEMAIN(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);

            return cmd;
        }
        /// <summary>
        /// Uses the same pattern with GS_Machine_Delete and the delete parameter set. Running the
        /// command is left to the caller.
        /// </summary>
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Delete";

            SqlParameter[] pars = ParameterDefine.get_DELETE_MACHINEMAIN(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);

            return cmd;
        }

        /// <summary>
        /// Uses the same pattern with GS_Machine_Update. ImportFile passes one of these, built from
        /// an imported row, to ImportExportFunction.ImportRecord.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Update";

            SqlParameter[] pars = ParameterDefine.get_UPDATE_MACHINEMAIN(row);
            for (int i = 0; i < pars.Length; ++i)
            {
                cmd.Parameters.Add(pars[i]);
            }
            return cmd;
        }

        /// <summary>
        /// Uses the same pattern with GS_Machine_Insert. ImportFile builds two of these per
        /// imported row: one before and one after the row's code is replaced.
        /// </summary>
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Machine_Insert";

            SqlParameter[] pars = ParameterDefine.get_INSERT_MACHINEMAIN(row);
            for (int i = 0; i < pars.Length; i++)
                cmd.Parameters.Add(pars[i]);

            return cmd;
        }

        /// <summary>
        /// Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. a'b
        /// becomes a''b. A null value yields an empty string rather than throwing.
        /// </summary>
        private static string QuoteSql(object value)
        {
            if (value == null) return "";
            return value.ToString().Replace("'", "''");
        }

        /// <summary>
        /// Runs when the parent tree grid's current row changes. It takes the tree code from that
        /// row, hands it to TheGrid.UpdateData to reload the machine rows, and only then calls
        /// FilterRows, so the filter is set after the reload.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            // A current row below Rows.Fixed, such as -1 when nothing is selected, or past the
            // last row leaves the grid unchanged.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;

            Row parentrow = grid.Rows[grid.Row];

            try
            {
                TheGrid.UpdateData(true, parentrow[grid.ColFixed + PrjMachineTreeCols.ColTreeCode], null);
                FilterRows(TheGrid);
            }
            catch (Exception ex)
            {
                // Any failure in the reload or the filtering goes to the shared exception handler
                // instead of leaving the event.
                ExceptionFinction.HandleOtherExption(ex, null);
            }

        }

        /// <summary>
        /// 取得编码
        /// </summary>
        private string getAutoGljCode()
        {
            // The SQL takes characters 3 to 6 of every code starting with JV (LEFT 6, then RIGHT
            // 4) and returns their string maximum.
            string sql = "SELECT max(RIGHT(LEFT(GljCode, 6), 4)) AS num  FROM PriceMachine  WHERE RIGHT(LEFT(GljCode, 6),4) BETWEEN '0000' and '9999' AND (GljCode LIKE 'JV%')";
            object o = TheModule.ExecuteScalar(CommandType.Text, sql);
            int n = 0;
            try
            {
                // If no JV code exists, the scalar is null and ToString throws. The handler
                // reports this and n stays 0, so the result is JV0001.
                n = int.Parse(o.ToString());
            }
            catch (Exception e)
            {
                ExceptionFinction.HandleOtherExption(e, null);
            }
            // Increments the maximum and pads it to four digits, e.g. a maximum of '0041' gives
            // JV0042.
            return "JV" + (n + 1).ToString("0###");
        }
        /// <summary>
        /// 取得编码
        /// </summary>
        private string getAutoGljCode(string gljcode)
        {
            // Looks for the greatest existing code, by string order, that starts with gljcode. If
            // nothing matches, the given code is returned as it is.
            string sql = @"SELECT max(gljcode)  FROM PriceMachine  WHERE  gljcode like '"
                + QuoteSql(gljcode) + "%'";
            object o = TheModule.ExecuteScalar(CommandType.Text, sql);
            if (o == null || o == DBNull.Value) return gljcode;
            string oldcode = o.ToString().Trim();

            // Only the first underscore counts. A maximum of JV0012_3 gives JV0012_4, and a
            // maximum with no underscore, such as JV0012 itself, gives JV0012_0.
            int n = oldcode.IndexOfAny("_".ToCharArray());
            int i = 0;
            if (n >= 0)
            {
                try
                {
                    // Parses the text after the underscore and adds one. A suffix that is not an
                    // integer is reported, i stays 0, and the result is prefix_0.
                    i = int.Parse(oldcode.Substring(n + 1, oldcode.Length - n - 1))
                        + 1;
                }
                catch (Exception e)
                {
                    ExceptionFinction.HandleOtherExption(e, null);
                }
                return oldcode.Substring(0, n) + "_" + i.ToString("#0");
            }
            else
                return oldcode + "_" + i.ToString("#0");
        }

        /// <summary>
        /// Copies the values entered in the grid row into the new DataRow, one column at a time,
        /// before it is inserted. Grid columns are offset by colFixed; DataRow columns are not.
        /// AllowDelete is set to 1 whatever the grid holds. That flag later lets OnBeforeDelete
        /// accept the row and lets OnDrawOwnerCell draw its '*' marker.
        /// </summary>
        public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow != null)
            {
                dRow[PrjMachineMainCols.ColAllowDelete] = 1;
                dRow[PrjMachineMainCols.ColGLjCode] = _gridRow[colFixed + PrjMachineMainCols.ColGLjCode];

                dRow[PrjMachineMainCols.ColTreeID] = _gridRow[colFixed + PrjMachineMainCols.ColTreeID];
                dRow[PrjMachineMainCols.ColName] = _gridRow[colFixed + PrjMachineMainCols.ColName];
                dRow[PrjMachineMainCols.ColUnit] = _gridRow[colFixed + PrjMachineMainCols.ColUnit];
                dRow[PrjMachineMainCols.ColGGName] = _gridRow[colFixed + PrjMachineMainCols.ColGGName];
                dRow[PrjMachineMainCols.ColGGNumeric] = _gridRow[colFixed + PrjMachineMainCols.ColGGNumeric];
                dRow[PrjMachineMainCols.ColSpell] = _gridRow[colFixed + PrjMachineMainCols.ColSpell];

                dRow[PrjMachineMainCols.ColOneTotol] = _gridRow[colFixed + PrjMachineMainCols.ColOneTotol];
                dRow[PrjMachineMainCols.ColOneNum] = _gridRow[colFixed + PrjMachineMainCols.ColOneNum];
                dRow[PrjMachineMainCols.ColOneTotolLimit] = _gridRow[colFixed + PrjMachineMainCols.ColOneTotolLimit];

                dRow[PrjMachineMainCols.ColTwoNum] = _gridRow[colFixed + PrjMachineMainCols.ColTwoNum];
                dRow[PrjMachineMainCols.ColTwoTotolLimit] = _gridRow[colFixed + PrjMachineMainCols.ColTwoTotolLimit];

                dRow[PrjMachineMainCols.ColThreeTotol] = _gridRow[colFixed + PrjMachineMainCols.ColThreeTotol];
                dRow[PrjMachineMainCols.ColThreeNum] = _gridRow[colFixed + PrjMachineMainCols.ColThreeNum];
                dRow[PrjMachineMainCols.ColThreeTotolLimit] = _gridRow[colFixed + PrjMachineMainCols.ColThreeTotolLimit];

                dRow[PrjMachineMainCols.ColMemo] = _gridRow[colFixed + PrjMachineMainCols.ColMemo];
                dRow[PrjMachineMainCols.ColToPrinter] = _gridRow[colFixed + PrjMachineMainCols.ColToPrinter];

            }
        }

        /// <summary>
        /// Opens the NewGljCode dialog. If the user confirms, it fills a header row with the
        /// dialog's name, unit and code, the parent node's tree ID and default fee values, and
        /// returns it. A cancelled dialog returns null. isAdd and isNeedGljcode are set to true in
        /// both cases.
        /// </summary>
        public override C1.Win.C1FlexGrid.Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
        {
            isNeedGljcode = true;
            isAdd = true;
            // Rows.Fixed - 1 is the last header row, so filling it does not touch any data row.
            Row r = grid.Rows[grid.Rows.Fixed - 1];

            // 从对话框里取得值
            NewGljCode frm = new NewGljCode(TheModule, 4);
            frm.ShowDialog();
            if (frm.isCanAdd)
            {
                int colFixed = grid.ColFixed;
                // The tree ID comes from the parent grid's current row, so the new machine belongs
                // to the selected tree node.
                object oId = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineTreeCols.ColTreeID];
                r[colFixed + PrjMachineMainCols.ColName] = frm._name;
                r[colFixed + PrjMachineMainCols.ColUnit] = frm._unit;
                r[colFixed + PrjMachineMainCols.ColGLjCode] = frm._gljcode;
                r[colFixed + PrjMachineMainCols.ColAllowDelete] = 1;
                r[colFixed + PrjMachineMainCols.ColTreeID] = oId;
                r[colFixed + PrjMachineMainCols.ColGGName] = "";
                r[colFixed + PrjMachineMainCols.ColGGNumeric] = 0;
                r[colFixed + PrjMachineMainCols.ColSpell] = GetSpell(frm._name);

                r[colFixed + PrjMachineMainCols.ColOneTotol] = 0;
                // A coefficient of 1 is the neutral value, and OnDrawOwnerCell draws it as an
                // empty cell. Fee totals and limits start at 0, which is also drawn empty.
                r[colFixed + PrjMachineMainCols.ColOneNum] = 1;
                r[colFixed + PrjMachineMainCols.ColOneTotolLimit] = 0;
                r[colFixed + PrjMachineMainCols.ColTwoNum] = 1;
                r[colFixed + PrjMachineMainCols.ColTwoTotolLimit] = 0;
                r[colFixed + PrjMachineMainCols.ColThreeTotol] = 0;
                r[colFixed + PrjMachineMainCols.ColThreeNum] = 1;
                r[colFixed + PrjMachineMainCols.ColThreeTotolLimit] = 0;
                r[colFixed + PrjMachineMainCols.ColMemo] = "";
                r[colFixed + PrjMachineMainCols.ColToPrinter] = 0;
                return r;
            }
            return null;

        }
        /// <summary>
        /// Decides cell by cell whether editing is allowed. First it locks the ID, flag, code,
        /// spell, the three limits, the three totals and the price. For unit 元 or %, it then
        /// reopens the three totals and locks the first coefficient, so those rows take their fees
        /// as typed values.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            int _colFixed = grid.ColFixed;

            if (e.Col == _colFixed + PrjMachineMainCols.ColTreeID ||
                e.Col == _colFixed + PrjMachineMainCols.ColAllowDelete ||
                e.Col == _colFixed + PrjMachineMainCols.ColGLjCode ||
                e.Col == _colFixed + PrjMachineMainCols.ColSpell ||
                e.Col == _colFixed + PrjMachineMainCols.ColOneTotolLimit ||
                e.Col == _colFixed + PrjMachineMainCols.ColTwoTotolLimit ||
                e.Col == _colFixed + PrjMachineMainCols.ColThreeTotolLimit ||
                e.Col == _colFixed + PrjMachineMainCols.ColOneTotol ||
                e.Col == _colFixed + PrjMachineMainCols.ColTwoTotol ||
                e.Col == _colFixed + PrjMachineMainCols.ColThreeTotol ||
                e.Col == _colFixed + PrjMachineMainCols.ColPrice)
                e.Cancel = true;


            try
            {
                // A row with no unit makes ToString throw. The catch turns that into a warning
                // tip, and e.Cancel keeps the value set by the first check.
                string unit = grid[e.Row, grid.ColFixed + PrjMachineMainCols.ColUnit].ToString();

                // The unit is trimmed before comparing, so ' 元 ' also counts as 元.
                if (unit.Trim().Equals("元") || unit.Trim().Equals("%"))
                {
                    if (e.Col == _colFixed + PrjMachineMainCols.ColOneTotol ||
                        e.Col == _colFixed + PrjMachineMainCols.ColTwoTotol ||
                        e.Col == _colFixed + PrjMachineMainCols.ColThreeTotol
                        )
                        e.Cancel = false;
                    if (e.Col == _colFixed + PrjMachineMainCols.ColOneNum
                        )
                        e.Cancel = true;
                }
            }
            catch (Exception)
            {
                BaseForm.ShowGridTip(grid, "没有单位，如何计算？", EnumStatusMode.Warring);
            }
        }

        /// <summary>
        /// Sets the row's price to the sum of the three fee totals and its limit price to the sum
        /// of the three limits, e.g. totals 10, 5 and 2 give a price of 17. An empty or non-numeric
        /// cell makes decimal.Parse throw, and AfterEdit catches it.
        /// </summary>
        private void CalcluateRow(BaseGrid grid, int row)
        {
            decimal dOneTotol = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColOneTotol].ToString());
            decimal dTwoTotol = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColTwoTotol].ToString());
            decimal dThreeTotol = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColThreeTotol].ToString());

            decimal dOneLimt = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit].ToString());
            decimal dTwoLimt = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit].ToString());
            decimal dThreeLimt = decimal.Parse(grid[row, grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit].ToString());

            // For unit 元, the limits are first overwritten with the totals, so both sums come out
            // equal: totals 10, 5 and 2 give 17 for both.
            if ("元".Equals(grid[row, grid.ColFixed + PrjMachineMainCols.ColUnit].ToString().Trim()))
            {
                grid[row, grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit, true] = dOneTotol;
                grid[row, grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit, true] = dTwoTotol;
                grid[row, grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit, true] = dThreeTotol;

                dOneLimt = dOneTotol;
                dTwoLimt = dTwoTotol;
                dThreeLimt = dThreeTotol;
            }

            grid[row, grid.ColFixed + PrjMachineMainCols.ColPrice] = dOneTotol + dTwoTotol + dThreeTotol;
            grid[row, grid.ColFixed + PrjMachineMainCols.ColPriceLimit] = dOneLimt + dTwoLimt + dThreeLimt;
        }


        /// <summary>
        /// Edits to a fee or a limit recompute only this row through CalcluateRow. Edits to a
        /// coefficient make the detail module recompute the sums of its own grid, and this row's
        /// price is not changed here. A failure in either path shows a warning tip instead of
        /// throwing.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {

                if (e.Col == grid.ColFixed + PrjMachineMainCols.ColOneTotol ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoTotol ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeTotol ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit ||
                    e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit)
                {
                    CalcluateRow(grid, e.Row);
                }

                if (e.Col == grid.ColFixed + PrjMachineMainCols.ColOneNum ||
                 e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoNum ||
                 e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeNum
                    )
                {
                    TheModule.m_PrjMachineDetail.ComputeMachineSum(TheModule.m_PrjMachineDetail.TheGrid);
                }
            }
            catch (Exception)
            {
                BaseForm.ShowGridTip(grid, "修改后无法计算出单价", EnumStatusMode.Warring);
            }

        }

        /// <summary>
        /// Custom-draws three kinds of cell: the row marker column, the three coefficient columns,
        /// and the fee and limit columns. Conversion failures in any block are rethrown into the
        /// outer catch, which passes them to the shared handler.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
                int colIdx = e.Col - grid.ColFixed;
                // A colIdx of -1 is the last fixed column, left of the data columns. There a blue
                // '*' marks rows whose AllowDelete is true.
                if (colIdx == -1)
                {
                    bool allowdelete = true;
                    try
                    {
                        // The cast expects a bool. A null or another type goes to the catch, which
                        // rethrows into the outer handler, so the marker is not drawn for that
                        // cell.
                        allowdelete = (bool)grid[e.Row, grid.ColFixed + PrjMachineMainCols.ColAllowDelete];
                    }
                    catch (Exception ex)
                    {
                        allowdelete = true;
                        throw ex;
                    }
                    if (allowdelete)
                    {
                        e.Text = "*";
                        e.Style = grid.Styles.Add("new");
                        e.Style.ForeColor = Color.Blue;
                    }
                }
                if (e.Col == grid.ColFixed + PrjMachineMainCols.ColOneNum ||
                                   e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoNum ||
                                   e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeNum)
                {
                    try
                    {
                        string str = grid[e.Row, e.Col].ToString();
                        double d = double.Parse(str);
                        // Values within 1e-8 of 1 count as the neutral coefficient and are drawn
                        // empty. For example, 0.999999999 is hidden while 1.01 is shown.
                        if (Math.Abs(1.0 - d) < 1.0E-08)
                            e.Text = "";
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }
                }

                if (e.Col == grid.ColFixed + PrjMachineMainCols.ColOneTotol ||
                                  e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoTotol ||
                                  e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeTotol ||
                                  e.Col == grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit ||
                                   e.Col == grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit ||
                                   e.Col == grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit)
                {
                    try
                    {
                        string str = grid[e.Row, e.Col].ToString();
                        double d = double.Parse(str);
                        // Fees and limits within 1e-8 of zero are drawn empty in the same way.
                        if (Math.Abs(d) < 1.0E-08)
                            e.Text = "";
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }
                }

            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// Runs before the grid is shown, after the base preparation. It gives the unit column a
        /// fixed drop-down and sets two decimals on the price, limit price and every coefficient,
        /// fee and limit column.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            int _Col = grid.ColFixed + PrjMachineMainCols.ColUnit;
            // 元 and % in this list are the units that OnBeforeEdit, CalcluateRow and
            // OnAfterInsertRow handle separately. 组时 and 组班 are also skipped by OnAfterInsertRow.
            grid.Cols[_Col].ComboList = "台时|台班|组时|组班|元|%";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColPrice].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColOneNum].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColOneTotol].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColOneTotolLimit].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColPriceLimit].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColThreeNum].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColThreeTotol].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColTwoNum].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColTwoTotol].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit].Format = "0.00";
        }
        /// <summary>
        /// Lets the base decide first, then replaces canDelete with the row's AllowDelete flag and
        /// shows a warning when the flag is false. If the cell does not hold a bool, the cast
        /// throws, the catch does nothing, and canDelete keeps the base's answer.
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
            bool _vs = false;
            try
            {
                _vs = (bool)grid[row, grid.ColFixed + PrjMachineMainCols.ColAllowDelete];
                if (!_vs)
                {
                    string sErr = Resource.Items["WAR_CANNOT_DELETE"];
                    BaseForm.ShowGridTip(grid, sErr, EnumStatusMode.Warring);
                }
                canDelete = _vs;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Set by OnAfterAddButtonClicked, then read and cleared by OnAfterInsertRow. As a result,
        /// only a row added through the add button gets detail rows seeded from the template table.
        /// </summary>
        private bool _isneedInsertdetail = false;

        /// <summary>
        /// If the parent tree grid has no valid current row, the base add is skipped: batchAdd is
        /// set to true and null is returned. Otherwise the detail flag is raised before the base
        /// call runs.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid,
            ref bool batchAdd, ref string GljCode)
        {
            if (grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed ||
                grid.ParentGrid.Row >= grid.ParentGrid.Rows.Count)
            {
                batchAdd = true;
                return null;
            }
            _isneedInsertdetail = true;
            return base.OnAfterAddButtonClicked(grid, ref batchAdd, ref GljCode);
        }

        /// <summary>
        /// Reused buffer that is emptied at the start of each FilterRows call.
        /// </summary>
        private StringBuilder m_Filter = new StringBuilder();
        /// <summary>
        /// Builds a DataView RowFilter from the selected tree node and the search controls.
        /// TheGrid.UserData must be a Control array holding, in this order, a ComboBox, a CheckBox
        /// that limits the view to isused=1, the search TextBox and a CheckBox that turns the
        /// search into a contains match. Otherwise the casts throw.
        /// </summary>
        private void FilterRows(BaseGrid grid)
        {
            m_Filter.Length = 0;
            Control[] ctls = (Control[])TheGrid.UserData;
            ComboBox comboBox = (ComboBox)ctls[0];
            CheckBox checkBox = (CheckBox)ctls[1];
            TextBox textBox = (TextBox)ctls[2];
            CheckBox checkBox2 = (CheckBox)ctls[3];

            // spaceId is the tree code of the parent grid's current node. Its subtree is selected
            // by prefix below.
            string spaceId = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineTreeCols.ColTreeCode].ToString();

            if (grid.ParentGrid.Row >= grid.ParentGrid.Rows.Fixed && grid.ParentGrid.Row < grid.ParentGrid.Rows.Count)
            {
                // Collects the tree IDs of every sort node whose tree code starts with spaceId,
                // which covers the node and its descendants by code. For example, 0102 matches
                // 0102, 010201 and 010203.
                string sSql = " select treeid FROM   [PriceMachinesort] "
                    + "WHERE [treecode] IN (SELECT [treecode]"
                        + "FROM   [PriceMachinesort] "
                        + " WHERE LEFT([treecode], Len('{0}')) ='{0}') ";

                sSql = string.Format(sSql, QuoteSql(spaceId));
                DataTable dtId = TheModule.ExecuteDataset(CommandType.Text, sSql).Tables[0];
                string sId = "";
                for (int i = 0; i < dtId.Rows.Count; i++)
                    sId = sId + dtId.Rows[i][0].ToString() + ",";
                // The IDs are joined with commas, and dropping the trailing comma gives a clause
                // like 'treeid in (5,12,13)'.
                sId = sId.Substring(0, sId.Length - 1);
                m_Filter.Append("treeid in (" + sId + ")");
            }


            // The trimmed search text has % and ' removed, then is matched with LIKE against
            // Spell, GljCode and Name. Without the contains box it must match the whole value;
            // with the box, 'ab' becomes '%ab%'.
            if (textBox.Text.Trim().Length > 0)
            {
                string result = textBox.Text.Trim();
                result = result.Replace("%", "").Replace("'", "");
                if (checkBox2.Checked)
                    result = "%" + result + "%";
                m_Filter.Append(" AND ( Spell LIKE '" + result + "' OR GljCode LIKE '" + result + "' OR Name LIKE '" + result + "')");
            }

            if (checkBox.Checked)
                m_Filter.Append(" AND isused=1");

            // Setting RowFilter on the first table's DefaultView replaces any earlier filter with
            // the freshly built one.
            _set.Tables[0].DefaultView.RowFilter = m_Filter.ToString();

        }
        /// <summary>
        /// Each of these control handlers rebuilds the filter from scratch using the current values
        /// of all the controls, so the order of the user's changes does not affect the result.
        /// </summary>
        public void CheckBoxBig0_CheckedChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }
        public void ComboBoxType_SelectedIndexChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public void CheckBoxSoSo_CheckedChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public void txtResult_TextChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }


        public void CheckBoxOnlyUsed_CheckedChanged(object sender, System.EventArgs e)
        {
            FilterRows(TheGrid);
        }

        /// <summary>
        /// 获得复制的数据
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            // After the base call, copies the selected rows, from TopRow to BottomRow, into a
            // DataSet whose table is a schema clone of the main table. Each row is taken from the
            // DataRowView bound to its grid row.
            base.CopyTo(ref copyToData);
            DataSet ds = new DataSet();
            DataTable dt = TheModule.m_PrjMachineMain.TheDataTable.Clone();


            ArrayList iArray = new ArrayList();
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                DataRowView drv = (DataRowView)TheGrid.Rows[i].DataSource;
                dt.ImportRow(drv.Row);
            }

            // If no rows were imported, the method returns and copyToData keeps whatever the base
            // call set.
            if (dt.Rows.Count <= 0)
                return;
            ds.Tables.Add(dt);
            copyToData = ds;
        }

        /// <summary>
        /// Pastes each copied row as a new machine. It picks a fresh dotted code, saves the main
        /// row, then duplicates the source code's detail rows under the new code. The detail copy
        /// reads the database rows of the original code, so a source code with no stored details
        /// yields no detail rows.
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);

            foreach (DataRow row in dt.Tables[0].Rows)
            {
                string gljcode = row[PrjMachineMainCols.ColGLjCode].ToString().Trim();
                string newgljcode = "";
                // A code with a dot after its first character is treated as an earlier copy. Its
                // last two characters are dropped, and the highest two-character ending among
                // codes with that prefix is incremented, e.g. JV0012.03, with JV0012.05 present,
                // gives JV0012.06.
                if (gljcode.IndexOf(".", 0) > 0)
                {
                    string sql = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceMachine where gljcode like '" + QuoteSql(gljcode.Remove(gljcode.Length - 2, 2)) + "%'";
                    object o = TheModule.ExecuteScalar(CommandType.Text, sql);
                    int number = CommonCSharp.Function.ToInt(o, -1, false);
                    number++;
                    newgljcode = gljcode.Remove(gljcode.Length - 2, 2) + number.ToString("0#");
                }
                else
                {
                    // A code without a dot gets '.NN' appended, where NN is one more than the
                    // highest ending under code + '.'. For example, JV0012 with JV0012.01 present
                    // gives JV0012.02. ToInt is given -1 as its fallback, so a fallback produces
                    // the suffix 00.
                    string sql = "select max(right(replace(gljcode,' ',''),2)) from dbo.PriceMachine where gljcode like '" + QuoteSql(gljcode) + ".%'";
                    object o = TheModule.ExecuteScalar(CommandType.Text, sql);
                    int number = CommonCSharp.Function.ToInt(o, -1, false);
                    number++;
                    newgljcode = gljcode + "." + number.ToString("0#");
                }


                row[PrjMachineMainCols.ColAllowDelete] = true;
                row[PrjMachineMainCols.ColGLjCode] = newgljcode;

                // Saves the main row with state Added before the detail insert below. This keeps
                // the new code in PriceMachine before detail rows refer to it.
                UpdateData(true, row, DataRowState.Added);

                // Copies every detail row of the source code under the new code with a single
                // INSERT…SELECT; amounts, prices, formula and type are kept unchanged.
                string sql2 = "insert into dbo.PriceMachineDetail (gljcode,detailcode,unit,price,limitprice,oldamount,newamount,changeformula,type) select '{0}',detailcode,unit,price,limitprice,oldamount,newamount,changeformula,type from dbo.PriceMachineDetail where gljcode='{1}'";
                sql2 = string.Format(sql2, QuoteSql(newgljcode), QuoteSql(gljcode));
                TheModule.ExecuteNonQuery(CommandType.Text, sql2);

            }
        }


        /// <summary>
        /// Runs the DFS price procedures in a fixed order. GS_Machine_DFS_ComputeAllPrice runs
        /// before each of the D, S and F steps, and GS_Machine_ComputeAllPrice runs last. With
        /// CommandType.Text, SQL Server runs a batch made only of a procedure name as a call to
        /// that procedure.
        /// </summary>
        public void GetMachineCode_DFSused()
        {
            try
            {
                // A failure at any step ends the sequence there, and the empty catch keeps the
                // caller from seeing it.
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_DFS_ComputeAllPrice");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_ComputeDFS_D");

                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_DFS_ComputeAllPrice");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_ComputeDFS_S");

                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_DFS_ComputeAllPrice");
                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_ComputeDFS_F");

                TheModule.ExecuteNonQuery(CommandType.Text, "dbo.GS_Machine_ComputeAllPrice");
            }
            catch (Exception)
            {
            }
        }

        public void COMM_IMPORT_MACHINE_NUM_Click(object sender, ClickEventArgs e)
        {
            ImportMachineOneNum dlgImportMaterial = new ImportMachineOneNum();
            dlgImportMaterial.TheModule = TheModule;
            if (DialogResult.OK == dlgImportMaterial.ShowDialog())
            {
                SqlParameter par = new SqlParameter("@NumSortID", SqlDbType.Int, 20,
                    ParameterDirection.Input, true,
                    20, 0, "", System.Data.DataRowVersion.Proposed,
                    dlgImportMaterial.NumSortID);
                SqlParameter[] pars ={par };

                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "[DBO].[GS_PriceMachine_ImportNum]", pars);

                TheGrid.UpdateData(true, null, null);
            }
        }

        /// <summary>
        /// Creates a machine between two adjacent selected rows of the same specification by
        /// interpolating on their numeric size; IsCanAdd decides when this command is enabled. The
        /// GG name, unit and name come from the current row, and the sizes and codes from the
        /// selection's top and bottom rows.
        /// </summary>
        public void AddMachineInterup(object sender, ClickEventArgs e)
        {
            string ggname = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGName].ToString().Trim();
            double ggnumber = CommonCSharp.Function.ToDouble(TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0, false);
            string unit = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjMachineMainCols.ColUnit].ToString() + "";
            string name = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjMachineMainCols.ColName].ToString() + "";

            int row1 = -1;
            int row2 = -1;
            CellRange cell = TheGrid.Selection;
            row1 = cell.TopRow;
            row2 = cell.BottomRow;

            double number1 = CommonCSharp.Function.ToDouble(TheGrid[row1, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0, false);
            double number2 = CommonCSharp.Function.ToDouble(TheGrid[row2, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0, false);
            string gljcode1 = TheGrid[row1, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGLjCode].ToString() + "";
            string gljcode2 = TheGrid[row2, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGLjCode].ToString() + "";

            string str = "输入 " + ggname + " 规格型号：";

            // The dialog starts with the current row's size and asks for the new size.
            DlgRationChangeModel frm = new DlgRationChangeModel(ggnumber, str);
            frm.Text = "补充机械台时";
            frm.ShowDialog();
            if (frm.DialogResult == DialogResult.OK)
            {
                double number = frm.Model;
                string gljcode = "";
                // Entering either selected size exactly ends the command without inserting
                // anything.
                if (number == number1 || number == number2)
                    return;
                // Chooses the code from which the new one is derived. With sizes descending
                // (number1 > number2): a size above number1 uses gljcode1, a size below number2
                // uses gljcode2 with its last four digits lowered by one, and a size between them
                // uses gljcode2.
                if (number1 > number2)
                {
                    if (number > number1)
                        gljcode = gljcode1;
                    if (number < number2)
                    {

                        // For example, gljcode2 JV0011 ends in 0011, so id 11 becomes 10 and gives
                        // JV0010. An ending that reads as 0, which is also ToInt's fallback here,
                        // keeps gljcode2 as it is.
                        int id = CommonCSharp.Function.ToInt((object)gljcode2.Substring(gljcode2.Length - 4), 0, false);
                        if (id == 0)
                            gljcode = gljcode2;
                        else
                        {
                            id--;
                            gljcode = gljcode2.Substring(0, gljcode2.Length - 4) + id.ToString("0###");
                        }
                    }
                    if (number > number2 & number < number1)
                        gljcode = gljcode2;
                }
                else
                {
                    // The ascending case mirrors this. Take JV0010 at size 50 and JV0011 at size
                    // 100: entering 75 uses JV0010, entering 30 lowers it to JV0009, and entering
                    // 120 uses JV0011.
                    if (number < number1)
                    {
                        int id = CommonCSharp.Function.ToInt((object)gljcode1.Substring(gljcode1.Length - 4), 0, false);
                        if (id == 0)
                            gljcode = gljcode1;
                        else
                        {
                            id--;
                            gljcode = gljcode1.Substring(0, gljcode1.Length - 4) + id.ToString("0###");
                        }
                    }
                    if (number > number2)
                        gljcode = gljcode2;
                    if (number < number2 & number > number1)
                        gljcode = gljcode1;
                }

                // Makes the code unique with an underscore suffix. JV0010 becomes JV0010_0 while
                // no suffixed code exists, and JV0010_1 once JV0010_0 does. A lowered code such as
                // JV0009 that matches nothing is used as it is.
                gljcode = getAutoGljCode(gljcode);

                // Inserts the new row and its details, reloads the grid, then moves the current
                // row to the inserted code.
                this.ComputeNum(ggname, gljcode, unit, name, number, gljcode1, gljcode2, number1, number2);
                TheGrid.UpdateData(true, null, null);
                TheGrid.Row = TheGrid.FindRow(gljcode, TheGrid.Rows.Fixed, TheGrid.ColFixed + PrjMachineMainCols.ColGLjCode, false);
            }
        }

        /// <summary>
        /// For the current row, after a Yes answer, adds a PriceMachineFirstFee record and runs
        /// GS_PriceMachineFirstFee_insert for its code, then opens the first-fee dialog modally.
        /// Only after the dialog closes are the detail grid reloaded and its sums recomputed.
        /// </summary>
        public void AddMachineCompute(object sender, ClickEventArgs e)
        {
            if (!TheGrid.IsSelectionValid()) return;
            string name = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineMainCols.ColName].ToString();
            string gljcode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineMainCols.ColGLjCode].ToString();

            DialogResult result = MessageBox.Show("是否需要计算【" + name + "】的一类费用？", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            if (result == DialogResult.No)
                return;
            string sSql = "insert into PriceMachineFirstFee(gljcode) values ('{0}') ";
            sSql = string.Format(sSql, QuoteSql(gljcode));
            TheModule.ExecuteNonQuery(CommandType.Text, sSql);
            TheModule.ExecuteNonQuery(CommandType.Text, "exec GS_PriceMachineFirstFee_insert '" + QuoteSql(gljcode) + "'");
            dlgComputeMachineFirstFee frmcomp = new dlgComputeMachineFirstFee();
            frmcomp._gljcode = gljcode;
            frmcomp.TheModule = TheModule;
            frmcomp.ShowDialog();
            TheModule.m_PrjMachineDetail.TheGrid.UpdateData(true, null, null);
            TheModule.m_PrjMachineDetail.ComputeMachineSum(TheModule.m_PrjMachineDetail.TheGrid);
        }
        /// <summary>
        /// Asks for a first-fee coefficient, defaulting to 1, and writes it into OneNum of every
        /// selected row. It then runs the DFS price procedures and reloads the grid.
        /// </summary>
        public void btnOneNum_Click(object sender, EventArgs e)
        {
            double dZoom = VbLibrary.GetInput.GetInputDouble("输入", "输入一类费用调整系数", 1);
            int row1 = -1;
            int row2 = -1;
            CellRange cell = TheGrid.Selection;
            row1 = cell.TopRow;
            row2 = cell.BottomRow;
            for (int i = row1; i <= row2; i++)
            {
                TheGrid[i, TheGrid.ColFixed + PrjMachineMainCols.ColOneNum, true] = dZoom;
            }
            GetMachineCode_DFSused();
            TheGrid.UpdateData(true, null, null);
        }

        /// <summary>
        /// Refreshes the enabled state of the commands. TheGrid.UserData2 must hold the
        /// interpolation C1Command and UserData4 the first-fee Button. Interpolation follows
        /// IsCanAdd; the first-fee and go-to-detail commands follow IsSelectionValid.
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            C1.Win.C1Command.C1Command btnAddMachineInterup = (C1.Win.C1Command.C1Command)TheGrid.UserData2;
            btnAddMachineInterup.Enabled = IsCanAdd(TheGrid);

            Button btnAddMachineCompute = ((Button)TheGrid.UserData4);
            btnAddMachineCompute.Enabled = TheGrid.IsSelectionValid();

            TheGrid.UIElement.COMM_GOTODETAIL.Enabled = TheGrid.IsSelectionValid();
        }

        //是否能补价

        private bool IsCanAdd(BaseGrid grid)
        {
            // Returns true only for a selection of exactly two adjacent rows, where TopRow and
            // BottomRow differ by 1, that share the same trimmed GG name and have nonzero numeric
            // sizes, e.g. rows 5 and 6 with sizes 50 and 100. The selection is read from TheGrid
            // and the cell values from grid.
            int row1 = -1;
            int row2 = -1;
            CellRange cell = TheGrid.Selection;
            row1 = cell.TopRow;
            row2 = cell.BottomRow;
            if (Math.Abs(row2 - row1) != 1)
                return false;
            string ggname1 = grid[row1, grid.Cols.Fixed + PrjMachineMainCols.ColGGName].ToString().Trim();
            string ggname2 = grid[row2, grid.Cols.Fixed + PrjMachineMainCols.ColGGName].ToString().Trim();

            if (!ggname1.Equals(ggname2))
                return false;

            double number1 = CommonCSharp.Function.ToDouble(grid[row1, grid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0, false);
            double number2 = CommonCSharp.Function.ToDouble(grid[row2, grid.Cols.Fixed + PrjMachineMainCols.ColGGNumeric], 0, false);

            if ((number1 == 0) || (number2 == 0))
                return false;
            else
                return true;
        }

        /// <summary>
        /// Inserts the interpolated machine and its detail rows. The new row takes the parent
        /// node's tree ID and is named name_size, e.g. name X at size 75 gives X_75, with its spell
        /// computed by dbo.FUN_GETSPELL.
        /// </summary>
        public void ComputeNum(string ggname, string gljcode, string unit, string name, double number, string gljcode1, string gljcode2, double number1, double number2)
        {
            double value = 0;


            string spaceid = name + "_" + number.ToString();

            // ToInt is given -1 as its fallback for the parent node's tree ID.
            int treeid = CommonCSharp.Function.ToInt(TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjMachineTreeCols.ColTreeID], -1, false);
            string sql = "insert into dbo.PriceMachine (treeid,gljcode,name,spell,unit,ggname,GGNumeric) "
                 + "values(" + treeid + ",'" + QuoteSql(gljcode) + "','" + QuoteSql(spaceid) + "',dbo.FUN_GETSPELL('" + QuoteSql(spaceid) + "'),'" + QuoteSql(unit) + "','" + QuoteSql(ggname) + "'," + number + ")";

            TheModule.ExecuteNonQuery(CommandType.Text, sql);

            DataTable dtds1 = DtgetDetail(gljcode1);
            DataTable dtds2 = DtgetDetail(gljcode2);


            // For each detail code present in both source machines, the amount is interpolated
            // linearly on size: value = v1 + (v1 − v2)(number − number1)/(number1 − number2). For
            // example, v1 2.0 at size 50, v2 3.0 at size 100 and size 75 give 2 + (−1)(25)/(−50) =
            // 2.5. Sizes outside the pair are extrapolated by the same formula.
            for (int i = 0; i < dtds1.Rows.Count; i++)
            {
                string code = dtds1.Rows[i]["DetailCode"].ToString();
                double oldvalue1 = CommonCSharp.Function.ToDouble(dtds1.Rows[i]["OldAmount"], 0, false);

                for (int j = 0; j < dtds2.Rows.Count; j++)
                {
                    if (code.Trim().Equals(dtds2.Rows[j]["DetailCode"].ToString().Trim()))
                    {
                        double oldvalue2 = CommonCSharp.Function.ToDouble(dtds2.Rows[j]["OldAmount"], 0, false);
                        value = oldvalue1 + (oldvalue1 - oldvalue2) * (number - number1) / ((number1 - number2));
                        string strSql = "";
                        // OldAmount and NewAmount both receive the interpolated value. Unit,
                        // price, limit price and type come from the first machine's detail row,
                        // and the formula is set to '*1'.
                        strSql = "insert into dbo.PriceMachineDetail (gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type) values('{0}','{1}','{2}',{3},{4},{5},{6},'{7}',{8})";
                        strSql = string.Format(strSql
                                             ,
                                             QuoteSql(gljcode), QuoteSql(code), QuoteSql(dtds1.Rows[i]["unit"].ToString() + ""),
                                             dtds1.Rows[i]["Price"], dtds1.Rows[i]["LimitPrice"], value, value
                                             , "*1",
                                        dtds1.Rows[i]["type"]);
                        TheModule.ExecuteNonQuery(CommandType.Text, strSql);
                        // Only the first matching detail code in the second machine is used.
                        break;
                    }
                }

            }


            // Codes found in only one source machine are copied unchanged: first those only in
            // gljcode2, then those only in gljcode1. Codes found in both were already inserted by
            // the loop above, so none is inserted twice.
            string strSql1 = "insert into dbo.PriceMachineDetail (gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type) select  '"
                        + QuoteSql(gljcode) + "',DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type from  dbo.PriceMachineDetail where gljcode ='" + QuoteSql(gljcode2) + "' AND DetailCode not in (select detailcode from  dbo.PriceMachineDetail where gljcode ='" + QuoteSql(gljcode1) + "')";
            string strSql2 = "insert into dbo.PriceMachineDetail (gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type) select  '"
                         + QuoteSql(gljcode) + "',DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type from  dbo.PriceMachineDetail where gljcode ='" + QuoteSql(gljcode1) + "' AND DetailCode not in (select detailcode from  dbo.PriceMachineDetail where gljcode ='" + QuoteSql(gljcode2) + "')";

            TheModule.ExecuteNonQuery(CommandType.Text, strSql1);
            TheModule.ExecuteNonQuery(CommandType.Text, strSql2);


        }


        /// <summary>
        /// Returns all detail rows of one machine code. ComputeNum uses them as the two
        /// interpolation sources.
        /// </summary>
        public DataTable DtgetDetail(string gljcode)
        {
            string sSql = "select gljCode,DetailCode,Unit,Price,LimitPrice,OldAmount,NewAmount,ChangeFormula,type from dbo.PriceMachineDetail where gljCode='" + QuoteSql(gljcode) + "'";
            return TheModule.ExecuteDataset(CommandType.Text, sSql).Tables[0];

        }

        /// <summary>
        /// Imports machines from table 0 of dt and their details from table 1, matched by GljCode.
        /// For each main row, ImportExportFunction.ImportRecord chooses an action using the insert
        /// command, the update command and a second insert command carrying a new JV code; it may
        /// also change ImportOption through the ref parameter. The details then follow the chosen
        /// action. Finally, machines whose tree ID is not in PriceMachineSort are moved to a sort
        /// node whose tree code has length 4.
        /// </summary>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            // Answering Yes skips rows whose price is within 1e-6 of zero. The price cell must
            // parse as a double either way.
            DialogResult dr = MessageBox.Show("是否只导入单价大于0的机械？", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question);


            ZalbeRex.Dialog.Special.ProgressBar _ImportDataProgress = new ZalbeRex.Dialog.Special.ProgressBar();
            _ImportDataProgress.SetTotal(dt.Tables[0].Rows.Count);
            _ImportDataProgress.Show();
            System.Windows.Forms.Application.DoEvents();
            foreach (DataRow row in dt.Tables[0].Rows)
            {

                _ImportDataProgress.IncreasePos(1);

                double price = double.Parse(row[PrjMachineMainCols.ColPrice].ToString());
                if (dr == DialogResult.Yes)
                {
                    if (Math.Abs(price) < 0.000001)
                        continue;
                }

                // row2 is a detached copy, since NewRow does not add it to the table. Changing its
                // code below therefore leaves the source row, and the table-1 lookup by its
                // original code, unchanged.
                DataRow row2 = dt.Tables[0].NewRow();
                for (int i = 0; i < row.ItemArray.Length; i++)
                    row2[i] = row[i];

                // The first insert and the update command are built before the code is replaced,
                // and the second insert after, all from row2. getAutoGljCode queries the database
                // for each row, so JV codes already inserted for earlier rows are counted.
                SqlCommand InsertCommand = Get_InsertCommand(row2);
                SqlCommand UpdateCommand = Get_UpdateCommand(row2);
                string gljcode = getAutoGljCode();
                row2[PrjMachineMainCols.ColGLjCode] = gljcode;
                SqlCommand InsertCommand2 = Get_InsertCommand(row2);


                object returnValue = null;
                int action = ImportExportFunction.ImportRecord(InsertCommand
                                                               , UpdateCommand, InsertCommand2, ref ImportOption, ref returnValue);


                // Detail rows are found by the original code of the source row, not by the
                // generated JV code.
                DataRow[] rowArrs = dt.Tables[1].Select("GljCode='" + QuoteSql(row[PrjMachineMainCols.ColGLjCode].ToString()) + "'");

                foreach (DataRow row3 in rowArrs)
                {
                    if (action == ImportAction.Insert)
                    {
                        InsertCommand = TheModule.m_PrjMachineDetail.Get_InsertCommand(row3);
                        ImportExportFunction.ImportRecord(InsertCommand, null, null
                                                         , ref ImportOption, ref returnValue);
                    }

                    // For Replace, each detail row is inserted when its GljCode and DetailCode
                    // pair is not yet in PriceMachineDetail, and updated otherwise.
                    if (action == ImportAction.Replace)
                    {
                        InsertCommand = TheModule.m_PrjMachineDetail.Get_InsertCommand(row3);
                        string sSql = "select count(*) from [dbo].[PriceMachineDetail] where GljCode='{0}' and DetailCode='{1}'";
                        sSql = string.Format(sSql, QuoteSql(row[PrjMachineMainCols.ColGLjCode]), QuoteSql(row3[PrjMachineDetailCols.ColDetailCode]));
                        int n = (int)TheModule.ExecuteScalar(CommandType.Text, sSql);
                        if (n == 0)
                            ImportExportFunction.ImportRecord(InsertCommand, null, null
                                                          , ref ImportOption, ref returnValue);
                        if (n > 0)
                        {
                            UpdateCommand = TheModule.m_PrjMachineDetail.Get_UpdateCommand(row3);
                            ImportExportFunction.ImportRecord(UpdateCommand, null, null
                                , ref ImportOption, ref returnValue);
                        }


                    }

                    // For New, the main row was stored under the generated code, so each detail
                    // row is moved to that code before it is inserted.
                    if (action == ImportAction.New)
                    {
                        row3[PrjMachineDetailCols.ColGLjCode] = gljcode;
                        InsertCommand = TheModule.m_PrjMachineDetail.Get_InsertCommand(row3);
                        ImportExportFunction.ImportRecord(InsertCommand, null, null
                                                          , ref ImportOption, ref returnValue);
                    }


                }

                // Handled detail rows are removed from table 1 once the main row is processed.
                // Details of machines skipped by the price check stay in the table.
                foreach (DataRow row3 in rowArrs)
                    dt.Tables[1].Rows.Remove(row3);
            }

            // Moves every machine whose tree ID has no PriceMachineSort node to a node whose tree
            // code has length 4. When several such nodes exist, @id ends up holding one of them.
            string sSql1 = @" declare @id int select @id=treeid from  dbo.PriceMachineSort where len(treecode)=4 update PriceMachine set treeid=@id where treeid not in (select Treeid from dbo.PriceMachineSort) ";
            TheModule.ExecuteNonQuery(CommandType.Text, sSql1);

            _ImportDataProgress.Close();
            return true;

        }

        /// <summary>
        /// Returns two result sets: the main rows from GS_Machine_Select called with an empty
        /// argument, and every PriceMachineDetail row with an empty Name column. Both are read from
        /// exportDb, or from the current database when exportDb is null or blank.
        /// </summary>
        public override DataSet ExportFile(string exportDb)
        {
            string dbName = TheModule.Connection.Database;
            try
            {
                string sql = "exec {0}.dbo.GS_Machine_Select '';SELECT M.[GljCode],M.[DetailCode],'' as Name,M.BultNumber,M.[Unit],M.[Price],M.[LimitPrice],M.[OldAmount],M.[ChangeFormula],M.[NewAmount],M.[Type] FROM {0}.[dbo].[PriceMachineDetail] AS M";


                //如果传入备份的数据库名为空，那么久导出现有数据库的定额信息
                string sDb = "";
                if (exportDb != null && exportDb.Trim().Length > 0)
                    sDb = exportDb;
                else
                    sDb = TheModule.Connection.Database;
                sql = string.Format(sql, sDb);
                DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql);
                return ds;
            }
            finally
            {
            }
        }


        /// <summary>
        /// Runs after a row is inserted. If the add button raised the flag, it seeds detail rows
        /// for the new code from sdfoundation.dbo.GljmachineDetailInsert, limited to the current
        /// ration sort and type 3 or lower. Prices come from whichever of PriceManual,
        /// PriceMaterial and PriceMachine holds each detail code. The flag is cleared on every
        /// path.
        /// </summary>
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            if (_isneedInsertdetail)
            {

                string unit = row[PrjMachineMainCols.ColUnit].ToString().Trim();
                // Units 组时, 组班, 元 and % get no seeded detail rows.
                if (unit.Equals("组时") || unit.Equals("组班") || unit.Equals("元") || unit.Equals("%"))
                {

                    _isneedInsertdetail = false;
                    return;
                }


                // Prices of items in unit t are divided by 1000, and a limit price of 0 falls back
                // to the price. For example, 5000 per t with a limit of 0 gives 5 for both.
                // Amounts start at 0 and the formula at '*1'.
                string sql = "insert into dbo.pricemachinedetail ( gljcode,detailcode,unit,price,limitprice,oldamount,newamount,ChangeFormula ,type) select  '{0}' as gljcode,A.detailcode,A.unit, case B.unit when  't' then B.price/1000 else B.price end as price , case B.unit when  't' then  case B.limitprice when 0 then B.price/1000 else B.limitprice/1000 end else case B.limitprice when 0  then B.price else B.limitprice end end as limitprice , 0 as oldamount,0 as newamount ,'*1' as formula,  A.Type  from sdfoundation.dbo.GljmachineDetailInsert  A ,(  select gljcode ,price,limitprice,unit from dbo.PriceManual  union select gljcode ,price,limitprice,unit from dbo.PriceMaterial  union select gljcode ,price,limitprice,unit from dbo.PriceMachine) B  where A.rationsort={1} and A.Type<=3  and A.detailcode=B.gljcode";

                sql = string.Format(sql, QuoteSql(row[PrjMachineMainCols.ColGLjCode].ToString()), TheGlobalRationSort.ID);
                TheModule.ExecuteNonQuery(CommandType.Text, sql);

            }
            _isneedInsertdetail = false;
        }

        /// <summary>
        /// After the base handling, opens dlgGljMate without blocking, for the current row's code
        /// and name. It receives the list from the step-foundation module and the price from the
        /// price-foundation module.
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            Object gljcode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineMainCols.ColGLjCode];
            string name = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineMainCols.ColName].ToString();
            dlgGljMate frm = new dlgGljMate(TheModule.m_PrjStepFundation.GetListInGlj(gljcode),
                TheModule.m_prjPriceFoundation.GetSelPrice(gljcode), TheModule, name);
            frm.Show();
        }

        /// <summary>
        /// Builds a list of type-1 detail codes that are machines priced in 元, each with an
        /// operator and a factor, and shows it in dlgMachineOnNum for the current machine. After
        /// the dialog closes, it reloads the grid, runs the DFS procedures and restores the current
        /// row.
        /// </summary>
        public void COMM_MACHINESpecial_NUM_Click(object sender, ClickEventArgs e)
        {
            #region
            if (TheGrid.IsSelectionValid())
            {

                int rowOld = TheGrid.Row;

                // Machines in 元 are grouped by name: 拆 gives group 0, 折 1, 修 2, 辅 3, and a name
                // with none of these gives 0. Groups 1 to 3 get operator {1}, the rest '*'. The
                // factor is {0} for group 1, {2} for group 2, 1.03 for group 3 and 1 otherwise,
                // cast to four decimals, and rows are sorted by factor.
                string sql = "select A.detailcode,B.Name, case B.b  when  1 then  '{1}' when 2 then '{1}' when 3 then '{1}' else '*'  end as type,  "
                    + "cast(case B.b  when  1 then   {0}  when 2 then {2} when 3 then 1.03 else 1   end  as decimal(18,4)) as Num "
                    + "from (select distinct detailcode as detailcode from  dbo.PriceMachineDetail where type=1) A,  "
                    + "(select gljcode, Name ,0 as b  from dbo.PriceMachine where unit='元' and name like'%拆%'  "
                    + "union select gljcode, Name ,1 as b  from dbo.PriceMachine where unit='元' and name like'%折%'  "
                    + "union select gljcode, Name ,2 as b  from dbo.PriceMachine where unit='元' and name like'%修%'  "
                    + "union select gljcode, Name ,3 as b  from dbo.PriceMachine where unit='元' and name like'%辅%'  "
                    + "union select gljcode, Name ,0 as b  from dbo.PriceMachine where unit='元' and  name not like'%修%' and  name not like'%折%' and  name not like'%辅%'  and   name not like'%拆%'  "
                    + ")B  where A.detailcode=B.GljCode order by Num";


                // The three format arguments (group-1 factor, operator, group-2 factor) depend on
                // RationSortID. For example, 81000 gives 0.87, '*' and 0.91, and any ID not listed
                // gets 1.15, '/' and 1.11.
                if (TheModule.m_PrjProperty.RationSortID == 1 || TheModule.m_PrjProperty.RationSortID == 50 || TheModule.m_PrjProperty.RationSortID == 100 ||
                    TheModule.m_PrjProperty.RationSortID == 200)
                    sql = string.Format(sql, 1.17, "/", 1.11);
                else if (TheModule.m_PrjProperty.RationSortID == 90004)
                    sql = string.Format(sql, 1.17, "/", 1.11);
                else if (TheModule.m_PrjProperty.RationSortID == 81000)
                    sql = string.Format(sql, 0.87, "*", 0.91);
                else if (TheModule.m_PrjProperty.RationSortID == 83000)
                    sql = string.Format(sql, 1.17, "/", 1.17);
                else if (TheModule.m_PrjProperty.RationSortID == 86000)
                    sql = string.Format(sql, 1.1, "/", 1.1);
                else if (TheModule.m_PrjProperty.RationSortID == 90002)
                    sql = string.Format(sql, 1.1, "/", 1.1);
                else if (TheModule.m_PrjProperty.RationSortID == 85000)
                    sql = string.Format(sql, 1.15, "/", 1.11);
                else if (TheModule.m_PrjProperty.RationSortID == 90023)
                    sql = string.Format(sql, 1.17, "/", 1.11);
                else if (TheModule.m_PrjProperty.RationSortID == 20091)
                    sql = string.Format(sql, 1.15, "/", 1.11);
                else if (TheModule.m_PrjProperty.RationSortID == 84000)
                    sql = string.Format(sql, 1.15, "/", 1.11);
                else if (TheModule.m_PrjProperty.RationSortID == 90019)
                    sql = string.Format(sql, 1.17, "/", 1.11);
                else
                    sql = string.Format(sql, 1.15, "/", 1.11);

                DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];

                string selgljcode = TheGrid[TheGrid.Row, TheGrid.Cols.Fixed + PrjMachineMainCols.ColGLjCode].ToString();
                dlgMachineOnNum dlg = new dlgMachineOnNum(dt, selgljcode, TheModule);
                dlg.ShowDialog();
                TheGrid.UpdateData(true, null, null);
                GetMachineCode_DFSused();
                // Restores the row that was current before the reload.
                TheGrid.Row = rowOld;
            }
            #endregion
        }



    }

}
