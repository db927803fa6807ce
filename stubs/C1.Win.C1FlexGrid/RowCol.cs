// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// rows, columns and their collections.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>What rows and columns share: user data, edit/merge flags, format, combo list, style.</summary>
    public abstract class RowCol
    {
        internal C1FlexGridBase Grid;
        internal int _index;
        private bool _visible = true;
        private CellStyle _style;
        internal TextAlignEnum? _textAlign;
        private string _format;
        private string _comboList;
        private IDictionary _dataMap;
        private Type _dataType;

        internal RowCol(C1FlexGridBase grid) { Grid = grid; }

        public int Index => _index;
        public object UserData { get; set; }

        public bool Visible
        {
            get => _visible;
            set { if (_visible != value) { _visible = value; Grid?.LayoutChanged(); } }
        }

        public bool AllowEditing { get; set; } = true;
        public bool AllowMerging { get; set; }
        public bool AllowResizing { get; set; } = true;

        public string Format { get => _format; set { _format = value; Grid?.InvalidateGrid(); } }
        public string ComboList { get => _comboList; set { _comboList = value; Grid?.InvalidateGrid(); } }
        public IDictionary DataMap { get => _dataMap; set { _dataMap = value; Grid?.InvalidateGrid(); } }
        public virtual Type DataType { get => _dataType; set { _dataType = value; Grid?.InvalidateGrid(); } }

        public TextAlignEnum TextAlign
        {
            get => _textAlign ?? (_style != null && _style.Has("TextAlign") ? _style.TextAlign : TextAlignEnum.GeneralCenter);
            set { _textAlign = value; Grid?.InvalidateGrid(); }
        }

        /// <summary>Style of the whole row/column, or null for none.</summary>
        public CellStyle Style
        {
            get => _style;
            set { _style = value; Grid?.InvalidateGrid(); }
        }

        /// <summary>The row/column style, created (based on Normal) when there is none yet.</summary>
        public CellStyle StyleNew
        {
            get
            {
                if (_style == null)
                {
                    _style = Grid != null ? Grid.Styles.AddAnonymous() : new CellStyle(null, null);
                    Grid?.InvalidateGrid();
                }
                return _style;
            }
        }

        public abstract object this[int index] { get; set; }

        public void Invalidate() => Grid?.InvalidateGrid();
    }

    public class Row : RowCol
    {
        internal readonly Dictionary<Column, object> Cells = new Dictionary<Column, object>();
        internal System.Data.DataRowView BoundView;
        internal Node _node;
        internal int _level;
        internal bool _collapsed;

        internal Row(C1FlexGridBase grid) : base(grid) { }

        /// <summary>Moves this row to the given index.</summary>
        public void Move(int to) => Grid.Rows.Move(_index, to);

        public override object this[int col]
        {
            get => Grid[_index, col];
            set => Grid[_index, col] = value;
        }

        public object this[string colName]
        {
            get => Grid[_index, colName];
            set => Grid[_index, colName] = value;
        }

        /// <summary>The bound DataRowView, or null for an unbound row.</summary>
        public object DataSource => BoundView;

        /// <summary>Every row is drawn at the collection's DefaultSize; a hidden row is 0 high.</summary>
        public int HeightDisplay
        {
            // Row has no settable Height in this stub, unlike C1FlexGrid, where Row.Height lets a
            // single row differ from DefaultSize.
            get
            {
                if (Grid == null) return 18;
                if (!Grid.IsRowShown(this)) return 0;
                return Grid.Rows.DefaultSize;
            }
        }

        public bool IsNode
        {
            get => _node != null;
            set
            {
                if (value && _node == null) _node = new Node(this);
                else if (!value) { _node = null; _collapsed = false; }
                Grid?.LayoutChanged();
            }
        }

        /// <summary>The row's node, or null when the row is no node.</summary>
        public Node Node => _node;
    }

    public class Column : RowCol
    {
        internal string BoundName;
        private string _name;
        private string _caption;
        private int _width = -1;

        internal Column(C1FlexGridBase grid) : base(grid) { }

        public override object this[int row]
        {
            get => Grid[row, _index];
            set => Grid[row, _index] = value;
        }

        public string Name { get => _name; set => _name = value; }

        /// <summary>The text of the first fixed row of the column.</summary>
        public string Caption
        {
            get
            {
                if (Grid != null && Grid.Rows.Fixed > 0 && Grid.Rows.Count > 0)
                {
                    var v = Grid.Rows[0].Cells.TryGetValue(this, out var o) ? o : null;
                    return v?.ToString() ?? "";
                }
                return _caption ?? "";
            }
            set
            {
                _caption = value;
                if (Grid != null && Grid.Rows.Fixed > 0 && Grid.Rows.Count > 0)
                {
                    Grid.Rows[0].Cells[this] = value;
                    Grid.InvalidateGrid();
                }
            }
        }

        internal string CaptionField => _caption;

        public int Width { get => _width; set { _width = value; Grid?.LayoutChanged(); } }

        public int WidthDisplay
        {
            get
            {
                if (!Visible) return 0;
                if (Grid == null) return _width < 0 ? 75 : _width;
                return Grid.ColWidthDisplay(this);
            }
        }

        /// <summary>
        /// Left is internal in this stub but public on C1FlexGrid's Column.
        /// </summary>
        internal int Left => Grid.ColLeft(_index);
        public int Right => Left + WidthDisplay;

        /// <summary>Index of the bound field in the data source, -1 for an unbound column.</summary>
        public int DataIndex => Grid?.BoundFieldIndex(this) ?? -1;

        public SortFlags Sort { get; set; }
        public AllowSortingEnum AllowSorting { get; set; } = AllowSortingEnum.SingleColumn;
        /// <summary>
        /// TextAlignFixed is internal in this stub, whereas C1FlexGrid exposes it publicly on rows
        /// and columns.
        /// </summary>
        internal TextAlignEnum TextAlignFixed { get; set; } = TextAlignEnum.GeneralCenter;
        internal bool HasTextAlignFixed;

        /// <summary>A control used to edit the column's cells instead of the built-in editor.</summary>
        public Control Editor { get; set; }
    }

    /// <summary>Common part of the row and column collections.</summary>
    public abstract class RowColCollection<T> : IEnumerable where T : RowCol
    {
        internal readonly List<T> List = new List<T>();
        internal readonly C1FlexGridBase Grid;
        internal int _fixed;
        internal int _frozen;
        internal int _defaultSize;

        internal RowColCollection(C1FlexGridBase grid, int defaultSize) { Grid = grid; _defaultSize = defaultSize; }

        internal abstract T Create();

        internal void Renumber(int from = 0)
        {
            for (int i = Math.Max(0, from); i < List.Count; i++) List[i]._index = i;
        }

        public T this[int index] => List[index];

        public int Count
        {
            get => List.Count;
            set
            {
                if (value < 0) value = 0;
                if (value == List.Count) return;
                Grid.BeforeStructureChange();
                if (value > List.Count)
                    while (List.Count < value) { var t = Create(); t._index = List.Count; List.Add(t); }
                else
                    List.RemoveRange(value, List.Count - value);
                if (_fixed > List.Count) _fixed = List.Count;
                Grid.StructureChanged();
            }
        }

        public int Fixed
        {
            get => _fixed;
            set
            {
                if (value < 0) value = 0;
                Grid.BeforeStructureChange();
                SetFixed(value);
                Grid.StructureChanged();
            }
        }

        internal virtual void SetFixed(int value)
        {
            _fixed = value;
            while (List.Count < value) { var t = Create(); t._index = List.Count; List.Add(t); }
        }

        public int Frozen { get => _frozen; set { _frozen = Math.Max(0, value); Grid.LayoutChanged(); } }

        public int DefaultSize { get => _defaultSize; set { _defaultSize = value; Grid.LayoutChanged(); } }

        public T Add()
        {
            Grid.BeforeStructureChange();
            var t = Create();
            t._index = List.Count;
            List.Add(t);
            Grid.StructureChanged();
            return t;
        }

        /// <summary>
        /// Insert is internal in this stub, whereas C1FlexGrid's Rows.Insert and Cols.Insert are
        /// public and callers use them directly.
        /// </summary>
        internal T Insert(int index)
        {
            Grid.BeforeStructureChange();
            var t = Create();
            List.Insert(index, t);
            if (index < _fixed) _fixed++;
            Renumber(index);
            Grid.StructureChanged();
            return t;
        }

        public void Remove(int index) => RemoveRange(index, 1);

        public void Remove(T item)
        {
            int i = List.IndexOf(item);
            if (i >= 0) Remove(i);
        }

        public void RemoveRange(int index, int count)
        {
            if (count <= 0) return;
            Grid.BeforeStructureChange();
            RemoveItems(index, count);
            int fixedGone = Math.Max(0, Math.Min(_fixed, index + count) - index);
            _fixed -= fixedGone;
            Renumber(index);
            Grid.StructureChanged();
        }

        internal virtual void RemoveItems(int index, int count) => List.RemoveRange(index, count);

        internal void Move(int from, int to)
        {
            Grid.BeforeStructureChange();
            var t = List[from];
            List.RemoveAt(from);
            List.Insert(to, t);
            Renumber(0);
            Grid.StructureChanged();
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class RowCollection : RowColCollection<Row>
    {
        internal RowCollection(C1FlexGridBase grid) : base(grid, 18) { }
        internal override Row Create() => new Row(Grid);

        internal override void SetFixed(int value)
        {
            if (Grid.IsBound)
            {
                // Bound: the fixed rows sit above the data rows, which stay.
                while (_fixed < value) { var r = Create(); List.Insert(0, r); _fixed++; }
                while (_fixed > value) { List.RemoveAt(0); _fixed--; }
                Renumber(0);
                Grid.FillCaptionRow();
                return;
            }
            base.SetFixed(value);
        }

        internal override void RemoveItems(int index, int count)
        {
            if (Grid.IsBound)
            {
                // Removing bound rows deletes them from the data source.
                var views = new List<System.Data.DataRowView>();
                for (int i = index; i < index + count; i++)
                    if (List[i].BoundView != null) views.Add(List[i].BoundView);
                List.RemoveRange(index, count);
                Grid.DeleteBound(views);
                return;
            }
            base.RemoveItems(index, count);
        }
    }

    public class ColumnCollection : RowColCollection<Column>
    {
        internal ColumnCollection(C1FlexGridBase grid) : base(grid, 75) { }
        internal override Column Create() => new Column(Grid);

        internal override void SetFixed(int value)
        {
            if (Grid.IsBound)
            {
                // Bound: the fixed (row-header) columns sit left of the data columns, which stay.
                while (_fixed < value) { List.Insert(0, Create()); _fixed++; }
                while (_fixed > value) { List.RemoveAt(0); _fixed--; }
                Renumber(0);
                return;
            }
            base.SetFixed(value);
        }

        public Column this[string name]
        {
            get
            {
                int i = IndexOf(name);
                return i < 0 ? null : List[i];
            }
        }

        internal int IndexOf(string name)
        {
            for (int i = 0; i < List.Count; i++)
                if (string.Equals(List[i].Name, name, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }    }
}
