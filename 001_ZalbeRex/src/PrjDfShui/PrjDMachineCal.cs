using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex.PrjMachine;
using ZalbeRex.Static;
using ZalbeRex.Function;
using System.Windows.Forms;

namespace ZalbeRex.PrjDfShui
{
    /// <summary>
    /// Data access for the diesel generator grid of the electricity price; rows belong to the
    /// electricity code C110010 and are tagged with sort DFSMachine.CYJ. Twin of PrjFMachineSBCal:
    /// the summed machine fee feeds the _EngineTotalFee parameter of the electricity price.
    /// </summary>
    public class PrjDMachineCal : PrjDataAccess
    {
        /// <summary>
        /// 电价的工料机编号
        /// </summary>
        public static readonly string DGljCode = "C110010";

        public PrjDMachineCal()
        {
            // Captions are pipe-separated and must stay in the same order as the
            // PrjDMachineCalCols indices.
            this.GridCaption = "ColID|ColMaterialCode|机械代号|机械名称|单位|额定容量|单价|数量|合价|sort";
            this.m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID = 0;
        }

        /// <summary>
        /// Keeps the first four data columns frozen while scrolling.
        /// </summary>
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
            SqlParameter[] parameters = ParameterDefine.get_SELECT_DMachine(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand result = new SqlCommand();
            result.Connection = this.m_Connection;
            result.CommandType = CommandType.StoredProcedure;
            result.CommandText = "[dbo].[GS_DFS_DeleteMachine]";
            SqlParameter[] parameters = ParameterDefine.get_DELETE_DMachine(row);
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
            SqlParameter[] parameters = ParameterDefine.get_update_DMachine(row);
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
            SqlParameter[] parameters = ParameterDefine.get_insert_DMachine(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }

        /// <summary>
        /// Batch-adds diesel generators picked in the insert dialog under the electricity code;
        /// returns null when the dialog is cancelled, so nothing is inserted.
        /// </summary>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            batchAdd = true;
            GljCode = DGljCode;
            ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail TheDialog = ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
            TheDialog.Name = "添加柴油发电机";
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
                gridRow[colFixed + PrjDMachineCalCols.Colsort] = DFSMachine.CYJ;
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
        private double SumMachineHourFee()
        {
            // Sums totals in the database, not the grid, so the result includes every saved
            // diesel row of the electricity price.
            string strSql = @"select Sum(pricetotol) from dbo.PriceMaterialDFSMachine where sort=@Sort and GljCode=@GljCode";
            SqlParameter[] parameters = {
                new SqlParameter("@Sort", DFSMachine.CYJ),
                new SqlParameter("@GljCode", DGljCode) };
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

        /// <summary>
        /// The electricity parameter grid: the page keeps it in UserData of the diesel grid.
        /// </summary>
        private BaseGrid ParGrid(BaseGrid grid)
        {
            BaseGrid par = grid == null ? null : grid.UserData as BaseGrid;
            if (par == null)
                par = TheModule.m_PrjDPar.TheGrid;
            return par;
        }

        /// <summary>
        /// 柴油发电机组(台)时总费用：写入电价参数 _EngineTotalFee，再重新计算电价
        /// </summary>
        public void setParGrid(BaseGrid grid)
        {
            double fee = SumMachineHourFee();
            BaseGrid par = ParGrid(grid);
            if (par == null) return;
            int row = TheModule.m_PrjDPar.getRow("_EngineTotalFee", par);
            if (row >= par.Rows.Fixed)
                par[row, par.Cols.Fixed + PrjDParCalCols.ColFldEle_Num, true] = fee;
            TheModule.m_PrjDPar.ComputeDfee(par);
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Quantity and rated capacity are saved as they are; only a quantity edit changes the
            // total.
            if (e.Col == grid.Cols.Fixed + PrjDMachineCalCols.Colnumber)
            {
                decimal tol = 0;
                try
                {
                    decimal price = decimal.Parse(grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colprice].ToString());
                    decimal nUm = decimal.Parse(grid[e.Row, grid.Cols.Fixed + PrjDMachineCalCols.Colnumber].ToString());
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
        /// Switches to the machine tab of the base-price page and selects the machine with this
        /// code.
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked();
            if (!this.TheGrid.IsSelectionValid()) return;
            string code = this.TheGrid[this.TheGrid.Row,
                this.TheGrid.ColFixed + PrjDMachineCalCols.ColMachineCode].ToString().Trim();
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
