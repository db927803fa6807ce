/*
 * Lists machine substitutions for the current ration sort and supplies the grid's database
 * commands and edit hooks. ChangeMachineMainCols holds zero-based data-column positions. Grid
 * cells are reached by adding the fixed-column count, and DataRow fields use the position as is.
 * Loading runs a text EXEC for the global ration sort ID, while update, insert and delete run
 * stored procedures whose parameters ParameterDefine builds from the row. Before display the
 * new-sort column gets a lookup map and a selection handler, and edits to that column, inserts and
 * deletes reload the grid.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.ChangeMachine
{
    /// <summary>
    /// Positions are relative to the first data column, so with one fixed column ID 0 sits in grid
    /// column 1.
    /// </summary>
    public class ChangeMachineMainCols
    {                                        
        public static readonly int ID = 0;
        public static readonly int ChanegName = 1;//替换名称 
        public static readonly int RationSortOld = 2;
        public static readonly int RationSortOldName = 3;
        public static readonly int RationSortnew = 4;
        public static readonly int RationSortnewName = 5;
        public static readonly int memo = 6;
      
    }

    public class ChangeMachineMain:PrjDataAccess
    {

        public ChangeMachineMain()
        {
            // Seven pipe-separated titles, one for each position 0 to 6 in ChangeMachineMainCols,
            // in the same order.
            GridCaption = "id|替换名称|old|当前定额台时|替换后定额台时|new|备注";
            // Points the base class's ID index at column 0.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = ChangeMachineMainCols.ID;

        }
        public override SqlCommand Get_SelectCommand(object row)
        {
            

            SqlCommand dataCommand = new SqlCommand();
            dataCommand.Connection = m_Connection;
            dataCommand.CommandType = CommandType.Text;
            // The row argument is ignored, so every load returns the rows for the current global
            // ration sort ID.
            dataCommand.CommandText = "EXEC SDFOUNDATION..MachineChangeSort_SELECT "+TheGlobalRationSort.ID.ToString();

            return dataCommand;
        }
        
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand dataCommand = new SqlCommand();
            dataCommand.Connection = m_Connection;
            dataCommand.CommandType = CommandType.StoredProcedure;
            dataCommand.CommandText = "SDFOUNDATION..MachineChangeSort_UPDATE";          

            // The row is handed to ParameterDefine, which builds the parameter array added below.
            SqlParameter[] p = ParameterDefine.get_UPDATE_MachineChangeSort(row);

            for (int i = 0; i < p.Length; i++)
                dataCommand.Parameters.Add(p[i]);

            return dataCommand;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand dataCommand = new SqlCommand();
            dataCommand.Connection = m_Connection;
            dataCommand.CommandType = CommandType.StoredProcedure;
            dataCommand.CommandText = "SDFOUNDATION..MachineChangeSort_INSERT";

            SqlParameter[] p = ParameterDefine.get_INSERT_MachineChangeSort(row);

            for (int i = 0; i < p.Length; i++)
                dataCommand.Parameters.Add(p[i]);

            return dataCommand;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand dataCommand = new SqlCommand();
            dataCommand.Connection = m_Connection;
            dataCommand.CommandType = CommandType.StoredProcedure;
            dataCommand.CommandText = "SDFOUNDATION..MachineChangeSort_DELETE";

            SqlParameter[] p = ParameterDefine.get_DELETE_MachineChangeSort(row);

            for (int i = 0; i < p.Length; i++)
                dataCommand.Parameters.Add(p[i]);

            return dataCommand;
        }
        public override int DataColFrozen
        {
            get
            {
                return 1;
            }
        }

       


        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            // Ration sort IDs of 500 and above take their dictionary from RationSort_MachineSL,
            // and lower IDs take it from RationSort_MachineSD. Either way, dic becomes the DataMap
            // of the new-sort column, so its cells display mapped values for stored keys.
            if (this.TheGlobalRationSort.ID >= 500)
            {
                ZalbeRex.Static.RationSort_MachineSL loadmachine = new ZalbeRex.Static.RationSort_MachineSL(this.TheModule, TheGlobalRationSort.ID);
                grid.Cols[grid.ColFixed + ChangeMachineMainCols.RationSortnew].DataMap = loadmachine.dic;
            }
            else
            {
                ZalbeRex.Static.RationSort_MachineSD loadmachine = new ZalbeRex.Static.RationSort_MachineSD(this.TheModule, TheGlobalRationSort.ID);
                grid.Cols[grid.ColFixed + ChangeMachineMainCols.RationSortnew].DataMap = loadmachine.dic; 
            }

            // Subscribes on TheGrid rather than on the grid argument.
            TheGrid.SelChange += new EventHandler(TheGrid_SelChange);
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {            
            base.AfterEdit(grid, e);

            // UpdateData can move the cursor, so the current row is saved and restored. The reload
            // happens only when the new-sort column was edited.
            int r = grid.Row;
            if (e.Col == grid.Cols.Fixed + ChangeMachineMainCols.RationSortnew)
                grid.UpdateData(true);

            grid.Row = r;
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // Only the new-sort, memo and name columns accept edits, and every other column is
            // cancelled.
            if (e.Col != grid.Cols.Fixed + ChangeMachineMainCols.RationSortnew && 
                e.Col != grid.Cols.Fixed + ChangeMachineMainCols.memo 
                && e.Col != grid.Cols.Fixed + ChangeMachineMainCols.ChanegName)
                e.Cancel = true;
        }

        void TheGrid_SelChange(object sender, EventArgs e)
        {
            if (!TheGrid.IsSelectionValid())
                return;
            // If UserData is not a Label or a cell is null, the cast or ToString throws and is
            // swallowed, leaving the label text unchanged.
            try
            {
                Label label = (Label)TheGrid.UserData;
                label.Text = TheGrid[TheGrid.Row, TheGrid.ColFixed +ChangeMachineMainCols.RationSortOldName].ToString () + "  替换为： " +
                         TheGrid[TheGrid.Row, TheGrid.ColFixed +ChangeMachineMainCols.RationSortnewName].ToString() + " "; 
            }
            catch (Exception)
            {
            }
        }

        public override void OnBeforeInsertFromUI(DataRow dRow, 
            Row _gridRow, int colFixed, 
           Row parentGridRow, int parentColFixed, 
            object UserData)
        {
             base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);

            // The grid row needs the fixed-column offset and the DataRow uses the raw position.
            // Each is null-checked on its own, so either can be filled alone.
            if (_gridRow != null)
                _gridRow[colFixed + ChangeMachineMainCols.RationSortOld ] = TheGlobalRationSort.ID;  // 当前定额库
            if (dRow != null)
                dRow[ChangeMachineMainCols.RationSortOld] = TheGlobalRationSort.ID;  // 当前定额库
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            grid.UpdateData(true);
            // Count minus Fixed is the last data row: with 1 fixed row and 5 rows in total it
            // selects row 4.
            grid.Row = grid.Rows.Count - grid.Rows.Fixed;        
        }

        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            grid.UpdateData(true);
            // Same reload-and-select-last-row step as after a delete, so the new row ends up
            // selected after the reload.
            grid.Row = grid.Rows.Count - grid.Rows.Fixed;
        }



    }
}
