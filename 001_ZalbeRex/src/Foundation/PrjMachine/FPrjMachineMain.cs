/*
 * Lists the machine entries under the category selected in the sort grid, and filters rows already
 * loaded instead of querying again. FilterRows looks up the TreeIDs of the selected category and
 * all of its descendants, found by treecode prefix, and combines them with the search box into the
 * DataView RowFilter. The UnSort toggle switches the view to entries whose TREEID is -1.
 * CancelSort moves the selected entries to -1, and a drag Move assigns them to the target
 * category's TreeID. Both write through text SQL, then reload and refilter. New entries come from
 * the NewGljCode dialog and take the selected category's TreeID.
 */
using System;
using System.Text;
using System.Windows.Forms;

using ZalbeRex.Static;

using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using static VbLibrary.DragBetweenGrids;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.Function;
using ZalbeRex.Foundation.Dialog;


namespace ZalbeRex.Foundation.PrjMachine
{
    /// <summary>
    /// Zero-based data-column offsets, matching the ten GridCaption headings in order. Grid cells
    /// add ColFixed to them.
    /// </summary>
    public class FPrjMachineMainCols
    {
        public static int ColRationsort = 0;
        public static int ColGLjCode = 1;
        public static int ColTreeID = 2;
        public static int ColName = 3;
        public static int ColSpell = 4;
        public static int ColUnit = 5;
        public static int ColGGName = 6;
        public static int ColGGNumeric = 7;
        public static int ColIsChange = 8;
        public static int ColMemo = 9;
    }
    public class FPrjMachineMain : PrjDataAccess
    {
        #region Initialization
        /// <summary>
        /// When true, FilterRows shows only entries with TREEID = -1. The flag also sets the UnSort
        /// check state and disables CancelSort.
        /// </summary>
        private bool IsClikedUnSort = false;
        private bool _isneedInsertdetail = false;
        /// <summary>
        /// A single builder reused for the filter text. FilterRows clears it at the start of each
        /// run.
        /// </summary>
        System.Text.StringBuilder m_Filter = new System.Text.StringBuilder();

        public FPrjMachineMain()
            : base()
        {
            // One pipe-separated heading per FPrjMachineMainCols entry, in the same order.
            GridCaption = "RationSort|代号|TreeId|名称|Spell|单位|机械类别|型号|高程调整|备注";
        }
        #endregion

        /// <summary>
        /// Four leading data columns, Rationsort through Name by index.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 4; }
        }

        #region Property From Outer
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();

            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;

