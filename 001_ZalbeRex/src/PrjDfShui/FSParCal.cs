/*
 * Computes a per-unit wind fee for the selected parent tree row from a small grid of named
 * parameters, each row found by the text in its spell column. Selecting a parent row reloads this
 * grid by the parent's material code. Editing a quantity, or a value pushed in from the pump
 * machine grid through SetWindFee, reruns the calculation. The result goes into the _WindFee row
 * and, unless the parent row is flagged as hand-edited, into the parent's price column, after
 * which the parent's end fee is recomputed. Quantities that are zero are drawn as blank cells.
 */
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
    /// Zero-based offsets that are added to the grid's fixed column count to reach a data column;
    /// their order matches the nine captions set in the PrjFParCal constructor.
    /// </summary>
    public class PrjFParCalCols
    {
        //如果修改对应改PrjMachineCalCols
        public static int ColparID = 0;
        public static int ColGljCode = 1;
        public static int ColFldEle_ID = 2;
        public static int ColFldEle_Para = 3;
        public static int ColFldEle_Unit = 4;
        public static int ColFldEle_Num = 5;
        public static int ColFldEle_Memo = 6;
        public static int ColFldEle_SPell = 7;
        public static int Colsort = 8;



    }
    public class PrjFParCal : PrjDataAccess
    {

        public PrjFParCal()
        {
            // Pipe-separated captions, one per column offset of PrjFParCalCols and in the same
            // order.
            this.GridCaption = "parID|GljCode|FldEleID|参数名称|单位|数量|备注|FldEleSPell|sort";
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
            result.CommandText = "[dbo].[GS_FSpar_Select]";
            result.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_SELECT_FPar(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand result = new SqlCommand();
            result.CommandType = CommandType.StoredProcedure;
            result.CommandText = "[dbo].[GS_DPar_Update]";
            result.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_DSFPar(row);
            for (int i = 0; i < parameters.Length; i++)
                result.Parameters.Add(parameters[i]);
            return result;
        }

        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;
            if (grid.Row < grid.Rows.Fixed ||
                grid.Row >= grid.Rows.Count) return;
            Row row = grid.Rows[grid.Row];
            try
            {
                // Reloads this grid with the parameter rows that belong to the newly selected
                // parent row's material code; a failure goes to the shared exception handler.
                TheGrid.UpdateData(true, row[grid.ColFixed + PrjFTreeCalCols.ColMaterialCode], null);
            }
            catch (Exception exc) { ExceptionFinction.HandleOtherExption(exc); return; }
        }
        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            // Only quantity edits start a recalculation, and that recalculation can also change
            // the parent row's price.
            if (e.Col == grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num)
                SetWindFee(grid);
        }
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {

            //人工编辑下不允许修改
            if (bool.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                grid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.ColIsByHand].ToString()))
                e.Cancel = true;

            if (e.Col == grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num)
            {
                // The result row and both machine fee rows hold computed values, so their quantity
                // cells are locked; the water machine fee is written by the pump machine grid.
                if (e.Row == getRow("_WindFee", grid) || e.Row == getRow("_WindMachinefee", grid)
                    || e.Row == getRow("_WindWaterMachineFee", grid))
                    e.Cancel = true;
            }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            if (grid == null) return;
            // Quantities are shown with three decimal places.
            grid.Cols[grid.ColFixed + PrjFParCalCols.ColFldEle_Num].Format = "0.000";
        }
        private double getWindFee(BaseGrid grid)
        {
            // Each input is looked up by its spell key; a missing or unparseable value falls back
            // to 0, except K, which falls back to 0.8.
            double f = 0;
            double machfee = 0; double watermachfee = 0; double k = 0, lost = 0, nums = 0;
            double forReain = 0, machineRepair = 0;
            //水泵unit为台班，按8小时计算

            string strSql = @"select top 1 case unit when '台班' then 8 else 1 end as unitnum  from dbo.PriceMaterialDFSMachine where sort=2 ";
            double hour = CommonCSharp.Function.ToDouble(TheModule.ExecuteScalar(CommandType.Text, strSql),1d);
         
            try
            {
                nums = double.Parse(grid[getRow("_WindMachineNum", grid),
                     grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception) { nums = 0; }
            //k
            try
            {
                k = double.Parse(grid[getRow("_K", grid),
                      grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
                // A K of zero would zero the divisor, so it is replaced by 0.8 and the default is
                // written back into the grid; an unreadable K is treated the same way.
                if (Math.Abs(k) <= 0.0000001)
                {
                    k = 0.8;
                    grid[getRow("_K", grid),
                     grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num, true] = 0.8;
                }
            }
            catch (Exception) { k = 0.8; grid[getRow("_K", grid),
                     grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num, true] = 0.8; }
            try
            {
                lost = double.Parse(grid[getRow("_WindLost", grid),
                    grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
                // Loss is a percentage; at 100 or more the factor 1 - lost / 100 would be zero or
                // negative, so the loss is set to 0.
                if (lost >= 100) lost = 0;
            }
            catch (Exception) { lost = 0; }
            try
            {
                machfee = double.Parse(grid[getRow("_WindMachinefee", grid),
                    grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception) { machfee = 0; }
            try
            {
                watermachfee = double.Parse(grid[getRow("_WindWaterMachineFee", grid),
                    grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception) { watermachfee = 0; }

            try
            {
                forReain = double.Parse(grid[getRow("_WindForCoolfee", grid),
                grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
                // When a water machine fee is present, the cooling fee is cleared both in the
                // calculation and in its grid cell.
                if (Math.Abs(watermachfee) > 0)
                {
                    forReain = 0;
                    grid[getRow("_WindForCoolfee", grid),
                grid.Cols.Fixed + PrjSParCalCols.ColFldEle_Num, true] = 0;
                }
            }
            catch (Exception) { forReain = 0; }
            try
            {
                machineRepair = double.Parse(grid[getRow("_WindmachineRepare", grid),
        grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num].ToString());
            }
            catch (Exception) { machineRepair = 0; }

            // With no machines the fee is 0 rather than a division by zero. Example: machine fee
            // 240, water fee 0, 1 machine, K 0.8 and hour 1 give 240 / 48 = 5; a loss of 20 gives
            // 5 / 0.8 = 6.25; cooling 0.5 plus repair 0.25 bring it to 7.0.
            if (Math.Abs(nums) <= 0.0000001) f = 0;
            else
                f =(machfee + watermachfee) / (nums * 60 * k * hour) / (1 - lost / 100)+
                    forReain+ machineRepair;
            return f;
        }
        private int getRow(string strSpell, BaseGrid grid)
        {
            // Scans every row, fixed rows included, for the first one whose trimmed spell text
            // equals the key exactly, and returns -1 when no row matches.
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
     
        public void SetWindFee(BaseGrid grid)
        {
            double fee = getWindFee(grid);
            // The fee is stored in the _WindFee row; a hand-edited parent keeps its own price, and
            // any other parent gets the fee as its price plus an end fee recomputation.
            grid[getRow("_WindFee", grid), grid.Cols.Fixed + PrjFParCalCols.ColFldEle_Num, true] = fee;
            if (!bool.Parse(grid.ParentGrid[grid.ParentGrid.Row,
                grid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.ColIsByHand].ToString()))
            {
                grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.Cols.Fixed + PrjFTreeCalCols.Colprice, true] = fee;
                TheModule.m_PrjFTree.computeEndFee(grid.ParentGrid);
            }
        }
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                base.OnDrawOwnerCell(grid, e);
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count)
                    return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count)
                    return;
                // A quantity that parses to zero, within 0.00001, is drawn blank; text that does
                // not parse is drawn unchanged because the exception is swallowed.
                if (e.Col == grid.ColFixed + PrjFParCalCols.ColFldEle_Num)
                {
                    decimal test = decimal.Parse(grid[e.Row, e.Col].ToString());
                    if (Math.Abs(test) <= 0.00001m)
                        e.Text = "";
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
