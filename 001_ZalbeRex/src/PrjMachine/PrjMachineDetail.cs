/*
 * Edits the detail rows of the machine selected in a parent grid, and rolls those rows up into the
 * parent machine's category totals and prices. When the parent selection moves, the grid reloads
 * by the parent's code, using stored-procedure commands built here. Cell drawing, edit guards and
 * row mapping shape what the user sees and may change. Each edit, insert or delete ends in
 * ComputeMachineSum, which writes budget and limit totals back into the parent row. Menu handlers
 * expand or replace a detail on the server and then reload, and the navigation helpers switch the
 * item form to the page that holds a given detail or machine.
 */
using System;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;

using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

using CustomFormula;
using ZalbeRex.Dialog.DlgInsertDetail;
using ZalbeRex.Function;
using ZalbeRex.Static;
using ZalbeRex.PrjManualCal;

using ZalbeRex.PrjMaterialCal;
using ZalbeRex.PrjDfShui;

namespace ZalbeRex.PrjMachine
{
    /// <summary>
    /// Child-grid handler for the detail rows under the current parent machine row; m_Connection,
    /// TheGrid, TheModule and TheItemForm come from the base class, which calls the overrides
    /// below.
    /// </summary>
    public class PrjMachineDetail : PrjDataAccess
    {
        public PrjMachineDetail()
        {
            // Pipe-separated, one entry per grid column, eleven entries in all; it is stored
            // through the base setter and returned by the getter override unless the parent unit
            // calls for the belt-number caption.
            GridCaption = "GLjCode|代号|名称|xxxx|单位|预算单价|基价|定额数量|调整公式|计算数量|类别";
        }

        public override int DataColFrozen
        {
            get { return 2; }
        }

        public override string GridCaption
        {
            get
            {
                //解决问题：机械在填写皮带编号列，为了解决这个问题，特别增加了一列-皮带编号列,有点勉强
                if (TheGrid.ParentGrid.IsSelectionValid())
                {
                    // Column constants are relative to the first data column, so ColFixed is added
                    // on every access; this reads the unit of the selected parent machine row.
                    string strUnit =
                        TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjMachineMainCols.ColUnit].ToString().Trim();
                    // Only the two group-time units rename the fourth column to the belt-number
                    // title; any other unit, or no valid parent selection, falls back to the
                    // caption set in the constructor.
                    if (strUnit.Equals("组时") || strUnit.Equals("组班"))
                        return "GLjCode|代号|名称|皮带编号|单位|预算单价|基价|定额数量|调整公式|计算数量|类别";
                }

                return base.GridCaption;
            }
        }

        /// <summary>
        /// Builds but does not run a stored-procedure command on the shared connection;
        /// ParameterDefine turns the given row into the parameter set, added in array order.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand myCommand = new SqlCommand();
            myCommand.Connection = m_Connection;
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = @"GS_MachineDetail_SelectAllWMachineCodeLogic";

            SqlParameter[] paraArr = ParameterDefine.get_SELECT_MACHINEDETAIL(row);

            for (int i = 0; i < paraArr.Length; i++)
                myCommand.Parameters.Add(paraArr[i]);