            // The select takes only the row-derived parameters from ParameterDefine.
            selectCMD.CommandText = @"NEW_PR_Machine_SelectALL";
            SqlParameter[] parameters = ParameterDefine.get_SELECT_MACHINEMAIN_Foundation(row);

            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);

            return selectCMD;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();
            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;
            selectCMD.CommandText = @"dbo.PR_GljMachine_Delete";

            SqlParameter[] parameters = ParameterDefine.get_DELETE_MACHINEMAIN_Foundation(row);

            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);
            return selectCMD;
        }



        /// <summary>
        /// The update parameters come from the row alone, without WorldSelectRationsort.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();
            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;
            selectCMD.CommandText = @"NEW_PR_Machine_UPDATE";

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MACHINEMAIN_Foundation(row);

            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);
            return selectCMD;
        }

        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand selectCMD = new SqlCommand();
            selectCMD.Connection = m_FConnection;
            selectCMD.CommandType = CommandType.StoredProcedure;
            selectCMD.CommandText = @"NEW_PR_Machine_INSERT";

            SqlParameter[] parameters = ParameterDefine.get_INSERT_MACHINEMAIN_Foundation(row);

            for (int i = 0; i < parameters.Length; ++i)
                selectCMD.Parameters.Add(parameters[i]);
            return selectCMD;
        }

        /// <summary>
        /// A change of category refilters the loaded rows only; nothing is fetched from the
        /// database.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)
        {
            if (grid == null) return;

            if ((grid.Row < grid.Rows.Fixed) || (grid.Row >= grid.Rows.Count)) return;

            FilterRows(theGrid);
        }

        /// <summary>
        /// Grid values are read at colFixed offsets and written to plain DataRow indexes.
        /// Rationsort comes from the module, not from the grid row.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed,
            Row parentGridRow, int parentColFixed, object UserData)
        {
            if (dRow != null)
            {
                dRow[FPrjMachineMainCols.ColRationsort] = TheModuleFoundation.WorldSelectRationsort;
                dRow[FPrjMachineMainCols.ColGLjCode] = _gridRow[colFixed + FPrjMachineMainCols.ColGLjCode];
                dRow[FPrjMachineMainCols.ColTreeID] = _gridRow[colFixed + FPrjMachineMainCols.ColTreeID];
                dRow[FPrjMachineMainCols.ColName] = _gridRow[colFixed + FPrjMachineMainCols.ColName];
                dRow[FPrjMachineMainCols.ColUnit] = _gridRow[colFixed + FPrjMachineMainCols.ColUnit];
                dRow[FPrjMachineMainCols.ColGGName] = _gridRow[colFixed + FPrjMachineMainCols.ColGGName];
                dRow[FPrjMachineMainCols.ColGGNumeric] = _gridRow[colFixed + FPrjMachineMainCols.ColGGNumeric];
                dRow[FPrjMachineMainCols.ColSpell] = _gridRow[colFixed + FPrjMachineMainCols.ColSpell];
                dRow[FPrjMachineMainCols.ColMemo] = _gridRow[colFixed + FPrjMachineMainCols.ColMemo];
                dRow[FPrjMachineMainCols.ColIsChange] = _gridRow[colFixed + FPrjMachineMainCols.ColIsChange];
            }
        }

        /// <summary>
        /// isAdd and isNeedGljcode are set to true even when the dialog is cancelled.
        /// </summary>
        public override Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljcode)
        {
            isNeedGljcode = true;
            isAdd = true;
            // The last fixed row (index Rows.Fixed - 1) serves as a scratch row to carry the new
            // values back to the caller.
            Row gridRow = (grid.Rows[grid.Rows.Fixed - 1]);

            NewGljCode ctForm = new NewGljCode(TheModuleFoundation, 4);
            ctForm.ShowDialog();

            if (ctForm.isCanAdd)
            {

                int _grid_ColFixed = grid.ColFixed;

                // The TreeID comes from the sort grid's current row, so the new entry lands in the
                // selected category.
                object _treeId = grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + FPrjMachineSortCols.ColTreeID];

                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColName] = ctForm._name;
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColUnit] = ctForm._unit;
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColGLjCode] = ctForm._gljcode;
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColTreeID] = _treeId;
                // Fields the dialog does not supply get fixed defaults: empty GGName and Memo, 0
                // for GGNumeric and IsChange.
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColGGName] = "";
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColGGNumeric] = 0;
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColMemo] = "";
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColIsChange] = 0;
                gridRow[_grid_ColFixed + FPrjMachineMainCols.ColRationsort] = TheModuleFoundation.WorldSelectRationsort;

                return gridRow;
            }
            else
                return null;
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            
        }

        /// <summary>
        /// Only the display text is changed; the stored cell value is left as it is.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            try
            {
                int columnIndex = e.Col - grid.ColFixed;
                if (columnIndex == FPrjMachineMainCols.ColGGNumeric)
                {
                    double value = 0;
                    try
                    {
                        // A null cell or unparsable text lands in the empty catch and leaves value
                        // at 0.
                        value = double.Parse(grid[e.Row, e.Col].ToString());
                    }
                    catch (Exception)
                    {
                    }
                    // Values within 1e-7 of zero are drawn blank. For example, "0" or "0.00000001"
                    // show nothing, while "1.5" is shown.
                    if (Math.Abs(value) < 1e-7)
                    {
                        e.Text = "";
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(grid, ex);
            }
        }
        #endregion

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            // The fixed unit choices include "元" and "%", the two units that block Add in the
            // detail grid.
            grid.Cols[grid.ColFixed + FPrjMachineMainCols.ColUnit].ComboList = "台时|台班|组时|组班|元|%";
        }

        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            base.OnBeforeDelete(grid, row, ref canDelete);
            // The base result is overridden, so deletion is allowed whatever the base decided.
            canDelete = true;
        }

        private void FilterRows(BaseGrid grid)
        {
            try
            {
                string filterSort = "(Price>0) ";

                m_Filter.Length = 0;

                // TheGrid.UserData must be a Control[] with the search TextBox at 0 and the
                // CheckBox at 1. If the casts fail, the outer catch keeps the previous filter.
                Control[] ctrls = (Control[])TheGrid.UserData;
                TextBox txtResult = (TextBox)ctrls[0];
                CheckBox checkBoxSoSo = (CheckBox)(ctrls[1]);

                string recipeCodeString = ((grid.ParentGrid[grid.ParentGrid.Row, grid.ParentGrid.ColFixed + FPrjMachineSortCols.ColTreeCode])).ToString();

                // Finds the selected node and all of its descendants in the same Rationsort by
                // treecode prefix. For example, "01" matches "01", "0102" and "010203" but not
                // "02".
                string sqlstr = @" select treeid FROM [GljMachineSort] WHERE  RationSort={1}
                                                              AND  [treecode] IN (SELECT [treecode] FROM [GljMachineSort]  WHERE RationSort={1}
                                                                                        AND  LEFT([treecode], Len('{0}')) ='{0}') ";
                // The tree code has its single quotes doubled before it is placed inside the
                // quoted literals. {1} receives WorldSelectRationsort.
                sqlstr = string.Format(sqlstr, recipeCodeString.Replace("'", "''"), TheModuleFoundation.WorldSelectRationsort);

                DataTable dtmp = TheModuleFoundation.ExecuteDataset(CommandType.Text, sqlstr).Tables[0];
                string strDtmp = "";

                // The TreeIDs are joined with commas. For example, 5, 7 and 9 give "5,7,9,", and
                // the trailing comma is then removed.
                for (int i = 0; i < dtmp.Rows.Count; i++)
                {
                    strDtmp += dtmp.Rows[i][0].ToString() + ",";
                }
                // With no matching rows this Substring throws, and the outer catch leaves the
                // RowFilter as it was.
                strDtmp = strDtmp.Substring(0, strDtmp.Length - 1);

                if (!IsClikedUnSort)
                {
                    m_Filter.Append(" TREEID in (" + strDtmp + ")");
                }
                else
                {
                    m_Filter.Append(" TREEID = -1 ");
                }

                if (txtResult.Text.Trim().Length > 0)
                {
                    string resultString = txtResult.Text.Trim();
                    // "%" and "'" are stripped from the search text. Without the checkbox the LIKE
                    // has no wildcards; checked, "abc" becomes "%abc%" and matches Spell, GljCode
                    // or Name containing it.
                    resultString = resultString.Replace("%", "").Replace("'", "");
                    if (checkBoxSoSo.Checked) resultString = "%" + resultString + "%";
                    m_Filter.Append(" AND ( Spell LIKE '" + resultString + "' OR GljCode LIKE '" + resultString +
                                              "' OR Name LIKE '" + resultString + "' )");
                }

                // The filter acts on the in-memory DefaultView, so hidden rows stay loaded.
                _set.Tables[0].DefaultView.RowFilter = m_Filter.ToString();
            }
            catch (Exception)
            {
            }
        }

        public void CheckBoxSoSo_CheckedChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public void txtResult_TextChanged(object sender, EventArgs e)
        {
            FilterRows(TheGrid);
        }

        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();

            TheGrid.UIElement.COMM_UNSort.Checked = IsClikedUnSort;
            // CancelSort is available only in normal mode and only with a valid selection.
            TheGrid.UIElement.COMM_CancelSort.Enabled = ((!IsClikedUnSort) && TheGrid.IsSelectionValid());
            TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.ParentGrid.IsSelectionValid();
        }

        public DataTable DtgetDetail(string gljcode)
        {
            return null;
        }

        public void COMM_UNSort_Click(object sender,ClickEventArgs e)
        {
            if (IsClikedUnSort)
                IsClikedUnSort = false;
            else
                IsClikedUnSort = true;

            FilterRows(TheGrid);
        }

        public void COMM_Drag_Click(object sender,ClickEventArgs e)
        {
        }

        /// <summary>
        /// Moves the selected entries out of their category by setting TREEID to -1, the value the
        /// UnSort view shows.
        /// </summary>
        public void COMM_CancelSort_Click(object sender, ClickEventArgs e)
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            string strPara = "";

            for (int row = TheGrid.Selection.TopRow; row <= TheGrid.Selection.BottomRow; row++)
            {
                // Each selected code is quoted with its quotes doubled. For example, A1 and B'2
                // give 'A1','B''2',.
                strPara += "'" + TheGrid[row, TheGrid.ColFixed + FPrjMachineMainCols.ColGLjCode].ToString().Replace("'", "''") + "',";
            }

            string updsql = @"UPDATE dbo.GljMachine SET TREEID=-1 WHERE Rationsort={0} AND GLJCODE IN (" + strPara.Substring(0, strPara.Length - 1) + ")";
            TheModuleFoundation.ExecuteNonQuery(CommandType.Text, string.Format(updsql,TheModuleFoundation.WorldSelectRationsort));

            // The whole grid is reloaded and then refiltered, so the moved rows drop out of the
            // current view.
            TheGrid.UpdateData(true, null, null);

            FilterRows(TheGrid);

            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        public void DragGrid(DragInfo info)
        {
            // The target category's TreeID is read from the DataRow held in the sort grid row's
            // UserData at RowTarget.
            object _treeId = ((DataRow)(((RowCol)(TheGrid.ParentGrid).Rows[info.RowTarget]).UserData))[FPrjMachineSortCols.ColTreeID];
            switch (info.DropStyle)
            {
                case DragDropEffects.Copy:
                    for (int row = info.RowFirst; row <= info.RowLast; row++)
                    {
                    }
                    break;
                case DragDropEffects.Move:
                    string strPara = "";

                    for (int row = info.RowFirst; row <= info.RowLast; row++)
                    {
                        strPara += "'" + TheGrid[row, TheGrid.ColFixed + FPrjMachineMainCols.ColGLjCode].ToString().Replace("'", "''") + "',";
                    }

                    // Moves the dragged rows, RowFirst through RowLast, into the target category
                    // within the current Rationsort.
                    string updsql = @"UPDATE dbo.GljMachine SET TREEID={0} WHERE Rationsort={1} AND GLJCODE IN (" + strPara.Substring(0, strPara.Length - 1) + ")";
                    TheModuleFoundation.ExecuteNonQuery(CommandType.Text, string.Format(updsql,_treeId, TheModuleFoundation.WorldSelectRationsort));

                    break;
            }
            // The reload and refilter run after the switch for any drop style.
            TheGrid.UpdateData(true, null, null);

            FilterRows(TheGrid);
        }       
    }
}
