/*
 * Loads, edits and saves the rations attached to the price row selected in a parent grid, and
 * builds each new ration's resource makeup in the database. Select, insert, update and delete go
 * through stored procedures whose parameters come from ParameterDefine. Adding follows a fixed
 * path: OnAfterAddButtonClicked shows the selection dialog and recreates a temp table,
 * MapCustRow2C1Row fills each new grid row, and MapC1Row2DataRow sorts the saved rows into
 * per-type lists. OnAfterInsertRowSpecial then writes the base, append and sub-price makeup, and
 * OnAfterBatchInserted refreshes prices and reselects a row. curParentInfo, set by getParentInfo,
 * is read by the mapping and insert steps, so a parent row must be selected first. TheDetail must
 * be assigned before deletes, edits, batch inserts or pastes, since each of them recalculates the
 * price through it.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

using ZalbeRex.Dialog.DlgInsertDetail;
using ZalbeRex.Function;
using ZalbeRex.Static;

using C1.Win.C1FlexGrid;

using VbLibrary;
using VbLibrary.Define;

using CustomFormula;
using ZalbeRex.PrjMachine;

namespace ZalbeRex.EngineePrice
{
    /// <summary>
    /// Child-side data access: TheGrid.ParentGrid holds the price rows, and the selected price row
    /// owns the rations shown here.
    /// </summary>
    public class PrjPriceRation : PrjDataAccess
    {
        /// <summary>
        /// Cleared when the add dialog returns OK and set back to true at the end of
        /// OnAfterBatchInserted.
        /// </summary>
        public bool FiredChildWhenSelChanded = true;
        /// <summary>
        /// Reset to false at the start of ReplaceRetionGlj and set to true when the range-based
        /// change dialog runs; OnAfterBatchInserted then calls TheDetail.updateformular.
        /// </summary>
        public bool ISChangeRation = false;//判断是否是换算定额产生的
        /// <summary>
        /// Detail-side object whose CalcluteEngineePrice is called after deletes, edits, batch
        /// inserts and pastes.
        /// </summary>
        public PrjRationDetail TheDetail = null;//定额构成表，定额明细资源
        /// <summary>
        /// Two elements: [0] is the selected PriceID and [1] is the user name, or empty when the
        /// price row is not editable. It is written by getParentInfo; MapCustRow2C1Row,
        /// ReplaceRetionGlj and OnAfterBatchInserted read element [0].
        /// </summary>
        private object[] curParentInfo = null;//当前编辑单价的对应信息
        /// <summary>
        /// These three lists are recreated each time the add dialog returns OK, and
        /// MapC1Row2DataRow fills them by GljType; the append and sub-price lists are processed in
        /// OnAfterInsertRowSpecial.
        /// </summary>
        ArrayList InsertedBaseRationRows = null;//临时暂存表的临时记录
        ArrayList InsertedAppendRationRows = null;//临时暂存表的临时记录
        ArrayList InsertedSubpriceRows = null;//临时暂存表的临时记录
        /// <summary>
        /// Keys are ration codes of sub-price rows whose grid UserData was true. It is cleared at
        /// the start of each add, and InsertSubPriceDetail uses it to link to an existing ration
        /// instead of copying its makeup.
        /// </summary>
        Hashtable linkedRationTable = new Hashtable();

        public PrjPriceRation()
        {
            // Pipe-separated captions, seventeen in all, one per column of this grid.
            GridCaption = "PriceID|RationID|AllowEdit|编号|名称|Spell|单位|数量|Amount|ManualNum|MaterialNum|MachineNum|Note|子单价|RationSort|GljType|LinkCount";
            m_ColIdex = new ColIdexs();
            // RationID is used as the row identity column.
            m_ColIdex.ID = PrjPriceRationCols.RationID;
        }

        #region "继承自父类的重载函数"
        /// <summary>
        /// Reports five as the frozen data column count to the base grid.
        /// </summary>
        public override int DataColFrozen { get { return 5; } }
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand sqlCommand = new SqlCommand();
            sqlCommand.Connection = this.m_Connection;
            sqlCommand.CommandType = CommandType.StoredProcedure;//别添加冲量，别删除表中没用的字段
            sqlCommand.CommandText = "GS_ProjRation_Select";//别添加冲量，别删除表中没用的字段
            SqlParameter[] sqlParameters = ParameterDefine.get_SELECT_PriceRation(row);
            for (int i = 0; i < sqlParameters.Length; i++) sqlCommand.Parameters.Add(sqlParameters[i]);
            return sqlCommand;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand sqlCommand = new SqlCommand();
            sqlCommand.Connection = this.m_Connection;
            sqlCommand.CommandType = CommandType.StoredProcedure;//别添加冲量，别删除表中没用的字段
            sqlCommand.CommandText = "GS_ProjRation_Insert";
            SqlParameter[] sqlParameters = ParameterDefine.get_INSERT_PriceRation(row);
            for (int i = 0; i < sqlParameters.Length; i++) sqlCommand.Parameters.Add(sqlParameters[i]);
            return sqlCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand sqlCommand = new SqlCommand();
            sqlCommand.Connection = this.m_Connection;
            sqlCommand.CommandType = CommandType.StoredProcedure;
            sqlCommand.CommandText = "GS_ProjRation_Update";

            DataRow theRow = (DataRow)row;
            // Reads the username stored on the ProjRation row being updated so it can be passed
            // into the update parameters; this extra query runs once for every updated row, before
            // the update itself.
            object UserName = TheModule.ExecuteScalar(CommandType.Text, string.Format("(select username from dbo.ProjRation where Rationid ={0} )", theRow[PrjPriceRationCols.RationID]));
            SqlParameter[] sqlParameters = ParameterDefine.get_UPDATE_PriceRation(row, UserName);
            for (int i = 0; i < sqlParameters.Length; i++) sqlCommand.Parameters.Add(sqlParameters[i]);
            return sqlCommand;
        }

        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand sqlCommand = new SqlCommand();
            sqlCommand.Connection = this.m_Connection;
            sqlCommand.CommandType = CommandType.StoredProcedure;
            sqlCommand.CommandText = "GS_ProjRation_Delete";
            SqlParameter[] sqlParameters = ParameterDefine.get_DELETE_PriceRation(row);
            for (int i = 0; i < sqlParameters.Length; i++) sqlCommand.Parameters.Add(sqlParameters[i]);
            return sqlCommand;
        }

        #endregion

        #region "自定义函数"

        /// <summary>
        /// Reads the parent grid's selected row. The allowEdit cell is cast straight to bool, so a
        /// null or non-bool cell throws. For example, allowEdit true and PriceID 57 give {57,
        /// UserName}, while false gives {57, ""}. The array is also cached in curParentInfo for the
        /// insert steps.
        /// </summary>
        public object[] getParentInfo(BaseGrid grid)
		{
            int colAllowEdit = grid.ColFixed + PrjPriceCols.allowEdit;
            int colPriceId = grid.ColFixed + PrjPriceCols.PriceID;
            string allowEdit = (bool)grid[grid.Row, colAllowEdit] ? this.UserName : "";
            object priceId = grid[grid.Row, colPriceId];
            object[] result = new object[2] { priceId, allowEdit };
            curParentInfo = result;
            return result;
        }

        /// <summary>
        /// 单价是否可编辑
        /// </summary>
        private bool IsParentAllowEdit(BaseGrid parentGrid)
        {
            // Returns true for every grid, so OnBeforeDelete always allows deletion and
            // OnAfterAddButtonClicked never stops at this check.
            return true;
        }

        #endregion

        #region "Grid中的事件,由函数UpdateDataGrid中赋值"

        /// <summary>
        /// Owner drawing puts a lock image in the last fixed column of rows whose AllowEdit is
        /// false, and shows Amount as the text of the ChangeFormula cell. On any error the grid is
        /// reloaded with no parent info, the lock image is shown and the exception is passed to the
        /// handler.
        /// </summary>
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            // Fixed header rows and indexes past the end are not drawn.
            if (!(e.Row >= grid.Rows.Fixed && e.Row < grid.Rows.Count)) return;
            try
            {
                int nextCol = grid.Cols.Fixed - 1;
                if (e.Col == nextCol && e.Row >= grid.Rows.Fixed)
                {
                    if (!(bool)grid[e.Row, grid.Cols.Fixed + PrjPriceRationCols.AllowEdit])
                        e.Image = (Image)ResourceMange.Images[3];
                }
                if (e.Col == grid.Cols.Fixed + PrjPriceRationCols.ChangeFormula)
                {                  
                    // A null Amount makes ToString throw, which sends drawing to the catch block.
                    e.Text = grid[e.Row, grid.Cols.Fixed + PrjPriceRationCols.Amount].ToString();
                }
            }
            catch (System.Exception Ex)
            {
                TheGrid.UpdateData(true, null, null);
                e.Image = (Image)ResourceMange.Images[3];
                ExceptionFinction.HandleOtherExption(Ex,this); 
            }
        }

        /// <summary>
        /// Only the MachineNum, ManualNum, MaterialNum, Amount, SubPrice and ChangeFormula columns
        /// can be edited; every other data column has its edit cancelled.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            int nextCol = grid.Cols.Fixed - 1;
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count 
                || e.Col < grid.ColFixed || e.Col >= grid.Cols.Count) return;

            int c1 = e.Col -  grid.Cols.Fixed;
            if (c1 != PrjPriceRationCols.MachineNum && c1 != PrjPriceRationCols.ManualNum && c1 != PrjPriceRationCols.MaterialNum
                && c1 != PrjPriceRationCols.Amount && c1 != PrjPriceRationCols.SubPrice && c1 != PrjPriceRationCols.ChangeFormula)
            {
                e.Cancel = true; return;
            }
        }
        /// <summary>
        /// Setting Row to -1 and then back reselects the same parent row, so the handling that
        /// depends on the parent selection runs again after the edit.
        /// </summary>
        public override void OnParentGrid_AfterEdit(BaseGrid parentGrid, BaseGrid theGrid, RowColEventArgs e)
        {
            int tempRow = parentGrid.Row;
            parentGrid.Row = -1;
            parentGrid.Row = tempRow;
        }
        /// <summary>
        /// Does nothing while TheGrid.isFresh is true, or when there is no grid or no valid data
        /// row. Otherwise it captures the parent info, which refreshes curParentInfo, and reloads
        /// this grid for that price.
        /// </summary>
        public override void OnParentGrid_SelChange(BaseGrid grid, BaseGrid theGrid)//大goldgrid鼠标点动
        {
            if (TheGrid.isFresh == true) return;
            if (grid == null) return;
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;//No Data
            //1.更新当前单价对应的基本项
            object[] parentInfo = getParentInfo(grid);
            TheGrid.UpdateData(true, parentInfo, null);
        }

        /// <summary>
        /// The result comes from IsParentAllowEdit, so deletion is permitted.
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            bool IsAllowEdit = IsParentAllowEdit(grid.ParentGrid);
            canDelete = IsAllowEdit;
        }
        /// <summary>
        /// After the base removes the rows, the price for the parent's selected row is
        /// recalculated.
        /// </summary>
        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);
            TheDetail.CalcluteEngineePrice(TheGrid.ParentGrid.Row); 
        }
        /// <summary>
        /// 添加定额时，执行的函数
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="batchAdd"></param>
        /// <param name="GljCode">返回添加的工料机的父单价编号</param>
        /// <returns></returns>
        public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // ConstString.RockeyConstR must equal 201606 or the add is refused with a warning and
            // null is returned. Which word goes into the message depends only on whether the value
            // is lower than 201606 or higher.
            int GGID = ConstString.RockeyConstR;
            if (GGID != 201606)
            {
                string strMsg = "软件";
                if (GGID < 201606) strMsg = "加密锁";
                MessageBox.Show(string.Format(Resource.Items["WAR_NoUpdate_Rockey"], 201606, GGID, strMsg), "提示");
                return null;
            }
            DlgInsertDetail TheDlgInsertDetail = null;
            try
            {
                // Linked sub-price codes are collected per add session, so entries from an earlier
                // add are dropped here.
                linkedRationTable.Clear();
                // Set before any check, so the caller sees batch mode even when the method later
                // returns null.
                batchAdd = true;
                if (IsParentAllowEdit(grid.ParentGrid) == false) return null;

                // The parent row's GljCode is returned through the ref parameter and also used as
                // the dialog's filter; a null cell throws, which lands in the outer catch and
                // returns null.
                GljCode = grid.ParentGrid[grid.ParentGrid.Row,
                    grid.ParentGrid.ColFixed + PrjMachine.PrjMachineMainCols.ColGLjCode].ToString();

                // The local was just set to null, so this block runs on every call and
                // reconfigures the shared DlgInsertDetail.TheDialog instance each time.
                if (TheDlgInsertDetail == null)
                {
                    TheDlgInsertDetail = DlgInsertDetail.TheDialog;
                    // Shows three pages: foundation rations, append rations and sub-prices.
                    TheDlgInsertDetail.PageVisible = ShowPageFlag.FoundationRation |ShowPageFlag.AppendRation | ShowPageFlag.SubPrice;

                    TheDlgInsertDetail.Name = "定额";
                    TheDlgInsertDetail.RationSort = this.TheGlobalRationSort;
                    // These lookup settings are handed to the dialog as they stand: table
                    // PriceMachineDetail, column detailcode, matched against the parent's GljCode.
                    StructForSelect SelectFlag = new StructForSelect();
                    SelectFlag.gljCode = GljCode;
                    SelectFlag.selfTableGlJcode = "gljcode";//Table GlJ
                    SelectFlag.ISZero = 0;
                    SelectFlag.ISLike = 1;
                    SelectFlag.TableName = "PriceMachineDetail";
                    SelectFlag.SelectType = 1;
                    SelectFlag.TableColGlj = "detailcode";//Table GlJ
                    SelectFlag.SelWhere = null;
                    TheDlgInsertDetail.SelectFlag = SelectFlag;
                    if (TheDlgInsertDetail.TheModule == null) TheDlgInsertDetail.TheModule = this.TheModule;
                    // Hides the Edrl, type and price columns in the dialog's selected list.
                    StructSelectedColsFilter selectedColsFilter = new StructSelectedColsFilter();
                    selectedColsFilter.ShowEdrl = false;
                    selectedColsFilter.ShowType = false;
                    selectedColsFilter.ShowPrice = false;

                    TheDlgInsertDetail.SelectedColsFilter = selectedColsFilter;
                }
                //如果第三方端点false则时间确定不可按
                if (TheGrid.Tag=="0")
                {
                    TheDlgInsertDetail.ButtonOk.Enabled=false;
                }
                TheDlgInsertDetail.ShowDialog();
                if (TheGrid.Tag == "0")
                {
                    return null;
                }
                if (TheDlgInsertDetail.DialogResult == DialogResult.OK)
                {
                    // Pending UI messages are processed first; then the parent row is reselected
                    // so the parent selection handling runs again before rows are added.
                    Application.DoEvents();
                    int tempRow = grid.ParentGrid.Row;
                    grid.ParentGrid.Row = -1;
                    grid.ParentGrid.Row = tempRow;

                    // New lists per add; MapC1Row2DataRow fills them as each selected row is
                    // saved.
                    InsertedBaseRationRows = new ArrayList();
                    InsertedAppendRationRows = new ArrayList();
                    InsertedSubpriceRows = new ArrayList();//初始化三个临时表格

                    try
                    {
                        // Any failure while dropping the old temp table is only passed to the
                        // handler, so creating the temp table still runs.
                        TheModule.ExecuteNonQuery(CommandType.Text, Resource.Items["DELETE_BASERATION_TEMP_TABLE"]);
                    }
                    catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }

                    string strSql = Resource.Items["CREATE_BASERATION_TEMP_TABLE"];//按照父的结构创建临时表格
                    TheModule.ExecuteNonQuery(CommandType.Text, strSql);
                    // Stays false until OnAfterBatchInserted finishes the batch.
                    FiredChildWhenSelChanded = false;
                    // The dialog's selected rows become the batch added to this grid.
                    return TheDlgInsertDetail.TheSelectedTable;//记录
                }
            }
            catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
            // Reached on Cancel or after any caught exception.
            return null;
        }

        /// <summary>
        /// Every new row starts editable, linked to the cached PriceID, with code, name, unit and
        /// quantity taken from the dialog columns 代号, 名称, 单位 and 数量. The three coefficients are set
        /// to 1 and SubPrice to false. ChangeFormula starts equal to the quantity, so AfterEdit can
        /// later recompute Amount from it. A missing dialog column throws and leaves the row only
        /// partly filled.
        /// </summary>
        public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                gridRow[colFixed + PrjPriceRationCols.AllowEdit] = true;
                gridRow[colFixed + PrjPriceRationCols.PriceID] = curParentInfo[0];//PriceID
                gridRow[colFixed + PrjPriceRationCols.RationCode] = _row["代号"];
                gridRow[colFixed + PrjPriceRationCols.Name] = _row["名称"];
                gridRow[colFixed + PrjPriceRationCols.Unit] = _row["单位"];
                gridRow[colFixed + PrjPriceRationCols.Amount] = _row["数量"];
                gridRow[colFixed + PrjPriceRationCols.ManualNum] = 1;
                gridRow[colFixed + PrjPriceRationCols.MaterialNum] = 1;
                gridRow[colFixed + PrjPriceRationCols.MachineNum] = 1;
                gridRow[colFixed + PrjPriceRationCols.Memo] = "";
                gridRow[colFixed + PrjPriceRationCols.SubPrice] = false;
                gridRow[colFixed + PrjPriceRationCols.ChangeFormula] = _row["数量"];
                // RationSort is filled from the dialog's parentGljCode column; ReplaceRetionGlj
                // compares it with the global ration sort.
                gridRow[colFixed + PrjPriceRationCols.RationSort] = _row["parentGljCode"];
                gridRow[colFixed + PrjPriceRationCols.GljType] = _row["GljType"];
                // A bool true here marks a sub-price row to be linked rather than copied (see
                // MapC1Row2DataRow).
                gridRow.UserData = _row["UserData"];
            }
            catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
        }

        public override void MapC1Row2DataRow(Row _C1Row, DataRow _DataRow, int colFixed)
        {
            // After the base copies grid values into the DataRow, the ration unit may fill the
            // parent price's unit, and the row is queued by type.
            base.MapC1Row2DataRow(_C1Row, _DataRow, colFixed);
            //以下按照单价单位更新我的单位
            string parentNewUint = _DataRow[PrjPriceRationCols.Unit].ToString();
            // m3 and m2 are swapped for single marker characters, and everything after the first
            // marker is cut off. For example, "10m3/t" becomes "10" followed by the m3 marker. An
            // index of 0 is not handled, so a unit that starts with m3 is left whole.
            parentNewUint = parentNewUint.Replace("m3", "\uE000").Replace("m2", "\uE001");
            if (parentNewUint.IndexOf("\uE000") > 0) parentNewUint = parentNewUint.Substring(0, parentNewUint.IndexOf("\uE000") + 1);
            if (parentNewUint.IndexOf("\uE001") > 0) parentNewUint = parentNewUint.Substring(0, parentNewUint.IndexOf("\uE001") + 1);

            object parentUnit = TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjPriceCols.Unit];
            // The parent price's unit is written only when it is null or blank; an existing unit
            // is never overwritten.
            if (parentUnit == null || parentUnit.ToString().Trim().Length <= 0)
                TheGrid.ParentGrid[TheGrid.ParentGrid.Row, TheGrid.ParentGrid.ColFixed + PrjPriceCols.Unit] = parentNewUint;
            //数据存贮在一个临时的表中
            int GljType = int.Parse(_DataRow["GljType"].ToString());
            // Base rations are queued here, although ReplaceRetionGlj works on the single row
            // passed to OnAfterInsertRowSpecial.
            if (GljType == ZalbeRex.Static.GljType.BaseRation) InsertedBaseRationRows.Add(_DataRow);
            if (GljType == ZalbeRex.Static.GljType.Append) InsertedAppendRationRows.Add(_DataRow);
            if (GljType == ZalbeRex.Static.GljType.SubPrice)
            {
                // Only a UserData that is a bool and true puts the code into linkedRationTable;
                // any other value leaves the row to be copied.
                if (_C1Row.UserData != null && _C1Row.UserData is bool && (bool)_C1Row.UserData == true)
                    linkedRationTable[_DataRow[PrjPriceRationCols.RationCode]] = true;
                InsertedSubpriceRows.Add(_DataRow);
            }
        }
        /// <summary>
        /// Writes the base makeup for the row, then runs the whole append and sub-price lists. Next
        /// it reads the chapter Content for treeid NewID from SDFoundation and appends it to the
        /// parent's ConstructPlan and to the TextBox held in TheGrid.UserData4. A null Content
        /// throws and goes to the grid exception handler.
        /// </summary>
        public override void OnAfterInsertRowSpecial(BaseGrid grid, DataRow row, int NewID)
        {
            try
            {
                ReplaceRetionGlj(row);
                InsertAppendRationDetail(InsertedAppendRationRows);
                InsertSubPriceDetail(InsertedSubpriceRows);
                //临时存储记录单价编制格式 BEGIN
                string sqlParameter = @" SELECT  Content FROM {0}..FoundationRationChapter   WHERE  treeid={1} ";
                sqlParameter = string.Format(sqlParameter, "SDFoundation", NewID);
                object TreeDispContent = TheModule.ExecuteScalar(CommandType.Text, sqlParameter);
                BaseGrid parentGrid = grid.ParentGrid;
                string strContent = parentGrid[parentGrid.Row, parentGrid.ColFixed + PrjPriceCols.ConstructPlan].ToString();
                // Appends only when the text is not already present. For example, with plan "A"
                // and content "B" the plan becomes "AB"; on a later row with content "B" nothing
                // changes.
                if (strContent.IndexOf(TreeDispContent.ToString()) < 0)
                {
                    parentGrid[parentGrid.Row, parentGrid.ColFixed + PrjPriceCols.ConstructPlan, true] = strContent + TreeDispContent.ToString();
                    ((TextBox)TheGrid.UserData4).Text = strContent + TreeDispContent.ToString();
                }
                //临时存储记录单价编制格式 End
            }
            catch (System.Exception ex) { ExceptionFinction.HandleBaseGridExption(grid, ex); }
        }

        /// <summary>
        /// Runs once the batch is saved. It pushes price updates for the cached PriceID through
        /// GS_ProjRationDetail_UpdatePrice, recalculates the price, restores
        /// FiredChildWhenSelChanded, selects the last row and, if a change-range replacement
        /// happened, refreshes formulas.
        /// </summary>
        public override void OnAfterBatchInserted(BaseGrid grid, DataRowCollection custRows)
        {
            object PriceRationId = curParentInfo[0];//当前的priceID；
            SqlParameter[] sqlParameters = {
                                         new SqlParameter("@PriceId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "",DataRowVersion.Proposed,PriceRationId)
                                     };

            TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "GS_ProjRationDetail_UpdatePrice", sqlParameters);
            TheDetail.CalcluteEngineePrice(TheGrid.ParentGrid.Row);//刷新合同综合单价的小计图片
            FiredChildWhenSelChanded = true;
            // Going through -1 forces a selection change even when the last row was already
            // selected.
            grid.Row = -1;
            grid.Row = grid.Rows.Count - 1;
            if (ISChangeRation)//如果是产生了新的定额
                TheDetail.updateformular();//刷新计算公式 
        }
        /// <summary>
        /// Each queued append row gets its makeup from GS_InsertRationDetail_Append, keyed by its
        /// new id and code. A failure on one row is passed to the handler and the loop goes on with
        /// the next row.
        /// </summary>
        public void InsertAppendRationDetail(ArrayList InsertedRows)
        {
            for (int i = 0; i < InsertedRows.Count; i++)
            {
                try
                {
                    DataRow tRow = (DataRow)InsertedRows[i];//还未进行替换
                    object RationId = tRow[PrjPriceRationCols.RationID];
                    object RationCode = tRow[PrjPriceRationCols.RationCode];
                    SqlParameter[] sqlParameters = {
                                             new SqlParameter("@RationId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "",DataRowVersion.Proposed, RationId),
                                             new SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "", DataRowVersion.Proposed,RationCode) };
                    TheModule.ExecuteNonQuery("dbo.GS_InsertRationDetail_Append", sqlParameters); //简单的插入定额构成 
                }
                catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
            }
        }

        /// <summary>
        /// 插入子单价定额
        /// </summary>
        /// <param name="InsertedRows"></param>
        public void InsertSubPriceDetail(ArrayList InsertedRows)
        {
            // For each queued row, finds the existing sub-price ration with the same code
            // (SubPrice = 1). A linked code deletes the newly inserted ProjRation row and points
            // the price at the existing ration in ProjPriceAndRation with ChangeFormula and Amount
            // 1. Any other code copies the existing ration's makeup onto the new id through
            // GS_InsertRationDetail_SubPrice. Errors are handled one row at a time.
            for (int i = 0; i < InsertedRows.Count; i++)
            {
                try
                {
                    DataRow tRow = (DataRow)InsertedRows[i];//还未进行替换
                    object RationId = tRow[PrjPriceRationCols.RationID];
                    object RationCode = tRow[PrjPriceRationCols.RationCode];
                    string str = "";
                    str = "SELECT RationID FROM ProjRation WHERE (RationCode = @RationCode) AND (SubPrice = 1)";
                    SqlParameter[] codeParameters = { new SqlParameter("@RationCode", RationCode) };
                    object SubRationId = TheModule.ExecuteScalar(CommandType.Text, str, codeParameters);
                    if (linkedRationTable[RationCode] != null)
                    {
                        str = "delete FROM ProjRation WHERE RationID={0}";
                        str = string.Format(str, RationId);
                        TheModule.ExecuteNonQuery(CommandType.Text, str);
                        str = "INSERT INTO ProjPriceAndRation (PriceID, RationID, ChangeFormula, Amount) VALUES ({0}, '{1}', 1, 1)";
                        str = string.Format(str, tRow[PrjPriceRationCols.PriceID], SubRationId);
                        TheModule.ExecuteNonQuery(CommandType.Text, str);
                        // The linked case skips the copy below, since the new ration row no longer
                        // exists.
                        continue;
                    }
                    SqlParameter[] sqlParameters = {                        
                            new SqlParameter("@NewRationId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)),  "", DataRowVersion.Proposed, RationId),
                            new SqlParameter("@FromRationId", SqlDbType.VarChar, 20, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "", DataRowVersion.Proposed,SubRationId)};
                    TheModule.ExecuteNonQuery("dbo.GS_InsertRationDetail_SubPrice", sqlParameters);
                }
                catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
            }
        }

        #endregion
        #region private function
        /// <summary>
        /// Has two phases. First it builds the new ration's makeup: if the row's sort equals the
        /// global ration sort, the base makeup is inserted, "%" units get coefficient changes, and
        /// in-range codes get the change-action dialog; otherwise the resource statement
        /// INSERT_BASERATION_NEED_REPLACE is run. Second, for the global sort it offers pending
        /// resource replacements in a dialog and saves them on OK.
        /// </summary>
        private void ReplaceRetionGlj(DataRow row)
        {
            // Without parent info neither phase runs and ISChangeRation is left as it was.
            if (curParentInfo == null) return;
            ISChangeRation = false;
            try
            {
                string sqlParameter = null;
                object RationSort = TheGlobalRationSort.ID;
                sqlParameter = Resource.Items["INSERT_BASERATION_NEED_REPLACE"];

                DataRow tRow = (DataRow)row;//还未进行替换
                object PriceId = curParentInfo[0];//当前的priceID；
                object RationId = tRow[PrjPriceRationCols.RationID];
                object RationCode = tRow[PrjPriceRationCols.RationCode];
                object PriceRationSort = tRow[PrjPriceRationCols.RationSort];

                // The sorts are compared as trimmed strings, so 5 and " 5" count as equal.
                if (PriceRationSort.ToString().Trim().Equals(RationSort.ToString().Trim()))
                {
                    //插入初始的定额构成
                    SqlParameter[] sqlParameters = {
                                                     new SqlParameter("@RationId", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "",DataRowVersion.Proposed, RationId),                                                
                                                     new SqlParameter("@RationSort", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "", DataRowVersion.Proposed,RationSort),
                                                     new SqlParameter("@RationCode", SqlDbType.VarChar, 20, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "",DataRowVersion.Proposed, RationCode)
                       };
                    TheModule.ExecuteNonQuery("dbo.GS_InsertRationDetail_Base", sqlParameters);//插入基础定额;增加RationCode
                    try
                    {
                        // Applies only to rations whose unit is exactly "%" after trimming.
                        if (tRow[PrjPriceRationCols.Unit].ToString().Trim().Equals("%"))
                        {
                            int thisRationId = (int)RationId;
                            ZalbeRex.Dialog.RationChange.dlgRationChange RationChange = new ZalbeRex.Dialog.RationChange.dlgRationChange(TheModule, TheGlobalRationSort.ID);
                            RationChange.ShowDialog();
                            // All three updates run only when changeC is non-empty. Each value is
                            // stored as ChangeFormula and also written directly after NewAmount,
                            // so a value of "*1.1" gives NewAmount = NewAmount *1.1.
                            if (RationChange.changeC != "")
                            //机械
                            {
                                string sql =
                                        "update dbo.ProjRationDetail set ChangeFormula='{1}' , NewAmount =NewAmount {1}  where RationID={0} and GljSort=2 and GljCode not in('C119040','CQ119040')";

                                string sqlM =
                                         "update dbo.ProjRationDetail set ChangeFormula='{1}'  , NewAmount =NewAmount {1}   where RationID={0} and GljSort=4";
                               
                                //合格钢格板特殊处理
                                string sqlM1 =
                                        "update dbo.ProjRationDetail set ChangeFormula='{1}'  , NewAmount =NewAmount {1}   where RationID={0} and GljCode  in('C119040','CQ119040')";

                                // The first update takes changeC for GljSort 2 without the two
                                // listed codes, the second takes changeM for GljSort 4, and the
                                // third takes changeC1 for the two listed codes only.
                                sql = string.Format(sql, thisRationId, RationChange.changeC);
                                sqlM = string.Format(sqlM, thisRationId, RationChange.changeM);
                                sqlM1 = string.Format(sqlM1, thisRationId, RationChange.changeC1);
                                
                                try
                                {
                                    // The updates run in order, and an error stops the remaining
                                    // ones without any message.
                                    TheModule.ExecuteNonQuery(CommandType.Text, sql);
                                    TheModule.ExecuteNonQuery(CommandType.Text, sqlM);
                                    TheModule.ExecuteNonQuery(CommandType.Text, sqlM1);
                                }
                                catch (System.Exception exSql)
                                {

                                }

                            }
                        }
                    }
                    catch (System.Exception ex) { }

                    // True when the code lies inside a configured range for the global sort (see
                    // isShow).
                    if (isShow(RationCode.ToString()) == true)
                    {
                        //在指定备件下定额替换
                        ISChangeRation = true;
                        ZalbeRex.Dialog.DlgInsertDetail.DlgRationChangeAction dlg = new ZalbeRex.Dialog.DlgInsertDetail.DlgRationChangeAction();
                        dlg.RationCode = RationCode.ToString();
                        dlg._rationsort = int.Parse(PriceRationSort.ToString());
                        dlg.TheModule = TheModule;
                        dlg.ShowDialog();
                        // Entries of -1 are skipped; each other chosen way is recorded for this
                        // ration through GS_000RationChange_insertNo.
                        int[] id = dlg.getwayID;
                        for (int j = 0; j < id.Length; j++)
                        {
                            if (id[j] == -1)
                            {
                                continue;
                            }
                            SqlParameter[] sqlParameters_ = {
                                                     new SqlParameter("@rationid", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "",DataRowVersion.Proposed, RationId),                                                
                                                     new SqlParameter("@rationsort", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "", DataRowVersion.Proposed,RationSort),
                                                     new SqlParameter("@changewayid", SqlDbType.Int, 9, ParameterDirection.Input, false, ((Byte)(0)), ((Byte)(0)), "",DataRowVersion.Proposed,  id[j])
                       };
                            TheModule.ExecuteNonQuery(CommandType.StoredProcedure, "dbo.GS_000RationChange_insertNo", sqlParameters_);
                        }
                        // The dialog returns statements separated by '|'. Blank pieces are
                        // skipped, _BBB_ is replaced by the new ration id, and a failing statement
                        // is ignored. For example, "A _BBB_|B" with id 12 runs "A 12" and then
                        // "B".
                        string[] sql = dlg.getSQL.Split('|');
                        for (int i = 0; i < sql.Length; i++)
                        {
                            try
                            {
                                if (sql[i].Trim().Equals(""))
                                {
                                    continue;
                                }
                                string sql1 = sql[i].Replace("_BBB_", RationId.ToString());
                                TheModule.ExecuteNonQuery(CommandType.Text, sql1);
                            }
                            catch
                            {
                            }
                        }
                        dlg.Close();
                    }
                }
                else
                {
                    // The resource text is formatted with {0} as the ration id, {1} as the row's
                    // sort and {2} as the ration code.
                    sqlParameter = string.Format(sqlParameter, RationId, PriceRationSort, RationCode);
                    TheModule.ExecuteNonQuery(CommandType.Text, sqlParameter);
                }
            }
            catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
               
            //下面为引入的定额替换
            try
            {
                // The stored procedure is run with the global sort; the dialog grid then loads its
                // rows for the same sort through UpdateData.
                DataSet SetRationSort = null;//更新后的替代品
                SqlParameter[] parameters = {
				new SqlParameter("@RationSort",SqlDbType.Int,9,ParameterDirection.Input
				,false,((System.Byte)(0)),((System.Byte)(0)),"",DataRowVersion.Proposed,TheGlobalRationSort.ID)
											};
                try
                {
                    SetRationSort = TheModule.ExecuteDataset("GS_Replace_GetNeedReplace", parameters);
                }
                catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
                ZalbeRex.Dialog.DlgInsertDetail.DlgRationReplace replaceDlg = new ZalbeRex.Dialog.DlgInsertDetail.DlgRationReplace();
                ZalbeRex.Dialog.DlgInsertDetail.PrjRationReplace prjReplace = new PrjRationReplace();
                prjReplace.TheModule = TheModule;
                replaceDlg.m_GridMain.InitialBaseGrid(null, prjReplace);
                replaceDlg.m_GridMain.GridName = "定额替换";
                replaceDlg.m_GridMain.UpdateData(true, TheGlobalRationSort.ID, null);
                replaceDlg.m_GridMain.BindData(null);
                // The dialog opens only when there is at least one replacement row.
                if (prjReplace.m_DataSet.Tables[0].Rows.Count > 0)
                {
                    replaceDlg.ShowDialog();
                    if (DialogResult.OK == replaceDlg.DialogResult)
                        SaveRationAll(replaceDlg);
                }
            }
            catch (System.Exception ex) { ExceptionFinction.HandleOtherExption(ex, null); }
        }
        private void SaveRationAll(ZalbeRex.Dialog.DlgInsertDetail.DlgRationReplace replaceDlg)
        {
            // Each row of the dialog's table pairs an old resource code with GljCodeNew, UnitNew,
            // GljSort and a Number factor.
            DataTable prjTempReplace = replaceDlg.m_GridMain.PrjDataAccess.m_DataSet.Tables[0];
            object RationSort = TheGlobalRationSort.ID;
            string sqlParameter = null;
            for (int i = 0; i < prjTempReplace.Rows.Count; i++)
            {
                DataRow oldRow = prjTempReplace.Rows[i];
                object newRationSort = oldRow["RationSort"];
                object oldGljCode = oldRow["GljCode"];
                object newGljCode = oldRow["GljCodeNew"];
                object newAmount = oldRow["Number"];
                // Rows with no new code are dropped from the table, which also keeps them out of
                // the saving step at the end.
                if (newGljCode == null || newGljCode.ToString().Trim().Length == 0)
                {
                    prjTempReplace.Rows.Remove(oldRow);
                    // Remove shifts the later rows up, so the index steps back to avoid skipping a
                    // row.
                    i--;
                    continue;
                }
                object newUnit = oldRow["UnitNew"];
                object newType = oldRow["GljSort"];
                // Rewrites matching rows in the #T temp table to the new code, unit and type under
                // the global sort, and multiplies Amount by Number; for example Amount 2 with
                // Number 1.5 becomes 3.
                sqlParameter = "update #T set RationSort=@RationSort,DetailCode=@NewGljCode,Unit=@NewUnit,Amount=Amount*@NewAmount,GljType=@NewType where RationSort=@OldRationSort and DetailCode=@OldGljCode";
                SqlParameter[] updateParameters = {
                    new SqlParameter("@RationSort", RationSort ?? DBNull.Value),
                    new SqlParameter("@NewGljCode", newGljCode),
                    new SqlParameter("@NewUnit", newUnit ?? DBNull.Value),
                    new SqlParameter("@NewAmount", newAmount ?? DBNull.Value),
                    new SqlParameter("@NewType", newType ?? DBNull.Value),
                    new SqlParameter("@OldRationSort", newRationSort ?? DBNull.Value),
                    new SqlParameter("@OldGljCode", oldGljCode ?? DBNull.Value) };
                TheModule.ExecuteNonQuery(CommandType.Text, sqlParameter, updateParameters);
            }
            // Details found in GljMaterial or GljConst take the global sort, so the delete that
            // follows keeps them.
            sqlParameter = "UPDATE #T SET RationSort = {0} WHERE DetailCode IN (SELECT GljCode FROM SDFOUNDATION..GljMaterial  Union SELECT GljCode FROM SDFOUNDATION..GljConst ) ";
            sqlParameter = string.Format(sqlParameter, RationSort);
            TheModule.ExecuteNonQuery(CommandType.Text, sqlParameter);

            // Rows still under another sort were not replaced and are removed before the makeup is
            // written.
            sqlParameter = "delete #T where RationSort<>{0}";
            sqlParameter = string.Format(sqlParameter, RationSort);
            TheModule.ExecuteNonQuery(CommandType.Text, sqlParameter);
            sqlParameter = "dbo.GS_InsertRationDetail_Replaced";
            // Sent as a text batch made up only of the procedure name, which SQL Server runs as a
            // call to that procedure.
            TheModule.ExecuteNonQuery(CommandType.Text, sqlParameter);
            // When the save box is checked, each kept pairing is stored through
            // PR_GljReplace_Update so it can be offered again.
            if (replaceDlg.checkBoxSave.Checked)
            foreach (DataRow oldRow in prjTempReplace.Rows)
            {
                sqlParameter = "EXEC SDFOUNDATION..PR_GljReplace_Update @OldRationSort, @RationSort, @GljCode, @GljCodeNew, @Number";
                SqlParameter[] replaceParameters = {
                    new SqlParameter("@OldRationSort", oldRow["RationSort"]),
                    new SqlParameter("@RationSort", RationSort ?? DBNull.Value),
                    new SqlParameter("@GljCode", oldRow["GljCode"]),
                    new SqlParameter("@GljCodeNew", oldRow["GljCodeNew"]),
                    new SqlParameter("@Number", oldRow["Number"]) };
                TheModule.ExecuteNonQuery(CommandType.Text, sqlParameter, replaceParameters);
            }
        }

        /// <summary>
        /// 真对的不同的单价，最担心的是壬单价的变化
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
           
            // Editing ChangeFormula evaluates the text into Amount; if evaluation throws, the
            // formula cell is reset to the current Amount. The price is recalculated after any
            // edit, not only formula edits.
            if (grid == null) return;
            string tempString;

            if (e.Col == grid.ColFixed + PrjPriceRationCols.ChangeFormula)
            {    
                try
                {
                    tempString = grid[e.Row, grid.ColFixed + PrjPriceRationCols.ChangeFormula].ToString();
                    grid[e.Row, grid.ColFixed + PrjPriceRationCols.Amount, true] = CalcluteNormalExpress.Calclute(tempString);
              
                }
                catch (System.Exception) { grid[e.Row, e.Col, true] = grid[e.Row, grid.ColFixed + PrjPriceRationCols.Amount]; }
            }
            BaseGrid parentGrid = TheDetail.TheGrid;
            TheDetail.CalcluteEngineePrice(TheGrid.ParentGrid.Row);
        }
        #endregion


        #region 复制\粘贴处理
        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet reValue = new DataSet();
            // The clone keeps the table structure but no rows; only the rows in the selected range
            // are imported, each through its bound DataRowView.
            DataTable BackTable = TheDataTable.Clone();
            ArrayList backRows = new ArrayList();
            for (int i = TheGrid.Selection.TopRow;
                i <= TheGrid.Selection.BottomRow;
                i++)
            {
                DataRowView dataRowView = (DataRowView)TheGrid.Rows[i].DataSource;
                BackTable.ImportRow(dataRowView.Row);
            }
            // When nothing was selected, copyToData keeps the value set by base.CopyTo.
            if (BackTable.Rows.Count <= 0) return;
            reValue.Tables.Add(BackTable);
            copyToData = reValue;
        }
        /// <summary>
        /// fromPriceId is actually the paste target, the parent's selected price, while toPriceId
        /// is the source, taken from the first pasted row only. Each row is inserted under the
        /// target through GS_ProjRation_Insert, and then all ProjRationDetail rows of its source
        /// ration are copied to the new id. After the loop the source price's ProjPricedetail rows
        /// are copied to the target, and the price is recalculated.
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            if (dt.Tables.Count <= 0) return;
            if (dt.Tables[0].Rows.Count <= 0) return;
            object fromPriceId = -1;
            object toPriceId = -1;
            object fromRationId = -1;
            fromPriceId = TheGrid.ParentGrid[TheGrid.ParentGrid.Row,
                TheGrid.ParentGrid.ColFixed + PrjPriceCols.PriceID];
            if (fromPriceId == (object)(-1)) return;
            toPriceId = dt.Tables[0].Rows[0]["priceid"];
            foreach (DataRow row in dt.Tables[0].Rows)
            {
                string amount = row["amount"].ToString();
                object fromRow = null;
                fromRow = row["rationid"];
                // The row's PriceID is overwritten before the insert parameters are built, so the
                // copy belongs to the target price.
                row[PrjPriceRationCols.PriceID] = fromPriceId;

                SqlParameter[] sqlParameters = ParameterDefine.get_INSERT_PriceRation(row);
                DataSet dataSet = TheModule.ExecuteDataset(CommandType.StoredProcedure, "GS_ProjRation_Insert", sqlParameters);
                object newRow = null;
                // The new ration id is read back from the @RationID parameter after execution; it
                // relies on ParameterDefine returning that parameter with the id set.
                for (int i = 0; i < sqlParameters.Length; i++)
                {
                    string parName = sqlParameters[i].ParameterName;
                    if (parName.Trim().Equals("@RationID")) newRow = sqlParameters[i].Value;
                }
                string sql = "insert into dbo.ProjRationDetail " +
                             "(RationID," +
                             "SmallOrder," +
                             "GljCode," +
                             "Unit," +
                             "Price," +
                             "LimitPrice," +
                             "OldAmount," +
                             "ChangeFormula," +
                             "NewAmount," +
                             "FeeRate," +
                             "Team," +
                             "CalState," +
                             "Memo," +
                             "GljSort," +
                             "Symbol," +
                             "GljCodeLog," +
                             "UnitLog," +
                             "NewAmountLog," +
                             "ChangeFormulaLog," +
                             "FeeRateLog," +
                             "GljSortLog" +
                             ")" +
                             "select {0}," +
                             "SmallOrder," +
                             "GljCode," +
                             "Unit," +
                             "Price," +
                             "LimitPrice," +
                             "OldAmount," +
                             "ChangeFormula," +
                             "NewAmount," +
                             "FeeRate," +
                             "Team," +
                             "CalState," +
                             "Memo," +
                             "GljSort," +
                             "Symbol," +
                             "GljCodeLog," +
                             "UnitLog," +
                             "NewAmountLog," +
                             "ChangeFormulaLog," +
                             "FeeRateLog," +
                             "GljSortLog " +
                             "from dbo.ProjRationDetail where rationid={1}";
                // {0} is the new ration id and {1} the source one, so the whole makeup is
                // duplicated row for row.
                sql = string.Format(sql, newRow, fromRow);
                TheModule.ExecuteNonQuery(CommandType.Text, sql);
            }
            string str = "insert into dbo.ProjPricedetail " +
                         "(priceid," +
                         "smallorder," +
                         "gljcode," +
                         "unit," +
                         "limitprice," +
                         "amount," +
                         "gljsort" +
                         ")" +
                         "select {0}," +
                         "smallorder," +
                         "gljcode," +
                         "unit," +
                         "limitprice," +
                         "amount," +
                         "gljsort " +
                         "from dbo.ProjPricedetail where priceid={1}";
            // For example, pasting rations copied from price 10 while price 20 is selected copies
            // price 10's ProjPricedetail rows under price 20.
            str = string.Format(str, fromPriceId, toPriceId);
            TheModule.ExecuteNonQuery(CommandType.Text, str);
            TheDetail.CalcluteEngineePrice(TheGrid.ParentGrid.Row);//刷新合同综合单价的小计图片
        }

        public bool isShow(string RationCode)
        {
                // Counts range rows whose rationcode1 and rationcode2 bound the code, compared as
                // strings by SQL, for the global sort. For example, "1-005" falls inside "1-001"
                // to "1-010" and gives true.
                string sqlexits = "select count(*) from SDfoundation.dbo.RationChangeRange  where  rationcode1<=@RationCode  and rationcode2 >=@RationCode and rationsort =" + TheGlobalRationSort.ID.ToString();
                SqlParameter[] sqlParameters = { new SqlParameter("@RationCode", (object)RationCode ?? DBNull.Value) };
                object valueexist = TheModule.ExecuteScalar(CommandType.Text, sqlexits, sqlParameters);
                // A null or non-numeric count becomes 0, so a failed lookup means false.
                int number = CommonCSharp.Function.ToInt(valueexist, 0);      
                return number > 0;
                  
        }
    #endregion

        /// <summary>
        /// 重载父类中的方法
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus();
            // Adding is allowed only while the parent grid has a valid selection, since new
            // rations need a price row to belong to.
            TheGrid.UIElement.COMM_ADD.Enabled = this.TheGrid.ParentGrid.IsSelectionValid();
        }
    }
}
