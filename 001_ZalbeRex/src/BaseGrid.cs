/*
 * Extends the C1FlexGrid control so that it shows and edits the first table of a PrjDataAccess
 * data set, and hands most decisions to callbacks on that data access object. InitialBaseGrid
 * links the grid and the data access object in both directions and subscribes the grid's own
 * events. The UIElement setter then wires the toolbar and context-menu commands. A read through
 * UpdateData loads data through the data access object, and BindData rebinds the table, fires
 * OnAfterDataBind and rebuilds the header rows and saved column widths. Edits, inserts, deletes
 * and tree moves copy grid rows into DataRows with MapC1Row2DataRow and write them back through
 * UpdateData(false, row, state). A grid with a ParentGrid reloads whenever the parent's selection
 * changes, and column widths are stored through ConfigManager under GridName.
 */
#region

using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;
using System.Windows.Forms;
using ZalbeRex.Dialog.Special;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util.BaseControls;
using C1.Win.C1Command;
using VbLibrary;
using CellRange = C1.Win.C1FlexGrid.CellRange;
using Column = C1.Win.C1FlexGrid.Column;

#endregion

namespace ZalbeRex
{
    //统一的基类,实现grid的通用特性来简化派生类的操作,并统一实现grid的操作及工具条的操作
    public class BaseGrid : C1FlexGrid
    {
        /// <summary>
        /// Assigned only in InitialBaseGrid. Most handlers dereference it without a null check, so
        /// InitialBaseGrid has to run before data binding, editing or command wiring.
        /// </summary>
        protected PrjDataAccess _PrjDataAccess;
        /// <summary>
        /// Written only through the ParentGrid setter, which accepts the first non-null value and
        /// ignores later ones.
        /// </summary>
        protected BaseGrid _ParentGrid;
        /// <summary>
        /// Holds the command set and context menu. The UIElement setter stores it once, and the
        /// command handlers below use it to disable and re-enable their own buttons.
        /// </summary>
        protected UI.UIElement _UIElement;

        protected bool _isFresh = false;
        public bool isFresh
        {
            get { return _isFresh; }
            set { _isFresh = value; }
        }

        /// <summary>
        /// Holds the saved column widths, indexed by grid column and including the fixed column 0.
        /// SetFixedColsInfo copies every entry straight into Cols[i].Width, so a 0 hides that
        /// column and a -1 marks a column that has no stored width. BindData loads it from
        /// ConfigManager, and a column resize writes it back.
        /// </summary>
        internal UI.Setting.GridStatus m_Status;

        /// <summary>
        /// The multicast delegate behind OnAfterDataBind, invoked at the end of every BindData. A
        /// child grid also adds its data access object's OnAfterParentDataBind to its parent's bw,
        /// so each rebind of the parent notifies the child's data layer.
        /// </summary>
        private OnAfterDataBindFunc bw;

        //用户数据，很多情况下需要提供额外的数据进行操作,用户可以存放之
        public object UserData
        {
            // The value lives on the PrjDataAccess object, not on the grid. Before InitialBaseGrid
            // the getter returns null and the setter silently discards the value, and the same
            // holds for UserData2 to UserData4.
            get { return (PrjDataAccess != null) ? PrjDataAccess._UserData : null; }
            set
            {
                if (PrjDataAccess != null) PrjDataAccess._UserData = value;
            }
        }

        public object UserData2
        {
            get
            {
                if (PrjDataAccess != null)
                    return PrjDataAccess._UserData2;
                return null;
            }
            set
            {
                if (PrjDataAccess != null) PrjDataAccess._UserData2 = value;
            }
        }

        public object UserData3
        {
            get
            {
                if (PrjDataAccess != null)
                    return PrjDataAccess._UserData3;
                return null;
            }
            set
            {
                if (PrjDataAccess != null) PrjDataAccess._UserData3 = value;
            }
        }

        public object UserData4
        {
            get
            {
                if (PrjDataAccess != null)
                    return PrjDataAccess._UserData4;
                return null;
            }
            set
            {
                if (PrjDataAccess != null) PrjDataAccess._UserData4 = value;
            }
        }

        //Grid的主键

        protected string _PrimaryKeyName = "";
        private bool _Enabled = true;
        /// <summary>
        /// Selects the import and export file type through GetExportImportFileExt. With None, or
        /// with any format that the method does not map, that method returns null and the import
        /// and export commands stop before a file dialog opens.
        /// </summary>
        public ClipBoardFormatEnum TheClipFormatFormatEnum = ClipBoardFormatEnum.None;
        public readonly UI.Setting.GridColors Colors = new UI.Setting.GridColors();
        private string _GridCaption = "";
        private string _GridName = "";

        //Grid 是否可编辑(整体性能)
        public new bool Enabled
        {
            get { return _Enabled; }
            // Hides Control.Enabled: it only switches cell editing and the flag, and the control
            // itself stays enabled and clickable. While the flag is false, Application_Idle stops
            // refreshing the command states.
            set
            {
                base.AllowEditing = value;
                _Enabled = value;
            }
        }

        //Grid 固定列的个数
        public int ColFixed
        {
            // Column 0 is the 16-pixel indicator column, so grid data columns start at index 1.
            // Every MapC1Row2DataRow call and every header cell index (j + ColFixed) is offset by
            // this value.
            get { return 1; }
        }

        //冻住列的个数
        public int ColFrozen
        {
            get
            {
                // Counts the indicator column plus the data access object's frozen data columns.
                // For example, DataColFrozen = 2 gives Cols.Frozen = 3. If reading it throws, for
                // instance because no data access object is attached yet, the error is reported
                // and only the indicator column is frozen.
                try
                {
                    return 1 + PrjDataAccess.DataColFrozen;
                }
                catch (Exception ee)
                {
                    ExceptionFinction.HandleOtherExption(ee, this);
                    return 1;
                }
            }
        }


        //Grid 类型
        public virtual EnumGridType GridType
        {
            // Derived grids override this to return TREE. That switches SaveWhenRowChange,
            // InsertGridRow, InsertFromUI, COMM_DELETE_Click and SetFixedColsInfo onto their tree
            // paths, which keep DataRows in Row.UserData instead of building detached rows.
            get { return EnumGridType.GRID; }
        }


        //界面元素
        public virtual UI.UIElement UIElement
        {
            get { return _UIElement; }
            // The assignment takes effect only once, with the first non-null value, so the command
            // handlers below are never subscribed twice. It calls into _PrjDataAccess, so
            // InitialBaseGrid must already have run. It also subscribes Application.Idle, which
            // Dispose and the finalizer later remove.
            set
            {
                if (_UIElement != null) return;
                if (value == null) return;
                _UIElement = value;
                _PrjDataAccess.OnAfterSetUIElement(ref _UIElement);
                //代码方式
                _UIElement.SetContextMenu(this, _UIElement.COMM_GRIDTOOLBAR);

                //界面元素关联到数据访问元素
                Application.Idle += Application_Idle;
                _UIElement.COMM_TREE_INSERTBROTHER.Click += COMM_TREE_INSERTBROTHER_Click;
                _UIElement.COMM_TREE_INSERTSUBST.Click += COMM_TREE_INSERTSUBST_Click;
                UIElement.COMM_TREE_UPGRADE.Click += COMM_TREE_UPGRADE_Click;
                UIElement.COMM_TREE_DEGRADE.Click += COMM_TREE_DEGRADE_Click;
                UIElement.COMM_TREE_MOVEUP.Click += COMM_TREE_MOVEUP_Click;
                UIElement.COMM_TREE_MOVEDOWN.Click += COMM_TREE_MOVEDOWN_Click;
                UIElement.COMM_DELETE.Click += COMM_DELETE_Click;
                UIElement.COMM_ADD.Click += COMM_ADD_Click;
                UIElement.COMM_PASTE.Click += COMM_PASTE_Click;
                UIElement.COMM_COPY.Click += COMM_COPY_Click;
                UIElement.COMM_IMPORT.Click += COMM_IMPORT_Click;
                UIElement.COMM_IMPORTOTHER.Click += COMM_IMPORTOTHER_Click;
                UIElement.COMM_EXPORT.Click += COMM_EXPORT_Click;
                UIElement.COMM_GOTODETAIL.Click += COMM_GOTODETAIL_Click;
                UIElement.COMM_CopyToClipBoard.Click += COMM_CopyToClipBoard_Click;
                UIElement.COMM_LEVEL.Click += new ClickEventHandler(COMM_LEVEL_Click);
                UIElement.COMM_LEVEL.Popup += new EventHandler(COMM_LEVEL_Popup);
                // Each entry of cmds stands for one tree display level: its index is the level
                // that Comm_Showlevel_Click shows. COMM_LEVEL_Popup reads up to nine entries,
                // indices 0 to 8.
                for (int i = 0; i < UIElement.cmds.Length; i++)
                    UIElement.cmds[i].Click += new ClickEventHandler(Comm_Showlevel_Click);
            }
        }


        public C1ToolBar GridContextMenu
        {
            // Has a setter only and goes through _UIElement, so UIElement must be assigned before
            // a menu is set here.
            set { _UIElement.SetContextMenu(this, value); }
        }


