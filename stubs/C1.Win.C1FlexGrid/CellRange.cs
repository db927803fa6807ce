// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// a rectangular block of cells.
using System;
using System.Text;

namespace C1.Win.C1FlexGrid
{
    public struct CellRange
    {
        internal C1FlexGridBase _grid;
        public int r1;
        public int c1;
        public int r2;
        public int c2;

        internal CellRange(C1FlexGridBase grid, int row1, int col1, int row2, int col2)
        {
            _grid = grid; r1 = row1; c1 = col1; r2 = row2; c2 = col2;
        }

        public int TopRow => Math.Min(r1, r2);
        public int BottomRow => Math.Max(r1, r2);
        internal int LeftCol => Math.Min(c1, c2);
        internal int RightCol => Math.Max(c1, c2);

        internal bool IsSingleCell => r1 == r2 && c1 == c2;

        public bool IsValid
        {
            get
            {
                if (_grid == null) return false;
                int rc = _grid.Rows.Count, cc = _grid.Cols.Count;
                return r1 >= 0 && r2 >= 0 && c1 >= 0 && c2 >= 0 && r1 < rc && r2 < rc && c1 < cc && c2 < cc;
            }
        }

        internal void Normalize()
        {
            if (r1 > r2) { int t = r1; r1 = r2; r2 = t; }
            if (c1 > c2) { int t = c1; c1 = c2; c2 = t; }
        }

        public bool ContainsRow(int row) => row >= TopRow && row <= BottomRow;
        public bool ContainsCol(int col) => col >= LeftCol && col <= RightCol;
        public bool Contains(int row, int col) => ContainsRow(row) && ContainsCol(col);

        /// <summary>Display texts, columns separated by tabs and rows by line breaks.</summary>
        public string Clip
        {
            get
            {
                if (!IsValid) return "";
                var sb = new StringBuilder();
                for (int r = TopRow; r <= BottomRow; r++)
                {
                    if (r > TopRow) sb.Append("\r\n");
                    for (int c = LeftCol; c <= RightCol; c++)
                    {
                        if (c > LeftCol) sb.Append('\t');
                        sb.Append(_grid.GetDataDisplay(r, c));
                    }
                }
                return sb.ToString();
            }
        }

        /// <summary>The style of the top-left cell (null if it has none); setting it styles every cell.</summary>
        internal CellStyle Style
        {
            get => IsValid ? _grid.GetCellStyle(TopRow, LeftCol) : null;
            set
            {
                if (!IsValid) return;
                for (int r = TopRow; r <= BottomRow; r++)
                    for (int c = LeftCol; c <= RightCol; c++)
                        _grid.SetCellStyle(r, c, value);
            }
        }

        /// <summary>
        /// The style shared by the cells of the range; a new one (copying the top-left cell's style) is
        /// made and given to all cells when they do not share one.
        /// </summary>
        public CellStyle StyleNew
        {
            get
            {
                if (!IsValid) return new CellStyle(null, null);
                var first = _grid.GetCellStyle(TopRow, LeftCol);
                bool shared = first != null && first.Name != null && first.Name.StartsWith("_", StringComparison.Ordinal);
                for (int r = TopRow; r <= BottomRow && shared; r++)
                    for (int c = LeftCol; c <= RightCol && shared; c++)
                        if (_grid.GetCellStyle(r, c) != first) shared = false;
                if (shared) return first;
                var s = _grid.Styles.AddAnonymous();
                s.MergeWith(first);
                Style = s;
                return s;
            }
        }

        /// <summary>The resolved attributes the top-left cell is drawn with.</summary>
        public CellStyle StyleDisplay => IsValid ? _grid.GetDisplayStyle(TopRow, LeftCol) : null;
    }
}
