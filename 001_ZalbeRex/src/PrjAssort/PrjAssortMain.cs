/*
 * Maintains the project's mix table as a tree in a grid: stored procedures load and save rows, and
 * grid events keep codes, spell and prices consistent. New rows get a code built from the parent's
 * code, and edits to ratio or price re-aggregate both price columns from the top of the affected
 * tree. Price cells are locked where their values are derived: on parent nodes, and on leaves that
 * have material rows. A nested dialog lets the user tick standard mixes from the ration library,
 * imports each one, recomputes all prices on the server and then reloads the grid.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using ZalbeRex.Function;
using ZalbeRex.Static;

namespace ZalbeRex.PrjAssort
{
    /// <summary>
    /// 项目配合比(PriceAssort)：树形表，叶子节点的单价由其材料组成(PrjAssortDetail)汇总，
    /// 父节点的单价 = Σ(子节点单价 × 比例%)。
    /// </summary>
    public class PrjAssortMain : PrjDataAccess
    {
        public PrjAssortMain()
        {
            // Caption order must match PrjAssortMainCols; captions made of letters only are hidden.
            GridCaption = "treeid|treecode|code|代号|名称|Spell|单位|比例(%)|预算单价|基价|备注|打印";
            // The ID and tree-code columns tell the base class which grid columns hold each row's
            // identity and its position in the tree.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = PrjAssortMainCols.treeid;
            m_ColIdex.TreeCode = PrjAssortMainCols.treecode;
        }

        public override int DataColFrozen
        {
            get { return 5; }
        }

        #region sql generate
        /// <summary>
        /// The row argument is ignored and no parameters are added, so the procedure is expected to
        /// work without any.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            // The procedure returns every mix of the project ordered by tree code.
            cmd.CommandText = "GS_Assort_Select";
            return cmd;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Assort_Insert";
            // @treeid is the first parameter and is returned as output.
            SqlParameter[] parameters = ParameterDefine.get_INSERT_Assort(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Assort_Update";
            // Parameter values are read from the row by the shared ParameterDefine builders, the
            // same way as for insert and delete.
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_Assort(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "GS_Assort_Delete";
            SqlParameter[] parameters = ParameterDefine.get_Delete_Assort(row);
            for (int i = 0; i < parameters.Length; i++)
                cmd.Parameters.Add(parameters[i]);
            return cmd;
        }
        #endregion

        #region 新增行
        /// <summary>
        /// A new mix gets a code derived from its parent (parent code + "_n") or "PHB_n" at the top
        /// level, ratio 100%, zero prices and is printed.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow == null)
                return;
            // Values already in the grid row are copied into the data row first, and the defaults
            // below then overwrite the listed columns.
            if (_gridRow != null)
                MapC1Row2DataRow(_gridRow, dRow, colFixed);

            // The fallback prefix applies when the row is not a tree node, has no parent, or the
            // parent's code cell is empty or blank.
            string parentCode = "PHB";
            if (_gridRow != null && _gridRow.IsNode)
            {
                Node parent = _gridRow.Node.GetNode(NodeTypeEnum.Parent);
                if (parent != null)
                {
                    object o = parent.Row[colFixed + PrjAssortMainCols.GljCode];
                    if (o != null && o.ToString().Trim().Length > 0)
                        parentCode = o.ToString().Trim();
                }
            }
            // Example: under a parent coded PHB_2 whose children already include PHB_2_1, the new
            // code is PHB_2_2.
            string code = GetNewCode(parentCode);

            // code and GljCode both receive the same generated value, so a new row starts with
            // identical code columns.
            dRow[PrjAssortMainCols.code] = code;
            dRow[PrjAssortMainCols.GljCode] = code;
            dRow[PrjAssortMainCols.Name] = "";
            dRow[PrjAssortMainCols.Spell] = "";
            dRow[PrjAssortMainCols.Unit] = "";
            dRow[PrjAssortMainCols.numpercent] = 100;
            dRow[PrjAssortMainCols.Price] = 0;
            dRow[PrjAssortMainCols.LimitPrice] = 0;
            dRow[PrjAssortMainCols.Memo] = "";
            dRow[PrjAssortMainCols.ToPrinter] = true;
            // The grid row gets the same defaults as the data row so what is shown matches what
            // will be saved.
            if (_gridRow != null)
            {
                _gridRow[colFixed + PrjAssortMainCols.code] = code;
                _gridRow[colFixed + PrjAssortMainCols.GljCode] = code;
                _gridRow[colFixed + PrjAssortMainCols.Name] = "";
                _gridRow[colFixed + PrjAssortMainCols.Spell] = "";
                _gridRow[colFixed + PrjAssortMainCols.Unit] = "";
                _gridRow[colFixed + PrjAssortMainCols.numpercent] = 100;
                _gridRow[colFixed + PrjAssortMainCols.Price] = 0;
                _gridRow[colFixed + PrjAssortMainCols.LimitPrice] = 0;
                _gridRow[colFixed + PrjAssortMainCols.Memo] = "";
                _gridRow[colFixed + PrjAssortMainCols.ToPrinter] = true;
            }
        }

        /// <summary>
        /// prefix + "_" + next number not yet used in the project, e.g. PHB_1, PHB_2.
        /// </summary>
        private string GetNewCode(string prefix)
        {
            int max = 0;
            try
            {
                // The query is not filtered by tree level, so every stored code that starts with
                // the prefix and an underscore is scanned.
                string sql = "SELECT GljCode FROM dbo.PriceAssort WHERE GljCode LIKE @Pattern";
                // LIKE treats [, _ and % as wildcards, so each is wrapped in brackets to match
                // literally; prefix PHB becomes the pattern PHB[_]%.
                SqlParameter[] parameters = { new SqlParameter("@Pattern", prefix.Replace("[", "[[]").Replace("_", "[_]").Replace("%", "[%]") + "[_]%") };
                DataSet ds = TheModule.ExecuteDataset(CommandType.Text, sql, parameters);
                foreach (DataRow r in ds.Tables[0].Rows)
                {
                    string c = r[0].ToString().Trim();
                    // The text after the prefix and its underscore is parsed; with PHB_1 and PHB_3
                    // stored, max ends at 3 and the result is PHB_4.
                    int n = CommonCSharp.Function.ToInt(c.Substring(prefix.Length + 1), 0, false);
                    if (n > max) max = n;
                }
            }
            catch (Exception ex)
            {
                // If the query fails, the error is reported and the code is still built from the
                // highest number found up to that point.
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            return prefix + "_" + (max + 1).ToString();
        }
        #endregion

        #region 表格事件
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            if (grid == null) return;
            // Both price columns are shown with two decimals; the stored values are not rounded by
            // this formatting.
            grid.Cols[grid.ColFixed + PrjAssortMainCols.Price].Format = "0.00";
            grid.Cols[grid.ColFixed + PrjAssortMainCols.LimitPrice].Format = "0.00";
        }

        /// <summary>
        /// Ids, codes and spell are locked. A parent's prices come from its children, and a leaf
        /// with material rows gets its prices from them, so those cells are locked too.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Fixed header rows and out-of-range indexes are ignored, so the column checks below
            // only run for data rows.
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            // Grid columns are offset by ColFixed; subtracting it lets the checks compare against
            // the PrjAssortMainCols indexes.
            int col = e.Col - grid.ColFixed;
            if (col == PrjAssortMainCols.treeid || col == PrjAssortMainCols.treecode ||
                col == PrjAssortMainCols.code || col == PrjAssortMainCols.GljCode ||
                col == PrjAssortMainCols.Spell)
            {
                e.Cancel = true;
                return;
            }
            if (col == PrjAssortMainCols.Price || col == PrjAssortMainCols.LimitPrice)
            {
                Row r = grid.Rows[e.Row];
                // A node with children is locked because ComputeTree overwrites its prices from
                // the children.
                if (r.IsNode && !TreeFunction.NodeIsLeaf(r.Node))
                    e.Cancel = true;
                else if (HasDetail(grid[e.Row, grid.ColFixed + PrjAssortMainCols.GljCode]))
                    e.Cancel = true;
            }
        }

        /// <summary>
        /// Runs the detail select procedure for the given code each time a leaf's price cell is
        /// about to be edited, so one database round trip per edit attempt.
        /// </summary>
        private bool HasDetail(object gljCode)
        {
            try
            {
                DataSet ds = TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_AssortDetail_Select",
                    ParameterDefine.get_SELECT_AssortDetail(gljCode));
                return ds.Tables[0].Rows.Count > 0;
            }
            catch (Exception)
            {
                // On any failure the answer is false, which leaves the price cell editable.
                return false;
            }
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                return;
            int col = e.Col - grid.ColFixed;
            // Changing the name refreshes the Spell cell from the new name, which is why Spell
            // itself is locked in OnBeforeEdit.
            if (col == PrjAssortMainCols.Name)
                grid[e.Row, grid.ColFixed + PrjAssortMainCols.Spell, true] = GetSpell(grid[e.Row, e.Col]);
            // Ratio or price edits change the weighted sums above this row, so the whole tree is
            // recomputed.
            if (col == PrjAssortMainCols.numpercent || col == PrjAssortMainCols.Price || col == PrjAssortMainCols.LimitPrice)
                ComputeTree(grid, e.Row);
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);
            // Both price columns are re-aggregated for every root tree, not only the tree that
            // lost a row.
            ArrayList roots = TreeFunction.GetAllRootNode(grid);
            foreach (Row r in roots)
            {
                ArrayList affected = new ArrayList();
                TreeFunction.AggreteNode(grid, r.Node, grid.ColFixed + PrjAssortMainCols.Price,
                    grid.ColFixed + PrjAssortMainCols.numpercent, true, AggreteFunctionDefine.PercentSum, ref affected);
                TreeFunction.AggreteNode(grid, r.Node, grid.ColFixed + PrjAssortMainCols.LimitPrice,
                    grid.ColFixed + PrjAssortMainCols.numpercent, true, AggreteFunctionDefine.PercentSum, ref affected);
            }
        }

        /// <summary>
        /// 父节点单价 = Σ(子节点单价 × 比例%)：从 row 所在树的顶层节点重新汇总预算单价与基价
        /// </summary>
        public void ComputeTree(BaseGrid grid, int row)
        {
            if (grid == null || row < grid.Rows.Fixed || row >= grid.Rows.Count || !grid.Rows[row].IsNode)
                return;
            // Starting at the topmost ancestor means every level above the edited row is
            // recomputed, not just its direct parent.
            Node top = TreeFunction.GetTopMostParent(grid.Rows[row].Node);
            ArrayList affected = new ArrayList();
            // Price and LimitPrice are aggregated separately with the same ratio column; the
            // affected list is shared between both calls.
            TreeFunction.AggreteNode(grid, top, grid.ColFixed + PrjAssortMainCols.Price,
                grid.ColFixed + PrjAssortMainCols.numpercent, true, AggreteFunctionDefine.PercentSum, ref affected);
            TreeFunction.AggreteNode(grid, top, grid.ColFixed + PrjAssortMainCols.LimitPrice,
                grid.ColFixed + PrjAssortMainCols.numpercent, true, AggreteFunctionDefine.PercentSum, ref affected);
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                base.OnDrawOwnerCell(grid, e);
                // The base drawing runs first, so this check only blanks the unit text for parent
                // nodes after normal painting setup.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                // A parent node shows no unit, the same as the mix report.
                if (e.Col == grid.ColFixed + PrjAssortMainCols.Unit && grid.Rows[e.Row].IsNode &&
                    !TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node))
                    e.Text = "";
            }
            catch (Exception)
            {
            }
        }

        public override int GetMaxTreeLevel(BaseGrid grid)
        {
            // A fixed depth of 9 is reported to the base grid.
            return 9;
        }

        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            // The current row of the main grid supplies the code and name for the material dialog.
            Object gljcode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortMainCols.GljCode];
            string name = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjAssortMainCols.Name].ToString();
            // The dialog receives the code's material list and selected price from the module's
            // foundation objects and is shown modelessly, so the main grid stays usable.
            ZalbeRex.Dialog.dlgGljMate frm = new ZalbeRex.Dialog.dlgGljMate(TheModule.m_PrjStepFundation.GetListInGlj(gljcode),
                TheModule.m_prjPriceFoundation.GetSelPrice(gljcode), TheModule, name);
            frm.Show();
        }
        #endregion

        #region 从定额导入
        /// <summary>
        /// 从定额库的典型配合比中选择(勾选“导入”)并导入到项目配合比中
        /// </summary>
        public void COMM_IMPORT_FROMBASERATION_Click(object sender, ClickEventArgs e)
        {
            try
            {
                using (AssortImportDialog dlg = new AssortImportDialog(TheModule))
                {
                    // Cancelling, or confirming with nothing ticked, leaves the project unchanged.
                    if (dlg.ShowDialog() != DialogResult.OK)
                        return;
                    ArrayList codes = dlg.SelectedCodes;
                    if (codes.Count <= 0)
                        return;
                    Cursor.Current = Cursors.WaitCursor;
                    foreach (object code in codes)
                    {
                        // Each selected code is imported with the global ration sort ID as a
                        // separate procedure call.
                        SqlParameter[] parameters = {
                            new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, TheGlobalRationSort.ID),
                            new SqlParameter("@GljCode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, code)
                        };
                        TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_Assort_ImportFromBase", parameters);
                    }
                    // Prices are recomputed once on the server after all imports, and the grid is
                    // then reloaded so the new rows and prices appear.
                    TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "Gs_Assort_ComputeAllPrice");
                    TheGrid.UpdateData(true, null, null);
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            finally
            {
                // The cursor is reset here so it also returns to normal after an early return or
                // an error.
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// 定额配合比导入：左边为分类树，右上为该分类下的配合比(勾选导入)，右下为所选配合比的材料组成。
        /// </summary>
        private class AssortImportDialog : BaseForm
        {
            private BaseTree m_Tree;
            private BaseGrid m_Main;
            private BaseGrid m_Detail;
            private Button btnOK;
            private Button btnCancel;
            /// <summary>
            /// Kept as a field because its DoubleClick handler is attached to the main grid after
            /// construction.
            /// </summary>
            private ZalbeRex.Dialog.Assort.PrjAssortMain m_MainAccess;
            /// <summary>
            /// Filled only by btnOK_Click; stays empty if the dialog is cancelled.
            /// </summary>
            private ArrayList _selected = new ArrayList();

            public AssortImportDialog(PrjModule module)
            {
                Text = "从定额导入配合比";
                Width = 900;
                Height = 560;
                StartPosition = FormStartPosition.CenterParent;
                ShowInTaskbar = false;
                MinimizeBox = false;

                m_Tree = new BaseTree();
                m_Main = new BaseGrid();
                m_Detail = new BaseGrid();
                btnOK = new Button();
                btnCancel = new Button();

                Panel pnlButtons = new Panel();
                pnlButtons.Dock = DockStyle.Bottom;
                pnlButtons.Height = 36;
                btnOK.Text = "确定";
                btnOK.Left = 700; btnOK.Top = 6;
                btnOK.Click += new EventHandler(btnOK_Click);
                btnCancel.Text = "取消";
                btnCancel.Left = 790; btnCancel.Top = 6;
                btnCancel.DialogResult = DialogResult.Cancel;
                pnlButtons.Controls.Add(btnOK);
                pnlButtons.Controls.Add(btnCancel);

                m_Tree.Dock = DockStyle.Left;
                m_Tree.Width = 220;
                Splitter splitter = new Splitter();
                splitter.Dock = DockStyle.Left;
                m_Detail.Dock = DockStyle.Bottom;
                m_Detail.Height = 180;
                m_Main.Dock = DockStyle.Fill;

                // WinForms docks controls from the last added backwards, so the button panel takes
                // the full bottom strip, the tree and splitter take the left, and the detail grid
                // sits under the main grid in the right part only.
                Controls.Add(m_Main);
                Controls.Add(m_Detail);
                Controls.Add(splitter);
                Controls.Add(m_Tree);
                Controls.Add(pnlButtons);
                AcceptButton = btnOK;
                CancelButton = btnCancel;

                ZalbeRex.Dialog.Assort.PrjAssortTree treeAccess = new ZalbeRex.Dialog.Assort.PrjAssortTree();
                m_MainAccess = new ZalbeRex.Dialog.Assort.PrjAssortMain();
                ZalbeRex.Dialog.Assort.PrjAssortDetail detailAccess = new ZalbeRex.Dialog.Assort.PrjAssortDetail();
                // All three data-access objects share the caller's module, so they read from the
                // same connection and project.
                treeAccess.TheModule = module;
                m_MainAccess.TheModule = module;
                detailAccess.TheModule = module;

                m_Tree.InitialBaseTree(null, treeAccess);
                m_Tree.GridName = "dlg_ImportAssort_Tree";
                m_Main.InitialBaseGrid(null, m_MainAccess);
                m_Main.GridName = "dlg_ImportAssort_Main";
                m_Detail.InitialBaseGrid(null, detailAccess);
                m_Detail.GridName = "dlg_ImportAssort_Detail";
                m_Main.DoubleClick += new EventHandler(m_MainAccess.GridAssortMain_DoubleClick);

                // The tree is loaded before the grids are chained, main grid to tree and detail
                // grid to main grid, giving the master-detail layout described above.
                m_Tree.UpdateData(true, null, null);
                m_Main.ParentGrid = m_Tree;
                m_Detail.ParentGrid = m_Main;
            }

            /// <summary>
            /// 勾选了“导入”的配合比代号
            /// </summary>
            public ArrayList SelectedCodes
            {
                get { return _selected; }
            }

            private void btnOK_Click(object sender, EventArgs e)
            {
                // The list is cleared first so pressing OK more than once does not collect the
                // same codes twice.
                _selected.Clear();
                int colFixed = m_Main.ColFixed;
                for (int i = m_Main.Rows.Fixed; i < m_Main.Rows.Count; i++)
                {
                    object isImport = m_Main[i, colFixed + ZalbeRex.Dialog.Assort.PrjPrjAssortMainCols.IsImport];
                    // A row is taken only when its import cell converts to true; the GljCode cell
                    // value is collected as is.
                    if (CommonCSharp.Function.ToBool(isImport, false, false))
                        _selected.Add(m_Main[i, colFixed + ZalbeRex.Dialog.Assort.PrjPrjAssortMainCols.GljCode]);
                }
                // OK is set in code rather than through the button's DialogResult so that
                // SelectedCodes is filled before ShowDialog returns.
                DialogResult = DialogResult.OK;
                Close();
            }
        }
        #endregion
    }
}
