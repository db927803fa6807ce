/*
 * Edits the detail rows of the substitution selected in the parent grid and runs the server-side
 * prepare and apply steps for it. When the parent selection changes, that row's ID and new ration
 * sort are passed as user data to reload this grid, and with no valid parent row it reloads
 * without them. Only the replacement code and memo are editable. The code is chosen through an
 * insert-detail dialog whose first selected row fills code, name and unit. PrePare confirms,
 * deletes PriceMachine rows whose gljcode MachineChange_Select_All_Noused_Machine returns, runs
 * MachineChange_PrepareData and reloads, and Done runs MachineChange_Done with the same two
 * values.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using ZalbeRex.Dialog.DlgInsertDetail;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.ChangeMachine
{
    public class ChangeMachinedetail:PrjDataAccess
    {
        public ChangeMachinedetail()
        {
            // Ten pipe-separated titles, one per data column.
            GridCaption = "id|sort|编号|名称|单位|替换编号|替换名称|替换单位|type|备注";
        }
        public override SqlCommand Get_SelectCommand(object row)
        {


            SqlCommand dataCommand = new SqlCommand();
            dataCommand.Connection = m_Connection;
            dataCommand.CommandType = CommandType.StoredProcedure;
            dataCommand.CommandText = "MachineChangeMain_SELECT";

            SqlParameter[] p = ParameterDefine.get_SELECT_MachineChangeMain(row);

            for (int i = 0; i < p.Length; i++)
                dataCommand.Parameters.Add(p[i]);

            return dataCommand;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand dataCommand = new SqlCommand();
            dataCommand.Connection = m_Connection;
            dataCommand.CommandType = CommandType.StoredProcedure;
            dataCommand.CommandText = "MachineChangeMain_UPDATE";

            SqlParameter[] p = ParameterDefine.get_UPDATE_MachineChangeMain(row);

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
        public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
            if (parendGrid == null)
                return;

            // A parent row before the data rows, such as -1 with nothing selected, or past the end
            // reloads this grid with no user data and stops.
            if (parendGrid.Row < parendGrid.Rows.Fixed ||
                parendGrid.Row >= parendGrid.Rows.Count)
            {
                theGrid.UpdateData(true);
                return;
            }

            Row parentGridRow = parendGrid.Rows[parendGrid.Row];

            try
            {
                // Reads the parent cells through ChangeMachineMainCols positions, so the parent
                // grid must use that layout. The order is ID first, then new ration sort.
                object[] UD = {parentGridRow[parendGrid.ColFixed + ChangeMachineMainCols.ID] ,
                                      parentGridRow[parendGrid.ColFixed + ChangeMachineMainCols.RationSortnew ]}; 
              
                theGrid.UpdateData(true, UD);

            }
            catch (Exception e)
            {
                // A failed read or reload goes to the shared exception handler instead of
                // propagating.
                ExceptionFinction.HandleOtherExption(e);
            }
        }
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            if (grid == null)
                return;

            // The "..." combo list gives the replacement-code cell an ellipsis button, whose click
            // reaches OnCellButtonClick.
            grid.Cols[grid.Cols.Fixed + ChangeMachinedetailCols.Gljcodenew].ComboList = "...";
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // Every column except replacement code and memo is cancelled.
            if (e.Col != grid.Cols.Fixed + ChangeMachinedetailCols.Gljcodenew && 
                e.Col != grid.Cols.Fixed + ChangeMachinedetailCols.memo)
                e.Cancel = true;
        }

        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);

            // The local starts null, so the dialog taken from TheDialog is reconfigured on every
            // click.
            ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail dlgInsert = null;
            try
            {
                if (dlgInsert == null)
                {
                    dlgInsert = DlgInsertDetail.DlgInsertDetail.TheDialog;
                    dlgInsert.PageVisible = DlgInsertDetail.ShowPageFlag.Machine;
                    dlgInsert.Name = "机械列表";
                    dlgInsert.RationSort = TheGlobalRationSort;             // 当前的定额库
                    // Search settings handed over as SelectFlag: table PriceMachineDetail, column
                    // detailcode, empty starting code, SelWhere left null.
                    DlgInsertDetail.StructForSelect tqu = new DlgInsertDetail.StructForSelect();
                    tqu.gljCode = "";
                    tqu.selfTableGlJcode = "gljcode";
                    tqu.ISZero = 0;
                    tqu.ISLike = 1;
                    tqu.TableName = "PriceMachineDetail";
                    tqu.SelectType = 1;
                    tqu.TableColGlj = "detailcode";
                    tqu.SelWhere = null;
                    dlgInsert.SelectFlag = tqu;
                    dlgInsert.IsReplace = true;
                    // TheModule is assigned only when the dialog has none yet.
                    if (dlgInsert.TheModule == null)
                        dlgInsert.TheModule = TheModule;



                    // Hides three column groups in the dialog's selected-rows view.
                    DlgInsertDetail.StructSelectedColsFilter f = new DlgInsertDetail.StructSelectedColsFilter();
                    f.ShowEdrl = false;
                    f.ShowType = false;
                    f.ShowPrice = false;
                    

                    dlgInsert.SelectedColsFilter = f;
                }
                dlgInsert.ShowDialog();
                if (dlgInsert.DialogResult == DialogResult.OK)
                {
                    DataTable tables = dlgInsert.TheSelectedTable;
                    // Only the first selected row is used. A code ending in "_替换" is rejected and
                    // the cells keep their values. An empty table makes Rows[0] throw, and the
                    // catch reports it.
                    if (tables.Rows[0]["代号"].ToString().Trim().EndsWith("_替换"))
                        return;

                    // The code is written first, then the matching name and unit into their
                    // columns.
                    TheGrid[TheGrid.Row, TheGrid.ColFixed + ChangeMachinedetailCols.Gljcodenew, true] = tables.Rows[0]["代号"].ToString();
                    TheGrid[TheGrid.Row, TheGrid.ColFixed + ChangeMachinedetailCols.GljcodenewName] = tables.Rows[0]["名称"].ToString();
                    TheGrid[TheGrid.Row, TheGrid.ColFixed + ChangeMachinedetailCols.newunit] = tables.Rows[0]["单位"].ToString();
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex);
            }
        }

        public void PrePare()
        {
            // Works on the parent grid's selected substitution, and stops when there is none.
            BaseGrid grid = TheGrid.ParentGrid;
            if (grid == null || !grid.IsSelectionValid())
                return;

            // Button2 is the default, so pressing Enter cancels.
            if (DialogResult.No == MessageBox.Show(
                "系统建议您备份数据库，点击[是]继续操作,[否]取消",
                "提示",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Information,
                MessageBoxDefaultButton.Button2))
                return;

            // DoEvents lets the busy window paint before the long-running work blocks the thread.
            VbLibrary.ShowBusy busy = new VbLibrary.ShowBusy();
            busy.Show();
            Application.DoEvents();




            Row gridRow = grid.Rows[grid.Row];

            Cursor.Current = Cursors.WaitCursor;
            try
            {
                DataTable dtTemp = TheModule.ExecuteDataset(CommandType.StoredProcedure,
                         "MachineChange_Select_All_Noused_Machine").Tables[0];
                // Each returned gljcode is deleted with its own parameterized statement, one round
                // trip per row.
                for (int i = 0; i < dtTemp.Rows.Count; i++)
                {               
                     String str = "delete from dbo.PriceMachine where gljcode=@gljcode";
                     SqlParameter[] pDel = { new SqlParameter("@gljcode", dtTemp.Rows[i]["gljcode"]) };
                     TheModule.ExecuteNonQuery(CommandType.Text, str, pDel);
                 }

                // Same two values the detail grid loads with: the parent row ID and its new ration
                // sort, given directly as parameter values.
                SqlParameter[] p ={
                                    new SqlParameter("@changeSort ",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,gridRow[grid.ColFixed + ChangeMachineMainCols.ID]),
                               new SqlParameter("@RationSortNew ",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,gridRow[grid.ColFixed + ChangeMachineMainCols.RationSortnew])
                              };

                TheModule.ExecuteNonQuery(CommandType.StoredProcedure,
                        "MachineChange_PrepareData", p);

            }
            catch (Exception e)
            {
                ExceptionFinction.HandleOtherExption(e);

            }
            finally
            {
                // The cursor is reset even on failure. Because errors are caught, the busy window
                // also closes and the grid reloads after a failed step.
                Cursor.Current = Cursors.Default;
            }
            busy.Close();
            // Reloads this grid so it shows the prepared detail rows.
            this.TheGrid.UpdateData(true);
        }

        public void Done()
        {
            // Same guard and parameters as PrePare, but with no confirmation, no busy window and
            // no reload afterwards.
            BaseGrid grid = TheGrid.ParentGrid;
            if (grid == null || !grid.IsSelectionValid())
                return;

            Row gridRow = grid.Rows[grid.Row];

            try
            {
                Cursor.Current = Cursors.WaitCursor;
               
                SqlParameter[] p ={
                                    new SqlParameter("@changeSort ",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,gridRow[grid.ColFixed + ChangeMachineMainCols.ID]),
                               new SqlParameter("@RationSortNew ",SqlDbType.Int,4,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,gridRow[grid.ColFixed + ChangeMachineMainCols.RationSortnew])
                              };

                TheModule.ExecuteNonQuery(CommandType.StoredProcedure,
                        "MachineChange_Done",p);

            }
            catch (Exception e)
            {
                // A failed MachineChange_Done goes to the shared handler, and the cursor is still
                // reset.
                ExceptionFinction.HandleOtherExption(e);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }
    }
}