        //Grid 的Caption，和第1,2行相对应，形如
        //----------------------------------------------
        //|序号|工作内容|项目特征|单位|定额名称|单位|单价|
        //| 1  |  2     |  田    |  4 |  5     |  6 |  7 |
        //----------------------------------------------
        public virtual string GridCaption
        {
            // Once a data access object is attached, its caption is returned and the local field
            // is ignored. The setter always writes only the local field, so an assignment then has
            // no visible effect. Lines of the caption are separated by '\n' and cells by '|', and
            // each line becomes one fixed header row in SetFixedColsInfo.
            get
            {
                if (_PrjDataAccess == null)
                    return _GridCaption;
                return _PrjDataAccess.GridCaption;
            }
            set { _GridCaption = value; }
        }


        //树的层次，默认是10，如果GridType是TREE的话，那么就需要设定，否则会出现不可预知的后果
        public int MaxTreeDepth = 10;


        public string PrimaryKeyName
        {
            get { return _PrimaryKeyName; }
            set { _PrimaryKeyName = value; }
        }


        //父GRID
        public BaseGrid ParentGrid
        {
            get { return _ParentGrid; }
            // Accepts only the first parent. It subscribes to the parent's SelChange, AfterSort
            // and AfterEdit so that this grid reloads its rows for the parent's current row. The
            // parent's bw link is added here when the data access object already exists; otherwise
            // InitialBaseGrid adds it, so the two calls may come in either order.
            set
            {
                if (_ParentGrid != null) return;
                _ParentGrid = value;
                if (_ParentGrid != null)
                {
                    _ParentGrid.SelChange += _ParentGrid_SelChange;
                    _ParentGrid.AfterSort += _ParentGrid_AfterSort;
                    _ParentGrid.AfterEdit += _ParentGrid_AfterEdit;
                    if (_PrjDataAccess != null) _ParentGrid.bw += _PrjDataAccess.OnAfterParentDataBind;
                    Disposed += BaseGrid_Disposed;
                }
            }
        }

        public void removeEventHandlerOf_ParentGrid_SelChange()
        {
            // A new delegate to the same instance method compares equal to the one added in the
            // ParentGrid setter, so this removes that subscription. Any exception, such as the
            // NullReferenceException when no parent is set, is swallowed.
            try
            {
                EventHandler _eventHandler = new EventHandler(_ParentGrid_SelChange);

                _ParentGrid.SelChange -= _eventHandler;
            }
            catch (Exception ee)
            {
            }
        }

        /// <summary>
        /// Re-adds the parent SelChange subscription after
        /// removeEventHandlerOf_ParentGrid_SelChange. A call without a preceding removal subscribes
        /// a second time, and the child then reloads twice per parent selection change.
        /// </summary>
        public void AddEventHandlerOf_ParentGrid_SelChange()
        {
            try
            {
                EventHandler _eventHandler = new EventHandler(_ParentGrid_SelChange);

                _ParentGrid.SelChange += _eventHandler;

            }
            catch (Exception ee)
            {

            }
        }


        //底层数据访问类
        public PrjDataAccess PrjDataAccess
        {
            get { return _PrjDataAccess; }
        }


        //标识一个grid的名字,主要用在全局中储存Grid的格式（格式包括列宽，行高等），全局中键值统一以
        //GRIDSTATUS_打头,如果不设定，Grid将不能保存自己的格式
        public string GridName
        {
            get
            {
                // Null or blank names give "", which makes BaseGrid_AfterResizeColumn skip saving.
                // Otherwise the prefix is added once: "Main" and "GRIDSTATUS_Main" both give
                // "GRIDSTATUS_Main".
                if (_GridName == null || _GridName.Trim().Length == 0)
                    return "";
                if (_GridName.StartsWith(@"GRIDSTATUS_"))
                    return _GridName;
                return @"GRIDSTATUS_" + _GridName;
            }
            set { _GridName = value; }
        }


        //构造子
        public BaseGrid()
        {
            //控制样式,以便于用户统一改变样式
            AfterResizeColumn += BaseGrid_AfterResizeColumn;

            //定位行容纳所有者绘制操作
            Cols[0].Width = 16;
            // Column 0 stays a fixed 16-pixel indicator. SetFixedColsInfo resets it to 16 after it
            // applies the saved widths, because a saved or rebuilt entry for column 0 may hold 0
            // or -1.
            Cols[0].AllowResizing = false;

            //不能编辑
            EditOptions = EditFlags.None;
        }