            return myCommand;
        }

        /// <summary>
        /// Same construction as the select command, with the delete procedure and its own parameter
        /// set for the row.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand myCommand = new SqlCommand();
            myCommand.Connection = m_Connection;
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = @"dbo.GS_MachineDetail_Delete";

            SqlParameter[] paraArr = ParameterDefine.get_DELETE_MACHINEDETAIL(row);

            for (int i = 0; i < paraArr.Length; i++)
                myCommand.Parameters.Add(paraArr[i]);

            return myCommand;
        }

        /// <summary>
        /// Same construction as the select command, with the update procedure and the parameter set
        /// ParameterDefine builds for an update.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand myCommand = new SqlCommand();
            myCommand.Connection = m_Connection;
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = @"dbo.GS_MachineDetail_Update";

            SqlParameter[] paraArr = ParameterDefine.get_UPDATE_MACHINEDETAIL(row);

            for (int i = 0; i < paraArr.Length; i++)
                myCommand.Parameters.Add(paraArr[i]);

            return myCommand;
        }

        /// <summary>
        /// Same construction as the select command, with the insert procedure and its insert
        /// parameter set.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand myCommand = new SqlCommand();
            myCommand.Connection = m_Connection;
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = @"dbo.GS_MachineDetail_Insert";

            SqlParameter[] paraArr = ParameterDefine.get_INSERT_MACHINEDETAIL(row);

            for (int i = 0; i < paraArr.Length; i++)
                myCommand.Parameters.Add(paraArr[i]);

            return myCommand;
        }

        #region 实现BaseGrid基类中的抽象方法

        /// <summary>
        /// Reloads this detail grid whenever the parent selection moves, filtering by the parent
        /// row's machine code.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            //加上条件判断,防止焦点发生变化的整个过程中，该代码被执行两次
            if (TheGrid.isFresh)
                return;

            // A null parent grid, a header row or an index past the last row leaves the details
            // currently shown in place.
            if (grid == null)
            {
                return;
            }
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
            {
                return;
            }

            // Rows.Fixed header rows come first, so only indexes from Rows.Fixed to Rows.Count - 1
            // reach this point.
            Row row = grid.Rows[grid.Row];
            // The parent's GLjCode cell is passed to UpdateData as the key; any failure goes to
            // the shared handler and is not thrown back into the selection event.
            try
            {
                //自动刷新
                this.TheGrid.UpdateData(true, row[grid.ColFixed + PrjMachineMainCols.ColGLjCode], null);
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }

        /// <summary>
        /// Opens the insert dialog to pick new detail rows for the selected parent machine and
        /// returns the picked table, or null on cancel or when no parent row is selected; batchAdd
        /// is set to true on every path, while GljCode is filled only after the parent row passes
        /// the check.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            batchAdd = true;
            // Example: with one fixed row and Rows.Count 5, parent rows 1 to 4 pass and anything
            // else returns null before the dialog opens.
            if (grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed ||
              grid.ParentGrid.Row > grid.ParentGrid.Rows.Count - 1)//选中最后一行时，上面条件不成立
            {
                return null;
            }

            //点击确定后，将选中的行插入到Grid中
            GljCode = grid.ParentGrid[grid.ParentGrid.Row,
                   grid.ParentGrid.ColFixed + PrjMachineMainCols.ColGLjCode].ToString();

            // Every setting the dialog reads is assigned on each call, including an empty unitCode
            // when this grid has no valid selection.
            DlgInsertDetail frmAddNew = DlgInsertDetail.TheDialog;
            frmAddNew.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;
            frmAddNew.Name = "机械";

            //取得单位
            if (grid.IsSelectionValid())
            {
                // The unit of the current detail row, not the parent's unit, is passed to the
                // dialog.
                frmAddNew.unitCode =
                    grid[grid.Row, grid.ColFixed + PrjMachineDetailCols.ColUnit].ToString();
            }
            else
            {
                frmAddNew.unitCode = "";
            }
            frmAddNew._isMachine = true;  //表示添加的是机械明细


            // Lookup description handed to the dialog as it stands: the parent code, the
            // PriceMachineDetail table with its gljcode and detailcode columns, and the flag
            // values shown.
            StructForSelect sfs = new StructForSelect();
            sfs.gljCode = GljCode;
            sfs.selfTableGlJcode = "gljcode";
            sfs.ISZero = 0;
            sfs.ISLike = 1;
            sfs.TableName = "PriceMachineDetail";
            sfs.SelectType = 1;
            sfs.TableColGlj = "detailcode";
            sfs.SelWhere = null;
            frmAddNew.SelectFlag = sfs;

            frmAddNew.TheModule = this.TheModule;
            frmAddNew.ShowDialog();

            // DialogResult is read after ShowDialog returns; only OK hands back the picked table.
            if (frmAddNew.DialogResult == DialogResult.OK)
                return frmAddNew.TheSelectedTable;
            else
                return null;
        }

        /// <summary>
        /// Copies one source DataRow into a grid row, converting material quantities stored per
        /// tonne to per kilogram first; the DataRow itself is changed, so its table holds the kg
        /// values afterwards.
        /// </summary>
        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                if (_row["单位"] != null)
                {
                    // Example: a material at 1200 per t with quantity 0.5 becomes 1.2 per kg and
                    // quantity 500, so price times quantity stays 600.
                    if (_row["单位"].ToString().Trim().ToLower().Equals("t"))
                    {
                        //人材机明细库中存储量用t做单位：需要转换
                        if (GljType.Meterial.Equals(_row["GljType"]))
                        {
                            _row["单位"] = "kg";
                            _row["预算单价"] = CommonCSharp.Function.Div(_row["预算单价"], 1000);
                            _row["基价"] = CommonCSharp.Function.Div(_row["基价"], 1000);
                            _row["数量"] = CommonCSharp.Function.Multi(_row["数量"], 1000);
                        }
                    }
                }

                gridRow[colFixed + PrjMachineDetailCols.ColGLjCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjMachineDetailCols.ColDetailCode] = _row["代号"];
                gridRow[colFixed + PrjMachineDetailCols.ColName] = _row["名称"];
                gridRow[colFixed + PrjMachineDetailCols.ColUnit] = _row["单位"];
                gridRow[colFixed + PrjMachineDetailCols.ColPrice] = _row["预算单价"];
                gridRow[colFixed + PrjMachineDetailCols.ColLimitPrice] = _row["基价"];
                // The original quantity is kept apart as the base that the adjust formula works
                // on.
                gridRow[colFixed + PrjMachineDetailCols.ColOldAmount] = _row["数量"];

                // A row in 元 with type 0, the type that OnDrawOwnerCell labels as a machine group,
                // is stored as a first-category fee; every other row keeps its own type.
                if ("元".Equals(_row["单位"]) && 0.Equals(_row["类型"]))
                    gridRow[colFixed + PrjMachineDetailCols.ColType] = FeeKindDefine.OneFee;
                else
                    gridRow[colFixed + PrjMachineDetailCols.ColType] = _row["类型"];

                // New rows start with the identity formula *1 and a new quantity equal to the
                // original, so the factor stays 1 until the user edits either cell.
                gridRow[colFixed + PrjMachineDetailCols.ColChangeFormula] = "*1";
                gridRow[colFixed + PrjMachineDetailCols.ColNewAmount] = _row["数量"];
            }
            catch (Exception ex)
            {
                // An exception here leaves in place whatever cells were already written for this
                // row.
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }

        /// <summary>
        /// Changes only the text drawn for a cell; the stored cell values stay as they are.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                base.OnDrawOwnerCell(grid, e);

                // Out-of-range rows and columns are drawn as the base left them.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                if (e.Col == grid.ColFixed + PrjMachineDetailCols.ColChangeFormula)
                {
                    string s = grid[e.Row, e.Col].ToString();
                    // Both *1 and 1 mean no adjustment, so such formulas are drawn blank.
                    if (s.Equals("*1") || s.Equals("1"))
                        e.Text = "";
                }

                // Type 0 is drawn with the machine-group label in place of the DataMap text.
                if (e.Col == grid.ColFixed + PrjMachineDetailCols.ColType &&
                    grid[e.Row, e.Col].Equals(0))
                {
                    e.Text = "机械组";
                }

                // A detail code of XXXX is drawn with the first-category fee name in the name
                // column.
                if (e.Col == grid.ColFixed + PrjMachineDetailCols.ColName &&
                    grid[e.Row, grid.ColFixed + PrjMachineDetailCols.ColDetailCode].Equals("XXXX"))
                {
                    e.Text = "一类费用";
                }
            }
            catch (Exception)
            {
            }
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // The DataMap turns the stored type numbers into fee-kind names for display and for
            // the type editor.
            grid.Cols[grid.ColFixed + PrjMachineDetailCols.ColType].DataMap = FetchFeeSort.TheFeeKindDefine.dic;
            grid.Cols[grid.ColFixed + PrjMachineDetailCols.ColType].TextAlign = TextAlignEnum.LeftCenter;
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // The base check runs first; the rules below can only add a cancel on top of it.
            base.OnBeforeEdit(grid, e);
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            if (e.Col < 0 || e.Col >= grid.Cols.Count)
                return;

            int _colFlag = grid.ColFixed;
            // Only four columns can be edited: adjust formula, new quantity, belt number and type;
            // every other column is read-only.
            if (e.Col != _colFlag + PrjMachineDetailCols.ColChangeFormula
                && e.Col != _colFlag + PrjMachineDetailCols.ColNewAmount
                && e.Col != _colFlag + PrjMachineDetailCols.ColbeltNumber
                && e.Col != _colFlag + PrjMachineDetailCols.ColType)
                e.Cancel = true;

            // The type of a type-0 machine-group row is locked, so such a row cannot be turned
            // into a plain fee row.
            if (e.Col == grid.ColFixed + PrjMachineDetailCols.ColType &&
                grid[e.Row, e.Col].Equals(0))
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// The row argument is not read; the branch depends only on how many data rows remain after
        /// the delete.
        /// </summary>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            //删除行
            if (grid.Rows.Count <= grid.Rows.Fixed) //如果删除的是最后一行,则父表对应字段设为0,否则做次父表纪计算	
            {
                // The limit category totals and the overall limit price are all set to 0.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColOneTotol, true] = 0;
                // Each write passes true as the third indexer argument, as every parent write in
                // ComputeMachineSum does.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColTwoTotol, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColThreeTotol, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColPrice, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColOneTotolLimit, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit, true] = 0;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColPriceLimit, true] = 0;
                return;
            }

            // With rows left, the parent is recomputed; a parent in 元 or % is skipped inside
            // ComputeMachineSum and keeps its old totals.
            ComputeMachineSum(grid);
        }

        //插入当前编辑行
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
        }

        //插入多行后的计算工作
        public override void OnAfterInsertRowsForCompute(BaseGrid grid)
        {
            // The base step runs first, and the sums are then computed from the rows as they stand
            // after it.
            base.OnAfterInsertRowsForCompute(grid);
            ComputeMachineSum(grid);
        }
        #endregion

        #region  私有函数-动态计算机械费用相关
        //将值转换为SQL字符串常量中可安全使用的文本
        private static string SqlText(object value)
        {
            // Null becomes an empty string and each single quote is doubled, so a'b becomes a''b
            // and the value stays inside its quoted SQL literal.
            if (value == null)
                return "";
            return value.ToString().Replace("'", "''");
        }

        //取得机械定额中一类,二类,三类费用预算价格及限价
        private void GetMachinePrice(string machineCode, ref double oneFee,
            ref double twoFee, ref double threeFee, bool IsLimit)
        {

            // Declared outside the try so the finally block can close the reader on every path.
            SqlDataReader sdReader = null;
            try
            {
                string sqlGetArg = null;
                // IsLimit picks the limit columns or the budget columns; both queries return them
                // in the same category order, so reader indexes 0, 1 and 2 map to the same fees.
                if (IsLimit)
                    sqlGetArg = "SELECT OneTotolLimit, TwoTotolLimit, ThreeTotolLimit FROM DBO.PRICEMACHINE WHERE GLJCODE='{0}'";
                else
                    sqlGetArg = "SELECT OneTotol, TwoTotol, ThreeTotol FROM DBO.PRICEMACHINE WHERE GLJCODE='{0}'";

                sqlGetArg = string.Format(sqlGetArg, SqlText(machineCode));

                sdReader = this.TheModule.ExecuteReader(CommandType.Text, sqlGetArg);

                // Only the first matching PRICEMACHINE row is read; an unknown code yields three
                // zeros.
                if (sdReader.Read())
                {
                    oneFee = CommonCSharp.Function.ToDouble(sdReader[0], false);
                    twoFee = CommonCSharp.Function.ToDouble(sdReader[1], false);
                    threeFee = CommonCSharp.Function.ToDouble(sdReader[2], false);
                }
                else
                {
                    oneFee = 0;
                    twoFee = 0;
                    threeFee = 0;
                }
            }
            catch (System.Exception ex)
            {
                // On error the ref values keep what the caller passed in, which in
                // ComputeMachineSum is 0.0.
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            finally
            {
                if (sdReader != null)
                    sdReader.Close();
            }
        }

        //在父Grid中修改对应字段为当前行的合计值
        private void DoWithRowSelfAfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Keeps the adjust formula and the new quantity consistent: editing one recomputes the
            // other from the original quantity.
            int _colOldNum = grid.ColFixed + PrjMachineDetailCols.ColOldAmount;
            int _colChange = grid.ColFixed + PrjMachineDetailCols.ColChangeFormula;
            int _colNewNum = grid.ColFixed + PrjMachineDetailCols.ColNewAmount;
            try
            {
                //修正公式转换为因子
                double oldTotol = double.Parse(grid[e.Row, _colOldNum].ToString());
                // The formula text is read before the edited column is known, as it serves both
                // branches.
                string strFromula = grid[e.Row, _colChange].ToString();
                // double.Parse throws on a blank or non-numeric cell, which sends the edit to the
                // handler and leaves the paired cell unchanged.
                double newTotol = double.Parse(grid[e.Row, _colNewNum].ToString());

                //修正值
                if (e.Col == _colChange)
                {
                    //计算合计
                    string strFormula = oldTotol.ToString();
                    // A formula that starts with an operator is appended to the base; otherwise it
                    // is treated as a multiplier. Example: base 2.5 with 1.2 gives 2.5*1.2 = 3.0,
                    // and with -0.5 gives 2.5-0.5 = 2.0.
                    if (strFromula.StartsWith("/") || strFromula.StartsWith("*") ||
                        strFromula.StartsWith("+") || strFromula.StartsWith("-"))
                        strFormula = strFormula + strFromula;
                    else
                        strFormula = strFormula + "*" + strFromula;
                    // The result is rounded to two decimals before being written as the new
                    // quantity.
                    newTotol = Math.Round(CalcluteNormalExpress.Calclute(strFormula), 2);
                    grid[e.Row, _colNewNum, true] = newTotol;
                }

                //合计值反过来修正公式
                if (e.Col == _colNewNum)
                {
                    // Reverse direction: base 4 with new quantity 5 gives factor 1.25, stored as
                    // *1.25 after rounding to four places; with base 0 no factor can reach the
                    // value, so +5 is stored instead.
                    if (0.0 != oldTotol)
                    {
                        double factor = Math.Round(newTotol / oldTotol, 4);
                        grid[e.Row, _colChange, true] = "*" + factor.ToString();
                    }
                    else
                    {
                        grid[e.Row, _colChange, true] = "+" + newTotol.ToString();
                    }
                }
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
        }

        /// <summary>
        /// 在子表本列添加,删除及修改时触发函数
        /// 根据本表累积对父表对应字段进行更新
        /// 在1,2,3,以及单价列触发
        /// </summary>
        /// <param name="grid"></param>
        public void ComputeMachineSum(BaseGrid grid)
        {
            try
            {
                // One accumulator per fee category; the limit pass resets them before reuse.
                double oneTotol = 0.0;
                double twoTotol = 0.0;
                double threeTotol = 0.0;

                // Nothing is written when either grid has no rows.
                if (grid.Rows.Count <= 0 || grid.ParentGrid.Rows.Count <= 0)
                    return;
                // Parents whose unit is 元 or % keep their totals untouched; the same two units
                // disable the add button in UpdateCommandsStatus.
                if ("元".Equals(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.ColFixed + PrjMachineMainCols.ColUnit].ToString().Trim()))
                    return;
                if ("%".Equals(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.ColFixed + PrjMachineMainCols.ColUnit].ToString().Trim()))
                    return;

                //计算单价
                for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
                {
                    // int.Parse and double.Parse throw on a blank cell; the empty catch at the end
                    // then stops the update, keeping any parent cells already written.
                    string strType = grid[i, grid.ColFixed + PrjMachineDetailCols.ColType].ToString();
                    int iType = int.Parse(strType);
                    double dblAmount = double.Parse(grid[i, grid.ColFixed +
                        PrjMachineDetailCols.ColNewAmount].ToString());
                    double dblPrice = double.Parse(grid[i, grid.ColFixed +
                        PrjMachineDetailCols.ColPrice].ToString());

                    //一般费用以外的其他费用
                    if (FeeKindDefine.Machine == iType)
                    {
                        //取得机械定额中一类,二类,三类费用预算价格
                        double oneFee = 0.0, twoFee = 0.0, threeFee = 0.0;
                        // A nested machine row adds its quantity times each of that machine's
                        // category totals from PRICEMACHINE, so its cost is spread over all three
                        // categories.
                        GetMachinePrice(grid[i, grid.ColFixed + PrjMachineDetailCols.ColDetailCode].ToString(),
                            ref oneFee, ref twoFee, ref threeFee, false);

                        oneTotol += dblAmount * oneFee;
                        twoTotol += dblAmount * twoFee;
                        threeTotol += dblAmount * threeFee;
                    }

                    // A plain row adds quantity times budget price to the category matching its
                    // type; for example a TwoFee row with quantity 3 and price 10 adds 30 to
                    // twoTotol.
                    if (FeeKindDefine.OneFee == iType)
                        oneTotol += dblAmount * dblPrice;
                    if (FeeKindDefine.TwoFee == iType)
                        twoTotol += dblAmount * dblPrice;
                    if (FeeKindDefine.ThreeFee == iType)
                        threeTotol += dblAmount * dblPrice;
                }
                // Each category sum is scaled by its own factor from the parent row; for example
                // oneTotol 40 with a ColOneNum of 1.5 becomes 60.
                double dblWorkingAmount = double.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneNum].ToString());
                double dblProduceAmount = double.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoNum].ToString());
                double dbltransportAmount = double.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeNum].ToString());
                oneTotol = oneTotol * dblWorkingAmount;
                twoTotol = twoTotol * dblProduceAmount;
                threeTotol = threeTotol * dbltransportAmount;

                // The parent's budget category totals are written here, and ColPrice receives
                // their sum.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColOneTotol, true] = oneTotol;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColTwoTotol, true] = twoTotol;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColThreeTotol, true] = threeTotol;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColPrice, true] = oneTotol
                    + twoTotol + threeTotol;

                //计算限价
                oneTotol = 0.0;
                twoTotol = 0.0;
                threeTotol = 0.0;
                // The limit pass follows the same rules, using ColLimitPrice for plain rows and
                // the limit columns of PRICEMACHINE for nested machines.
                for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
                {
                    string strType = grid[i, grid.ColFixed + PrjMachineDetailCols.ColType].ToString();
                    int iType = int.Parse(strType);
                    double dblAmount = double.Parse(grid[i, grid.ColFixed +
                        PrjMachineDetailCols.ColNewAmount].ToString());
                    double dblLimitPrice = double.Parse(grid[i, grid.ColFixed +
                                            PrjMachineDetailCols.ColLimitPrice].ToString());

                    //一类费用以外的其他费用
                    if (FeeKindDefine.Machine == iType)
                    {
                        //取得机械定额中一类,二类,三类费用限价
                        double dblOneFee = 0.0, dblTwoFee = 0.0, dblThreeFee = 0.0;
                        GetMachinePrice(grid[i, grid.ColFixed + PrjMachineDetailCols.ColDetailCode].ToString(),
                            ref dblOneFee, ref dblTwoFee, ref dblThreeFee, true);

                        oneTotol += dblAmount * dblOneFee;
                        twoTotol += dblAmount * dblTwoFee;
                        threeTotol += dblAmount * dblThreeFee;
                    }

                    if (FeeKindDefine.OneFee == iType)
                        oneTotol += dblAmount * dblLimitPrice;
                    if (FeeKindDefine.TwoFee == iType)
                        twoTotol += dblAmount * dblLimitPrice;
                    if (FeeKindDefine.ThreeFee == iType)
                        threeTotol += dblAmount * dblLimitPrice;
                }

                double dblWorkingAmount1 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColOneNum].ToString());
                double dblProduceAmount1 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColTwoNum].ToString());
                double dbltransportAmount1 = double.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.Cols.Fixed + PrjMachineMainCols.ColThreeNum].ToString());
                // The limit category sums are scaled by the parent factors in the same way as the
                // budget pass.
                oneTotol = oneTotol * dblWorkingAmount;
                twoTotol = twoTotol * dblProduceAmount;
                threeTotol = threeTotol * dbltransportAmount;

                // Results go to the parent's limit columns, and ColPriceLimit receives their sum.
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColOneTotolLimit, true] = oneTotol;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColTwoTotolLimit, true] = twoTotol;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColThreeTotolLimit, true] = threeTotol;
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjMachineMainCols.ColPriceLimit, true] = oneTotol
                    + twoTotol + threeTotol;
            }
            catch (System.Exception)
            {
            }
        }

        #endregion

        //编辑本表后
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                //显示计算的结果
                int _colFlag = grid.ColFixed;
                // Only formula, new quantity and type edits trigger recomputation. The row's
                // formula and quantity pair is settled first, because ComputeMachineSum reads
                // ColNewAmount.
                if (e.Col == _colFlag + PrjMachineDetailCols.ColChangeFormula ||
                    e.Col == _colFlag + PrjMachineDetailCols.ColNewAmount ||
                    e.Col == _colFlag + PrjMachineDetailCols.ColType)
                {
                    DoWithRowSelfAfterEdit(grid, e);
                    ComputeMachineSum(grid);
                }
            }
            catch (System.Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        //机械明细替换为其组成明细
        public void M2Detail_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            // Without a valid current detail row the command does nothing.
            if (!TheGrid.IsSelectionValid())
                return;
            // Button2 of a YesNo box is No, so pressing Enter cancels the replacement.
            if (DialogResult.Yes == MessageBox.Show("是否替换机械明细？替换后将无法撤销！", "提示",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2))
            {
                // The parent code and the detail code of the current row are passed to the stored
                // procedure as positional arguments.
                object temp1 = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColGLjCode];
                object temp2 = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode];
                this.TheModule.ExecuteNonQuery("Gs_MachineDetail_Machine2Detail", temp1, temp2);
                TheGrid.UpdateData(true, null, null);

                //刷新父表的相应数据
                TheGrid.UpdateData(true, null, null);
                // The parent row index is saved and restored so the same parent machine stays
                // selected after its grid reloads.
                int oldrow = TheGrid.ParentGrid.Row;
                TheGrid.ParentGrid.UpdateData(true, null, null);
                TheGrid.ParentGrid.Row = oldrow;
            }
        }

        //直接明细替换
        public void Replace_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
        {
            if (!TheGrid.IsSelectionValid())
                return;

            try
            {

                //取得替换后人材机明细
                DlgInsertDetail frmAddNew = DlgInsertDetail.TheDialog;
                // The dialog is reconfigured in replace mode; its settings are set again here, as
                // OnAfterAddButtonClicked also uses it.
                frmAddNew.Name = "添加人材机";
                frmAddNew.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;

                // The lookup now targets ProjRationDetail by the current detail code, with the
                // flags set the other way from the add dialog.
                StructForSelect sfs = new StructForSelect();
                sfs.gljCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode];
                sfs.selfTableGlJcode = "RationID";
                sfs.ISLike = 0;
                sfs.ISZero = 1;
                sfs.SelectType = 1;
                sfs.SelWhere = null;
                sfs.TableColGlj = "gljCode";
                sfs.TableName = "ProjRationDetail";
                frmAddNew.SelectFlag = sfs;

                frmAddNew.TheModule = this.TheModule;
                frmAddNew.IsReplace = true;
                frmAddNew.unitCode =
                    TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColUnit].ToString();
                frmAddNew._isMachine = true;  //表示添加的是机械明细

                frmAddNew.ShowDialog();

                // Requires OK and at least one picked row; only Rows[0] is used, even when more
                // rows were picked.
                if (frmAddNew.DialogResult == DialogResult.OK && frmAddNew.TheSelectedTable.Rows.Count > 0)
                {
                    //分别创建直接更新语句
                    string updateSql = "";
                    // No limits the update to rows matching both this machine's code and the
                    // detail code; Yes changes the detail in every PriceMachineDetail row that
                    // uses that code.
                    if (DialogResult.No == MessageBox.Show("是否将机械中所有用到的该明细替换,点击[是]替换全部,[否]替换当前", "提示",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2))
                    {
                        //只更新当前机械中的该明细
                        updateSql = "UPDATE PriceMachineDetail SET detailCode='{0}', Unit = '{1}', Price ={2}, LimitPrice = {3}, Type = {4} "
                            + " WHERE (gljCode = '{5}') AND (DetailCode = '{6}')";
                        // Text values go through SqlText, while price, limit price and type are
                        // formatted as they come from the DataRow.
                        updateSql = string.Format(updateSql,
                            SqlText(frmAddNew.TheSelectedTable.Rows[0]["代号"]),
                            SqlText(frmAddNew.TheSelectedTable.Rows[0]["单位"]),
                            frmAddNew.TheSelectedTable.Rows[0]["预算单价"],
                            frmAddNew.TheSelectedTable.Rows[0]["基价"],
                            frmAddNew.TheSelectedTable.Rows[0]["类型"],
                            SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColGLjCode].ToString().Trim()),
                            SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode].ToString().Trim())
                        );
                    }
                    else
                    {
                        updateSql = "UPDATE PriceMachineDetail SET detailCode='{0}', Unit = '{1}', Price ={2}, LimitPrice = {3}, Type = {4} "
                                           + " WHERE (DetailCode = '{5}')";
                        updateSql = string.Format(updateSql,
                            SqlText(frmAddNew.TheSelectedTable.Rows[0]["代号"]),
                            SqlText(frmAddNew.TheSelectedTable.Rows[0]["单位"]),
                            frmAddNew.TheSelectedTable.Rows[0]["预算单价"],
                            frmAddNew.TheSelectedTable.Rows[0]["基价"],
                            frmAddNew.TheSelectedTable.Rows[0]["类型"],
                            SqlText(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode])
                        );
                    }
                    // The update runs as direct SQL text, and then only this grid is reloaded.
                    this.TheModule.ExecuteNonQuery(System.Data.CommandType.Text, updateSql);

                    TheGrid.UpdateData(true, null, null);
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(TheGrid, ex);
            }
        }

        //刷新动态命令条和[添加明细]按钮的可用状态
        public override void UpdateCommandsStatus()
        {
            try
            {
                base.UpdateCommandsStatus();

                //修改动态工具条的Enable
                bool cmdInsDynManul = true;
                // Both flags start enabled and are cleared only by the checks below.
                bool cmdInsDynDetail = true;
                if (!TheGrid.IsSelectionValid())
                {
                    cmdInsDynManul = false;
                    cmdInsDynDetail = false;
                }
                else
                {
                    // Types 1, 2 and 3 disable the expand command; types 1 and 3 also disable
                    // go-to-detail, so a type 2 row can still jump to its detail.
                    object _flag = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColType];
                    if (1.Equals(_flag) ||
                        2.Equals(_flag) ||
                        3.Equals(_flag))
                    {
                        cmdInsDynManul = false;
                    }
                    if (1.Equals(_flag) ||
                         3.Equals(_flag))
                    {
                        cmdInsDynDetail = false;
                    }
                }
                // UserData must hold an object array whose first two entries are the expand and
                // replace commands; otherwise the cast throws and the empty catch leaves the
                // remaining buttons unchanged.
                object[] objArr = ((object[])TheGrid.UserData);
                C1Command cmdInsDynM2Detail = (C1Command)objArr[0];
                cmdInsDynM2Detail.Enabled = cmdInsDynManul;

                bool cmdInsDynReplace = true;
                if (!TheGrid.IsSelectionValid())
                    cmdInsDynReplace = false;
                C1Command cmdInsDynReplace1 = (C1Command)objArr[1];
                cmdInsDynReplace1.Enabled = cmdInsDynReplace;

                //添加明细
                TheGrid.UIElement.COMM_GOTODETAIL.Enabled = cmdInsDynDetail;

                // Adding details is disabled when the parent unit is % or 元, the same units
                // ComputeMachineSum skips.
                string strUnit = TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjMachineMainCols.ColUnit].ToString().Trim();
                TheGrid.UIElement.COMM_ADD.Enabled = !strUnit.Equals("%") && !strUnit.Equals("元");
            }
            catch (System.Exception)
            {
            }
        }
        /// <summary>
        /// 跳转对应明细表
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            // The base handler runs before the jump; without a valid row nothing more happens.
            base.OnAfterGotoDetailClicked();
            if (!TheGrid.IsSelectionValid())
                return;
            // int.Parse throws on a blank type cell, and no handler is in place here.
            int _type = int.Parse(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColType].ToString());
            string _detCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjMachineDetailCols.ColDetailCode].ToString().Trim();
            GotoDetail(_type, _detCode);
        }

        /// <summary>
        /// 跳转到人材机所在的页面(配合比与单价的人材机明细也经此跳转)
        /// </summary>
        internal void GotoDetail(int _type, string _detCode)
        {
            // The target depends on the fee type and the code prefix; when FindRow returns -1 the
            // target grid is left with no selected row.
            BaseGrid grid = null;
            // A TwoFee code starting with A opens tab 0, and TheItemForm._type picks the grid: 1
            // uses m_PrjManual, while 2 and 4 use m_PrjManualSL; any other _type switches the tab
            // but selects no row.
            if (_type == FeeKindDefine.TwoFee && _detCode.ToUpper().StartsWith("A"))
            {
                this.TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 0;
                if (this.TheItemForm._type == 1)
                {
                    grid = this.TheModule.m_PrjManual.TheGrid;
                    grid.Row = grid.FindRow(_detCode, grid.Rows.Fixed, grid.ColFixed + PrjManualCal.PrjManualCols.GljCode, true, true, false);
                }
                if (this.TheItemForm._type == 2)
                {
                    grid = this.TheModule.m_PrjManualSL.TheGrid;
                    grid.Row = grid.FindRow(_detCode, grid.Rows.Fixed, grid.ColFixed + PrjManualSLCols.GljCode, true, true, false);
                }
                if (this.TheItemForm._type == 4)
                {
                    grid = this.TheModule.m_PrjManualSL.TheGrid;
                    grid.Row = grid.FindRow(_detCode, grid.Rows.Fixed, grid.ColFixed + PrjManualSLCols.GljCode, true, true, false);
                }
            }
            else if (_type == FeeKindDefine.TwoFee && _detCode.ToUpper().StartsWith("C"))
            {
                // C110010 codes only switch to tab 3 and sub-tab 0, and no row is searched.
                if (_detCode.ToUpper().StartsWith("C110010"))
                {
                    TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 3;
                    TheItemForm.ctrlBasePrice.PDFSCalCtrl.CrownWoodMain.SelectedIndex = 0;
                }
                else if (_detCode.ToUpper().StartsWith("C110020"))
                {
                    TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 3;
                    TheItemForm.ctrlBasePrice.PDFSCalCtrl.CrownWoodMain.SelectedIndex = 2;
                    grid = this.TheModule.m_PrjFTree.TheGrid;
                    // Tree.Show(3) opens the outline to level 3 before the search runs.
                    grid.Tree.Show(3);
                    grid.Row = grid.FindRow(_detCode, grid.Rows.Fixed, grid.ColFixed + PrjDfShui.PrjFTreeCalCols.ColMaterialCode, true, true, false);
                }
                else if (_detCode.ToUpper().StartsWith("C110030"))
                {
                    TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 3;
                    TheItemForm.ctrlBasePrice.PDFSCalCtrl.CrownWoodMain.SelectedIndex = 1;
                    grid = this.TheModule.m_PrjSTree.TheGrid;
                    grid.Tree.Show(3);
                    grid.Row = grid.FindRow(_detCode, grid.Rows.Fixed, grid.ColFixed + PrjDfShui.PrjSTreeCalCols.ColMaterialCode, true, true, false);
                }
                else
                {
                    // Other C codes go to the material page: the sort grid is set to its first
                    // data row before the detail grid is searched.
                    TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 2;
                    grid = this.TheModule.m_PrjMaterialSort.TheGrid;
                    grid.Row = grid.Rows.Fixed;
                    grid = this.TheModule.m_PrjMaterialDetail.TheGrid;
                    grid.Row = grid.FindRow(_detCode, grid.Rows.Fixed, grid.ColFixed + PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode, true, true, false);
                }
            }
            else
            {
                // Every other combination, including TwoFee codes with other prefixes, also goes
                // to the material page.
                TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 2;
                grid = this.TheModule.m_PrjMaterialSort.TheGrid;
                grid.Row = grid.Rows.Fixed;
                grid = this.TheModule.m_PrjMaterialDetail.TheGrid;
                grid.Row = grid.FindRow(_detCode, grid.Rows.Fixed, grid.ColFixed + PrjMaterialCal.PrjMaterialDetailCols.ColGLjCode, true, true, false);
            }
        }

        /// <summary>
        /// 跳转到机械单价页面：机械分类回到第一行，再选中该编号的机械
        /// </summary>
        internal void GotoMachine(string code)
        {
            // Tab 4 is the machine price page; the sort grid is set to its first data row before
            // the machine is found by its GLjCode.
            TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 4;
            BaseGrid grid = TheModule.m_PrjMachineSort.TheGrid;
            grid.Row = grid.Rows.Fixed;
            grid = TheModule.m_PrjMachineMain.TheGrid;
            grid.Row = grid.FindRow(code, grid.Rows.Fixed, grid.ColFixed + PrjMachineMainCols.ColGLjCode, true, true, false);
        }
    }
}
