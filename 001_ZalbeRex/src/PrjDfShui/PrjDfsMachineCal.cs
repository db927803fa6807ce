using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex.Static;
using ZalbeRex.Function;
using System.Windows.Forms;

namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// What the machine grids of the electricity, water and wind prices share, modelled on
    /// PrjFMachineSBCal: PriceMaterialDFSMachine rows in the PrjDMachineCalCols layout, read and
    /// written by the GS_DFS_*Machine procedures, keyed by a material code and tagged with a
    /// DFSMachine sort. Each grid gives its parameter sets, its sort, its add-dialog caption, the
    /// material code its rows belong to, and setParGrid, which carries the summed fee into its
    /// parameter grid.
    /// </summary>
    public abstract class PrjDfsMachineCal : PrjDataAccess
    {
        protected PrjDfsMachineCal(string gridCaption)
        {
            // Captions are pipe-separated and must stay in the same order as the
            // PrjDMachineCalCols indices.
            this.GridCaption = gridCaption;
            this.m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID = 0;
        }

        protected abstract SqlParameter[] SelectParameters(object row);
        protected abstract SqlParameter[] DeleteParameters(object row);
        protected abstract SqlParameter[] UpdateParameters(object row);
        protected abstract SqlParameter[] InsertParameters(object row);

        /// <summary>
        /// The DFSMachine sort of this grid's rows.
        /// </summary>
        protected abstract int MachineSort { get; }

        /// <summary>
        /// The caption of the insert dialog.
        /// </summary>
        protected abstract string AddDialogName { get; }

        /// <summary>
        /// The material code the rows of this grid belong to.
        /// </summary>
        protected abstract string MaterialCode(BaseGrid grid);

        /// <summary>
        /// Carries the summed machine fee into the parameter grid and recomputes the price.
        /// </summary>
        public abstract void setParGrid(BaseGrid grid);

        /// <summary>
        /// Keeps the first four data columns frozen while scrolling.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 4; }
        }

        private SqlCommand StoredProcedure(string procedure, SqlParameter[] parameters)
        {
            SqlCommand result = new SqlCommand();
            result.Connection = this.m_Connection;
            result.CommandType = CommandType.StoredProcedure;
            result.CommandText = procedure;
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }
        public override SqlCommand Get_SelectCommand(object row)
        {
            return StoredProcedure("[dbo].[GS_DFS_selectMachine]", SelectParameters(row));
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            return StoredProcedure("[dbo].[GS_DFS_DeleteMachine]", DeleteParameters(row));
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            return StoredProcedure("[dbo].[GS_DFS_updateMachine]", UpdateParameters(row));
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            return StoredProcedure("[dbo].[GS_DFS_MachineInsert]", InsertParameters(row));
        }

        /// <summary>
        /// Batch-adds machines picked in the insert dialog under this grid's material code;
        /// returns null when the dialog is cancelled, so nothing is inserted.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            batchAdd = true;
            // GljCode comes back through the ref parameter so the caller links the new rows to it.
            GljCode = MaterialCode(grid);
            ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail TheDialog = ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
            TheDialog.Name = AddDialogName;
            TheDialog.PageVisible = Dialog.DlgInsertDetail.ShowPageFlag.Machine;
            Dialog.DlgInsertDetail.StructForSelect SelectFlag = new ZalbeRex.Dialog.DlgInsertDetail.StructForSelect();
            SelectFlag.gljCode = GljCode;
            SelectFlag.selfTableGlJcode = "gljcode";
            SelectFlag.ISLike = 0; SelectFlag.ISZero = 1;
            SelectFlag.SelectType = 1;
            SelectFlag.SelWhere = null;
            SelectFlag.TableColGlj = "MachineCode";
            SelectFlag.TableName = "PriceMaterialDFSMachine";
            TheDialog.SelectFlag = SelectFlag;
            TheDialog.TheModule = TheModule;
            TheDialog.ShowDialog();
            if (TheDialog.DialogResult == DialogResult.OK)
                return TheDialog.TheSelectedTable;
            else
                return null;
        }

        /// <summary>
        /// Fills one grid row from a data row; the total is quantity times price rounded to 3
        /// places.
        /// </summary>
        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            // A non-numeric quantity or price throws before any cell is set, so the whole row
            // stays empty and the error is reported.
            try
            {
                decimal num = decimal.Parse(_row["数量"].ToString());
                decimal pri = decimal.Parse(_row["预算单价"].ToString());
                decimal pritol = Math.Round(num * pri, 3);
                gridRow[colFixed + PrjDMachineCalCols.ColMaterialCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjDMachineCalCols.ColMachineCode] = _row["代号"];
                gridRow[colFixed + PrjDMachineCalCols.Colname] = _row["名称"];
                gridRow[colFixed + PrjDMachineCalCols.Colunit] = _row["单位"];
                gridRow[colFixed + PrjDMachineCalCols.Colprice] = _row["预算单价"];
                gridRow[colFixed + PrjDMachineCalCols.Colnumber] = _row["数量"];
                gridRow[colFixed + PrjDMachineCalCols.ColNumberGG] = _row["额定容量"];
                gridRow[colFixed + PrjDMachineCalCols.Colsort] = MachineSort;
                gridRow[colFixed + PrjDMachineCalCols.Colpricetotol] = pritol;
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex, this); }
        }

        /// <summary>
        /// Code, name, price and total cannot be edited here because price comes from the machine
        /// table and total is derived.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            //屏蔽修改
            if (e.Col == grid.Cols.Fixed + PrjDMachineCalCols.ColMachineCode ||
                e.Col == grid.Cols.Fixed + PrjDMachineCalCols.Colname ||
                e.Col == grid.Cols.Fixed + PrjDMachineCalCols.Colprice ||
                e.Col == grid.Cols.Fixed + PrjDMachineCalCols.Colpricetotol)
                e.Cancel = true;
        }

        //计算机械台班费用
        protected double SumMachineHourFee(string gljCode)
        {
            // Sums totals in the database, not the grid, so the result includes every saved
            // machine row of this sort under the code.
            string strSql = @"select Sum(pricetotol) from dbo.PriceMaterialDFSMachine where sort=@Sort and GljCode=@GljCode";
            SqlParameter[] parameters = {
                new SqlParameter("@Sort", MachineSort),
                new SqlParameter("@GljCode", gljCode) };
            object o = TheModule.ExecuteScalar(CommandType.Text, strSql, parameters);
            double hourfee = 0;
            try
            {
                // A NULL sum (no rows) fails to parse and becomes 0.
                hourfee = double.Parse(o.ToString());
            }
            catch (Exception) { hourfee = 0; }
            return hourfee;
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Only a quantity edit changes the total; other columns leave the parameter grid
            // untouched.
            if (e.Col == grid.Cols.Fixed + PrjDMachineCalCols.Colnumber)
            {
                decimal tol = 0;
                try
                {
                    decimal price = decimal.Parse(grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colprice].ToString());
                    decimal nUm = decimal.Parse(grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colnumber].ToString());
                    // Unlike MapCustRow2C1Row this total is not rounded; a parse failure sets it
                    // to 0.
                    tol = price * nUm;
                }
                catch (Exception) { tol = 0; }

                grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colpricetotol] = tol;
                setParGrid(grid);
            }
        }
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            // Inserts and deletes change the machine sum, so the price is recomputed after each.
            setParGrid(grid);
        }
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            setParGrid(grid);
        }

        /// <summary>
        /// Selects the machine with this code on the machine tab of the base-price page.
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            if (!this.TheGrid.IsSelectionValid()) return;
            TheModule.m_PrjMachineDetail.GotoMachine(this.TheGrid[this.TheGrid.Row,
                this.TheGrid.ColFixed + PrjDMachineCalCols.ColMachineCode].ToString().Trim());
        }
    }

    /// <summary>
    /// A machine grid under the selected item of a water or wind price tree (PrjFTreeCalCols
    /// layout, as PrjSTreeCalCols): its rows belong to the item's material code, and a
    /// hand-entered item or one above tree level 3 keeps them as they are.
    /// </summary>
    public abstract class PrjDfsItemMachineCal : PrjDfsMachineCal
    {
        protected PrjDfsItemMachineCal()
            : base("ColID|ColMaterialCode|机械代号|机械名称|单位|ColNumberGG|单价|数量|合价|sort")
        {
        }

        /// <summary>
        /// The material code of the item selected in the parent tree.
        /// </summary>
        protected override string MaterialCode(BaseGrid grid)
        {
            return grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjFTreeCalCols.ColMaterialCode].ToString();
        }

        /// <summary>
        /// Reloads this grid for the material code of the newly selected parent row; an
        /// out-of-range selection (e.g. on a fixed row) is ignored.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            if (grid.Row < grid.Rows.Fixed ||
                grid.Row >= grid.Rows.Count) return;
            Row row = grid.Rows[grid.Row];
            try
            {
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjFTreeCalCols.ColMaterialCode], null);
            }
            catch (Exception exc) { ExceptionFinction.HandleOtherExption(exc, this); return; }
        }

        /// <summary>
        /// The locked columns, and nothing at all under a hand-entered item.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            //人工编辑下不允许修改
            bool BlnEdit = false;
            // A missing or unparsable hand-entry flag counts as not hand-entered, so editing stays
            // allowed.
            try
            {
                BlnEdit = bool.Parse(grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed +
                    PrjFTreeCalCols.ColIsByHand].ToString());
            }
            catch (Exception) { BlnEdit = false; }
            if (BlnEdit) e.Cancel = true;
        }

        /// <summary>
        /// Add, delete, copy, paste and import are disabled only when the parent item is not
        /// hand-entered and its tree level is below 3.
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            //人工编辑下
            bool bln = false;
            try
            {
                bln = bool.Parse(this.TheGrid.ParentGrid[this.TheGrid.ParentGrid.Row,
                    this.TheGrid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.ColIsByHand].ToString());
            }
            catch (Exception) { bln = false; }
            bool IsShow = false;
            bool isZgc = false;
            try
            {
                // Tree codes use 4 characters per level, so "00010002" gives level 2.
                int level =
                this.TheGrid.ParentGrid[this.TheGrid.ParentGrid.Row,
                    this.TheGrid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.ColTreeCode].ToString().Length / TreeFunction.TreeCodeLength;
                if (level < 3) isZgc = true;
            }
            catch (Exception) { isZgc = false; }

            if (!bln)
            {
                if (isZgc) IsShow = true;
            }
            this.TheGrid.UIElement.COMM_ADD.Enabled = !IsShow;
            this.TheGrid.UIElement.COMM_DELETE.Enabled = !IsShow;
            this.TheGrid.UIElement.COMM_COPY.Enabled = !IsShow;
            this.TheGrid.UIElement.COMM_PASTE.Enabled = !IsShow;
            this.TheGrid.UIElement.COMM_IMPORT.Enabled = !IsShow;
            this.TheGrid.UIElement.COMM_IMPORTOTHER.Enabled = !IsShow;
            this.TheGrid.UIElement.COMM_IMPORT_FROMBASERATION.Enabled = !IsShow;
            // Going to the detail only needs a valid selection, whatever the hand-entry or level
            // state.
            this.TheGrid.UIElement.COMM_GOTODETAIL.Enabled = this.TheGrid.IsSelectionValid();
        }

        /// <summary>
        /// Returns the first row of the parameter grid whose spell key (in column spellCol)
        /// matches exactly after trimming, or -1 when none does.
        /// </summary>
        protected int getRow(string strSpell, BaseGrid grid, int spellCol)
        {
            int ret = -1;
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                string spell = grid[i, grid.Cols.Fixed + spellCol].ToString().Trim();
                if (spell.Equals(strSpell))
                {
                    ret = i;
                    break;
                }
            }
            return ret;
        }
    }
}