        //析构子
        ~BaseGrid()
        {
            try
            {
                // Idle_Handler is set in InitialBaseGrid to Application_Idle, which compares equal
                // to the handler added by the UIElement setter, so this removal matches that
                // subscription. Errors are passed to the grid's exception handler.
                Application.Idle -= Idle_Handler;
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
        }


        //Grid初始化
        public void InitialBaseGrid(UI.Setting.GridSetting gridSetting, PrjDataAccess _prjAccess)
        {
            // Styles the grid first and then links the grid and the data access object both ways,
            // so that data access callbacks can reach this grid through TheGrid.
            SetGridFace(gridSetting);

            _PrjDataAccess = _prjAccess;
            _PrjDataAccess.TheGrid = this;

            // OwnerDraw is what makes OwnerDrawCell fire, which lets the data access object paint
            // data cells in BaseGrid_OwnerDrawCell.
            DrawMode = DrawModeEnum.OwnerDraw;
            Idle_Handler = Application_Idle;

            BeforeEdit += BaseGrid_BeforeEdit;
            AfterEdit += BaseGrid_AfterEdit;
            BeforeMouseDown += BaseGrid_BeforeMouseDown;
            OwnerDrawCell += BaseGrid_OwnerDrawCell;
            CellButtonClick += BaseGrid_CellButtonClick;
            Click += BaseGrid_Click;
            SelChange += BaseGrid_SelChange;
            // Covers the case where ParentGrid was assigned before this call, when the setter
            // could not yet add the data access callback to the parent's bw.
            if (_ParentGrid != null) _ParentGrid.bw += _PrjDataAccess.OnAfterParentDataBind;
        }


        //当用户在编辑新行退出或者编辑老行后，采用此方法保存
        //使用此方法的前提:
        //             1 ReadLevel>=2
        //             2 InsertLevel>=2
        //             3 EditLevel>=2

        private void SaveWhenRowChange(int row)
        {
            // For a GRID the values are copied into a new detached row built from the table's
            // schema, and the data access object receives that copy. For a TREE the DataRow kept
            // in Row.UserData is updated in place. Any other GridType passes null on. The write
            // goes UpdateData(false, …) → DataFromUI2Source → PrjDataAccess.UpdateData(true, row,
            // Modified), and its exceptions reach the caller.
            DataRow _row = null;
            //如果是网格型的
            if (GridType == EnumGridType.GRID)
            {
                _row = _PrjDataAccess.m_DataSet.Tables[0].NewRow();
                _PrjDataAccess.MapC1Row2DataRow(Rows[row], _row, ColFixed);
            }
            else if (EnumGridType.TREE == GridType)
            {
                _row = (DataRow) Rows[row].UserData;
                Row _Gridrow = Rows[row];
                _PrjDataAccess.MapC1Row2DataRow(_Gridrow, _row, ColFixed);
            }
            UpdateData(false, _row, DataRowState.Modified);
        }


        //修改完未更新值的单元格 变色
        private void BlinkChangedCell(int row, int col)
        {
            // Starts a separate thread that runs threadProc.BlinkCell on this cell's range. Any
            // exception while creating or starting the thread is swallowed.
            try
            {
                var t = new threadProc();
                t.cell = GetCellRange(row, col);

                // 设置一个线程来闪
                var aThread = new Thread(t.BlinkCell);
                aThread.Start();
            }
            catch (Exception ee)
            {
            }
        }


        //附加值
        public new object this[int row, string colName, bool save]
        {
            // Writes the cell while holding mtx. When save is true it also persists the whole row.
            // If that save throws, the error is reported and the cell is put back to its previous
            // value. OnCellChanged runs in the finally block, so it fires after both a successful
            // save and a rollback. A Mutex may be re-acquired by the thread that owns it, so a
            // nested set from that same thread does not block.
            set
            {

                bool flag = false;

                #region 互斥量操作

                // WaitOne with no timeout blocks until the mutex is owned. A false result makes
                // the setter return before the try block, so nothing is written and no release is
                // attempted.
                if (!mtx.WaitOne())
                {
                    flag = true;
                }
                else
                {
                    flag = false;
                }

                #endregion

                if (flag) return;
                try
                {
                    Cursor.Current = Cursors.WaitCursor;

                    //基类值修改
                    object objBefore = base[row, colName];

                    base[row, colName] = value;
                    try
                    {
                        if (save)
                        {
                            SaveWhenRowChange(row);
                        }
                    }
                    catch (Exception ee)
                    {
                        ExceptionFinction.HandleBaseGridExption(this, ee);
                        base[row, colName] = objBefore;
                    }
                    finally
                    {
                        _PrjDataAccess.OnCellChanged(this, row, colName);
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    mtx.ReleaseMutex();
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Same behaviour as the name-keyed indexer, but it addresses the column by index: it
        /// writes under the mutex, optionally saves, puts the old value back if the save fails and
        /// notifies OnCellChanged. Any exception outside the save is swallowed.
        /// </summary>
        public new object this[int row, int col, bool save]
        {
            set
            {
                try
                {

                    bool flag = false;

                    #region 互斥量操作

                    if (!mtx.WaitOne())
                    {
                        flag = true;
                    }
                    else
                    {
                        flag = false;
                    }

                    #endregion

                    if (flag) return;

                    Cursor.Current = Cursors.WaitCursor;

                    //基类值修改
                    object objBefore = base[row, col];
                    base[row, col] = value;
                    try
                    {
                        if (save)
                            SaveWhenRowChange(row);
                        _PrjDataAccess.OnCellChanged(this, row, col);
                    }
                    catch (Exception ee)
                    {
                        ExceptionFinction.HandleBaseGridExption(this, ee);
                        base[row, col] = objBefore;
                    }
                    finally
                    {
                        _PrjDataAccess.OnCellChanged(this, row, col);
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    mtx.ReleaseMutex();
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        //desc
        public new object this[int row, int col, int isss]
        {
            // The int argument only selects this overload and is otherwise ignored. The write goes
            // straight to the base cell with no mutex, no save and no OnCellChanged notification.
            set { base[row, col] = value; }
        }


        //设定当前Grid使用特定的Grid样式
        public void SetGridFace(UI.Setting.GridSetting gridSetting)
        {
            UI.Setting.GridSetting _GridSetting;
            // A null argument falls back to a default GridSetting. DrawMode and BorderStyle are
            // forced at the end regardless of the setting, so owner drawing stays on.
            if (gridSetting == null)
            {
                _GridSetting = new UI.Setting.GridSetting();
            }
            else
            {
                _GridSetting = gridSetting;
            }
            Styles.Normal.BackColor = _GridSetting.NormalBackColor;
            Styles.Alternate.BackColor = _GridSetting.AlternateBackColor;
            Styles.Fixed.BackColor = _GridSetting.FixedBackColor;
            Styles.Normal.Border.Color = _GridSetting.GridLineBorderColor;
            Styles.Fixed.TextAlign = _GridSetting.FixedTextAlign;

            AllowDragging = _GridSetting.AllowDragging;
            ShowCursor = _GridSetting.ShowCursor;
            ExtendLastCol = _GridSetting.ExtendLastCol;
            SelectionMode = _GridSetting.SelectionMode;
            AutoResize = _GridSetting.AutoResize;

            DrawMode = DrawModeEnum.OwnerDraw;
            BorderStyle = BorderStyleEnum.Light3D;
        }

        protected void SetGridFace()
        {
            SetGridFace(null);
        }


        //更新数据

        #region 数据交互

        //1  从数据源到用户界面
        public IList UpdateData(bool read = true, object par = null, object action = null)
        {
            // With read = true it loads through DataFromSource2UI, rebinds, reports any error and
            // returns null. With read = false it writes par with the given action and returns the
            // data access object's result list. InsertFromUI reads the new record ID from the
            // first SqlParameter in that list. The RowFilter of Tables[0].DefaultView is restored
            // in the finally block, so a filter that the data layer sets while loading or saving
            // does not stay in place. Write errors are rethrown, which is how callers such as
            // SaveWhenRowChange learn of a failure and roll back.
            string oldFilter = "";
            try
            {
                if ((_PrjDataAccess != null) && (_PrjDataAccess.m_DataSet != null) &&
                    (_PrjDataAccess.m_DataSet.Tables != null) && _PrjDataAccess.m_DataSet.Tables.Count > 0)
                    oldFilter = _PrjDataAccess.m_DataSet.Tables[0].DefaultView.RowFilter;

                if (read)
                {
                    try
                    {
                        // Clears the current row before the data is replaced, so no selection
                        // points into the old rows while the table is reloaded.
                        Row = -1;
                        // A null par repeats the last load: for example, the reload after a paste
                        // or a delete calls UpdateData(true, null, null) and queries with the same
                        // LastSelectParam. A non-null par replaces LastSelectParam.
                        if (par == null)
                            DataFromSource2UI(LastSelectParam);
                        else
                        {
                            DataFromSource2UI(par);
                            LastSelectParam = par;
                        }
                        BindData(null);
                    }
                    catch (Exception ee)
                    {
                        ExceptionFinction.HandleBaseGridExption(this, ee);
                    }
                    return null;
                }
                return DataFromUI2Source(par, action);
            }
            catch (Exception ee)
            {
                throw ee;
            }
            finally
            {
                if ((_PrjDataAccess != null) && (_PrjDataAccess.m_DataSet != null) &&
                    (_PrjDataAccess.m_DataSet.Tables != null) && _PrjDataAccess.m_DataSet.Tables.Count > 0)
                    _PrjDataAccess.m_DataSet.Tables[0].DefaultView.RowFilter = oldFilter;
            }
        }

        /// <summary>
        /// The flag meaning is reversed at this boundary: the grid's read passes false to
        /// PrjDataAccess.UpdateData, and DataFromUI2Source passes true to write. Derived grids can
        /// override either hook.
        /// </summary>
        protected virtual void DataFromSource2UI(object o)
        {
            _PrjDataAccess.UpdateData(false, o, null);
        }

        protected virtual IList DataFromUI2Source(object par, object action)
        {
            return _PrjDataAccess.UpdateData(true, par, action);
        }

        #endregion
        //处理当前光标所在的位置

        private void SetCurrentRow(int curRow)
        {
            // Clamps the row into the data range before selecting it. With Rows.Fixed = 2 and
            // Rows.Count = 10, a value of 0 becomes 2 and 15 becomes 9. When no data rows remain
            // (Count = 2), the upper clamp yields 1. Setting Row is skipped when the row is
            // already current.
            if (curRow < Rows.Fixed)
                curRow = Rows.Fixed;
            if (curRow >= Rows.Count)
                curRow = Rows.Count - 1;
            if (Row == curRow) return;
            Row = curRow;
        }

        public void _ParentGrid_SelChange(object sender, EventArgs e)
        {
            // If the parent has no valid current row, the data access object loads with a null
            // parameter. Otherwise it loads the rows for the parent's row, and this grid moves to
            // its first data row. Both paths rebind, which also rebuilds the headers.
            RowBeforeChanged = Row;
            if ((ParentGrid.Row < ParentGrid.Rows.Fixed) || (ParentGrid.Row >= ParentGrid.Rows.Count))
                _PrjDataAccess.UpdateData(false, null, null);
            else
            {
                _PrjDataAccess.OnParentGrid_SelChange(ParentGrid, this);
                Row = Rows.Fixed;
            }
            BindData(null);
        }

        private void _ParentGrid_AfterSort(object sender, SortColEventArgs e)
        {
            // After the parent is sorted, the row under its cursor can hold a different record, so
            // the child reloads exactly as after a selection change.
            _ParentGrid_SelChange(null, null);
        }

        private void _ParentGrid_AfterEdit(object sender, RowColEventArgs e)
        {
            _PrjDataAccess.OnParentGrid_AfterEdit(ParentGrid, this, e);
        }

        //列数变化
        public void ColNumChanged(int firstChangedCol)
        {
            // Replaces the width status with one sized to the current column count. Data columns
            // get -1, meaning no stored width, and column 0 keeps the int default of 0.
            // SetFixedColsInfo then applies 0 to column 0 and immediately resets it to 16.
            UI.Setting.GridStatus t = m_Status;
            m_Status = new UI.Setting.GridStatus {colWidths = new int[Cols.Count]};
            for (int i = ColFixed; i < Cols.Count; i++)
                m_Status.colWidths[i] = -1;
        }

        public virtual UI.Setting.GridStatus Get_Status()
        {
            try
            {
                // Creates the status lazily and then overwrites every entry with the live widths.
                // If an older status array is shorter than Cols.Count, the index throws, the error
                // is reported and null is returned. BaseGrid_AfterResizeColumn then passes that
                // null to ConfigManager.Write.
                if (m_Status == null)
                {
                    m_Status = new UI.Setting.GridStatus {colWidths = new int[Cols.Count]};
                }
                for (int i = 0; i < Cols.Count; i++)
                    m_Status.colWidths[i] = Cols[i].Width;
                return m_Status;
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
                return null;
            }
            finally
            {
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Application.Idle is a static event, so without this removal the subscription would
            // keep the grid reachable and keep calling UpdateCommandsStatus after the grid is
            // disposed.
            if (disposing) Application.Idle -= Application_Idle;
            base.Dispose(disposing);
        }

        private void BaseGrid_Disposed(object sender, EventArgs e)
        {
        }

        internal virtual void SetFixedColsInfo()
        {
            // Rebuilds the header from GridCaption. For example, "A|B\n1|2" gives 2 fixed rows,
            // with A and B in row 0 and 1 and 2 in row 1, in columns 1 and 2. A TREE grid first
            // adds plain rows so that it has at least as many rows as header lines before
            // Rows.Fixed is raised; the loop adds nothing when enough rows already exist.
            if (GridCaption == null) return;

            string _gridCaption = GridCaption;
            string[] aryLine = _gridCaption.Split(new[] {'\n'});
            int iRowsFixed = aryLine.Length;
            if (EnumGridType.TREE == GridType)
            {
                for (int i = 0; i < iRowsFixed - Rows.Fixed; i++)
                    Rows.Add();
            }

            Rows.Fixed = iRowsFixed;
            AllowMerging = AllowMergingEnum.Spill;

            //查找,如果Cols的个数已经改变,那么需要重建GridStatus
            if ((m_Status == null) || (Cols.Count != m_Status.colWidths.Length))
            {
                m_Status = new UI.Setting.GridStatus {colWidths = new int[Cols.Count]};
            }


            for (int i = 0; i < iRowsFixed; i++)
            {
                string[] aryItem = aryLine[i].Split(new[] {'|'});
                for (int j = 0; j < aryItem.Length && j + ColFixed < Cols.Count; j++)
                {
                    base[i, j + ColFixed] = aryItem[j].Trim();

                    // Items for which CommonCSharp.Function.IsletterOrDigit returns true hide
                    // their column by storing width 0. Other items turn a stored 0 back into -1,
                    // so a column hidden under an earlier caption reappears when the caption
                    // changes.
                    if (CommonCSharp.Function.IsletterOrDigit(aryItem[j]))
                    {
                        if (m_Status != null)
                            m_Status.colWidths[j + ColFixed] = 0;
                        else
                            Cols[j + ColFixed].Width = 0;
                    }
                    else
                        if (m_Status != null && m_Status.colWidths[j + ColFixed] == 0) m_Status.colWidths[j + ColFixed] = -1;
                    Cols[j + ColFixed].AllowMerging = true;
                }
                Rows[i].AllowMerging = true;
                Rows[i].TextAlign = TextAlignEnum.CenterCenter;

                for (int j = 0; j < ColFixed; j++)
                {
                    base[i, j] = @" ";
                    Cols[j].AllowMerging = true;
                }

                // Runs once per header line, but each pass applies the same widths and freeze
                // count, so the result does not depend on how many header lines there are. Column
                // 0 is restored to 16 after the saved values are applied.
                for (int i2 = 0; i2 < m_Status.colWidths.Length; i2++)
                    Cols[i2].Width = m_Status.colWidths[i2];
                Cols.Frozen = ColFrozen;
                Cols[0].Width = 16;
            }
        }

        #region//数据绑定完成后的事件

        //Grid 绑定表成功后激活事件
        public virtual event OnAfterDataBindFunc OnAfterDataBind
        {
            // MethodImplOptions.Synchronized on these instance accessors locks the grid instance,
            // so handlers added or removed from other threads do not lose updates to bw. BindData
            // invokes bw directly.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { bw += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { bw -= value; }
        }

        #endregion

        //绑定数据
        public virtual void BindData(DataTable table = null)
        {
            // Redrawing is suspended for the whole rebind, and FinishEditing commits any open cell
            // editor before the data source changes. When no table is passed, DataSource is
            // cleared first and then set to Tables[0], so the grid rebuilds even when the data
            // access object refilled the same table object.
            Redraw = false;
            try
            {
                FinishEditing();
                if (table == null)
                {
                    //如果绑定空表，那么就出异常，强制更改为固定表
                    DataSource = null;
                    try
                    {
                        Row = -1;
                    }
                    catch (Exception)
                    {
                    }
                    DataTable _table = _PrjDataAccess.m_DataSet.Tables[0];
                    DataSource = _table;
                }
                else
                {
                    DataSource = table;
                }
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                // The finally block runs even when binding failed, so OnBeforeShowGrid and the
                // OnAfterDataBind subscribers see every rebind attempt. The DisplayLimitPrice copy
                // silently does nothing when the module or its properties are not available.
                if (_PrjDataAccess != null)
                {
                    _PrjDataAccess.OnBeforeShowGrid(this);
                    // ReSharper disable once EmptyGeneralCatchClause
                    try
                    {
                        _PrjDataAccess.DisplayLimitPrice = _PrjDataAccess.TheModule.m_PrjProperty.LimitPrice;
                    }
                    catch (Exception)
                    {
                    }
                }
                //激活事件
                if (bw != null) bw(this);
            }
            // Saved widths are read from the configuration only once, while no status exists yet.
            // A stored object that is not a GridStatus raises an error, which is reported, and
            // SetFixedColsInfo then creates a fresh status.
            if (m_Status == null)
            {
                try
                {
                    m_Status = (UI.Setting.GridStatus) ConfigManager.Read(GridName);
                }
                catch (Exception ee)
                {
                    ExceptionFinction.HandleBaseGridExption(this, ee);
                }
            }
            SetFixedColsInfo();
            Redraw = true;
        }

        private void BaseGrid_AfterResizeColumn(object sender, RowColEventArgs e)
        {
            //防止备份m_Status时出错
            try
            {
                // Copies every live width into the status. If the status is missing or shorter
                // than the current columns, the loop throws and the error is ignored. Get_Status
                // then either creates a status or returns null.
                for (int i = 0; i < Cols.Count; i++)
                    m_Status.colWidths[i] = Cols[i].Width;
            }
                // ReSharper disable once EmptyGeneralCatchClause
            catch (Exception)
            {
            }
            try
            {
                // Persists the widths only for a named grid. GridName returns "" when no name is
                // set, so unnamed grids keep their widths only until they are rebound.
                if (!"".Equals(GridName.Trim()))
                    ConfigManager.Write(GridName, Get_Status());
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
        }

        #region 控制事件

        //---------------------------------------------------
        //用单元格数据的改动来取代单元格框数据改变
        public void BaseGrid_AfterEdit(object sender, RowColEventArgs e)
        {
            // Compares against the value captured in BaseGrid_BeforeEdit. The first test uses
            // reference equality and then Equals, so boxed numbers that are equal count as
            // unchanged and nothing is saved.
            object tmp = base[e.Row, e.Col];
            if (valueBeforeEdit == tmp || (tmp != null && tmp.Equals(valueBeforeEdit))) return;

            if (!AutoSaveAfterEdit) return;

            if (valueBeforeEdit == null && tmp != null && tmp != null && tmp.ToString().Trim().Equals(""))
                return;

            if (valueBeforeEdit != null && tmp != null && valueBeforeEdit is string && tmp is string
                && tmp.ToString().Trim().Equals(valueBeforeEdit.ToString().Trim()))
                return;

            if (!IsSelectionValid())
            {
                return;
            }
            try
            {
                // On failure the grid reloads from the data source, which discards the edit, and
                // the error is reported. DoAfterEdit still runs afterwards. When AutoSaveAfterEdit
                // is false, both the save and DoAfterEdit are skipped.
                SaveWhenRowChange(e.Row);
            }
            catch (Exception ee)
            {
                UpdateData(true, null, null);
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }

            _PrjDataAccess.DoAfterEdit(this, e);
        }

        private void BaseGrid_BeforeEdit(object sender, RowColEventArgs e)
        {
            // The old value is captured before the range check, so AfterEdit can compare even for
            // header cells. For data cells the data access object vetoes an edit by throwing, and
            // that exception sets e.Cancel.
            valueBeforeEdit = base[e.Row, e.Col];
            //修改表头的信息
            if (e.Row < Rows.Fixed || e.Row >= Rows.Count || e.Col < Cols.Fixed || e.Col >= Cols.Count)
                return;

            if (!IsSelectionValid())
            {
                return;
            }

            //在这里判断是否可以编辑
            try
            {
                _PrjDataAccess.OnBeforeEdit(this, e);
            }
            catch (Exception ee)
            {
                e.Cancel = true;
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
        }

        private void BaseGrid_BeforeMouseDown(object sender, BeforeMouseDownEventArgs e)
        {
            if (!IsSelectionValid()) return;
            // A right-click outside the selected rows moves the cursor to the clicked cell first,
            // so that context-menu commands act on that row. A right-click inside the selected
            // rows keeps a multi-row selection for commands such as delete or upgrade. A click on
            // a fixed row or column cancels the mouse-down.
            if (e.Button == MouseButtons.Right)
            {
                int newRow = MouseRow;
                int newCol = MouseCol;
                //如果新值不在原Grid的选择区域(只有单行单列)
                if (!Selection.ContainsRow(newRow))
                {
                    if (newRow >= Rows.Fixed && newRow < Rows.Count)
                        Row = newRow;
                    else
                        e.Cancel = true;

                    if (newCol >= Cols.Fixed && newCol < Cols.Count)
                        Col = newCol;
                    else
                        e.Cancel = true;
                }
            }
        }

        //Owerdraw绘制处理
        private void BaseGrid_OwnerDrawCell(object sender, OwnerDrawCellEventArgs e)
        {
            // Only data cells go to the data access object for painting. Because of the next
            // check, no cell gets custom painting while the grid has no valid current row.
            if (e.Row < Rows.Fixed || e.Row >= Rows.Count || e.Col < Cols.Fixed || e.Col >= Cols.Count)
                return;
            if (!IsSelectionValid()) return;

            if (_PrjDataAccess != null) _PrjDataAccess.OnDrawOwnerCell(this, e);
        }

        private void BaseGrid_CellButtonClick(object sender, RowColEventArgs e)
        {
            if (e.Row < Rows.Fixed || e.Row >= Rows.Count || e.Col < Cols.Fixed || e.Col >= Cols.Count)
                return;

            if (!IsSelectionValid()) return;
            if (_PrjDataAccess != null) _PrjDataAccess.OnCellButtonClick(this, e);
        }

        private void BaseGrid_Click(object sender, EventArgs e)
        {
            if (!IsSelectionValid()) return;
            if (_PrjDataAccess != null) _PrjDataAccess.OnCellClick(this);
            // ActiveGrid is static and shared by every BaseGrid instance, so the status-bar text
            // follows whichever grid was clicked last.
            ActiveGrid = this;
            //点击以后修改底部条
            BaseGrid_SelChange(null, null);
        }

        public void BaseGrid_SelChange(object sender, EventArgs e)
        {
            // Shows the total and the current 1-based row. The count comes from ActiveGrid's rows
            // minus this grid's fixed rows: with Rows.Count = 12, Rows.Fixed = 2 and Row = 4, it
            // shows 10 rows with row 3 current. When there is no valid row, the current row shown
            // is 0.
            if (ActiveGrid == null) return;
            if (InfoPanel != null)
            {
                string infoFormat = "共计：{0}行，当前{1}行";
                int totalRows = ActiveGrid.Rows.Count - Rows.Fixed;
                int currentRow = 0;
                if (ActiveGrid.IsSelectionValid())
                    currentRow = ActiveGrid.Row - Rows.Fixed + 1;
                InfoPanel.Text = string.Format(infoFormat, totalRows, currentRow);
            }
        }

        #endregion


        //文件相关

        private string GetExportImportFileExt(ClipBoardFormatEnum format)
        {
            // Maps the clipboard format to the file extension that both import and export use, so
            // both sides agree on the file type. Formats not listed return null, which cancels
            // import and export.
            if (format == ClipBoardFormatEnum.ManualMain)
            {
                return "Manual";
            }
            if (format == ClipBoardFormatEnum.MaterialDetail)
            {
                return "Material";
            }
            if (format == ClipBoardFormatEnum.MachineMain)
            {
                return "Machine";
            }
            if (format == ClipBoardFormatEnum.SBDriveFee)
            {
                return "SBDrive";
            }
            if (format == ClipBoardFormatEnum.Assort)
            {
                return "Assort";
            }
            if (format == ClipBoardFormatEnum.Stone)
            {
                return "Stone";
            }
            if (format == ClipBoardFormatEnum.AppentRation)
            {
                return "ARation";
            }
            if (format == ClipBoardFormatEnum.FetchFee)
            {
                return "FetchFee";
            }
            if (format == ClipBoardFormatEnum.MaterialDriveFee)
            {
                return "MDrive";
            }
            if (format == ClipBoardFormatEnum.StepGYSDepend)
            {
                return "StepD";
            }
            if (format == ClipBoardFormatEnum.StepGYSE)
            {
                return "StepE";
            }
            if (format == ClipBoardFormatEnum.StepGYSfoundation)
            {
                return "StepF";
            }
            if (format == ClipBoardFormatEnum.StepGYSmachineFix)
            {
                return "StepM";
            }
            if (format == ClipBoardFormatEnum.StepGYSStellFix)
            {
                return "StepS";
            }
            if (format == ClipBoardFormatEnum.StepGYStempFee)
            {
                return "StepT";
            }
            // The EngineePrice format covers four price modules, and the extension is chosen by
            // which module data access object this grid holds. A grid that holds none of the four
            // gets null.
            if (format == ClipBoardFormatEnum.EngineePrice)
            {
                //工程取价分为三种
                if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceFoundation) return "CPrice";
                if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceSetup) return "IPrice";
                if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceSemi) return "RPrice";
                if (PrjDataAccess == PrjDataAccess.TheModule.m_prjPriceSsl)
                    //新增加的
                    return "SSLPrice";
            }
            return null;
        }

        /// <summary>
        /// The file layout is a 32-bit ration sort, a 32-bit version and then a
        /// BinaryFormatter-serialized DataSet, the same order COMM_EXPORT_Click writes. The current
        /// version is queried before the dialog opens, from the first itemsetup row; an empty table
        /// makes Rows[0] throw there.
        /// </summary>
        private void COMM_IMPORT_Click(object sender, ClickEventArgs e)
        {
            DataSet ds = null;
            string fileExt = GetExportImportFileExt(TheClipFormatFormatEnum);
            if (fileExt == null)
                return;
            var fileDlg = new OpenFileDialog

            {
                Filter = @"导入文件（" + fileExt + @"）|*." + fileExt
            };
            int iRationSort = -1;
            int version = -1;

            string strSql1 = "Select  RationSort,VerInfo from DBO.itemsetup";
            DataTable tabl = PrjDataAccess.TheModule.ExecuteDataset(CommandType.Text, strSql1).Tables[0];
            // RationSortMeijiaCur is read here but not used below.
            int RationSortMeijiaCur = (int) tabl.Rows[0]["RationSort"];
            int VerInfoCur = (int) tabl.Rows[0]["VerInfo"];


            if (fileDlg.ShowDialog() == DialogResult.OK)
            {
                // The stream is closed in the finally block, so it is also closed when a version
                // message returns early or when deserializing throws.
                Stream fs = File.Open(fileDlg.FileName, FileMode.Open, FileAccess.Read);
                var br = new BinaryReader(fs);

                try
                {
                    iRationSort = br.ReadInt32();
                    version = br.ReadInt32();

                    // Only non-FetchFee and non-Step formats require matching versions. For
                    // example, a file with version 5 against a project with VerInfo 6 hits the
                    // second branch: a message is shown and the import stops.
                    if ((TheClipFormatFormatEnum != ClipBoardFormatEnum.FetchFee)
                        && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSfoundation)
                        && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSmachineFix)
                        && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSStellFix)
                        && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSDepend)
                        && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSE)
                        && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYStempFee))
                    {
                        if (VerInfoCur < version)
                        {
                            MessageBox.Show(@"不同版本的项目之间不能导入,请升级本项目后导入", @"提示",
                                            MessageBoxButtons.OK);
                            return;
                        }
                        if (VerInfoCur > version)
                        {
                            MessageBox.Show(@"不同版本的项目之间不能导入,请将要导入的文件升级后导入", @"提示",
                                            MessageBoxButtons.OK);
                            return;
                        }
                    }
                    var bf = new BinaryFormatter();
                    // With ImportBinder, every type that the serialized stream names must be on
                    // its lists. Any other type makes Deserialize throw, which the catch below
                    // reports before it returns without importing.
                    bf.Binder = new ImportBinder();
                    ds = (DataSet) bf.Deserialize(fs);
                }
                catch (Exception ee)
                {
                    ExceptionFinction.HandleBaseGridExption(this, ee);
                    return;
                }
                finally
                {
                    fs.Close();
                    br.Close();
                }

                // Formats other than the Step formats ask the user for an import action, and
                // Cancel aborts. The chosen index is passed to ImportFile. FetchFee lands here
                // even though it skipped the version check. Step formats import with action 0 and
                // no prompt.
                if ((TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSfoundation)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSmachineFix)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSStellFix)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSDepend)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSE)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYStempFee))
                {
                    var frm = new ImportActionOption();
                    if (frm.ShowDialog() == DialogResult.Cancel)
                        return;

                    bool b = PrjDataAccess.ImportFile(iRationSort, version, ds, frm.comboAction.SelectedIndex);
                }
                else
                {
                    bool b = PrjDataAccess.ImportFile(iRationSort, version, ds, 0);
                }

