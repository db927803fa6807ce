/*
 * Manages the grid of pumps under the selected parent tree row. Rows are loaded, inserted, updated
 * and deleted through stored procedures, and new pumps are picked in a selection dialog. Each
 * quantity edit, insert or delete sums the stored totals for that parent from
 * PriceMaterialDFSMachine. That sum goes into the _WindWaterMachineFee row of the parameter grid,
 * and PrjFParCal.SetWindFee then recomputes the wind fee and, for rows that are not hand-edited,
 * the parent's price. The parent row's hand-edit flag and tree code depth decide which cells can
 * be edited and which commands are enabled, and a detail command jumps to the matching machine in
 * the base price list.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex.PrjMachine;
using ZalbeRex.Static;
using ZalbeRex.Function;
using System.Windows.Forms;
using ZalbeRex.ExportData;

namespace ZalbeRex.PrjDfShui
{
    public class PrjFMachineSBCal : PrjDataAccess
    {
        public PrjFMachineSBCal()
        {
            // Captions are matched by position to the PrjFMachineSBCalCols offsets used in the
            // rest of this class.
            this.GridCaption = "ColID|ColMaterialCode|机械代号|机械名称|单位|ColNumberGG|单价|数量|合价|sort";
            this.m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID = 0;
        }

        public override int DataColFrozen
        {
            get { return 4; }
        }
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand result = new SqlCommand();
            result.Connection = this.m_Connection;
            result.CommandType = CommandType.StoredProcedure;
            result.CommandText = "[dbo].[GS_DFS_selectMachine]";
            result.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_SELECT_FMachineSB(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand result = new SqlCommand();
            result.Connection = this.m_Connection; ;
            result.CommandType = CommandType.StoredProcedure;
            result.CommandText = "[dbo].[GS_DFS_DeleteMachine]";
            result.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_DELETE_FMachineSB(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand result = new SqlCommand();
            result.CommandType = CommandType.StoredProcedure;
            result.CommandText = "[dbo].[GS_DFS_updateMachine]";
            result.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_update_FMachineSB(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand result = new SqlCommand();
            result.Connection = this.m_Connection;
            result.CommandType = CommandType.StoredProcedure;
            result.CommandText = "[dbo].[GS_DFS_MachineInsert]";
            result.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_insert_FMachineSB(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // Rows returned by the dialog are added as a batch, and GljCode hands the parent row's
            // material code back to the caller.
            batchAdd = true;
            GljCode = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + PrjFTreeCalCols.ColMaterialCode].ToString();
            // The dialog is a shared instance, so each of the settings below is assigned again on
            // every call.
            ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail TheDialog = ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
            TheDialog.Name = "添加水泵";
            TheDialog.PageVisible = Dialog.DlgInsertDetail.ShowPageFlag.Machine;
            Dialog.DlgInsertDetail.StructForSelect SelectFlag = new ZalbeRex.Dialog.DlgInsertDetail.StructForSelect();
            SelectFlag.gljCode = GljCode; ;
            // These selection settings point the dialog at the PriceMaterialDFSMachine table and
            // its MachineCode column, keyed by the parent code.
            SelectFlag.selfTableGlJcode = "gljcode";
            SelectFlag.ISLike = 0; SelectFlag.ISZero = 1;
            SelectFlag.SelectType = 1;
            SelectFlag.SelWhere = null;
            SelectFlag.TableColGlj = "MachineCode";
            SelectFlag.TableName = "PriceMaterialDFSMachine";
            TheDialog.SelectFlag = SelectFlag;
            TheDialog.TheModule = TheModule;
            TheDialog.ShowDialog();
            // Only an OK result returns the chosen rows; any other result returns null.
            if (TheDialog.DialogResult == DialogResult.OK)
                return TheDialog.TheSelectedTable;
            else
                return null;
        }
        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                // Both numbers are parsed before any cell is assigned, so an unparseable quantity
                // or price leaves the grid row untouched and only reports the error. The total is
                // rounded to three decimals: quantity 2 at 1.2345 gives 2.469.
                decimal num = decimal.Parse(_row["数量"].ToString());
                decimal pri = decimal.Parse(_row["预算单价"].ToString());
                decimal pritol = Math.Round(num * pri, 3);
                gridRow[colFixed + PrjFMachineSBCalCols.ColMaterialCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjFMachineSBCalCols.ColMachineCode] = _row["代号"];
                gridRow[colFixed + PrjFMachineSBCalCols.Colname] = _row["名称"];
                gridRow[colFixed + PrjFMachineSBCalCols.Colunit] = _row["单位"];
                gridRow[colFixed + PrjFMachineSBCalCols.Colprice] = _row["预算单价"];
                gridRow[colFixed + PrjFMachineSBCalCols.Colnumber] = _row["数量"];
                gridRow[colFixed + PrjFMachineSBCalCols.ColNumberGG] = _row["额定容量"];
                // Every mapped row is tagged with the pump sort DFSMachine.SB, which is the same
                // sort the fee sum filters on.
                gridRow[colFixed + PrjFMachineSBCalCols.Colsort] = DFSMachine.SB;
                gridRow[colFixed + PrjFMachineSBCalCols.Colpricetotol] = pritol;


            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex); }
        }
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            if (grid.Row < grid.Rows.Fixed ||
                grid.Row >= grid.Rows.Count) return;
            Row row = grid.Rows[grid.Row];
            try
            {
                // Reloads this grid with the pumps under the newly selected parent row's material
                // code.
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjFTreeCalCols.ColMaterialCode], null);
            }
            catch (Exception exc) { ExceptionFinction.HandleOtherExption(exc); return; }
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            //屏蔽修改
            if (e.Col == grid.Cols.Fixed + PrjFMachineSBCalCols.ColMachineCode ||
                e.Col == grid.Cols.Fixed + PrjFMachineSBCalCols.Colname||
                e.Col == grid.Cols.Fixed + PrjFMachineSBCalCols.Colprice ||
                e.Col == grid.Cols.Fixed + PrjFMachineSBCalCols.Colpricetotol||false)
                e.Cancel = true;
            //人工编辑下不允许修改
            bool BlnEdit = false;
            try
            {
                // An unreadable flag counts as not hand-edited, so only the locked columns stay
                // closed.
                BlnEdit = bool.Parse(grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.Cols.Fixed + 
                    PrjFTreeCalCols.ColIsByHand].ToString());
            }
            catch (Exception) { BlnEdit = false; }
            if (BlnEdit) e.Cancel = true;
        }

        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            //人工编辑下
            bool bln = false;
            try
            {
                // An unreadable hand-edit flag counts as false, as it does in OnBeforeEdit.
                bln = bool.Parse(this.TheGrid.ParentGrid[this.TheGrid.ParentGrid.Row,
                    this.TheGrid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.ColIsByHand].ToString());

            }
            catch (Exception) { bln = false; }
            bool IsShow = false;
            bool isZgc = false;
            try
            {
                // Depth is the tree code length divided by 4 using integer division: an
                // 8-character code gives level 2 and counts as shallow, while a 12-character code
                // gives 3 and does not.
                int level =
                this.TheGrid.ParentGrid[this.TheGrid.ParentGrid.Row,
                    this.TheGrid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.ColTreeCode].ToString().Length / 4;
                if (level < 3) isZgc = true;
            }
            catch (Exception) { isZgc = false; }

            // Editing commands are disabled only for a shallow row that is not hand-edited; a
            // hand-edited row or a deeper row keeps them enabled.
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
            // Goto detail depends only on whether a row is selected.
            this.TheGrid.UIElement.COMM_GOTODETAIL.Enabled = this.TheGrid.IsSelectionValid();


        }

        //计算机械台班费用
        private double SumMachineHourFee(BaseGrid grid)
        {
            // Sums the pricetotol values stored in the table, not in the grid cells, for every
            // pump row under the parent's material code. Single quotes in the code are doubled
            // before it goes into the SQL text.
            string gljCode = grid.ParentGrid[grid.ParentGrid.Row,
                grid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.ColMaterialCode].ToString();
            string strSql = @"select Sum(pricetotol) from dbo.PriceMaterialDFSMachine where sort={0} and GljCode='{1}'";
            strSql = string.Format(strSql, DFSMachine.SB, gljCode.Replace("'", "''"));
            object o = TheModule.ExecuteScalar(CommandType.Text, strSql);
            double hourfee = 0;
            // A missing or non-numeric result yields 0.
            try
            {
                hourfee = double.Parse(o.ToString());
            }
            catch (Exception) { hourfee = 0; }
            return hourfee;
        }
        private int getRow(string strSpell, BaseGrid grid)
        {
            // Looks in the parameter grid's spell column, because this lookup is only used on that
            // grid; it returns the first exact trimmed match or -1.
            int ret = -1;
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                string spell = grid[i, grid.Cols.Fixed + PrjFParCalCols.ColFldEle_SPell].ToString().Trim();
                if (spell.Equals(strSpell))
                {
                    ret = i;
                    break;
                }
            }
            return ret;
        }        
      

        /// <summary>
        /// 支撑部分台班费
        /// </summary>
        /// <param name="grid"></param>
        public void setParGrid(BaseGrid grid)
        {
            double fee = SumMachineHourFee(grid);
            // The fee is written into the parameter module's grid, not this one, and SetWindFee
            // then reads it together with the other parameters.
            BaseGrid par = TheModule.m_PrjFpar.TheGrid;
            par[getRow("_WindWaterMachineFee", par),
                par.Cols.Fixed + PrjFParCalCols.ColFldEle_Num, true] = fee;

            TheModule.m_PrjFpar.SetWindFee(par);
        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            if (e.Col == grid.Cols.Fixed + PrjFMachineSBCalCols.Colnumber)
            {
                decimal tol = 0;
                try
                {
                    // The total after an edit is stored unrounded, unlike the three-decimal total
                    // used in mapping; an unparseable price or quantity gives 0. Example: price
                    // 1.5 and quantity 3 give 4.5.
                    decimal price = decimal.Parse(grid[e.Row, grid.Cols.Fixed +
                        PrjFMachineSBCalCols.Colprice].ToString());
                    decimal nUm = decimal.Parse(grid[e.Row,
                        grid.Cols.Fixed + PrjFMachineSBCalCols.Colnumber].ToString());
                      tol = price * nUm;
                }
                catch (Exception) { tol = 0; }
              
                grid[e.Row, grid.Cols.Fixed + PrjFMachineSBCalCols.Colpricetotol] = tol;
                // Refreshing the parameter grid after each quantity change keeps the wind fee in
                // step with the pump totals.
                setParGrid(grid);
            }
        }
        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            // Inserts also change the stored sum, so the parameter grid is refreshed in the same
            // way.
            setParGrid(grid);
        }
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            // Deletes also change the stored sum, so the parameter grid is refreshed in the same
            // way.
            setParGrid(grid);
        }

        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            if (!this.TheGrid.IsSelectionValid()) return;
            // Switches to base price tab 4, resets the machine sort grid to its first data row,
            // then selects the main machine row whose GLjCode column matches this row's trimmed
            // machine code.
            string code = this.TheGrid[this.TheGrid.Row,
                this.TheGrid.ColFixed + PrjFMachineSBCalCols.ColMachineCode].ToString().Trim();
            BaseGrid gridJS = null;
            TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex = 4;
            gridJS = TheModule.m_PrjMachineSort.TheGrid;
            gridJS.Row = gridJS.Rows.Fixed;
            gridJS = TheModule.m_PrjMachineMain.TheGrid;
            gridJS.Row = gridJS.FindRow(code, gridJS.Rows.Fixed,
                gridJS.ColFixed + PrjMachineMainCols.ColGLjCode,
                true, true, false);
        }
    }

}
