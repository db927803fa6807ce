/*
 * Base data-access object for one grid. It keeps a DataSet filled through a single SqlDataAdapter
 * and gives subclasses virtual hooks for grid events, tree edits and SQL command building.
 * UpdateData is the entry point: with save false it fills the set from Get_SelectCommand, and with
 * save true it passes one DataRow to _UpdateRow, which picks the insert, update or delete builder
 * by row state and runs it. Connections come from the owning PrjModule or PrjModuleFoundation,
 * which must be assigned before any database call; assigning one also registers this object in
 * that owner's TheDataAccessList. In the base class every command builder returns null, so working
 * database access comes only from overrides.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using ZalbeRex.Foundation;
using VbLibrary;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using System.Collections.Generic;
using ZalbeRex.Function;
using UI;
using VbLibrary.DataLayer;

namespace ZalbeRex
{
    /// <summary>
    /// 工程业务中的数据存取对象基类
    /// </summary>
    public class PrjDataAccess
    {
        #region 字段定义

        /// <summary>
        /// Untyped slots this class never reads itself; whatever is stored here is defined by the
        /// code that sets it.
        /// </summary>
        public object _UserData;
        public object _UserData2;
        public object _UserData3;
        public object _UserData4;

        public ColIdexs m_ColIdex = null;

        public bool AutoSave = false;
        /// <summary>
        /// Holds the grid's data. A select through UpdateData clears every table in it and refills
        /// into a table named "first", which TheDataTable and m_Row then read as Tables[0].
        /// </summary>
        protected DataSet _set = new DataSet();
        /// <summary>
        /// Built once in the constructor and reused. Its Select, Insert, Update and Delete commands
        /// are replaced on each call by what the Get_*Command builders return, and are disposed
        /// after use.
        /// </summary>
        protected SqlDataAdapter _Adapter = null;
        /// <summary>
        /// 绑定的表格
        /// </summary>
        public ZalbeRex.BaseGrid TheGrid = null;
        /// <summary>
        /// 专业表格的显示深度
        /// </summary>
        public int m_Showlevel = 10;

        private string _GridCaption = "";//表格标题
        private int _DataColFrozen = 0;

        #endregion

        #region 属性

        #region 表格数据集
        /// <summary>
        /// 获取当前表格中存储的数据表
        /// </summary>
        public DataTable TheDataTable
        {
            get
            {
                try
                {
                    // Before the first select the set has no tables, so the index throws and the
                    // getter returns null instead of passing the error on.
                    return this._set.Tables[0];
                }
                catch (Exception ex)
                {
                    return null;
                }

            }
        }
        #endregion


        #region 数据冻结

        /// <summary>
        /// 数据列或行固定(0 为数据列冻结， 1为数据行冻结)
        /// </summary>
        public virtual int DataColFrozen
        {
            get
            {
                return this._DataColFrozen;
            }
            set
            {
                this._DataColFrozen = value;
            }
        }

        #endregion

        #region 表格标题
        /// <summary>
        /// 表格标题
        /// </summary>
        public virtual string GridCaption
        {
            get
            {
                return _GridCaption;
            }
            set
            {
                _GridCaption = value;
            }
        }
        #endregion

        #region 控制切换按钮上下限单价
        //中标
        public virtual bool DisplayLimitPrice
        {
            // The setter is empty here, so assigning it has no effect unless a subclass overrides
            // it.
            set
            {
            }
        }

        #endregion

        //工程属性
        public PrjManage.PrjProperty ModuleProperty
        {
            get
            {
                // Reads through TheModule with no null check, so it throws NullReferenceException
                // until a module has been assigned.
                return TheModule.m_PrjProperty;
            }
        }
        //模块
        private PrjModule _theModule = null;
        public virtual PrjModule TheModule
        {
            get
            {
                return _theModule;
            }
            set
            {
                // Only the first non-null value sticks. Assigning null while unset leaves it open,
                // and every later assignment is ignored, so this object is added to one module's
                // TheDataAccessList at most once.
                if (_theModule == null)
                {
                    _theModule = value;
                    if (value != null)
                        value.TheDataAccessList.Add(this);
                }
            }
        }
        //项目中对应功能数据
        public FormItem TheItemForm
        {
            get
            {
                if (TheModule == null)
                    return null;
                return TheModule.TheItemForm;
            }
        }

        //定额规则
        private CRationSort _RationSort = null;
        /// <summary>
        /// Loaded lazily from the stored procedure named by the resource key and cached in
        /// _RationSort. Only the first result row is read: column 1 as the string and column 0 as
        /// the int passed to CRationSort.
        /// </summary>
        public CRationSort TheGlobalRationSort
        {
            get
            {
                if (this._RationSort != null)
                    return this._RationSort;
                SqlDataReader _SqlReader = null;
                try
                {
                    _SqlReader = SqlHelper.ExecuteReader(this.m_Connection, CommandType.StoredProcedure,
                                 Resource.Items["GS_ItemSetup_G"]);
                    // With an empty result the GetString call below throws; the catch reports it
                    // and returns null without caching, so the next access queries the database
                    // again.
                    _SqlReader.Read();
                    this._RationSort = new CRationSort(_SqlReader.GetString(1), _SqlReader.GetInt32(0));
                    return this._RationSort;
                }
                catch (Exception e)
                {
                    ExceptionFinction.HandleOtherExption(e);
                    return null;
                }
                finally
                {
                    // Runs on success and failure alike, so the reader is closed before the cached
                    // object or null is returned.
                    if (_SqlReader != null)
                        _SqlReader.Close();
                }
            }
        }

        //当前用户
        public string UserName
        {
            get
            {
                // Trimmed on every read, so leading or trailing spaces in the stored name never
                // reach callers.
                return FoundationConnstr.UserName.Trim();
            }
        }

        /// <summary>
        /// 获取当前表格中存储的数据表
        /// </summary>
        public SqlDataAdapter m_DataAdapter
        {
            get
            {
                return this._Adapter;
            }
        }

        /// <summary>
        /// 获取当前表格中存储的数据集
        /// </summary>
        public DataSet m_DataSet
        {
            get
            {
                return this._set;
            }
        }

        /// <summary>
        /// 获取数据库连接
        /// </summary>
        public SqlConnection m_Connection
        {
            get
            {
                // There is no null check on TheModule, so an object attached only to a
                // PrjModuleFoundation would throw here and must use m_FConnection instead.
                return TheModule.Connection;
            }
        }

        /// <summary>
        /// 获取当前表格中当前行对应的数据
        /// </summary>
        public DataRow m_Row
        {
            get
            {
                // Always returns row 0 of the first table, whatever row the grid has selected. It
                // throws when nothing has been loaded or when the select returned no rows.
                return this._set.Tables[0].Rows[0];
            }
        }

        //模块框架
        private PrjModuleFoundation _theModuleFoundation = null;
        public virtual PrjModuleFoundation TheModuleFoundation
        {
            get
            {
                return _theModuleFoundation;
            }
            set
            {
                // Follows the same set-once rule as TheModule, but registers this object in the
                // foundation's TheDataAccessList.
                if (_theModuleFoundation == null)
                {
                    _theModuleFoundation = value;
                    if (value != null)
                        value.TheDataAccessList.Add(this);
                }
            }
        }

        //项目中对应功能数据
        public FormItemFoundation TheItemFormFoundation
        {
            get
            {
                if (TheModuleFoundation == null)
                    return null;
                return TheModuleFoundation.TheItemForm;
            }
        }

        public SqlConnection m_FConnection
        {
            get
            {
                // Throws NullReferenceException unless TheModuleFoundation has been assigned
                // first.
                return TheModuleFoundation.FConnection;
            }
        }
        #endregion


        #region 构造函数

        public PrjDataAccess()
        {
            // The adapter starts with no commands. UpdateData attaches them on each call, so this
            // object does nothing with the database until a subclass supplies command builders.
            _Adapter = new SqlDataAdapter();
        }


        #endregion

        #region 操作数据库的方法(增删改查)

        
        #region 行数据复制
        /// <summary>
        /// The base copy and paste hooks do nothing; a grid only gains row copy or paste when a
        /// subclass overrides them.
        /// </summary>
        public virtual void CopyTo(ref object copyToData)
        {
        }
        #endregion

        #region 行数据粘贴
        public virtual void PasteFrom(DataSet dt)
        {
        }
        #endregion

        #region 导入
        /// <summary>
        /// 指标计算引擎：导入，将mst文件中的数据导入数据库中。
        /// </summary>
        public virtual bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            //don not use base function
            return false;
        }
        #endregion

        #region 导出

        /// <summary>
        /// The base export returns null, so callers receive no data unless a subclass overrides it.
        /// </summary>
        public virtual DataSet ExportFile(string exportDb)
        {
            //don not use base function
            return null;
        }
        #endregion
        #region 额外处理
        public virtual void OnAfterGotoDetailClicked()
        {

        }
        /// <summary>
        /// 更新单月数据
        /// </summary>
        /// <param name="row"></param>
        /// <param name="action"></param>
        /// <returns></returns>
        private IList _UpdateRow(DataRow row, object action)
        {

            // Writes a single row and returns every parameter of the command it ran, input and
            // output alike. A null row returns null, and a state other than Modified, Added or
            // Deleted returns an empty list without touching the database.
            try
            {
                if (row == null)
                    return null;

                DataRowState state = row.RowState;
                // A non-null action overrides the row's own state, which lets a caller force an
                // operation. A value that does not unbox to DataRowState throws, is reported, and
                // the row's RowState is used instead.
                try
                {
                    if (action != null)
                        state = (DataRowState)action;
                }
                catch (Exception ex)
                {
                    ExceptionFinction.HandleOtherExption(ex);
                    state = row.RowState;
                }
                IList outParas = new ArrayList();
                DataRow[] ArrDR = new DataRow[] { row };

                //更新数据库
                if (System.Data.DataRowState.Modified == state)
                {
                    // In the base class this builder returns null, so the block is skipped and
                    // nothing is written; the same holds for the insert and delete branches.
                    this._Adapter.UpdateCommand = Get_UpdateCommand(row);
                    if (this._Adapter.UpdateCommand != null)
                    {
                        foreach (SqlParameter p in _Adapter.UpdateCommand.Parameters)
                            outParas.Add(p);
                    }
                    if (this._Adapter.UpdateCommand != null)
                    {
                        // If the row really is Modified, the adapter runs the command through
                        // Update. If the state was forced by action, Update would not run this
                        // command for the row, so the command is executed directly with the
                        // parameter values the builder set, and its connection must already be
                        // open.
                        if (row.RowState == DataRowState.Modified)
                        {
                            this._Adapter.Update(ArrDR);
                            // Marks the row Unchanged so a later save does not send the same
                            // change again.
                            ArrDR[0].AcceptChanges();
                        }
                        else
                            this._Adapter.UpdateCommand.ExecuteNonQuery();
                        // The command is disposed after every call; the next save builds a new one
                        // through Get_UpdateCommand.
                        this._Adapter.UpdateCommand.Dispose();
                    }
                }
                else if (System.Data.DataRowState.Added == state)
                {
                    this._Adapter.InsertCommand = Get_InsertCommand(row);

                    if (this._Adapter.InsertCommand != null)
                    {
                        foreach (SqlParameter p in _Adapter.InsertCommand.Parameters)
                            outParas.Add(p);
                    }
                    if (this._Adapter.InsertCommand != null)
                    {
                        // Uses the same split as the update branch: an Added row goes through the
                        // adapter, while a state forced by action runs the insert command
                        // directly.
                        if (row.RowState == DataRowState.Added)
                        {
                            this._Adapter.Update(ArrDR);
                            ArrDR[0].AcceptChanges();
                        }
                        else
                            this._Adapter.InsertCommand.ExecuteNonQuery();
                        this._Adapter.InsertCommand.Dispose();

                    }
                }
                else if (System.Data.DataRowState.Deleted == state)
                {

                    this._Adapter.DeleteCommand = Get_DeleteCommand(row);
                    if (this._Adapter.DeleteCommand != null)
                    {
                        foreach (SqlParameter p in _Adapter.DeleteCommand.Parameters)
                            outParas.Add(p);
                    }
                    if (this._Adapter.DeleteCommand != null)
                    {
                        // A row already marked Deleted in the table goes through the adapter;
                        // otherwise the delete command is executed directly.
                        if (row.RowState == DataRowState.Deleted)
                            this._Adapter.Update(ArrDR);
                        else
                            this._Adapter.DeleteCommand.ExecuteNonQuery();

                        // After a forced delete of an Unchanged row, the row is deleted and
                        // accepted locally so it leaves the DataTable just as it left the
                        // database. A forced delete of an Added or Modified row leaves the row in
                        // the table.
                        if (ArrDR[0].RowState == DataRowState.Unchanged)
                        {

                            ArrDR[0].Delete();
                            ArrDR[0].AcceptChanges();
                        }
                        this._Adapter.DeleteCommand.Dispose();
                    }
                }
                return outParas;
            }
            catch (Exception ex)
            {
                // An exception whose message is exactly "used", ignoring case, first shows an
                // information box saying the record is already used in the project and cannot be
                // deleted. Every exception is then rethrown to the caller.
                if (ex.Message.ToLower().Equals("used"))
                {
                    MessageBox.Show("该记录在项目中已经被使用，无法删除!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                throw ex;
            }
            finally
            {
            }
        }
        /// <summary>
        /// 更新数据表
        /// </summary>
        /// <param name="save">是否更新数据表</param>
        /// <param name="para"> 查询更新参数，依据该参数指定的内容查询或者更新。
        /// 如果查询，该参数为更新时定位所依据的数据行
        ///   </param>
        /// <param name="action">指定查询或者插入、删除、更新操作类型</param>
        /// <returns></returns>
        public virtual System.Collections.IList UpdateData(bool save, object para, object action)
        {

            // Locks the connection of each owner that is set, then either saves one row or reloads
            // the data, and releases the locks in finally even when an exception escapes.
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                if (TheModule != null)
                    TheModule.LockConnection();
                if (TheModuleFoundation != null)
                    TheModuleFoundation.LockConnection();

                IList outParas = new ArrayList();

                if (save)
                {
                    // A save with no row does nothing and returns an empty list.
                    if (para == null)
                    {
                    }
                    else
                    {
                        // para must be a DataRow here. Any other type throws InvalidCastException,
                        // which propagates after the locks are released.
                        DataRow row = (DataRow)para;
                        IList list = _UpdateRow(row, action);
                        // Only parameters whose Direction is Output are passed back; InputOutput
                        // and ReturnValue parameters are dropped. Example: an insert command with
                        // an input @Name and an output @ID returns a list holding just @ID.
                        if (list != null && list.Count > 0)
                            foreach (SqlParameter p in list)
                                if (ParameterDirection.Output == p.Direction)
                                    outParas.Add(p);
                    }
                }//end save
                else
                {
                    // The base Get_SelectCommand returns null, and Fill then throws
                    // InvalidOperationException, so a subclass that loads data must override it.
                    // para is passed to the builder unchanged.
                    this._Adapter.SelectCommand = Get_SelectCommand(para);
                    // Clearing first makes the new result Tables[0]. A command that returns
                    // several result sets adds tables named "first", "first1" and so on.
                    this._set.Tables.Clear();
                    this._Adapter.Fill(_set, "first");
                    this._Adapter.SelectCommand.Dispose();
                }
                return outParas;

            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // Unlocks in the same order the locks were taken, and only for the owners that are
                // set.
                if (TheModule != null)
                    TheModule.UnLockConnection();
                if (TheModuleFoundation != null)
                    TheModuleFoundation.UnLockConnection();
                // Restores the cursor that was set to WaitCursor at the start, including after a
                // failure.
                Cursor.Current = Cursors.Default;
            }
        }
        #endregion

        #endregion

        #region 事件处理
        /// <summary>
        /// 当父表格选择焦点后
        /// </summary>
        /// <param name="parendGrid">父表格</param>
        /// <param name="theGrid">子表格</param>
        public virtual void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
        {
          
        }
        /// <summary>
        /// 当父表格被修改后, 通知本表格更新
        /// </summary>
        /// <param name="parendGrid"></param>
        /// <param name="theGrid"></param>
        public virtual void OnParentGrid_AfterEdit(BaseGrid parentGrid, BaseGrid theGrid, RowColEventArgs e)
        {
        }
        //取消所有的命令生成
        //目前只有安装工程
        public void SetAllSqlCommand()
        {
            // Returns immediately; calling it has no effect.
            return;
        }
        #region sql generate
        /// <summary>
        /// All four builders return null in the base class. _UpdateRow silently skips a save when
        /// its builder returns null, while a null select makes UpdateData throw.
        /// </summary>
        public virtual SqlCommand Get_SelectCommand(object row)
        {
            return null;
        }
        public virtual SqlCommand Get_InsertCommand(object row)
        {
            return null;
        }
        public virtual SqlCommand Get_DeleteCommand(object row)
        {
            return null;
        }
        public virtual SqlCommand Get_UpdateCommand(object row)
        {
            return null;
        }
        #endregion sql generate
        #endregion

        #region 实现 IVbTableHandle 接口事件处理
        /// <summary>
        /// 调用：将表格中的一行到对应的数据行中
        /// </summary>
        /// <param name="_C1Row"></param>
        /// <param name="_DataRow"></param>
        public virtual void MapC1Row2DataRow(Row _C1Row, DataRow _DataRow, int colFixed)
        {
            // Copies the grid row into the DataRow by position: data column i comes from grid
            // column i plus colFixed, so with colFixed 1, grid column 3 fills data column 2. Null
            // cells are skipped and leave the existing value in place.
            if (_C1Row == null || _DataRow == null)
                return;
          
            for (int i = 0; i < _DataRow.ItemArray.Length; i++)
            {
                if (_C1Row[i + colFixed] != null)
                    _DataRow[i] = _C1Row[i + colFixed] == null ? DBNull.Value : _C1Row[i + colFixed];              
            }
        }

        /// <summary>
        /// 调用：插行之前
        /// </summary>
        /// <param name="dRow"></param>
        /// <param name="_gridRow"></param>
        /// <param name="colFixed"></param>
        public virtual void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow, int colFixed, Row parentGridRow, int parentColFixed, object UserData)
        {
            // The default insert hook only maps the new grid row into the DataRow; the parent row,
            // its fixed-column count and UserData are ignored.
            this.MapC1Row2DataRow(_gridRow, dRow, colFixed);
        }

        /// <summary>
        /// 调用：插行之后
        /// </summary>
        public virtual void OnAfterInsertRowsForCompute(BaseGrid grid)
        {

        }

        public virtual void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
        }
        /// <summary>
        /// 更改后运行(I层)(不能用)(用DoAfterEdit)
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public virtual void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
        }

        /// <summary>
        /// The header text comes from the last fixed row of the edited column, which is row 0 when
        /// Rows.Fixed is 1.
        /// </summary>
        public void DoAfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            //显示单位符号替换（q存在数据库中是替换过的；存入数据库中为原来的值）
            object oColName = grid[grid.Rows.Fixed - 1, e.Col];
            if (oColName != null)
                if (oColName.ToString().Trim().EndsWith("单位") || oColName.ToString().Trim().EndsWith("名称"))
                {
                    object oValue = grid[e.Row, e.Col];
                    if (oValue != null)
                        if (oValue.ToString().Trim().ToLower().IndexOf("m2") > -1)
                            grid[e.Row, e.Col, true] = oValue.ToString().Trim().ToLower().Replace("m2", "\uE001");
                    if (oValue != null)
                        if (oValue.ToString().Trim().ToLower().IndexOf("m3") > -1)
                            grid[e.Row, e.Col, true] = oValue.ToString().Trim().ToLower().Replace("m3", "\uE000");
                }
            // AfterEdit runs for every edited cell, after any replacement, so subclasses override
            // AfterEdit rather than this non-virtual method.
            AfterEdit(grid, e);
        }

        /// <summary>
        /// 调用：格子修改之后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        /// <param name="col"></param>
        public virtual void OnCellChanged(BaseGrid grid, int row, int col)
        {
        }

        public virtual void OnCellChanged(BaseGrid grid, int row, string col)
        {
        }
        /// <summary>
        /// 调用：在绑定表格前
        /// </summary>
        /// <param name="grid"></param>
        public virtual void OnBeforeShowGrid(BaseGrid grid)
        {
        }
        /// <summary>
        /// 调用：增加集合连接设置前
        /// </summary>
        /// <param name="uiElement"></param>
        public virtual void OnAfterSetUIElement(ref UI.UIElement uiElement)
        {
        }

        /// <summary>
        /// 调用：增加集合时单击了对话框确认，但在准备更新数据时
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="addedForms"></param>
        /// <param name="BatchAdd"></param>
        /// <param name="GljCode"></param>
        /// <returns></returns>
        public virtual DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
        {
            // The base returns null and leaves batchAdd and GljCode untouched.
            return null;
        }
        /// <summary>
        /// 调用：在更新数据库前，从现有的form自动生成相应的grid的行
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="isAdd"></param>
        /// <returns></returns>
        public virtual C1.Win.C1FlexGrid.Row GetGridRowFromAddForm(BaseGrid grid, ref bool isAdd, ref bool isNeedGljCode)
        {
            // The base returns null and leaves both ref flags unchanged.
            return null;
        }
        /// <summary>
        /// 批量插入后的处理
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="custRows"></param>
        public virtual void OnAfterBatchInserted(BaseGrid grid, DataRowCollection custRows)
        {
        }
        public virtual void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
        {
        }
         
         
        /// <summary>
        /// 调用：在删除前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row">行号</param>
        /// <param name="canDelete"></param>
        public virtual void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
        }

        public virtual void OnAfterDeleteRows(BaseGrid grid, int row)
        {
        }

        /// <summary>
        /// 调用：开始编辑前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public virtual void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
        }

        /// <summary>
        /// 调用：单元格中按钮被单击后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        public virtual void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
        }


        public virtual bool IsCanAddNewRecord(BaseGrid grid, ClickEventArgs e)
        {
            // The base always allows a new record to be added.
            return true;
        }

        /// <summary>
        /// 表格中新增一行后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="row"></param>
        public virtual void OnAfterInsertRow(BaseGrid grid, DataRow row)
        {
            // Only plain grids with at least the fixed rows move the selection. rowNo is Count
            // minus Fixed, so with Fixed 1 and Count 5 it selects row 4, the last row. Setting -1
            // first makes the second assignment a change of row even when that row was already
            // current.
            if (grid.GridType == EnumGridType.GRID && grid.Rows.Count >= grid.Rows.Fixed)
            {
                int rowNo = grid.Rows.Count - grid.Rows.Fixed;
                grid.Row = -1;
                grid.Row = rowNo;
            }
        }

        public virtual void OnCellClick(BaseGrid grid)
        {
        }

        //特殊处理
        public virtual void OnAfterInsertRowSpecial(BaseGrid grid, DataRow row, int NewID)
        {
        }
        /// <summary>
        /// 调用：绑定数据后
        /// </summary>
        /// <param name="grid"></param>
        public virtual void OnAfterParentDataBind(BaseGrid grid)
        {
            try
            {
                // When the parent grid has no data row selected, because the current row is inside
                // the fixed rows or past the end, this object's first table is emptied. An empty
                // set throws here, and the error is only reported.
                if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count)
                    this._set.Tables[0].Rows.Clear();
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        /// <summary>
        /// 更新表格中的相关命令 增、删为表格操作项
        /// </summary>
        public virtual void UpdateCommandsStatus()
        {
            // Needs TheGrid. Any failure, such as no grid or an invalid current row, is passed to
            // HandleBaseGridExption instead of being thrown.
            try
            {
              bool bEnable = TheGrid.Rows.Count <= TheGrid.Rows.Fixed;
                if (TheGrid.GridType == EnumGridType.TREE)
                {
                    // Only tree grids touch COMM_ADD, enabling it only while the grid has no data
                    // rows; other grid types leave it as it was.
                    TheGrid.UIElement.COMM_ADD.Enabled = (TheGrid.Rows.Count <= TheGrid.Rows.Fixed);
                    
                }

                // Copy, delete, sum, price analysis and go-to-detail all follow whether the grid's
                // selection is valid.
                bEnable = TheGrid.IsSelectionValid();
                
                TheGrid.UIElement.COMM_ANALYSE_PRICE.Enabled = bEnable;
                TheGrid.UIElement.COMM_COPY.Enabled = bEnable;
                TheGrid.UIElement.COMM_DELETE.Enabled = bEnable;
                TheGrid.UIElement.COMM_SUM.Enabled = bEnable;

                TheGrid.UIElement.COMM_GOTODETAIL.Enabled = bEnable;
                // Non-tree grids stop here, so the tree move, upgrade and degrade commands keep
                // their previous state.
                if (TheGrid.GridType != EnumGridType.TREE)
                    return;
               
                // Move down needs a next sibling, and move up needs a previous sibling, of the
                // current row's node.
                C1.Win.C1FlexGrid.Node downNode = TheGrid.Rows[TheGrid.Row].Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling);

                TheGrid.UIElement.COMM_TREE_MOVEDOWN.Enabled = (null == downNode) ? false : true;

                C1.Win.C1FlexGrid.Node upNode = TheGrid.Rows[TheGrid.Row].Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.PreviousSibling);
                TheGrid.UIElement.COMM_TREE_MOVEUP.Enabled = (null == upNode) ? false : true;
                //下移节点=下移节点的下一兄弟节点  上移节点=上移节点的下一兄弟节点
                TheGrid.UIElement.COMM_TREE_DEGRADE.Enabled = ((downNode != null) || (null != upNode)) ? true : false;

                C1.Win.C1FlexGrid.Node parentNode = TheGrid.Rows[TheGrid.Row].Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Parent);
                // Upgrade needs a parent node, so top-level nodes cannot be upgraded.
                TheGrid.UIElement.COMM_TREE_UPGRADE.Enabled = (null == parentNode) ? false : true;

            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleBaseGridExption(TheGrid, ex);
            }
        }
        
        #region 树状控制按钮事件
        /// <summary>
        /// 调用：树状添加子节点前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        /// <param name="canDo"></param>
        public virtual void OnBeforeNodeInsertChild(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
        }

        /// <summary>
        /// 调用：树状升级前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        /// <param name="canDo"></param>
        public virtual void OnBeforeNodeUpgrade(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
        }

        /// <summary>
        /// 调用：树状降级前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        /// <param name="canDo"></param>
        public virtual void OnBeforeNodeDegrade(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
        }

        /// <summary>
        /// 调用：树状上移前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        /// <param name="canDo"></param>
        public virtual void OnBeforeNodeMoveUp(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
        }

        /// <summary>
        /// 调用：树状下移前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        /// <param name="canDo"></param>
        public virtual void OnBeforeNodeMoveDown(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
        }

        /// <summary>
        /// 调用：树状插入同级节点前
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        /// <param name="canDo"></param>
        public virtual void OnBeforeNodeInsertBrother(BaseGrid grid, ClickEventArgs e, ref bool canDo)
        {
        }

        /// <summary>
        /// 调用：树状添加子节点后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        public virtual void OnAfterNodeInsertChild(BaseGrid grid, C1.Win.C1FlexGrid.Row row)
        {
        }

        /// <summary>
        /// 调用：树状升级后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        public virtual void OnAfterNodeUpgrade(BaseGrid grid, ClickEventArgs e)
        {
        }

        /// <summary>
        /// 调用：树状降级后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        public virtual void OnAfterNodeDegrade(BaseGrid grid, ClickEventArgs e)
        {
        }

        /// <summary>
        /// 调用：树状上移后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        public virtual void OnAfterNodeMoveUp(BaseGrid grid, ClickEventArgs e)
        {
        }

        /// <summary>
        /// 调用：树状下移后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        public virtual void OnAfterNodeMoveDown(BaseGrid grid, ClickEventArgs e)
        {
        }

        /// <summary>
        /// 调用：树状插入同级节点后
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        public virtual void OnAfterNodeInsertBrother(BaseGrid grid, C1.Win.C1FlexGrid.Row row)
        {
        }

        /// <summary>
        /// 调用：取树状结构的最高层次，默认2
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="e"></param>
        /// <param name="row"></param>
        /// <returns></returns>
        public virtual int GetMaxTreeLevel(BaseGrid grid)
        {
            // The base returns 1 for every grid; a subclass overrides it to report another level.
            return 1;//显示默认层次，树状层次为2层
        }

        /// <summary>
        /// Reads and writes m_Showlevel, which starts at 10. Both are public, so a change made
        /// through either is seen by the other.
        /// </summary>
        public int IShowLevel
        {
            get
            {
                return m_Showlevel;
            }
            set
            {
                m_Showlevel = value ;
            }
        }
        /// <summary>
        /// 树状结构改变后调用
        /// </summary>
        /// <param name="root"></param>
        /// <param name="op"></param>
        public virtual void OnAfterTreeStructChanged(C1.Win.C1FlexGrid.Node root, ZalbeRex.Function.EnumTreeOperate op)
        {
        }
        #endregion
        #endregion

        #region 获取拼音

        /// <summary>
        /// 自动获取汉字拼音码
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public string GetSpell(object name)
        {
            // Asks the database function for the spell code using a literal SQL string. Single
            // quotes are doubled, so a name such as a'b is sent as 'a''b', and a null name sends
            // an empty string.
            string strSql = "select DBO.FUN_GETSPELL('{0}') as spell";
            strSql = string.Format(strSql, name == null ? "" : name.ToString().Replace("'", "''"));
            object oSpell = TheModule.ExecuteScalar(CommandType.Text, strSql);
            // Needs TheModule; a null scalar gives an empty string rather than null.
            if (oSpell == null)
                return "";

            return oSpell.ToString();
        }

        #endregion
    }
}
