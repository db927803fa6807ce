/*
 * Keeps the material lines of the mix selected in the parent mix grid. It builds the four
 * stored-procedure commands, reloads the lines whenever the mix selection changes, and keeps each
 * line's formula and calculated amount in step with each other. After each edit, insert or delete,
 * ComputeAssortSum totals the lines into the selected mix's price and base price and has the mix
 * main object recompute the tree. Two commands work directly on the database, one replacing a
 * material in one or all mixes and the other scaling cement amounts after the adjustment dialog.
 * Both finish with Gs_Assort_ComputeAllPrice and reload the mix grid at the same row index.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using ZalbeRex.Dialog.DlgInsertDetail;
using ZalbeRex.Function;
using ZalbeRex.Static;

namespace ZalbeRex.PrjAssort
{
    /// <summary>
    /// 项目配合比的材料组成(PriceAssortDetail)。父配合比的预算单价 = Σ(计算数量 × 预算单价)，
    /// 基价 = Σ(计算数量 × 基价)。Twin of PrjMachineDetail.
    /// </summary>
    public class PrjAssortDetail : PrjDataAccess
    {
        public PrjAssortDetail()
        {
            // Caption order must match PrjAssortDetailCols.
            GridCaption = "GljCode|代号|名称|单位|预算单价|基价|定额数量|调整公式|计算数量";
        }

        public override int DataColFrozen
        {
            // By the caption order, the two columns reported here are GljCode and 代号.
            get { return 2; }
        }

        #region sql generate
        public override SqlCommand Get_SelectCommand(object row)
        {
            // All four command builders follow the same pattern: a stored procedure on the project
            // connection, with parameters from ParameterDefine built from the object passed in.
            // For the select that object is a mix code, as the calls in OnParentGrid_SelChange and
            // ReplaceInAssort show.
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_AssortDetail_Select";
            SqlParameter[] parameters = ParameterDefine.get_SELECT_AssortDetail(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_AssortDetail_Insert";
            SqlParameter[] parameters = ParameterDefine.get_INSERT_AssortDetail(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_AssortDetail_Update";
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_AssortDetail(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_AssortDetail_Delete";
            // The delete parameters are built from a full detail row; ReplaceInAssort depends on
            // this when it passes a DataRow read from the database.
            SqlParameter[] parameters = ParameterDefine.get_Delete_AssortDetail(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
        #endregion

        #region 表格事件
        /// <summary>
        /// Here grid is the parent mix grid and TheGrid is this detail grid. No reload happens
        /// while the detail grid is refreshing or while the parent row is a header row or out of
        /// range.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (TheGrid.isFresh)
                return;
            if (grid == null)
                return;
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                return;
            try
            {
                // The selected mix's GljCode is the select key, so the detail grid shows only that
                // mix's lines.
                TheGrid.UpdateData(true, grid[grid.Row, grid.ColFixed + PrjAssortMainCols.GljCode], null);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// Materials picked in the insert dialog are added to the selected mix; a parent mix gets
        /// its price from its children, so it takes no materials.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // batchAdd is set before any check, so the caller sees true even when this method
            // returns null.
            batchAdd = true;
            if (grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row > grid.ParentGrid.Rows.Count - 1)
                return null;
            Row parentRow = grid.ParentGrid.Rows[grid.ParentGrid.Row];
            // A row that is not a tree node passes this check; only a node that has children is
            // refused.
            if (parentRow.IsNode && !TreeFunction.NodeIsLeaf(parentRow.Node))
            {
                BaseForm.ShowGridTip(grid, "请在末级配合比中添加材料！", EnumStatusMode.Warring);
                return null;
            }

            // GljCode is returned to the caller as the parent mix's code before the dialog opens,
            // so it is set even if the dialog is cancelled.
            GljCode = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjAssortMainCols.GljCode].ToString();

            DlgInsertDetail theDialog = DlgInsertDetail.TheDialog;
            theDialog.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;
            theDialog.Name = "配合比";
            if (grid.IsSelectionValid())
                theDialog.unitCode = grid[grid.Row, grid.ColFixed + PrjAssortDetailCols.Unit].ToString();
            else
                theDialog.unitCode = "";
            theDialog._isMachine = false;
            theDialog.IsReplace = false;
            StructForSelect selectFlag = new StructForSelect();
            // Compared with the replace command, this uses the mix code instead of a material code
            // as gljCode, with ISZero 0 and ISLike 1.
            selectFlag.gljCode = GljCode;
            selectFlag.selfTableGlJcode = "AssortCode";
            selectFlag.ISZero = 0;
            selectFlag.ISLike = 1;
            selectFlag.TableName = "PriceAssortDetail";
            selectFlag.SelectType = 1;
            selectFlag.TableColGlj = "detailcode";
            selectFlag.SelWhere = null;
            theDialog.SelectFlag = selectFlag;
            theDialog.TheModule = this.TheModule;
            theDialog.ShowDialog();
            // The chosen table is returned only for OK; a null return adds nothing.
            if (theDialog.DialogResult == DialogResult.OK)
                return theDialog.TheSelectedTable;
            return null;
        }

        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                // parentGljCode goes into the GljCode column, which ties the new line to its mix.
                // 定额数量 and 计算数量 both start from the row's 数量.
                gridRow[colFixed + PrjAssortDetailCols.GljCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjAssortDetailCols.DetailCode] = _row["代号"];
                gridRow[colFixed + PrjAssortDetailCols.Name] = _row["名称"];
                gridRow[colFixed + PrjAssortDetailCols.Unit] = _row["单位"];
                gridRow[colFixed + PrjAssortDetailCols.Price] = _row["预算单价"];
                gridRow[colFixed + PrjAssortDetailCols.LimitPrice] = _row["基价"];
                gridRow[colFixed + PrjAssortDetailCols.OldAmount] = _row["数量"];
                // New lines start with the neutral formula "*1", so the calculated amount equals
                // the original amount.
                gridRow[colFixed + PrjAssortDetailCols.ChangeFormula] = "*1";
                gridRow[colFixed + PrjAssortDetailCols.NewAmount] = _row["数量"];
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                // Base drawing runs first, and any exception in this method is ignored, so the
                // cell keeps whatever the base drew.
                base.OnDrawOwnerCell(grid, e);
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col == grid.ColFixed + PrjAssortDetailCols.ChangeFormula)
                {
                    string s = grid[e.Row, e.Col].ToString();
                    // A neutral formula, "*1" or "1", is drawn as an empty cell.
                    if (s.Equals("*1") || s.Equals("1"))
                        e.Text = "";
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Only the adjustment formula and the calculated amount can be edited.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // The base may already have cancelled the edit; this only adds cancels, and it leaves
            // rows outside the data range to the base decision.
            base.OnBeforeEdit(grid, e);
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            if (e.Col != grid.ColFixed + PrjAssortDetailCols.ChangeFormula
                && e.Col != grid.ColFixed + PrjAssortDetailCols.NewAmount)
                e.Cancel = true;
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            try
            {
                if (e.Col == grid.ColFixed + PrjAssortDetailCols.ChangeFormula ||
                    e.Col == grid.ColFixed + PrjAssortDetailCols.NewAmount)
                {
                    // The row is converted first so that the sum below reads the updated 计算数量.
                    DoWithRowSelfAfterEdit(grid, e);
                    ComputeAssortSum(grid);
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        public override void OnAfterInsertRowsForCompute(BaseGrid grid)
        {
            base.OnAfterInsertRowsForCompute(grid);
            // The insert handled by the base comes first, so the new lines are counted in the sum.
            ComputeAssortSum(grid);
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // The sum is rebuilt from the rows left in the grid, so deleting every line sets the
            // mix's prices to 0.
            ComputeAssortSum(grid);
        }

        /// <summary>
        /// 跳转到材料所在的页面，同机械组成
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            if (!TheGrid.IsSelectionValid())
                return;
            // The jump uses the fee kind TwoFee and the line's 代号 with the spaces trimmed off.
            TheModule.m_PrjMachineDetail.GotoDetail(FeeKindDefine.TwoFee,
                TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.DetailCode].ToString().Trim());
        }
        #endregion

        #region 计算
        /// <summary>
        /// 调整公式与计算数量互相换算：公式以运算符开头时直接接在定额数量之后，否则按乘数处理；
        /// 改计算数量时公式变为 "*系数"(定额数量为0时为 "+数量")。
        /// </summary>
        private void DoWithRowSelfAfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            int colOld = grid.ColFixed + PrjAssortDetailCols.OldAmount;
            int colChange = grid.ColFixed + PrjAssortDetailCols.ChangeFormula;
            int colNew = grid.ColFixed + PrjAssortDetailCols.NewAmount;
            try
            {
                // double.Parse throws when 定额数量 is empty or not numeric; the catch then hands the
                // error on and changes neither column.
                double oldAmount = double.Parse(grid[e.Row, colOld].ToString());
                if (e.Col == colChange)
                {
                    // An empty cell counts as the formula "", so NewAmountOf receives "" instead
                    // of a null value.
                    string formula = grid[e.Row, colChange] == null ? "" : grid[e.Row, colChange].ToString().Trim();
                    grid[e.Row, colNew, true] = PrjRationDetail.NewAmountOf(oldAmount, formula);
                }
                // The two columns are different, so only one of the two branches runs on a given
                // edit.
                if (e.Col == colNew)
                {
                    double newAmount = double.Parse(grid[e.Row, colNew].ToString());
                    grid[e.Row, colChange, true] = PrjRationDetail.FormulaFor(oldAmount, newAmount);
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 父配合比单价 = Σ(计算数量 × 预算单价)，基价 = Σ(计算数量 × 基价)，然后重新汇总配合比树
        /// </summary>
        public void ComputeAssortSum(BaseGrid grid)
        {
            try
            {
                BaseGrid parent = grid.ParentGrid;
                // Nothing is written when there is no parent grid or its current row isn't a data
                // row.
                if (parent == null || parent.Row < parent.Rows.Fixed || parent.Row >= parent.Rows.Count)
                    return;
                double price = 0, limitPrice = 0;
                // Example: two lines with 计算数量 0.5 and 2 and 预算单价 300 and 10 give 0.5×300 + 2×10 =
                // 170. 基价 is summed the same way.
                for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
                {
                    double amount = CommonCSharp.Function.ToDouble(grid[i, grid.ColFixed + PrjAssortDetailCols.NewAmount]);
                    price += amount * CommonCSharp.Function.ToDouble(grid[i, grid.ColFixed + PrjAssortDetailCols.Price]);
                    limitPrice += amount * CommonCSharp.Function.ToDouble(grid[i, grid.ColFixed + PrjAssortDetailCols.LimitPrice]);
                }
                int row = parent.Row;
                // Math.Round keeps 4 decimals, so 170.123456 is stored as 170.1235.
                parent[row, parent.ColFixed + PrjAssortMainCols.Price, true] = Math.Round(price, 4);
                parent[row, parent.ColFixed + PrjAssortMainCols.LimitPrice, true] = Math.Round(limitPrice, 4);
                // ComputeTree is called only after both cells hold the new values, so it works
                // from this mix's updated prices.
                TheModule.m_PrjAssortMain.ComputeTree(parent, row);
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }
        #endregion

        #region 命令
        /// <summary>
        /// 替换：把当前材料换成在对话框中选中的人材机(数量与公式不变)，可替换当前配合比或全部配合比中的该材料。
        /// </summary>
        public void COMM_REPLACE_Click(object sender, ClickEventArgs e)
        {
            if (!TheGrid.IsSelectionValid())
                return;
            try
            {
                // The old code is kept as the grid's raw cell value; ReplaceInAssort compares it
                // trimmed.
                object oldCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.DetailCode];
                DlgInsertDetail frmAddNew = DlgInsertDetail.TheDialog;
                frmAddNew.Name = "替换材料";
                frmAddNew.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;
                StructForSelect sfs = new StructForSelect();
                sfs.gljCode = oldCode;
                sfs.selfTableGlJcode = "AssortCode";
                sfs.ISLike = 0;
                sfs.ISZero = 1;
                sfs.SelectType = 1;
                sfs.SelWhere = null;
                sfs.TableColGlj = "detailcode";
                sfs.TableName = "PriceAssortDetail";
                frmAddNew.SelectFlag = sfs;
                frmAddNew.TheModule = this.TheModule;
                frmAddNew.IsReplace = true;
                frmAddNew.unitCode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.Unit].ToString();
                frmAddNew._isMachine = false;
                frmAddNew.ShowDialog();
                // Only the first selected row is used, even if the dialog returns several.
                if (frmAddNew.DialogResult != DialogResult.OK || frmAddNew.TheSelectedTable.Rows.Count <= 0)
                    return;
                DataRow newItem = frmAddNew.TheSelectedTable.Rows[0];

                ArrayList assortCodes = new ArrayList();
                // The default button is No (Button2), so pressing Enter replaces the material only
                // in the current mix. Yes collects the code of every row in the mix grid, parent
                // nodes included.
                if (DialogResult.No == MessageBox.Show("是否将配合比中所有用到的该材料替换,点击[是]替换全部,[否]替换当前", "提示",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2))
                {
                    // The current mix is found through the detail line's GljCode, which holds its
                    // parent mix code.
                    assortCodes.Add(TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortDetailCols.GljCode]);
                }
                else
                {
                    BaseGrid main = TheGrid.ParentGrid;
                    for (int i = main.Rows.Fixed; i < main.Rows.Count; i++)
                        assortCodes.Add(main[i, main.ColFixed + PrjAssortMainCols.GljCode]);
                }

                foreach (object assortCode in assortCodes)
                    ReplaceInAssort(assortCode, oldCode, newItem);

                // Replacing works on the database rows, not on the grid, so all prices are
                // recomputed there and the mix grid is then reloaded at the same row index.
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "Gs_Assort_ComputeAllPrice");
                int oldRow = TheGrid.ParentGrid.Row;
                TheGrid.ParentGrid.UpdateData(true, null, null);
                TheGrid.ParentGrid.Row = oldRow;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(TheGrid, ex);
            }
        }

        /// <summary>
        /// Replaces one material of one mix: the old line is deleted and a line with the new
        /// material, keeping the amounts and formula, is inserted.
        /// </summary>
        private void ReplaceInAssort(object assortCode, object oldCode, DataRow newItem)
        {
            // The lines are read fresh from the database for each mix, and every line whose
            // trimmed code matches is replaced. A material listed twice in one mix is replaced
            // twice, and a mix that doesn't use it stays unchanged.
            DataSet ds = TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_AssortDetail_Select",
                ParameterDefine.get_SELECT_AssortDetail(assortCode));
            foreach (DataRow detail in ds.Tables[0].Rows)
            {
                if (!detail[PrjAssortDetailCols.DetailCode].ToString().Trim().Equals(oldCode.ToString().Trim()))
                    continue;
                // The delete is built from the row before its code is overwritten, so it targets
                // the old line. Swapping these steps would delete a line with the new code
                // instead.
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_AssortDetail_Delete",
                    ParameterDefine.get_Delete_AssortDetail(detail));
                // Only code, name, unit and the two prices change; 定额数量, the formula and 计算数量 are
                // inserted as they were.
                detail[PrjAssortDetailCols.DetailCode] = newItem["代号"];
                detail[PrjAssortDetailCols.Name] = newItem["名称"];
                detail[PrjAssortDetailCols.Unit] = newItem["单位"];
                detail[PrjAssortDetailCols.Price] = newItem["预算单价"];
                detail[PrjAssortDetailCols.LimitPrice] = newItem["基价"];
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_AssortDetail_Insert",
                    ParameterDefine.get_INSERT_AssortDetail(detail));
            }
        }

        /// <summary>
        /// 配合比调整：选择调整方案，并按水泥抗冻比例系数调整当前或全部配合比的水泥耗量，然后重新计算配合比单价。
        /// </summary>
        public void cmd_Click(object sender, ClickEventArgs e)
        {
            try
            {
                ZalbeRex.Dialog.DlgInsertDetail.AssortChange.AssortChange dlg = new ZalbeRex.Dialog.DlgInsertDetail.AssortChange.AssortChange();
                dlg.TheModule = TheModule;
                dlg.ShowDialog();
                // Only Cancel stops here; any other dialog result goes on to the adjustment.
                if (dlg.DialogResult == DialogResult.Cancel)
                    return;

                ArrayList assortCodes = new ArrayList();
                BaseGrid main = TheGrid.ParentGrid;
                // With ISALL every mix row is collected. Otherwise only the selected mix is
                // collected, and with no valid selection the list stays empty while the price
                // computation and reload below still run.
                if (dlg.ISALL)
                {
                    for (int i = main.Rows.Fixed; i < main.Rows.Count; i++)
                        assortCodes.Add(main[i, main.ColFixed + PrjAssortMainCols.GljCode]);
                }
                else if (main.IsSelectionValid())
                    assortCodes.Add(main[main.Row, main.ColFixed + PrjAssortMainCols.GljCode]);

                Cursor.Current = Cursors.WaitCursor;
                // The chosen adjustment scheme is kept by the dialog itself (its isSelect flag in
                // gljAssortChange); the price computation below applies it.
                foreach (object assortCode in assortCodes)
                {
                    // A coefficient within 1e-7 of 1 leaves the cement untouched. For example,
                    // 1.05 scales it, while 1.00000001 does not.
                    if (Math.Abs(dlg.ChangeNum - 1) > 0.0000001)
                        ChangeCement(assortCode, dlg.ChangeNum);
                }
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "Gs_Assort_ComputeAllPrice");
                int oldRow = main.Row;
                main.UpdateData(true, null, null);
                main.Row = oldRow;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            finally
            {
                // The cursor is reset here even when an error occurs after it was set.
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// 水泥抗冻比例调整：配合比中水泥(单位为 kg 或 t 且名称含“水泥”)的数量乘以系数。
        /// </summary>
        private void ChangeCement(object assortCode, double changeNum)
        {
            DataSet ds = TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_AssortDetail_Select",
                ParameterDefine.get_SELECT_AssortDetail(assortCode));
            Hashtable formulas = new Hashtable();
            foreach (DataRow detail in ds.Tables[0].Rows)
            {
                // Lines are matched only by a name that contains 水泥. A code that appears twice
                // maps to one entry with the same formula.
                if (detail[PrjAssortDetailCols.Name].ToString().IndexOf("水泥") >= 0)
                    formulas[detail[PrjAssortDetailCols.DetailCode].ToString().Trim()] = "*" + changeNum.ToString();
            }
            // ApplyFormulas reads the lines again itself, so all it needs is the code-to-formula
            // map.
            ApplyFormulas(assortCode, formulas);
        }

        private void ApplyFormulas(object assortCode, Hashtable formulas)
        {
            // An empty map returns before any database query.
            if (formulas.Count <= 0)
                return;
            DataSet ds = TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_AssortDetail_Select",
                ParameterDefine.get_SELECT_AssortDetail(assortCode));
            foreach (DataRow detail in ds.Tables[0].Rows)
            {
                string code = detail[PrjAssortDetailCols.DetailCode].ToString().Trim();
                if (!formulas.ContainsKey(code))
                    continue;
                string formula = (string)formulas[code];
                double oldAmount = CommonCSharp.Function.ToDouble(detail[PrjAssortDetailCols.OldAmount]);
                detail[PrjAssortDetailCols.ChangeFormula] = formula;
                // 计算数量 is always derived from 定额数量 and the new formula, so running the same
                // adjustment twice gives the same result instead of compounding.
                detail[PrjAssortDetailCols.NewAmount] = PrjRationDetail.NewAmountOf(oldAmount, formula);
                TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_AssortDetail_Update",
                    ParameterDefine.get_UPDATE_AssortDetail(detail));
            }
        }
        #endregion
    }
}
