/*
 * Shows and edits the detail lines of the machine entry selected in the main grid. It builds
 * stored-procedure commands for select, delete, update and insert from ParameterDefine parameters,
 * and the write commands also carry the module's WorldSelectRationsort. When the main grid's
 * selection changes, the selected row's GLjCode and Rationsort are packed into a scratch row and
 * the grid reloads from it. Adding opens the DlgInsertDetail picker for the parent code. Copy and
 * paste move rows through a DataSet, and pasted rows are re-pointed at the current parent code.
 * The Add command is disabled while the parent's unit is "%" or "元".
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using ZalbeRex.Static;
using ZalbeRex.Function;

using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using System.Data;
using ZalbeRex.Dialog;
using ZalbeRex.Dialog.DlgInsertDetail;

namespace ZalbeRex.Foundation.PrjMachine
{
    /// <summary>
    /// Zero-based data-column offsets, in the same order as the six GridCaption headings. Grid cell
    /// indexes add grid.ColFixed to them; for example, with one fixed column ColUnit (3) is cell
    /// column 4. DataRow indexes use them as they are.
    /// </summary>
    public class FPrjMachineDetailCols
    {
        public static int ColGLjCode = 0;
        public static int ColDetailCode = 1;
        public static int ColName = 2;
        public static int ColUnit = 3;
        public static int ColAmount = 4;
        public static int ColType = 5;
    }

    public class FPrjMachineDetail : PrjDataAccess
    {
        #region  Initialization
        public FPrjMachineDetail()
            : base()
        {
            // One pipe-separated heading per column, in FPrjMachineDetailCols order.
            this.GridCaption = "GLjCode|代号|名称|单位|数量|类别";
        }
        #endregion

        public override int DataColFrozen
        {
            get { return 2; }
        }

        #region Property From Outer
        /// <summary>
        /// Only builds the command on the shared m_FConnection; executing it is left to the caller.
        /// Unlike the write commands, select takes its parameters from the row alone.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)        
        {
            SqlCommand selectCMD = new SqlCommand();

            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;

            selectCMD.CommandText = @"dbo.PR_GljMachineDetail_SelectAllWLogic";

            SqlParameter[] parameters = ParameterDefine.get_SELECT_MACHINEDETAIL_Foundation(row);

            // Each generated parameter is attached one by one, in the order ParameterDefine
            // returns them.
            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);

            return selectCMD;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();

            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;

            selectCMD.CommandText = @"dbo.PR_GljMachineDetail_Delete";

            // The delete parameters also take WorldSelectRationsort, so the delete is scoped to
            // the currently selected Rationsort.
            SqlParameter[] parameters = ParameterDefine.get_DELETE_MACHINEDETAIL_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);

            return selectCMD;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();

            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;

            selectCMD.CommandText = @"dbo.PR_GljMachineDetail_Update";

            // The update is scoped to WorldSelectRationsort in the same way as delete.
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MACHINEDETAIL_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);

            return selectCMD;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();

            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;

            selectCMD.CommandText = @"dbo.PR_GljMachineDetail_Insert";

            // The insert likewise takes the module's current Rationsort alongside the row.
            SqlParameter[] parameters = ParameterDefine.get_INSERT_MACHINEDETAIL_Foundation(row, TheModuleFoundation.WorldSelectRationsort);

            for (int i = 0; i < parameters.Length; ++i) selectCMD.Parameters.Add(parameters[i]);
        
            return selectCMD;
        }

        /// <summary>
        /// Here grid is the parent (main) grid. Header rows and out-of-range rows are ignored, so
        /// no reload happens until a real data row is selected.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;

            if ((grid.Row < grid.Rows.Fixed) || (grid.Row >= grid.Rows.Count)) return;

            try
            {
                Row r = grid.Rows[grid.Row];

                // NewRow gives a detached row with the main table's schema, so the
                // FPrjMachineMainCols indexes line up. Only the two key fields are filled before
                // the row is passed as the reload argument to TheGrid.UpdateData.
                DataRow temprow = TheModuleFoundation.Fm_PrjMachineMain.TheDataTable.NewRow();

                //如下所示为重要行
                temprow[FPrjMachineMainCols.ColGLjCode] = r[grid.ColFixed + FPrjMachineMainCols.ColGLjCode];
                temprow[FPrjMachineMainCols.ColRationsort] = r[grid.ColFixed + FPrjMachineMainCols.ColRationsort];

                TheGrid.UpdateData(true, temprow, null);
            }

            catch (Exception ex)
            {
                // Failures are reported through ExceptionFinction and are not rethrown, so the
                // grid keeps its previous contents.
                ExceptionFinction.HandleOtherExption(ex);
            }
        }

        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // batchAdd is set before the guard, so the caller sees true even when the method
            // returns null.
            batchAdd = true;
            if ((grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed) || (grid.ParentGrid.Row > (grid.ParentGrid.Rows.Count - 1)))
                return null;

            // GljCode is returned to the caller by ref and is also used below as the dialog's
            // filter code.
            GljCode = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + FPrjMachineMainCols.ColGLjCode].ToString();

            // The dialog comes from the static TheDialog, and every setting below is written again
            // on each call.
            ZalbeRex.Foundation.Dialog.DlgInsertDetail.DlgInsertDetail ctForm = ZalbeRex.Foundation.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;

            ctForm.PageVisible = ShowPageFlag.Manual | ShowPageFlag.Meterial | ShowPageFlag.Machine;
            ctForm.Name = "机械";

            // The unit is taken from the currently selected detail row when the selection is
            // valid, and is empty otherwise.
            if (grid.IsSelectionValid())
                ctForm.unitCode = grid[grid.Row, grid.ColFixed + FPrjMachineDetailCols.ColUnit].ToString();
            else
                ctForm.unitCode = "";
            ctForm._isMachine = true;

            // The selection settings pair the parent code with the "gljcode" and "detailcode"
            // column names. The numeric flags are passed to the dialog as they are.
            ZalbeRex.Foundation.Dialog.DlgInsertDetail.StructForSelect selstruct = new ZalbeRex.Foundation.Dialog.DlgInsertDetail.StructForSelect();
            selstruct.gljCode = GljCode;
            selstruct.selfTableGlJcode = "gljcode";
            selstruct.ISZero = 0;
            selstruct.ISLike = 1;
            selstruct.TableName = "" ;
            selstruct.SelectType = 1;

            selstruct.TableColGlj = "detailcode";
            selstruct.SelWhere = null;

            ctForm.SelectFlag = selstruct;

            ctForm.TheModule = TheModuleFoundation;

            ctForm.ShowDialog();

            // The caller receives the picked rows only on OK. Cancel or close yields null.
            if (ctForm.DialogResult == DialogResult.OK) return ctForm.TheSelectedTable;
            else return null;
        }
        #endregion

        /// <summary>
        /// Copies named result columns into grid cells at ColFixed offsets. "parentGljCode" feeds
        /// ColGLjCode.
        /// </summary>
        public override void MapCustRow2C1Row(ref  C1.Win.C1FlexGrid.Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                gridRow[colFixed + FPrjMachineDetailCols.ColGLjCode] = _row["parentGljCode"];
                gridRow[colFixed + FPrjMachineDetailCols.ColDetailCode] = _row["代号"];
                gridRow[colFixed + FPrjMachineDetailCols.ColName] = _row["名称"];
                gridRow[colFixed + FPrjMachineDetailCols.ColUnit] = _row["单位"];
                gridRow[colFixed + FPrjMachineDetailCols.ColAmount] = _row["数量"];

                // string.Equals(object) matches only a string "元", so DBNull or other units take
                // the else branch.
                if ("元".Equals(_row["单位"]) )
                {
                    // 0.Equals matches only a boxed Int32 zero. For example, unit "元" with 类型 0
                    // shows FeeKindDefine.OneFee, while 类型 2, or any non-"元" unit, keeps the raw
                    // 类型 value.
                    if ( 0.Equals( _row["类型"]))
                        gridRow[colFixed + FPrjMachineDetailCols.ColType] = FeeKindDefine.OneFee;
                    else
                        gridRow[colFixed + FPrjMachineDetailCols.ColType] = _row["类型"];
                }
                else
                {
                    gridRow[colFixed + FPrjMachineDetailCols.ColType] = _row["类型"];
                }
                
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex);
            }
        }

        public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
        {
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // The DataMap turns stored type values into display text through the fee-kind
            // dictionary.
            grid.Cols[grid.ColFixed + FPrjMachineDetailCols.ColType].DataMap = FetchFeeSort.TheFeeKindDefine.dic;
            grid.Cols[grid.ColFixed + FPrjMachineDetailCols.ColType].TextAlign = TextAlignEnum.LeftCenter;
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            // The code, name and detail-code cells are locked. Only unit, amount and type remain
            // editable.
            if ((e.Col == grid.ColFixed + FPrjMachineDetailCols.ColGLjCode) ||
                (e.Col == grid.ColFixed + FPrjMachineDetailCols.ColName) ||
                (e.Col == grid.ColFixed + FPrjMachineDetailCols.ColDetailCode))
                e.Cancel = true;
        }

        public override void CopyTo(ref object copyToData)
        {
            DataSet ds = new DataSet();
            // Clone copies the schema only. ImportRow then copies each selected row's values into
            // it.
            DataTable dtNew = TheDataTable.Clone();
            System.Collections.ArrayList alCodes = new System.Collections.ArrayList();
            // The loop walks the selection from top row to bottom row. Each grid row is expected
            // to be bound to a DataRowView.
            for (int row = TheGrid.Selection.TopRow; row <= TheGrid.Selection.BottomRow; row++)
            {
                DataRowView drv = (DataRowView)TheGrid.Rows[row].DataSource;
                dtNew.ImportRow(drv.Row);
            }
            // With nothing copied, copyToData keeps whatever value it had.
            if (dtNew.Rows.Count <= 0) return;
            ds.Tables.Add(dtNew);
            copyToData = ds;
        }

        public override void PasteFrom(DataSet dt)
        {
            // Every pasted row is attached to the parent grid's current GljCode, with surrounding
            // spaces trimmed.
            string GljCode = TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + FPrjMachineMainCols.ColGLjCode].ToString().Trim();
            System.Collections.IList _result = null;
            foreach (DataRow _row in dt.Tables[0].Rows)
            {
                try
                {
                    // DataRow index 0 is used here without a ColFixed offset, because it addresses
                    // the DataTable and not the grid.
                    _row[FPrjMachineDetailCols.ColGLjCode] = GljCode;
                    // Each row is sent as an Added row. A failure on one row is swallowed and the
                    // loop moves on to the next.
                    _result = UpdateData(true, _row, DataRowState.Added);
                }
                catch (Exception)
                {
                }
            }
        }

        public override void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
        }
        public override void UpdateCommandsStatus()
        {
            try
            {
                // The base state is set first and then overridden for Add. If an exception occurs,
                // Add keeps whatever state had been set before it.
                base.UpdateCommandsStatus();

                if (TheGrid.ParentGrid.IsSelectionValid())
                {
                    string unitM = TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + FPrjMachineMainCols.ColUnit].ToString().Trim();
                    // For example, a parent unit of "台班" enables Add, while "%" or "元" disables
                    // it.
                    TheGrid.UIElement.COMM_ADD.Enabled = ((unitM.Equals("%") || unitM.Equals("元"))) ? false : true;
                }
                else
                    TheGrid.UIElement.COMM_ADD.Enabled = false;
            }
            catch (Exception)
            {
            }
        }
    }
}
