// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// the grid's cell store, data binding, selection and the properties the callers set.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase : Control, ISupportInitialize
    {
        private readonly RowCollection _rows;
        private readonly ColumnCollection _cols;
        private CellStyleCollection _styles;
        private readonly GridTree _tree;
        private int _row = -1, _col = -1, _rowSel = -1, _colSel = -1;
        private object _dataSource;
        private DataView _view;
        private bool _redraw = true;
        private int _initDepth;
        private bool _inListChanged;
        private SelectionModeEnum _selectionMode = SelectionModeEnum.Default;

        public C1FlexGridBase()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint
                     | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            _rows = new RowCollection(this);
            _cols = new ColumnCollection(this);
            _styles = new CellStyleCollection(null) { Grid = this };
            _tree = new GridTree(this);
            _rows.Count = 50;
            _rows.Fixed = 1;
            _cols.Count = 10;
            _cols.Fixed = 1;
            _row = _rowSel = 1;
            _col = _colSel = 1;
            BackColor = SystemColors.Window;
            InitScrollBars();
        }

        #region properties set by the callers

        public RowCollection Rows => _rows;
        public ColumnCollection Cols => _cols;
        public GridTree Tree => _tree;

        public CellStyleCollection Styles
        {
            get => _styles;
            set
            {
                if (value == null) return;
                _styles = value;
                if (_styles.Grid == null) _styles.Grid = this;
                InvalidateGrid();
            }
        }

        public bool AllowEditing { get; set; } = true;
        public bool AllowDelete { get; set; }
        public AllowSortingEnum AllowSorting { get; set; } = AllowSortingEnum.SingleColumn;
        public AllowDraggingEnum AllowDragging { get; set; }
        public AllowMergingEnum AllowMerging { get => _allowMerging; set { _allowMerging = value; InvalidateGrid(); } }
        private AllowMergingEnum _allowMerging;
        public bool AutoResize { get; set; } = true;
        public AutoSearchEnum AutoSearch { get; set; }
        public DrawModeEnum DrawMode { get; set; }
        public DropModeEnum DropMode
        {
            get => _dropMode;
            set { _dropMode = value; AllowDrop = value != DropModeEnum.None; }
        }
        private DropModeEnum _dropMode;
        public EditFlags EditOptions { get; set; }
        public bool ExtendLastCol { get => _extendLastCol; set { _extendLastCol = value; LayoutChanged(); } }
        private bool _extendLastCol;
        public FocusRectEnum FocusRect { get => _focusRect; set { _focusRect = value; InvalidateGrid(); } }
        private FocusRectEnum _focusRect = FocusRectEnum.Light;
        public KeyActionEnum KeyActionTab { get; set; } = KeyActionEnum.None;
        public bool ScrollTips { get; set; }
        public bool ShowCursor { get => _showCursor; set { _showCursor = value; InvalidateGrid(); } }
        private bool _showCursor;
        public bool ShowSort { get; set; } = true;

        public Util.BaseControls.BorderStyleEnum BorderStyle
        {
            get => _borderStyle;
            set { _borderStyle = value; LayoutChanged(); }
        }
        private Util.BaseControls.BorderStyleEnum _borderStyle = Util.BaseControls.BorderStyleEnum.Fixed3D;

        public ScrollBars ScrollBars { get => _scrollBars; set { _scrollBars = value; LayoutChanged(); } }
        private ScrollBars _scrollBars = ScrollBars.Both;

        public SelectionModeEnum SelectionMode
        {
            get => _selectionMode;
            set
            {
                _selectionMode = value;
                if (IsRowSelectMode && _row >= 0) { _rowSel = _row; }
                InvalidateGrid();
            }
        }

        internal bool IsRowSelectMode =>
            _selectionMode == SelectionModeEnum.Row || _selectionMode == SelectionModeEnum.RowRange || _selectionMode == SelectionModeEnum.ListBox;

        /// <summary>False stops repainting (while many changes are made); true repaints.</summary>
        public bool Redraw
        {
            get => _redraw;
            set { _redraw = value; if (value) LayoutChanged(); }
        }

        /// <summary>Design-time text of the row a new row is made from; kept as given.</summary>
        public string DefaultRow { get; set; }

        /// <summary>
        /// Column layout as the designer writes it: "count,fixed,…,defaultWidth,Columns:0{Key:Value;…}\t1{…}".
        /// </summary>
        public string ColumnInfo
        {
            // ColumnInfo can only be set in this stub, unlike C1FlexGrid, where the property can
            // also be read back as a string.
            set => ParseColumnInfo(value);
        }

        /// <summary>Styles as the designer writes them: "Normal{Key:Value;…}\tFixed{…}".</summary>
        public string StyleInfo
        {
            // StyleInfo can only be set in this stub, unlike C1FlexGrid, where the property can
            // also be read back as a string.
            set { _styles.Parse(value); InvalidateGrid(); }
        }

        public object DataSource
        {
            get => _dataSource;
            set => Bind(value);
        }

        #endregion

        #region ISupportInitialize

        public void BeginInit() { _initDepth++; }
        public void EndInit() { if (_initDepth > 0) _initDepth--; if (_initDepth == 0) LayoutChanged(); }

        #endregion

        #region cell data

        public object this[int row, int col]
        {
            get => GetData(row, col);
            set => SetData(row, col, value, true);
        }

        public object this[int row, string colName]
        {
            get => GetData(row, ColIndexOf(colName));
            set => SetData(row, ColIndexOf(colName), value, true);
        }

        private int ColIndexOf(string name)
        {
            int c = _cols.IndexOf(name);
            if (c < 0) throw new ArgumentException("Column not found: " + name, nameof(name));
            return c;
        }

        public object GetData(int row, int col)
        {
            var r = _rows[row];
            var c = _cols[col];
            if (r.BoundView != null && c.BoundName != null)
            {
                try { return r.BoundView[c.BoundName]; }
                catch (RowNotInTableException) { return null; }
                catch (DeletedRowInaccessibleException) { return null; }
            }
            return r.Cells.TryGetValue(c, out var v) ? v : null;
        }


        public bool SetData(int row, int col, object data) => SetData(row, col, data, true);
        public bool SetData(int row, string colName, object data) => SetData(row, ColIndexOf(colName), data, true);

        /// <summary>
        /// Stores a value; with <paramref name="coerce"/> it is first converted to the column's data type
        /// (false is returned and nothing is stored when that fails). Bound cells write to the data row.
        /// </summary>
        public bool SetData(int row, int col, object data, bool coerce)
        {
            var r = _rows[row];
            var c = _cols[col];
            Type type = row >= _rows.Fixed ? GetCellDataType(row, col) : null;
            if (coerce && type != null)
            {
                if (!TryCoerce(data, type, out data)) return false;
            }
            if (r.BoundView != null && c.BoundName != null)
            {
                object v = data ?? DBNull.Value;
                var dr = r.BoundView.Row;
                if (v is string s && s.Length == 0 && dr.Table.Columns[c.BoundName].DataType != typeof(string))
                    v = DBNull.Value;
                if (!Equals(dr[c.BoundName], v)) dr[c.BoundName] = v;
            }
            else
            {
                r.Cells[c] = data;
            }
            InvalidateGrid();
            return true;
        }

        internal Type GetCellDataType(int row, int col)
        {
            var c = _cols[col];
            if (c.DataType != null) return c.DataType;
            if (c.BoundName != null && _view != null && _view.Table.Columns.Contains(c.BoundName))
                return _view.Table.Columns[c.BoundName].DataType;
            return null;
        }

        internal static bool TryCoerce(object data, Type type, out object result)
        {
            result = data;
            if (data == null || data is DBNull || type == typeof(object) || type.IsInstanceOfType(data)) return true;
            if (data is string s)
            {
                if (type == typeof(string)) return true;
                if (s.Trim().Length == 0) { result = null; return true; }
                try
                {
                    if (type == typeof(bool))
                    {
                        if (bool.TryParse(s, out var b)) { result = b; return true; }
                        if (double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out var d)) { result = d != 0; return true; }
                        return false;
                    }
                    if (type.IsEnum) { result = Enum.Parse(type, s, true); return true; }
                    if (type == typeof(DateTime)) { result = DateTime.Parse(s, CultureInfo.CurrentCulture); return true; }
                    result = Convert.ChangeType(s.Trim(), type, CultureInfo.CurrentCulture);
                    return true;
                }
                catch (Exception) { result = data; return false; }
            }
            try
            {
                if (type == typeof(string)) { result = Convert.ToString(data, CultureInfo.CurrentCulture); return true; }
                result = Convert.ChangeType(data, type, CultureInfo.CurrentCulture);
                return true;
            }
            catch (Exception) { result = data; return false; }
        }

        /// <summary>The cell text as shown: DataMap applied, then Format.</summary>
        public string GetDataDisplay(int row, int col)
        {
            var v = GetData(row, col);
            if (v == null || v is DBNull) return "";
            if (row >= _rows.Fixed)
            {
                var map = GetCellDataMap(row, col);
                if (map != null && map.Contains(v)) { var m = map[v]; return m?.ToString() ?? ""; }
                string fmt = GetCellFormat(row, col);
                if (!string.IsNullOrEmpty(fmt) && v is IFormattable f)
                {
                    try { return f.ToString(fmt, CultureInfo.CurrentCulture); } catch (FormatException) { }
                }
            }
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        internal string GetCellFormat(int row, int col)
        {
            var cs = GetCellStyle(row, col);
            if (cs != null && cs.Has("Format")) return cs.Format;
            var r = _rows[row];
            if (!string.IsNullOrEmpty(r.Format)) return r.Format;
            if (r.Style != null && r.Style.Has("Format")) return r.Style.Format;
            return _cols[col].Format;
        }

        internal IDictionary GetCellDataMap(int row, int col)
        {
            if (_rows[row].DataMap != null) return _rows[row].DataMap;
            return _cols[col].DataMap;
        }

        internal string GetCellComboList(int row, int col)
        {
            var cs = GetCellStyle(row, col);
            if (cs != null && cs.Has("ComboList")) return cs.ComboList;
            var r = _rows[row];
            if (!string.IsNullOrEmpty(r.ComboList)) return r.ComboList;
            if (r.Style != null && r.Style.Has("ComboList")) return r.Style.ComboList;
            return _cols[col].ComboList;
        }

        #endregion

        #region cell styles

        private readonly Dictionary<Row, Dictionary<Column, CellStyle>> _cellStyles = new Dictionary<Row, Dictionary<Column, CellStyle>>();

        internal CellStyle GetCellStyle(int row, int col)
        {
            return _cellStyles.TryGetValue(_rows[row], out var d) && d.TryGetValue(_cols[col], out var s) ? s : null;
        }

        internal void SetCellStyle(int row, int col, CellStyle style)
        {
            var r = _rows[row];
            if (!_cellStyles.TryGetValue(r, out var d))
            {
                if (style == null) return;
                _cellStyles[r] = d = new Dictionary<Column, CellStyle>();
            }
            if (style == null) d.Remove(_cols[col]); else d[_cols[col]] = style;
            InvalidateGrid();
        }

        /// <summary>The layers a cell's attributes come from, most specific first.</summary>
        internal List<CellStyle> StyleLayers(int row, int col, bool selected)
        {
            var list = new List<CellStyle>(6);
            bool isFixed = row < _rows.Fixed || col < _cols.Fixed;
            if (selected && !isFixed) list.Add(_styles.Highlight);
            var cs = GetCellStyle(row, col);
            if (cs != null) list.Add(cs);
            if (isFixed)
            {
                list.Add(_styles.Fixed);
            }
            else
            {
                if (_rows[row].Style != null) list.Add(_rows[row].Style);
                if (_cols[col].Style != null) list.Add(_cols[col].Style);
                bool frozen = row < _rows.Fixed + _rows.Frozen || col < _cols.Fixed + _cols.Frozen;
                if (frozen && _styles.Frozen != null && (_rows.Frozen > 0 || _cols.Frozen > 0)) list.Add(_styles.Frozen);
                if (((row - _rows.Fixed) & 1) == 1 && _styles.Alternate != null) list.Add(_styles.Alternate);
            }
            list.Add(_styles.Normal);
            return list;
        }

        internal static object Resolve(List<CellStyle> layers, string key)
        {
            foreach (var s in layers)
                if (s != null && s.Has(key)) return s.Values[key];
            var last = layers[layers.Count - 1];
            return last != null ? last.Get(key) : CellStyleCollection.Default(key, null);
        }

        internal CellStyle GetDisplayStyle(int row, int col)
        {
            var layers = StyleLayers(row, col, IsCellSelected(row, col));
            var s = new CellStyle(_styles, null);
            foreach (var key in new[] { "BackColor", "ForeColor", "Font", "TextAlign", "Format" })
                s.Values[key] = Resolve(layers, key);
            return s;
        }

        #endregion

        #region rows: add, remove, find, sort

        /// <summary>Inserts a row at <paramref name="rowIndex"/> and fills it from column <paramref name="colIndex"/> on.</summary>
        public Row AddItem(object[] items, int rowIndex, int colIndex)
        {
            var row = _rows.Insert(rowIndex);
            if (items != null)
                for (int i = 0; i < items.Length && colIndex + i < _cols.Count; i++)
                {
                    object v = items[i] is DBNull ? null : items[i];
                    if (!SetData(rowIndex, colIndex + i, v, true)) row.Cells[_cols[colIndex + i]] = v;
                }
            return row;
        }

        public void RemoveItem(int index) => _rows.Remove(index);

        /// <summary>
        /// First row from <paramref name="rowStart"/> whose cell in <paramref name="col"/> matches
        /// <paramref name="value"/>; -1 if none.
        /// </summary>
        public int FindRow(object value, int rowStart, int col, bool wrap)
        {
            int n = _rows.Count;
            if (rowStart < _rows.Fixed) rowStart = _rows.Fixed;
            for (int k = 0; k < n; k++)
            {
                int r = rowStart + k;
                if (r >= n) { if (!wrap) break; r = r - n + _rows.Fixed; if (r >= rowStart) break; }
                var v = GetData(r, col);
                if (Equals(v, value) || (v != null && value != null && v.ToString() == value.ToString())) return r;
            }
            return -1;
        }

        public int FindRow(string value, int rowStart, int col, bool caseSensitive, bool fullMatch, bool wrap)
        {
            int n = _rows.Count;
            if (rowStart < _rows.Fixed) rowStart = _rows.Fixed;
            var cmp = caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            value = value ?? "";
            int total = n - _rows.Fixed;
            for (int k = 0; k < total; k++)
            {
                int r = rowStart + k;
                if (r >= n) { if (!wrap) break; r = r - n + _rows.Fixed; }
                string text = GetDataDisplay(r, col);
                bool hit = fullMatch ? string.Equals(text, value, cmp) : text.StartsWith(value, cmp);
                if (hit) return r;
            }
            return -1;
        }

        public int FindRow(string value, int rowStart, int col, bool wrap) => FindRow(value, rowStart, col, false, true, wrap);

        /// <summary>Sorts the scrollable rows by the column (bound: the view's Sort).</summary>
        public void Sort(SortFlags order, int col)
        {
            FinishEditing();
            bool desc = (order & SortFlags.Descending) != 0;
            if (IsBound)
            {
                if (_cols[col].BoundName != null) _view.Sort = "[" + _cols[col].BoundName + "]" + (desc ? " DESC" : " ASC");
            }
            else
            {
                int from = _rows.Fixed, count = _rows.Count - from;
                var items = _rows.List.GetRange(from, count);
                var keyed = new List<KeyValuePair<int, Row>>();
                for (int i = 0; i < items.Count; i++) keyed.Add(new KeyValuePair<int, Row>(i, items[i]));
                keyed.Sort((a, b) =>
                {
                    int k = CompareValues(GetData(a.Value.Index, col), GetData(b.Value.Index, col));
                    if (k != 0) return desc ? -k : k;
                    return a.Key.CompareTo(b.Key);
                });
                for (int i = 0; i < keyed.Count; i++) _rows.List[from + i] = keyed[i].Value;
                _rows.Renumber(from);
                StructureChanged();
            }
            for (int c = 0; c < _cols.Count; c++) _cols[c].Sort = SortFlags.None;
            _cols[col].Sort = desc ? SortFlags.Descending : SortFlags.Ascending;
            OnAfterSort(new SortColEventArgs());
        }

        private static int CompareValues(object a, object b)
        {
            if (a is DBNull) a = null;
            if (b is DBNull) b = null;
            if (a == null) return b == null ? 0 : -1;
            if (b == null) return 1;
            if (a is string sa && b is string sb)
                return string.Compare(sa, sb, StringComparison.CurrentCulture);
            if (a.GetType() == b.GetType() && a is IComparable ca) return ca.CompareTo(b);
            try { return Convert.ToDouble(a, CultureInfo.CurrentCulture).CompareTo(Convert.ToDouble(b, CultureInfo.CurrentCulture)); }
            catch (Exception) { return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture); }
        }

        #endregion

        #region data binding

        internal bool IsBound => _view != null;

        private void Bind(object source)
        {
            FinishEditing();
            if (_view != null) _view.ListChanged -= View_ListChanged;
            _dataSource = source;
            DataView view = null;
            // Only a DataTable, a DataView or a DataSet binds in this stub, and a DataSet always
            // gives its first table. C1FlexGrid also binds lists and binding sources, and uses
            // DataMember to choose the table. Here any other source takes the branch below: the
            // grid becomes unbound and its data rows are removed.
            if (source is DataTable t) view = t.DefaultView;
            else if (source is DataView v) view = v;
            else if (source is DataSet ds && ds.Tables.Count > 0) view = ds.Tables[0].DefaultView;
            _view = view;

            if (view == null)
            {
                // Unbound again: the data rows go, the fixed rows and the columns stay.
                _rows.List.RemoveRange(_rows.Fixed, _rows.List.Count - _rows.Fixed);
                foreach (Column c in _cols.List) c.BoundName = null;
                StructureChanged();
                return;
            }

            BindColumns();
            view.ListChanged += View_ListChanged;
            RebuildBoundRows();
            if (_rows.Count > _rows.Fixed)
            {
                _row = _rowSel = _rows.Fixed;
                if (_col < _cols.Fixed && _cols.Count > _cols.Fixed) _col = _colSel = _cols.Fixed;
            }
            else _row = _rowSel = -1;
            if (AutoResize)
            {
                // Bound columns take the width of their widest text (first rows only, as a guide).
                _autoSizeRowLimit = 500;
                try { AutoSizeCols(_cols.Fixed, _cols.Count - 1, 0); }
                finally { _autoSizeRowLimit = 5000; }
            }
        }

        private void BindColumns()
        {
            var table = _view.Table;
            int fixedCols = _cols.Fixed;
            bool same = _cols.Count == fixedCols + table.Columns.Count;
            for (int i = 0; same && i < table.Columns.Count; i++)
                if (_cols[fixedCols + i].BoundName != table.Columns[i].ColumnName) same = false;
            if (same) return;

            _cols.List.RemoveRange(fixedCols, _cols.List.Count - fixedCols);
            foreach (DataColumn dc in table.Columns)
            {
                var c = _cols.Create();
                c._index = _cols.List.Count;
                c.BoundName = dc.ColumnName;
                c.Name = dc.ColumnName;
                c.DataType = dc.DataType;
                c.Caption = dc.Caption;
                if (dc.ReadOnly) c.AllowEditing = false;
                _cols.List.Add(c);
            }
        }

        internal int BoundFieldIndex(Column c)
        {
            if (_view == null || c.BoundName == null) return -1;
            return _view.Table.Columns.IndexOf(c.BoundName);
        }

        /// <summary>Puts the column captions into the first fixed row (bound grids).</summary>
        internal void FillCaptionRow()
        {
            if (_rows.Fixed == 0 || _rows.Count == 0) return;
            var r0 = _rows[0];
            foreach (Column c in _cols.List)
                if (c.CaptionField != null && !r0.Cells.ContainsKey(c)) r0.Cells[c] = c.CaptionField;
        }

        private void RebuildBoundRows()
        {
            var old = new Dictionary<DataRow, Row>();
            for (int i = _rows.Fixed; i < _rows.List.Count; i++)
            {
                var bv = _rows.List[i].BoundView;
                if (bv != null && !old.ContainsKey(bv.Row)) old[bv.Row] = _rows.List[i];
            }
            _rows.List.RemoveRange(_rows.Fixed, _rows.List.Count - _rows.Fixed);
            for (int i = 0; i < _view.Count; i++)
            {
                var drv = _view[i];
                if (!old.TryGetValue(drv.Row, out var r)) r = _rows.Create();
                r.BoundView = drv;
                _rows.List.Add(r);
            }
            _rows.Renumber(0);
            FillCaptionRow();
            StructureChanged();
        }

        private void View_ListChanged(object sender, ListChangedEventArgs e)
        {
            if (_inListChanged) return;
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemChanged:
                    if (e.NewIndex >= 0 && e.NewIndex < _view.Count && _rows.Fixed + e.NewIndex < _rows.Count)
                        _rows[_rows.Fixed + e.NewIndex].BoundView = _view[e.NewIndex];
                    InvalidateGrid();
                    break;
                case ListChangedType.ItemAdded:
                    if (e.NewIndex >= 0 && e.NewIndex < _view.Count && _rows.Count - _rows.Fixed == _view.Count - 1)
                    {
                        var r = _rows.Create();
                        r.BoundView = _view[e.NewIndex];
                        _rows.List.Insert(_rows.Fixed + e.NewIndex, r);
                        _rows.Renumber(_rows.Fixed + e.NewIndex);
                        StructureChanged();
                    }
                    else RebuildBoundRows();
                    break;
                case ListChangedType.ItemDeleted:
                    if (e.NewIndex >= 0 && _rows.Count - _rows.Fixed == _view.Count + 1 && _rows.Fixed + e.NewIndex < _rows.Count)
                    {
                        _rows.List.RemoveAt(_rows.Fixed + e.NewIndex);
                        _rows.Renumber(_rows.Fixed + e.NewIndex);
                        StructureChanged();
                    }
                    else RebuildBoundRows();
                    break;
                case ListChangedType.PropertyDescriptorAdded:
                case ListChangedType.PropertyDescriptorDeleted:
                case ListChangedType.PropertyDescriptorChanged:
                    BindColumns();
                    RebuildBoundRows();
                    break;
                default:
                    RebuildBoundRows();
                    break;
            }
        }

        internal void DeleteBound(List<DataRowView> views)
        {
            _inListChanged = true;
            try
            {
                foreach (var v in views)
                    if (v.Row.RowState != DataRowState.Deleted && v.Row.RowState != DataRowState.Detached) v.Row.Delete();
            }
            finally { _inListChanged = false; }
        }

        #endregion

        #region selection

        public int Row
        {
            get => _row;
            set
            {
                if (value == _row && _rowSel == value) return;
                int c = _col < 0 && value >= 0 ? _cols.Fixed : _col;
                SetSelection(value, c, value, c, value >= 0);
            }
        }

        public int Col
        {
            get => _col;
            set
            {
                if (value == _col && _colSel == value) return;
                SetSelection(_row, value, _row, value, _row >= 0 && value >= 0);
            }
        }

        public int RowSel => _rowSel;

        /// <summary>The selected block (rows sorted top to bottom; whole rows in the row selection modes).</summary>
        public CellRange Selection
        {
            get
            {
                var cr = new CellRange(this, _row, _col, _rowSel, _colSel);
                if (IsRowSelectMode && _cols.Count > 0)
                {
                    cr.c1 = _cols.Fixed < _cols.Count ? _cols.Fixed : 0;
                    cr.c2 = _cols.Count - 1;
                }
                if (_selectionMode == SelectionModeEnum.Row) cr.r2 = cr.r1;
                cr.Normalize();
                return cr;
            }
        }

        internal bool IsCellSelected(int row, int col)
        {
            if (_row < 0 || row < _rows.Fixed || col < _cols.Fixed) return false;
            var s = Selection;
            if (!s.Contains(row, col)) return false;
            if (!IsRowSelectMode && s.IsSingleCell) return false;
            return true;
        }

        public void Select(int row1, int col1, int row2, int col2) => SetSelection(row1, col1, row2, col2, true);
        public void Select(CellRange range) => SetSelection(range.r1, range.c1, range.r2, range.c2, true);

        /// <summary>
        /// Moves the cursor and selection, raising BeforeRowColChange/BeforeSelChange (either may
        /// cancel) and then RowColChange/AfterRowColChange and SelChange/AfterSelChange.
        /// </summary>
        internal bool SetSelection(int row, int col, int rowSel, int colSel, bool show)
        {
            int rc = _rows.Count, cc = _cols.Count;
            row = Clamp(row, -1, rc - 1); rowSel = Clamp(rowSel, -1, rc - 1);
            col = Clamp(col, -1, cc - 1); colSel = Clamp(colSel, -1, cc - 1);
            if (row < 0) rowSel = -1;
            if (col < 0) colSel = -1;
            if (_selectionMode == SelectionModeEnum.Row) rowSel = row;
            if (row == _row && col == _col && rowSel == _rowSel && colSel == _colSel) return true;

            var oldRange = Selection;
            var newRange = new CellRange(this, row, col, rowSel, colSel);
            bool rcChange = row != _row || col != _col;

            if (rcChange)
            {
                var e1 = new RangeEventArgs(oldRange, newRange);
                OnBeforeRowColChange(e1);
                if (e1.Cancel) return false;
            }
            var e2 = new RangeEventArgs(oldRange, newRange);
            OnBeforeSelChange(e2);
            if (e2.Cancel) return false;

            if (rcChange && _editor != null) { if (!FinishEditing(false)) return false; }

            _row = row; _col = col; _rowSel = rowSel; _colSel = colSel;
            if (show && row >= 0) ShowCell(row, Math.Max(col, _cols.Fixed));
            InvalidateGrid();

            if (rcChange)
            {
                OnRowColChange(EventArgs.Empty);
                OnAfterRowColChange(new RangeEventArgs(oldRange, Selection));
            }
            OnSelChange(EventArgs.Empty);
            OnAfterSelChange(new RangeEventArgs(oldRange, Selection));
            return true;
        }

        private static int Clamp(int v, int min, int max) => v < min ? min : (v > max ? max : v);

        /// <summary>Keeps the cursor inside the grid after rows/columns were added or removed.</summary>
        private void ClampSelection()
        {
            int rc = _rows.Count, cc = _cols.Count;
            _row = ClampCursor(_row, rc, _rows.Fixed);
            _rowSel = _row < 0 ? -1 : ClampCursor(_rowSel, rc, _rows.Fixed);
            _col = ClampCursor(_col, cc, _cols.Fixed);
            _colSel = _col < 0 ? -1 : ClampCursor(_colSel, cc, _cols.Fixed);
        }

        /// <summary>The cursor stays on a scrollable row/column, or -1 when there is none.</summary>
        private static int ClampCursor(int v, int count, int fixedCount)
        {
            if (v >= count) v = count - 1;
            if (v >= 0 && v < fixedCount) v = count > fixedCount ? fixedCount : -1;
            return v;
        }

        public int MouseRow => HitTestCell(PointToClient(Cursor.Position)).Row;
        public int MouseCol => HitTestCell(PointToClient(Cursor.Position)).Col;

        #endregion

        #region ranges, rectangles

        public CellRange GetCellRange(int row, int col) => new CellRange(this, row, col, row, col);
        public CellRange GetCellRange(int row1, int col1, int row2, int col2) => new CellRange(this, row1, col1, row2, col2);

        public Rectangle GetCellRect(int row, int col) => GetCellRect(row, col, true);

        /// <summary>The cell's rectangle in client coordinates; with <paramref name="show"/> the grid scrolls to it first.</summary>
        public Rectangle GetCellRect(int row, int col, bool show)
        {
            if (show) ShowCell(row, col);
            return CellDisplayRect(row, col);
        }

        #endregion

        #region structure notifications

        internal void BeforeStructureChange()
        {
            if (_editor != null && !_finishing) FinishEditing(false);
        }

        internal void StructureChanged()
        {
            ClampSelection();
            LayoutChanged();
        }

        internal void LayoutChanged()
        {
            _layoutValid = false;
            if (_initDepth > 0) return;
            UpdateScrollBars();
            InvalidateGrid();
        }

        internal void InvalidateGrid()
        {
            if (_redraw && _initDepth == 0 && IsHandleCreated) Invalidate();
        }

        #endregion

        #region ColumnInfo

        private void ParseColumnInfo(string info)
        {
            if (string.IsNullOrEmpty(info)) return;
            int colon = info.IndexOf("Columns:", StringComparison.Ordinal);
            string head = colon >= 0 ? info.Substring(0, colon) : info;
            var nums = head.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            int Num(int i, int def) => i < nums.Length && int.TryParse(nums[i].Trim(), out var n) ? n : def;
            _cols.Count = Num(0, _cols.Count);
            _cols.Fixed = Num(1, _cols.Fixed);
            if (nums.Length > 5) _cols.DefaultSize = Num(5, _cols.DefaultSize);
            if (colon < 0) return;
            string body = info.Substring(colon + "Columns:".Length);
            int pos = 0;
            while (pos < body.Length)
            {
                int open = body.IndexOf('{', pos);
                if (open < 0) break;
                int close = body.IndexOf('}', open);
                if (close < 0) break;
                if (int.TryParse(body.Substring(pos, open - pos).Trim('\t', ' ', '\r', '\n'), out int ci) && ci >= 0 && ci < _cols.Count)
                    ApplyColumnAttributes(_cols[ci], body.Substring(open + 1, close - open - 1));
                pos = close + 1;
            }
        }

        private void ApplyColumnAttributes(Column c, string attrs)
        {
            foreach (var part in SplitAttrs(attrs))
            {
                int k = part.IndexOf(':');
                if (k <= 0) continue;
                string key = part.Substring(0, k).Trim();
                string val = part.Substring(k + 1).Trim();
                string unq = val.Length >= 2 && val[0] == '"' && val[val.Length - 1] == '"' ? val.Substring(1, val.Length - 2) : val;
                try
                {
                    switch (key)
                    {
                        case "Width": c.Width = int.Parse(val, CultureInfo.InvariantCulture); break;
                        case "Visible": c.Visible = bool.Parse(val); break;
                        case "AllowResizing": c.AllowResizing = bool.Parse(val); break;
                        case "AllowEditing": c.AllowEditing = bool.Parse(val); break;
                        case "AllowSorting": c.AllowSorting = bool.Parse(val) ? AllowSortingEnum.SingleColumn : AllowSortingEnum.None; break;
                        case "AllowMerging": c.AllowMerging = bool.Parse(val); break;
                        case "TextAlign": c.TextAlign = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val, true); break;
                        case "TextAlignFixed": c.TextAlignFixed = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val, true); c.HasTextAlignFixed = true; break;
                        case "Name": c.Name = unq; break;
                        case "Caption": c.Caption = unq; break;
                        case "Format": c.Format = unq; break;
                        case "ComboList": c.ComboList = unq; break;
                        case "DataType": c.DataType = Type.GetType(val, false) ?? c.DataType; break;
                        case "Style": c.StyleNew.ParseString(unq); break;
                    }
                }
                catch (Exception) { /* attribute the stand-in cannot read is skipped */ }
            }
        }

        private static IEnumerable<string> SplitAttrs(string attrs)
        {
            int start = 0; bool quoted = false;
            for (int i = 0; i < attrs.Length; i++)
            {
                if (attrs[i] == '"') quoted = !quoted;
                else if (attrs[i] == ';' && !quoted) { yield return attrs.Substring(start, i - start); start = i + 1; }
            }
            if (start < attrs.Length) yield return attrs.Substring(start);
        }

        #endregion
    }
}