                //刷新界面
                UpdateData(true, null, null);
            }
        }

        /// <summary>
        /// Imports from another database picked in the dialog instead of from a file.
        /// ExportFile(ImportDb) builds the data set from that database, and its ItemSetup supplies
        /// the ration sort and version compared below.
        /// </summary>
        private void COMM_IMPORTOTHER_Click(object sender, ClickEventArgs e)
        {
            var otherItemDlg = new OtemItemDlg(PrjDataAccess.m_Connection.Database, PrjDataAccess.TheGlobalRationSort.ID,
                                               false);
            if (DialogResult.OK == otherItemDlg.ShowDialog())
            {
                DataSet ds = PrjDataAccess.ExportFile(otherItemDlg.ImportDb);
                string strSql1 = @"select RationSort,VerInfo from {0}.dbo.ItemSetup";
                // The database name is put inside square brackets with any ']' doubled, so the
                // whole name forms one bracketed identifier in the query.
                strSql1 = string.Format(strSql1, "[" + (otherItemDlg.ImportDb ?? "").Replace("]", "]]") + "]");

                DataSet tmp = PrjDataAccess.TheModule.ExecuteDataset(CommandType.Text, strSql1);
                int iRationSort = (int) tmp.Tables[0].Rows[0]["RationSort"];
                int version = (int) tmp.Tables[0].Rows[0]["VerInfo"];

                string strSql = "Select  RationSort,VerInfo from DBO.itemsetup";
                DataTable tabl = PrjDataAccess.TheModule.ExecuteDataset(CommandType.Text, strSql).Tables[0];
                int RationSortMeijiaCur = (int) tabl.Rows[0]["RationSort"];
                int VerInfoCur = (int) tabl.Rows[0]["VerInfo"];

                if ((TheClipFormatFormatEnum != ClipBoardFormatEnum.FetchFee)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSfoundation)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSmachineFix)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSStellFix)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSDepend)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSE)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYStempFee))
                {
                    if (VerInfoCur < version)
                    {
                        MessageBox.Show(@"不同版本的项目之间不能导入,请升级本项目后导入", @"提示",
                                        MessageBoxButtons.OK);
                        return;
                    }
                    if (VerInfoCur > version)
                    {
                        MessageBox.Show(@"不同版本的项目之间不能导入,请将要导入的项目升级后导入", @"提示",
                                        MessageBoxButtons.OK);
                        return;
                    }
                }

                if ((TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSfoundation)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSmachineFix)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSStellFix)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSDepend)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYSE)
                    && (TheClipFormatFormatEnum != ClipBoardFormatEnum.StepGYStempFee))
                {
                    var frm = new ImportActionOption();
                    if (frm.ShowDialog() == DialogResult.Cancel)
                        return;
                    bool b = PrjDataAccess.ImportFile(iRationSort, version, ds, frm.comboAction.SelectedIndex);
                }
                else
                {
                    bool b = PrjDataAccess.ImportFile(iRationSort, version, ds, 0);
                }

                UpdateData(true, null, null);
            }
        }

        private void COMM_GOTODETAIL_Click(object sender, ClickEventArgs e)
        {
            // Runs the data access hook first and then updates the owning form's command state.
            _PrjDataAccess.OnAfterGotoDetailClicked();
            _PrjDataAccess.TheItemForm.SetCOMMAfterUnCheckeLeft();
        }


        /// <summary>
        /// ExportFile(null) runs before the format check, so it also runs when export is abandoned
        /// because the format has no extension.
        /// </summary>
        private void COMM_EXPORT_Click(object sender, ClickEventArgs e)
        {
            //编辑的数据称为当前工作区
            DataSet ds = PrjDataAccess.ExportFile(null);
            //打开文件
            string fileExt = GetExportImportFileExt(TheClipFormatFormatEnum);
            if (fileExt == null) return;

            var fileDlg = new SaveFileDialog
                              {
                                  Filter = @"导出文件（" + fileExt + @"）|*." + fileExt
                              };

            if (fileDlg.ShowDialog() == DialogResult.OK)
            {
                Stream fs = File.Open(fileDlg.FileName, FileMode.Create, FileAccess.Write);
                var sw = new BinaryWriter(fs);
                try
                {
                    // Import reads these two values back with ReadInt32 in this same order before
                    // the DataSet, so the header order must not change.
                    sw.Write(PrjDataAccess.TheModule.m_PrjProperty.RationSortID);
                    sw.Write(PrjDataAccess.TheModule.m_PrjProperty.VerInfo);
                    var bf = new BinaryFormatter();
                    bf.Serialize(fs, ds);
                }
                finally
                {
                    fs.Close();
                    sw.Close();
                }
            }
        }


        //剪切板

        private void COMM_PASTE_Click(object sender, ClickEventArgs e)
        {
            try
            {
                // After the paste the grid reloads and returns to the previous row. A cursor on a
                // header row or with no selection (Row = -1) is moved to the first data row.
                ClipboardFunction.Paste(this);
                int curRow = Row;
                UpdateData(true, null, null);
                if (curRow <= Rows.Fixed)
                    curRow = Rows.Fixed;
                Row = curRow;
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
        }

        private void COMM_COPY_Click(object sender, ClickEventArgs e)
        {
            try
            {
                ClipboardFunction.Copy(this);
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
        }


        //树

        //Level

        private void Comm_Showlevel_Click(object sender, ClickEventArgs e)
        {
            try
            {
                // The position of the clicked command in cmds is the level shown, and it is stored
                // in IShowLevel so that COMM_LEVEL_Popup can check it later.
                for (int i = 0; i < UIElement.cmds.Length; i++)
                    if (sender.Equals(UIElement.cmds[i]))
                    {
                        Tree.Show(i);
                        _PrjDataAccess.IShowLevel = i;
                        break;
                    }
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
        }

        private void COMM_LEVEL_Popup(object sender, EventArgs e)
        {
            //计算当前树的深度
            int MaxLevel = Math.Min(_PrjDataAccess.GetMaxTreeLevel(this), 8);
            int showLevel = _PrjDataAccess.IShowLevel;
            for (int i = 0; i <= MaxLevel; i++)
            {
                UIElement.cmds[i].Visible = true;
                if (i == showLevel)
                    UIElement.cmds[i].Checked = true;
                else
                    UIElement.cmds[i].Checked = false;
            }
            if (showLevel > MaxLevel)
                UIElement.cmds[MaxLevel].Checked = true;

            for (int i = MaxLevel + 1; i < 9; i++)
            {
                UIElement.cmds[i].Visible = false;
            }
        }

        private void COMM_LEVEL_Click(object sender, ClickEventArgs e)
        {
            // Clicking the parent command expands to the full depth, capped at 9. Unlike a level
            // entry, it does not update IShowLevel.
            int MaxLevel = Math.Min(_PrjDataAccess.GetMaxTreeLevel(this), 9);
            Tree.Show(MaxLevel);
        }


        //选中单行
        public bool IsSelectionValid()
        {
            // True only when the current row is a data row. With Rows.Fixed = 2 and Rows.Count =
            // 10, Row values 2 to 9 are valid, while -1, 0, 1 and 10 are not.
            bool b = Row >= Rows.Fixed && Row < Rows.Count;
            return b;
        }


//*************** grid编辑功能
        #region

        //1 定义三种类型的操作
        //result:新节点
        //null :操作失败
        private Row InsertGridRow(NodeTypeEnum type, ref IList changedList)
        {
            // Root inserts do not need a selection; sibling and child inserts do. For a TREE,
            // TreeFunction creates the C1 node relative to Selection.r1 and fills changedList with
            // nodes whose tree codes shifted. A GRID returns null because its new rows go into the
            // DataTable in InsertFromUI.
            if (!IsSelectionValid() && type != NodeTypeEnum.Root) return null;

            Node newnode = null;
            Row row = null;
            //如果是树形结构,那么则调用相信的方法
            if (GridType == EnumGridType.TREE)
            {
                if (NodeTypeEnum.NextSibling == type)
                    newnode = TreeFunction.InsertBrotherRow(this, Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode,
                                                            ref changedList);
                else if (NodeTypeEnum.LastChild == type)
                    newnode = TreeFunction.InsertChildRow(this, Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode,
                                                          ref changedList);
                else if (type == NodeTypeEnum.Root)
                    newnode = TreeFunction.NewRow(this, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList);
                if (newnode != null) row = newnode.Row;
            }
            else if (GridType == EnumGridType.GRID)
            {
                row = null;
            }
            else
                return null;
            return row;
        }

        //从UI插入数据,参数:1 插入点 2 变动节点
        private void InsertFromUI(Row gridRow, ref IList changedList)
        {
            InsertFromUI(gridRow, ref changedList, null);
        }

        /// <summary>
        /// Builds a new DataRow, lets OnBeforeInsertFromUI fill it from the grid row and the
        /// parent's current row, writes it with state Added and then saves every shifted node. The
        /// parent context is null with ParentFixed = -1 when there is no parent or it has no valid
        /// row, because that access throws and the exception is caught.
        /// </summary>
        private void InsertFromUI(Row gridRow, ref IList changedList, DataRow _Insertedrow)
        {
            DataRow row = _PrjDataAccess.m_DataSet.Tables[0].NewRow();
            Row ParentGridRow = null;
            int ParentFixed = -1;
            try
            {
                ParentGridRow = ParentGrid.Rows[ParentGrid.Row];
                ParentFixed = ParentGrid.ColFixed;
            }
            catch (Exception)
            {
                ParentFixed = -1;
                ParentGridRow = null;
            }
            //添加回调:允许在这里设置数据行的值
            try
            {
                _PrjDataAccess.OnBeforeInsertFromUI(row, gridRow, ColFixed, ParentGridRow, ParentFixed, UserData);
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }

            if (GridType == EnumGridType.GRID)
            {
                _PrjDataAccess.m_DataSet.Tables[0].Rows.Add(row);
            }
            IList t = UpdateData(false, row, DataRowState.Added); //添加的情况
            // The new record ID is taken from the first SqlParameter in the returned list. For a
            // TREE it goes into the grid row's ID cell at ColFixed + ID; for a GRID it goes into
            // the DataRow's ID column.
            if (t != null && t.Count > 0 && gridRow != null && GridType == EnumGridType.TREE)
            {
                var o = ((SqlParameter) ((ArrayList) t)[0]).Value;
                gridRow[ColFixed + _PrjDataAccess.m_ColIdex.ID] = o;
            }
            if (t != null && t.Count > 0 && GridType == EnumGridType.GRID)
            {
                var xx = ((SqlParameter) ((ArrayList) t)[0]).Value;
                row[_PrjDataAccess.m_ColIdex.ID] = xx;
            }
            if (EnumGridType.TREE == GridType)
            {
                // Keeping the DataRow on the tree row is what lets later saves and moves find it
                // through Row.UserData. Without it, those casts return null.
                gridRow.UserData = row;
            }
            int insertloadChildrenIdx = -1;
            if (_Insertedrow != null)
            {
                try
                {
                    // For batch inserts, the source row's Treeid is passed to
                    // OnAfterInsertRowSpecial. It stays -1 when there is no source row or the
                    // value is missing or not an int.
                    insertloadChildrenIdx = (int) _Insertedrow["Treeid"];
                }
                catch (Exception)
                {
                }
            }

            if (_PrjDataAccess != null)
            {
                _PrjDataAccess.OnAfterInsertRow(this, row);
                _PrjDataAccess.OnAfterInsertRowSpecial(this, row, insertloadChildrenIdx);
            }
            //解决修改值引起的连锁反应并且反应到grid上
            foreach (Node _node in changedList)
            {
                Row _row = _node.Row;
                var _rr = (DataRow) _row.UserData;
                _PrjDataAccess.MapC1Row2DataRow(_row, _rr, ColFixed);
                UpdateData(false, _rr, DataRowState.Modified);
            }
        }


        private void COMM_TREE_INSERTBROTHER_Click(object sender, ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // Disabling the command during the operation keeps a second click from starting
                // another insert. The finally block re-enables it on every exit path, including a
                // veto by the before-callback.
                UIElement.COMM_TREE_INSERTBROTHER.Enabled = false;
                FinishEditing();

                bool RetValue = true;
                if (_PrjDataAccess != null)
                    _PrjDataAccess.OnBeforeNodeInsertBrother(this, e, ref RetValue);
                if (RetValue == false) return;

                IList changedList = new ArrayList();
                Row gridRow = InsertGridRow(NodeTypeEnum.NextSibling, ref changedList);
                if (gridRow == null)
                    return;

                InsertFromUI(gridRow, ref changedList);
                if (_PrjDataAccess != null)
                    _PrjDataAccess.OnAfterNodeInsertBrother(this, gridRow);
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                UIElement.COMM_TREE_INSERTBROTHER.Enabled = true;
                Cursor.Current = Cursors.Default;
            }
        }

        private void COMM_TREE_INSERTSUBST_Click(object sender, ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_TREE_INSERTSUBST.Enabled = false;
                FinishEditing();

                Row selecedRow = Rows[Row];
                // Refuses a child below a node already at MaxTreeDepth: with the default 10, a
                // selected node at level 10 shows a warning and nothing is inserted. With no valid
                // current row, Rows[Row] throws and the error is reported.
                if (selecedRow.IsNode && selecedRow.Node.Level >= MaxTreeDepth)
                {
                    BaseForm.ShowGridTip(this, "超过最大层次！", EnumStatusMode.Warring);
                    return;
                }

                bool RetValue = true;
                if (_PrjDataAccess != null)
                    _PrjDataAccess.OnBeforeNodeInsertChild(this, e, ref RetValue);
                if (RetValue == false) return;

                IList changedList = new ArrayList();
                Row gridRow = InsertGridRow(NodeTypeEnum.LastChild, ref changedList);
                if (gridRow == null)
                    return;
                InsertFromUI(gridRow, ref changedList);
                if (_PrjDataAccess != null) _PrjDataAccess.OnAfterNodeInsertChild(this, gridRow);
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                UIElement.COMM_TREE_INSERTSUBST.Enabled = true;
                Cursor.Current = Cursors.Default;
            }
        }

        #endregion


        //2 升级层、降级 、上移、下移、删除 的功能
        private void COMM_TREE_UPGRADE_Click(object sender, ClickEventArgs e)
        {
            CellRange cr = Selection;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_TREE_UPGRADE.Enabled = false;
                FinishEditing();

                int minRow = Selection.r1;
                int maxRow = Selection.r2;
                // Rows are processed from the last selected row to the first, and the
                // before-callback is asked once per row. A veto or a null result from UpgradeRow
                // stops the remaining rows, while rows already processed stay saved. The original
                // selection is restored in the finally block.
                for (int rowIndex = maxRow; rowIndex >= minRow; rowIndex--)
                {
                    bool RetValue = true;
                    if (_PrjDataAccess != null)
                        _PrjDataAccess.OnBeforeNodeUpgrade(this, e, ref RetValue);
                    if (RetValue == false) return;

                    IList changedList = new ArrayList();
                    if (TreeFunction.UpgradeRow(this, rowIndex, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) ==
                        null)
                        return;
                    foreach (Node node in changedList)
                    {
                        Row gridRow = node.Row;
                        var row = (DataRow) gridRow.UserData;
                        _PrjDataAccess.MapC1Row2DataRow(gridRow, row, ColFixed);
                        UpdateData(false, row, DataRowState.Modified);
                    }
                    if (_PrjDataAccess != null) _PrjDataAccess.OnAfterNodeUpgrade(this, e);
                }
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                Select(cr);
                UIElement.COMM_TREE_UPGRADE.Enabled = true;
                Cursor.Current = Cursors.Default;
            }
        }

        private void COMM_TREE_DEGRADE_Click(object sender, ClickEventArgs e)
        {
            CellRange cr = Selection;
            try
            {
                UIElement.COMM_TREE_DEGRADE.Enabled = false;
                Cursor.Current = Cursors.WaitCursor;
                FinishEditing();

                int minRow = Selection.r1;
                int maxRow = Selection.r2;
                // Demotes rows from the first selected row to the last, with the same per-row veto
                // and save behaviour as upgrade.
                for (int rowIndex = minRow; rowIndex <= maxRow; rowIndex++)
                {
                    bool RetValue = true;
                    if (_PrjDataAccess != null)
                        _PrjDataAccess.OnBeforeNodeDegrade(this, e, ref RetValue);
                    if (RetValue == false) return;

                    IList changedList = new ArrayList();
                    if (TreeFunction.DegradeRow(this, rowIndex, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) ==
                        null)
                        return;
                    foreach (Node node in changedList)
                    {
                        Row gridRow = node.Row;
                        var row = (DataRow) gridRow.UserData;
                        _PrjDataAccess.MapC1Row2DataRow(gridRow, row, ColFixed);
                        UpdateData(false, row, DataRowState.Modified);
                    }
                    if (_PrjDataAccess != null) _PrjDataAccess.OnAfterNodeDegrade(this, e);
                }
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                Select(cr);
                UIElement.COMM_TREE_DEGRADE.Enabled = true;
                Cursor.Current = Cursors.Default;
            }
        }

        private void COMM_TREE_MOVEUP_Click(object sender, ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_TREE_MOVEUP.Enabled = false;
                FinishEditing();

                bool RetValue = true;
                if (_PrjDataAccess != null) _PrjDataAccess.OnBeforeNodeMoveUp(this, e, ref RetValue);
                if (RetValue == false) return;

                IList changedList = new ArrayList();
                // Only the first selected row is moved. Every node whose position or code changed
                // is copied back to its DataRow and saved as Modified.
                if (TreeFunction.MoveUpRow(this, Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) ==
                    null)
                    return;

                foreach (Node node in changedList)
                {
                    Row gridRow = node.Row;
                    var row = (DataRow) gridRow.UserData;
                    _PrjDataAccess.MapC1Row2DataRow(gridRow, row, ColFixed);
                    UpdateData(false, row, DataRowState.Modified);
                }
                if (_PrjDataAccess != null) _PrjDataAccess.OnAfterNodeMoveUp(this, e);
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                UIElement.COMM_TREE_MOVEUP.Enabled = true;
                Cursor.Current = Cursors.Default;
            }
        }

        private void COMM_TREE_MOVEDOWN_Click(object sender, ClickEventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_TREE_MOVEDOWN.Enabled = false;
                FinishEditing();

                bool RetValue = true;
                if (_PrjDataAccess != null) _PrjDataAccess.OnBeforeNodeMoveDown(this, e, ref RetValue);
                if (RetValue == false) return;

                IList changedList = new ArrayList();
                // Moves only Selection.r1 down and saves each affected node.
                if (
                    TreeFunction.MoveDownRow(this, Selection.r1, _PrjDataAccess.m_ColIdex.TreeCode, ref changedList) ==
                    null)
                    return;

                foreach (Node node in changedList)
                {
                    Row gridRow = node.Row;
                    var row = (DataRow) gridRow.UserData;
                    _PrjDataAccess.MapC1Row2DataRow(gridRow, row, Cols.Fixed);
                    UpdateData(false, row, DataRowState.Modified);
                }
                if (_PrjDataAccess != null) _PrjDataAccess.OnAfterNodeMoveDown(this, e);
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                UIElement.COMM_TREE_MOVEDOWN.Enabled = true;
                Cursor.Current = Cursors.Default;
            }
        }

        //保留当前的行
        private void COMM_DELETE_Click(object sender, ClickEventArgs e)
        {
            // The current row is recorded first so that the finally block can return to it through
            // SetCurrentRow. For example, if row 9 was current and the grid now ends at row 7, the
            // cursor lands on row 7.
            int storecurRow = Row;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_DELETE.Enabled = false;
                bool RetValue = true;
                if (_PrjDataAccess != null) _PrjDataAccess.OnBeforeDelete(this, Row, ref RetValue);
                if (RetValue == false) return;

                // The confirmation defaults to the No button, so pressing Enter cancels the
                // delete.
                if (MessageBox.Show("确认是否删除，点击[是]删除,[否]取消", "提示", MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) == DialogResult.No)
                    return;
                FinishEditing();

                if (GridType == EnumGridType.TREE)
                {
                    //树形的数据处理方式
                    int minRow1 = Selection.r1;
                    int maxRow1 = Selection.r2;
                    // Tree rows are deleted from the bottom of the selection upward. DeleteRow
                    // returns the DataRows to remove, and each is written as Deleted. Null
                    // entries, for which there is no DataRow to write, are skipped. Shifted
                    // siblings are saved with a null action.
                    for (int rowIndex = maxRow1; rowIndex >= minRow1; rowIndex--)
                    {
                        IList changedList = new ArrayList();

                        IList deletedList = TreeFunction.DeleteRow(this, rowIndex, _PrjDataAccess.m_ColIdex.TreeCode,
                                                                   ref changedList);
                        if (deletedList == null)
                            return;

                        //删除的行
                        foreach (DataRow deletedRow in deletedList)
                        {
                            if (deletedRow == null)
                                continue;
                            UpdateData(false, deletedRow, DataRowState.Deleted);
                        }
                        foreach (Node node in changedList)
                        {
                            Row gridRow = node.Row;
                            var row = (DataRow) gridRow.UserData;
                            _PrjDataAccess.MapC1Row2DataRow(gridRow, row, ColFixed);
                            UpdateData(false, row, null);
                        }
                    }
                }
                else if (GridType == EnumGridType.GRID)
                {
                    //网格性的数据处理方式
                    if (!IsSelectionValid()) return;
                    int minRow2 = Selection.r1;
                    int maxRow2 = Selection.r2;
                    // Each selected grid row is copied into a detached DataRow and written as
                    // Deleted, working from the bottom up. The full reload afterwards removes the
                    // rows from the view, because the grid itself is not edited here.
                    for (int rowIndex = maxRow2; rowIndex >= minRow2; rowIndex--)
                    {
                        //可以删除选中的行
                        Row gridRow = Rows[rowIndex];
                        int iii = Row - Rows.Fixed;
                        var row = _PrjDataAccess.m_DataSet.Tables[0].NewRow();
                        _PrjDataAccess.MapC1Row2DataRow(Rows[rowIndex], row, ColFixed);
                        UpdateData(false, row, DataRowState.Deleted);
                    }

                    //因为删除要相应用到此处
                    int dataRows = Rows.Count - Rows.Fixed;
                    int curRow2 = Row;
                    UpdateData(true, null, null);
                    Row = curRow2;
                }
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                try
                {
                    if (_PrjDataAccess != null) _PrjDataAccess.OnAfterDeleteRows(this, Row);
                }
                catch (Exception ee)
                {
                    ExceptionFinction.HandleBaseGridExption(this, ee);
                }
                UIElement.COMM_DELETE.Enabled = true;
                SetCurrentRow(storecurRow);
                Cursor.Current = Cursors.Default;
            }
        }

        //3 增加
        private void COMM_ADD_Click(object sender, ClickEventArgs e)
        {
            // The caption is restored and the headers rebuilt in the finally block, whatever the
            // add path or the data access callbacks did to them.
            string oldCaption = GridCaption;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                UIElement.COMM_ADD.Enabled = false;

                if (!_PrjDataAccess.IsCanAddNewRecord(this, e))
                    return;

                bool CancelFlag = false;
                string strErrMsg = "";
                bool CanAdd = false;     //ExtCanAdd 不为零，表明为批量添加
                bool IsCustomer = false; //表明为批量添加时，DB已存在
                // The callback decides the path. With CancelFlag left false, one row is added.
                // With CancelFlag set, every row of the returned BatchTable is inserted, but only
                // if the table exists and strErrMsg is non-empty. OnAfterBatchInserted fires in
                // the finally block whenever BatchTable is not null, even if nothing was inserted.
                DataTable BatchTable = _PrjDataAccess.OnAfterAddButtonClicked(this, ref CancelFlag, ref strErrMsg);
                FinishEditing();

                if (!CancelFlag)
                {
                    IList changedList = new ArrayList();

                    Row fromAddFormRow = _PrjDataAccess.GetGridRowFromAddForm(this, ref CanAdd, ref IsCustomer);
                    if (IsCustomer)
                        if ((!CanAdd) || fromAddFormRow == null)
                            return;

                    //单条添加
                    Row gridRow = InsertGridRow(NodeTypeEnum.Root, ref changedList);
                    // When IsCustomer is set, the add form's row replaces the row created by
                    // InsertGridRow. For a TREE the node from InsertGridRow has already been added
                    // to the grid by then.
                    if (IsCustomer)
                        gridRow = fromAddFormRow;

                    try
                    {
                        if (GridType == EnumGridType.TREE)
                            InsertFromUI(gridRow, ref changedList);
                        else if (GridType == EnumGridType.GRID)
                            InsertFromUI(gridRow, ref changedList);
                    }
                    catch (Exception ee)
                    {
                        // A failed insert removes the grid row again so that no unsaved row stays
                        // visible. The cursor then moves to the last row either way.
                        if (gridRow != null)
                            Rows.Remove(gridRow);
                        ExceptionFinction.HandleBaseGridExption(this, ee);
                    }
                    Row = Rows.Count - 1;
                }
                else
                {
                    try
                    {
                        if (BatchTable == null)
                            return;
                        if (strErrMsg == null)
                            return;
                        if (strErrMsg.Equals(""))
                            return;
                        foreach (DataRow drCur in BatchTable.Rows)
                        {
                            IList changedList = new ArrayList();
                            Row gridRow = InsertGridRow(NodeTypeEnum.Root, ref changedList);
                            if (gridRow == null)
                            {
                                // A GRID has no tree node to hold the values, so a hidden
                                // placeholder row carries each batch record into InsertFromUI and
                                // is removed again right after the insert.
                                gridRow = Rows.Add();
                                gridRow.Visible = false;
                            }

                            _PrjDataAccess.MapCustRow2C1Row(ref gridRow, ColFixed, drCur);

                            try
                            {
                                InsertFromUI(gridRow, ref changedList, drCur);
                            }
                            catch (Exception ee)
                            {
                                ExceptionFinction.HandleBaseGridExption(this, ee);
                            }

                            try
                            {
                                if (GridType == EnumGridType.GRID)
                                {
                                    Rows.Remove(gridRow);
                                    _PrjDataAccess.OnAfterInsertRowsForCompute(this);
                                }
                            }
                                // ReSharper disable once EmptyGeneralCatchClause
                            catch (Exception)
                            {
                            }
                        } //foreach
                    }
                        // ReSharper disable once EmptyGeneralCatchClause
                    catch (Exception)
                    {
                    }
                    finally
                    {
                        if (BatchTable != null) _PrjDataAccess.OnAfterBatchInserted(this, BatchTable.Rows);
                    }
                }
            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleBaseGridExption(this, ee);
            }
            finally
            {
                UIElement.COMM_ADD.Enabled = true;
                GridCaption = oldCaption;
                SetFixedColsInfo();
                Cursor.Current = Cursors.Default;
            }
        }

        private void Application_Idle(object sender, EventArgs e)
        {
            if (!_Enabled)
                return;
            // Runs on every idle cycle of the UI thread. The data access object enables or
            // disables the toolbar commands, unless the grid's Enabled flag is false.
            _PrjDataAccess.UpdateCommandsStatus();
        }

        private void COMM_CopyToClipBoard_Click(object sender, ClickEventArgs e)
        {
        }

        /// <summary>
        /// Both statics are shared by all grids: InfoPanel is the status-bar panel that
        /// BaseGrid_SelChange writes to, and ActiveGrid is the grid last clicked.
        /// </summary>
        public static StatusBarPanel InfoPanel = null;
        public static BaseGrid ActiveGrid = null;

        //线程类
        private class threadProc
        {
            //单元格范围
            public CellRange cell;

            //闪烁操作
            public void BlinkCell()
            {
                try
                {
                    // Runs on the thread started by BlinkChangedCell and sets the range's fore
                    // color to red. Any exception is ignored.
                    Color fg = cell.StyleNew.ForeColor;
                    cell.StyleNew.ForeColor = Color.Red;
                }
                catch (Exception)
                {
                }
                finally
                {
                }
            }
        }

        //导入文件时只允许数据集相关的类型
        private sealed class ImportBinder : SerializationBinder
        {
            /// <summary>
            /// Type names from the System.Data assembly that may occur in the imported stream.
            /// BindToType accepts only exact matches with this list.
            /// </summary>
            private static readonly string[] DataTypeNames =
            {
                "System.Data.DataSet",
                "System.Data.PropertyCollection",
                "System.Data.SerializationFormat",
                "System.Data.SchemaSerializationMode"
            };

            /// <summary>
            /// Core type names from mscorlib that BindToType accepts. Any type whose name starts
            /// with "System.Globalization." is accepted as well.
            /// </summary>
            private static readonly string[] CoreTypeNames =
            {
                "System.String", "System.Boolean", "System.Char", "System.Byte", "System.SByte",
                "System.Int16", "System.UInt16", "System.Int32", "System.UInt32", "System.Int64",
                "System.UInt64", "System.Single", "System.Double", "System.Decimal", "System.DateTime",
                "System.TimeSpan", "System.Guid", "System.Object[]", "System.String[]", "System.Int32[]",
                "System.Byte[]", "System.Boolean[]", "System.Version",
                "System.Collections.ArrayList", "System.Collections.Hashtable"
            };

            /// <summary>
            /// Returning null lets BinaryFormatter resolve the listed type in the usual way. For
            /// example, System.Int32 from mscorlib passes, while any type outside the lists, or a
            /// null name, raises SerializationException and stops Deserialize.
            /// </summary>
            public override Type BindToType(string assemblyName, string typeName)
            {
                if (assemblyName != null && typeName != null)
                {
                    if (assemblyName.StartsWith("System.Data,") &&
                        Array.IndexOf(DataTypeNames, typeName) >= 0)
                        return null;
                    if (assemblyName.StartsWith("mscorlib,") &&
                        (Array.IndexOf(CoreTypeNames, typeName) >= 0 ||
                         typeName.StartsWith("System.Globalization.")))
                        return null;
                }
                throw new SerializationException(typeName);
            }
        }

        /// <summary>
        /// Assigned in InitialBaseGrid and used by the finalizer to remove the Application.Idle
        /// subscription.
        /// </summary>
        private EventHandler Idle_Handler = null;

//互斥量区域.
        private Mutex mtx = new Mutex();

        //最后一次选择的参数应该唯一，这样用于数据刷新
        private object LastSelectParam = null;
        /// <summary>
        /// Set in _ParentGrid_SelChange to the row that was current before the child reloads.
        /// </summary>
        private int RowBeforeChanged = -999;
        /// <summary>
        /// When false, BaseGrid_AfterEdit keeps edits only in the grid: neither the row save nor
        /// DoAfterEdit runs.
        /// </summary>
        public bool AutoSaveAfterEdit = true;
        /// <summary>
        /// Written by BaseGrid_BeforeEdit and compared in BaseGrid_AfterEdit to decide whether the
        /// edit changed anything.
        /// </summary>
        private object valueBeforeEdit = null;
    }
}
