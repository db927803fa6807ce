// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// row/column positions, scrolling, hit testing and painting.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase
    {
        private bool _layoutValid;
        private int[] _rowTops = new int[1];
        private int[] _colLefts = new int[1];
        private bool[] _rowShown = new bool[0];
        private VScrollBar _vs;
        private HScrollBar _hs;
        private int _scrollX, _scrollY;
        private bool _updatingScroll;

        #region layout

        private void EnsureLayout()
        {
            int rc = _rows.Count, cc = _cols.Count;
            if (_layoutValid && _rowTops.Length == rc + 1 && _colLefts.Length == cc + 1) return;
            _rowTops = new int[rc + 1];
            _rowShown = new bool[rc];
            int hideLevel = int.MaxValue;
            int y = 0;
            for (int i = 0; i < rc; i++)
            {
                var r = _rows.List[i];
                bool byTree = true;
                if (i >= _rows.Fixed)
                {
                    if (r._node != null && r._level <= hideLevel) hideLevel = int.MaxValue;
                    byTree = hideLevel == int.MaxValue;
                    if (byTree && r._node != null && r._collapsed) hideLevel = r._level;
                }
                bool shown = byTree && r.Visible;
                _rowShown[i] = shown;
                _rowTops[i] = y;
                // Each shown row moves y down by the same Rows.DefaultSize, so a row's own height
                // plays no part in this stub's layout, hit testing or scrolling. C1FlexGrid
                // instead lays out each row by its own Row.Height and uses the default size only
                // for rows without one.
                if (shown) y += _rows.DefaultSize;
            }
            _rowTops[rc] = y;
            _colLefts = new int[cc + 1];
            int x = 0;
            for (int i = 0; i < cc; i++)
            {
                _colLefts[i] = x;
                x += ColWidthDisplay(_cols.List[i]);
            }
            _colLefts[cc] = x;
            _layoutValid = true;
        }

        internal bool IsRowShown(Row r)
        {
            EnsureLayout();
            int i = r._index;
            return i >= 0 && i < _rowShown.Length && _rows.List[i] == r ? _rowShown[i] : r.Visible;
        }

        internal int ColWidthDisplay(Column c)
        {
            if (!c.Visible) return 0;
            return c.Width < 0 ? _cols.DefaultSize : c.Width;
        }

        internal int RowTop(int i) { EnsureLayout(); return _rowTops[Clamp(i, 0, _rows.Count)]; }
        internal int ColLeft(int i) { EnsureLayout(); return _colLefts[Clamp(i, 0, _cols.Count)]; }

        private int BorderWidth
        {
            get
            {
                switch (_borderStyle)
                {
                    case Util.BaseControls.BorderStyleEnum.Fixed3D: return 2;
                    default: return 1;
                }
            }
        }

        /// <summary>The part of the client area cells are drawn in (inside the border, beside the scroll bars).</summary>
        private Rectangle DataArea
        {
            get
            {
                int b = BorderWidth;
                var r = new Rectangle(b, b, Math.Max(0, ClientSize.Width - 2 * b), Math.Max(0, ClientSize.Height - 2 * b));
                if (_vs != null && _vs.Visible) r.Width = Math.Max(0, r.Width - _vs.Width);
                if (_hs != null && _hs.Visible) r.Height = Math.Max(0, r.Height - _hs.Height);
                return r;
            }
        }

        private int FixedRowCount => Math.Min(_rows.Count, _rows.Fixed + _rows.Frozen);
        private int FixedColCount => Math.Min(_cols.Count, _cols.Fixed + _cols.Frozen);
        private int FixedHeight => RowTop(FixedRowCount);
        private int FixedWidth => ColLeft(FixedColCount);

        private int RowY(int i) => DataArea.Top + (i < FixedRowCount ? RowTop(i) : RowTop(i) - _scrollY);
        private int ColX(int i) => DataArea.Left + (i < FixedColCount ? ColLeft(i) : ColLeft(i) - _scrollX);

        private int LastVisibleCol()
        {
            for (int i = _cols.Count - 1; i >= 0; i--) if (_cols[i].Visible && ColWidthDisplay(_cols[i]) > 0) return i;
            return -1;
        }

        internal Rectangle CellDisplayRect(int row, int col)
        {
            EnsureLayout();
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return Rectangle.Empty;
            int x = ColX(col), y = RowY(row);
            int w = ColLeft(col + 1) - ColLeft(col), h = RowTop(row + 1) - RowTop(row);
            if (_extendLastCol && col == LastVisibleCol())
                w = Math.Max(w, DataArea.Right - x);
            return new Rectangle(x, y, w, h);
        }

        /// <summary>First scrollable row shown at the top of the scrolling area.</summary>
        public int TopRow
        {
            get
            {
                EnsureLayout();
                int target = FixedHeight + _scrollY;
                for (int i = FixedRowCount; i < _rows.Count; i++)
                    if (_rowTops[i + 1] > target) return i;
                return Math.Min(FixedRowCount, _rows.Count - 1);
            }
            set
            {
                if (value < FixedRowCount || value >= _rows.Count) return;
                SetScroll(_scrollX, RowTop(value) - FixedHeight);
            }
        }

        /// <summary>Last row (partly) shown.</summary>
        internal int BottomRow
        {
            get
            {
                EnsureLayout();
                int limit = _scrollY + DataArea.Height;
                int last = TopRow;
                for (int i = TopRow; i < _rows.Count; i++)
                {
                    if (_rowTops[i] >= limit) break;
                    last = i;
                }
                return last;
            }
        }

        /// <summary>Scrolls so the cell is in view.</summary>
        internal void ShowCell(int row, int col)
        {
            EnsureLayout();
            var area = DataArea;
            int sx = _scrollX, sy = _scrollY;
            if (row >= FixedRowCount && row < _rows.Count)
            {
                int top = RowTop(row) - FixedHeight, bottom = RowTop(row + 1) - FixedHeight;
                int view = area.Height - FixedHeight;
                if (top < sy) sy = top;
                else if (bottom > sy + view) sy = Math.Min(top, bottom - view);
            }
            if (col >= FixedColCount && col < _cols.Count)
            {
                int left = ColLeft(col) - FixedWidth, right = ColLeft(col + 1) - FixedWidth;
                int view = area.Width - FixedWidth;
                if (left < sx) sx = left;
                else if (right > sx + view) sx = Math.Min(left, right - view);
            }
            SetScroll(sx, sy);
        }

        private void SetScroll(int x, int y)
        {
            EnsureLayout();
            var area = DataArea;
            int maxY = Math.Max(0, RowTop(_rows.Count) - FixedHeight - (area.Height - FixedHeight));
            int maxX = Math.Max(0, ColLeft(_cols.Count) - FixedWidth - (area.Width - FixedWidth));
            x = Clamp(x, 0, maxX);
            y = Clamp(y, 0, maxY);
            if (x == _scrollX && y == _scrollY) return;
            _scrollX = x; _scrollY = y;
            SyncScrollBars();
            if (_editor != null) PlaceEditor();
            InvalidateGrid();
        }

        #endregion

        #region scroll bars

        private void InitScrollBars()
        {
            _vs = new VScrollBar { Visible = false, TabStop = false, Cursor = Cursors.Default };
            _hs = new HScrollBar { Visible = false, TabStop = false, Cursor = Cursors.Default };
            _vs.Scroll += (s, e) => { if (!_updatingScroll) SetScroll(_scrollX, e.NewValue); };
            _hs.Scroll += (s, e) => { if (!_updatingScroll) SetScroll(e.NewValue, _scrollY); };
            Controls.Add(_vs);
            Controls.Add(_hs);
        }

        private void UpdateScrollBars()
        {
            if (_vs == null || _hs == null) return;
            EnsureLayout();
            int b = BorderWidth;
            int w = Math.Max(0, ClientSize.Width - 2 * b), h = Math.Max(0, ClientSize.Height - 2 * b);
            int totalH = RowTop(_rows.Count), totalW = ColLeft(_cols.Count);
            bool allowV = _scrollBars == ScrollBars.Vertical || _scrollBars == ScrollBars.Both;
            bool allowH = _scrollBars == ScrollBars.Horizontal || _scrollBars == ScrollBars.Both;
            bool needV = false, needH = false;
            for (int pass = 0; pass < 2; pass++)
            {
                int aw = w - (needV ? _vs.Width : 0), ah = h - (needH ? _hs.Height : 0);
                needV = allowV && totalH > ah;
                needH = allowH && totalW > aw;
            }
            _updatingScroll = true;
            try
            {
                _vs.Visible = needV;
                _hs.Visible = needH;
                if (needV) _vs.SetBounds(b + w - _vs.Width, b, _vs.Width, h - (needH ? _hs.Height : 0));
                if (needH) _hs.SetBounds(b, b + h - _hs.Height, w - (needV ? _vs.Width : 0), _hs.Height);
            }
            finally { _updatingScroll = false; }
            // Keep the scroll offset inside the new range.
            var area = DataArea;
            int maxY = Math.Max(0, totalH - area.Height);
            int maxX = Math.Max(0, totalW - area.Width);
            if (_scrollY > maxY) _scrollY = maxY;
            if (_scrollX > maxX) _scrollX = maxX;
            if (!needV) _scrollY = 0;
            if (!needH) _scrollX = 0;
            SyncScrollBars();
        }

        private void SyncScrollBars()
        {
            if (_vs == null) return;
            _updatingScroll = true;
            try
            {
                var area = DataArea;
                int viewH = Math.Max(1, area.Height - FixedHeight);
                int rangeH = Math.Max(0, RowTop(_rows.Count) - FixedHeight);
                _vs.Minimum = 0;
                _vs.Maximum = Math.Max(0, rangeH - 1);
                _vs.LargeChange = Math.Max(1, Math.Min(viewH, Math.Max(1, rangeH)));
                _vs.SmallChange = Math.Max(1, _rows.DefaultSize);
                _vs.Value = Clamp(_scrollY, 0, Math.Max(0, _vs.Maximum - _vs.LargeChange + 1));
                int viewW = Math.Max(1, area.Width - FixedWidth);
                int rangeW = Math.Max(0, ColLeft(_cols.Count) - FixedWidth);
                _hs.Minimum = 0;
                _hs.Maximum = Math.Max(0, rangeW - 1);
                _hs.LargeChange = Math.Max(1, Math.Min(viewW, Math.Max(1, rangeW)));
                _hs.SmallChange = Math.Max(1, _cols.DefaultSize);
                _hs.Value = Clamp(_scrollX, 0, Math.Max(0, _hs.Maximum - _hs.LargeChange + 1));
            }
            finally { _updatingScroll = false; }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            UpdateScrollBars();
            if (_editor != null) PlaceEditor();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            int step = Math.Max(1, _rows.DefaultSize) * 3;
            SetScroll(_scrollX, _scrollY - Math.Sign(e.Delta) * step);
        }

        #endregion

        #region hit testing

        internal struct HitInfo { public int Row; public int Col; }

        internal HitInfo HitTestCell(Point p)
        {
            EnsureLayout();
            var hi = new HitInfo { Row = -1, Col = -1 };
            var area = DataArea;
            if (!area.Contains(p)) return hi;
            int cy = p.Y - area.Top, cx = p.X - area.Left;
            int fh = FixedHeight, fw = FixedWidth;
            int yy = cy < fh ? cy : cy + _scrollY;
            int xx = cx < fw ? cx : cx + _scrollX;
            int rStart = cy < fh ? 0 : FixedRowCount, rEnd = cy < fh ? FixedRowCount : _rows.Count;
            for (int i = rStart; i < rEnd; i++)
                if (_rowTops[i + 1] > _rowTops[i] && yy >= _rowTops[i] && yy < _rowTops[i + 1]) { hi.Row = i; break; }
            int cStart = cx < fw ? 0 : FixedColCount, cEnd = cx < fw ? FixedColCount : _cols.Count;
            for (int i = cStart; i < cEnd; i++)
                if (_colLefts[i + 1] > _colLefts[i] && xx >= _colLefts[i] && xx < _colLefts[i + 1]) { hi.Col = i; break; }
            if (hi.Col < 0 && _extendLastCol)
            {
                int last = LastVisibleCol();
                if (last >= 0 && xx >= _colLefts[last]) hi.Col = last;
            }
            return hi;
        }

        /// <summary>Column whose right edge is under the point (for resizing), or -1.</summary>
        private int ColResizeEdge(Point p)
        {
            var hi = HitTestCell(p);
            if (hi.Row < 0 || hi.Row >= _rows.Fixed) return -1;
            for (int c = 0; c < _cols.Count; c++)
            {
                if (!_cols[c].Visible || !_cols[c].AllowResizing) continue;
                var rc = CellDisplayRect(hi.Row, c);
                if (Math.Abs(p.X - rc.Right) <= 3 && rc.Width > 0) return c;
            }
            return -1;
        }

        #endregion

        #region painting

        protected override void OnPaintBackground(PaintEventArgs e) { }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            if (!_redraw || _initDepth > 0) { return; }
            EnsureLayout();
            var area = DataArea;
            using (var b = new SolidBrush(_styles.EmptyArea.BackColor)) g.FillRectangle(b, ClientRectangle);

            int fr = FixedRowCount, fc = FixedColCount;
            int fh = FixedHeight, fw = FixedWidth;
            var scrollArea = new Rectangle(area.Left + fw, area.Top + fh, Math.Max(0, area.Width - fw), Math.Max(0, area.Height - fh));
            var leftArea = new Rectangle(area.Left, area.Top + fh, Math.Min(fw, area.Width), Math.Max(0, area.Height - fh));
            var topArea = new Rectangle(area.Left + fw, area.Top, Math.Max(0, area.Width - fw), Math.Min(fh, area.Height));
            var cornerArea = new Rectangle(area.Left, area.Top, Math.Min(fw, area.Width), Math.Min(fh, area.Height));

            PaintRegion(g, scrollArea, fr, _rows.Count, fc, _cols.Count);
            PaintRegion(g, leftArea, fr, _rows.Count, 0, fc);
            PaintRegion(g, topArea, 0, fr, fc, _cols.Count);
            PaintRegion(g, cornerArea, 0, fr, 0, fc);

            if (_borderStyle == Util.BaseControls.BorderStyleEnum.Fixed3D)
                ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken);
            else
                ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            if (_vs.Visible && _hs.Visible)
            {
                using (var b = new SolidBrush(SystemColors.Control))
                    g.FillRectangle(b, _vs.Left, _hs.Top, _vs.Width, _hs.Height);
            }
            base.OnPaint(e);
        }

        private void PaintRegion(Graphics g, Rectangle clip, int r1, int r2, int c1, int c2)
        {
            if (clip.Width <= 0 || clip.Height <= 0 || r1 >= r2 || c1 >= c2) return;
            var state = g.Save();
            g.SetClip(clip);
            var drawn = _allowMerging != AllowMergingEnum.None ? new HashSet<long>() : null;
            for (int r = r1; r < r2; r++)
            {
                if (!_rowShown[r]) continue;
                int y = RowY(r);
                int h = _rowTops[r + 1] - _rowTops[r];
                if (y + h <= clip.Top) continue;
                if (y >= clip.Bottom) break;
                List<Action> spills = null;
                for (int c = c1; c < c2; c++)
                {
                    var rc = CellDisplayRect(r, c);
                    if (rc.Width <= 0) continue;
                    if (rc.Right <= clip.Left) continue;
                    if (rc.Left >= clip.Right) break;
                    if (drawn != null && drawn.Contains(((long)r << 32) | (uint)c)) continue;
                    if (drawn != null)
                    {
                        var m = GetMergedRange(r, c, r2, c2);
                        if (!m.IsSingleCell)
                        {
                            for (int mr = m.r1; mr <= m.r2; mr++)
                                for (int mc = m.c1; mc <= m.c2; mc++) drawn.Add(((long)mr << 32) | (uint)mc);
                            var last = CellDisplayRect(m.r2, m.c2);
                            rc = Rectangle.FromLTRB(rc.Left, rc.Top, last.Right, last.Bottom);
                        }
                    }
                    if (_allowMerging == AllowMergingEnum.Spill && r >= _rows.Fixed && c >= _cols.Fixed)
                    {
                        // Text runs on into the empty cells to its right.
                        int cc = c + 1;
                        var wide = rc;
                        while (cc < c2 && GetDataDisplay(r, cc).Length == 0 && GetDataDisplay(r, c).Length > 0)
                        {
                            var n = CellDisplayRect(r, cc);
                            if (n.Width > 0) wide = Rectangle.FromLTRB(wide.Left, wide.Top, n.Right, wide.Bottom);
                            cc++;
                        }
                        if (wide.Width > rc.Width)
                        {
                            int rr = r, c0 = c; var rcc = rc;
                            DrawCell(g, r, c, rc, true);
                            (spills ?? (spills = new List<Action>())).Add(() => DrawSpillText(g, rr, c0, Rectangle.FromLTRB(rcc.Left, rcc.Top, wide.Right, rcc.Bottom)));
                            continue;
                        }
                    }
                    DrawCell(g, r, c, rc, false);
                }
                if (spills != null) foreach (var a in spills) a();
            }
            g.Restore(state);
        }

        /// <summary>Cells that merge with (row, col): equal neighbouring texts where merging is allowed.</summary>
        internal CellRange GetMergedRange(int row, int col, int rowLimit, int colLimit)
        {
            var cr = GetCellRange(row, col);
            bool isFixed = row < _rows.Fixed || col < _cols.Fixed;
            switch (_allowMerging)
            {
                case AllowMergingEnum.None:
                case AllowMergingEnum.Spill:
                    return cr;
                case AllowMergingEnum.FixedOnly:
                    if (!isFixed) return cr;
                    break;
            }
            string text = GetDataDisplay(row, col);
            if (text.Length == 0) return cr;
            if (_rows[row].AllowMerging)
            {
                int c = col + 1;
                while (c < colLimit && (c < _cols.Fixed) == (col < _cols.Fixed) && GetDataDisplay(row, c) == text) c++;
                cr.c2 = c - 1;
            }
            if (_cols[col].AllowMerging)
            {
                int r = row + 1;
                while (r < rowLimit && (r < _rows.Fixed) == (row < _rows.Fixed) && GetDataDisplay(r, col) == text)
                {
                    bool all = true;
                    for (int c = cr.c1; c <= cr.c2 && all; c++) if (GetDataDisplay(r, c) != text) all = false;
                    if (!all) break;
                    r++;
                }
                cr.r2 = r - 1;
            }
            return cr;
        }

        private void DrawCell(Graphics g, int r, int c, Rectangle rc, bool noText)
        {
            bool selected = IsCellSelected(r, c);
            var layers = StyleLayers(r, c, selected);
            bool isBool = r >= _rows.Fixed && c >= _cols.Fixed && GetCellDataType(r, c) == typeof(bool) && GetCellDataMap(r, c) == null;
            string text = isBool ? "" : GetDataDisplay(r, c);
            Image image = null;
            if (DrawMode == DrawModeEnum.OwnerDraw && OwnerDrawCell != null)
            {
                var baseStyle = layers[0];
                var e = new OwnerDrawCellEventArgs(r, c, baseStyle, text, image);
                OnOwnerDrawCell(e);
                if (e.Style != baseStyle && e.Style != null) layers.Insert(0, e.Style);
                text = e.Text;
                image = e.Image;
            }
            DrawCellContent(g, r, c, rc, layers, noText ? "" : text, image, isBool);
        }

        private void DrawSpillText(Graphics g, int r, int c, Rectangle rc)
        {
            var layers = StyleLayers(r, c, IsCellSelected(r, c));
            string text = GetDataDisplay(r, c);
            DrawText(g, r, c, rc, layers, text, 0);
        }

        private void DrawCellContent(Graphics g, int r, int c, Rectangle rc, List<CellStyle> layers, string text, Image image, bool isBool)
        {
            var back = (Color)Resolve(layers, "BackColor");
            using (var b = new SolidBrush(back)) g.FillRectangle(b, rc);

            // grid lines on the right and bottom edges
            var lineColor = (Color)Resolve(layers, "Border.Color");
            using (var pen = new Pen(lineColor))
            {
                g.DrawLine(pen, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1);
                g.DrawLine(pen, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1);
            }

            int indent = 0;
            if (c == _tree.Column && r >= _rows.Fixed) indent = DrawTreePart(g, r, rc);

            if (ShowCursor && c == _cols.Fixed - 1 && r == _row && r >= _rows.Fixed)
            {
                int cy = rc.Top + rc.Height / 2;
                var pts = new[] { new Point(rc.Left + 3, cy - 4), new Point(rc.Left + 3, cy + 4), new Point(rc.Left + 7, cy) };
                using (var b = new SolidBrush(SystemColors.ControlText)) g.FillPolygon(b, pts);
            }

            if (image != null)
            {
                // The image is always placed at the left, after the tree indent, and centred
                // vertically. This stub does not read the cell style's ImageAlign, which positions
                // the image in C1FlexGrid.
                var ir = new Rectangle(rc.Left + indent + 1, rc.Top + Math.Max(0, (rc.Height - image.Height) / 2), Math.Min(image.Width, rc.Width), Math.Min(image.Height, rc.Height));
                g.DrawImage(image, ir);
                indent += image.Width + 2;
            }

            if (isBool)
            {
                var v = GetData(r, c);
                bool chk = v is bool bv ? bv : (v != null && !(v is DBNull) && bool.TryParse(v.ToString(), out var pv) && pv);
                int s = Math.Min(13, Math.Min(rc.Width, rc.Height) - 2);
                if (s > 4)
                {
                    var cb = new Rectangle(rc.Left + (rc.Width - s) / 2, rc.Top + (rc.Height - s) / 2, s, s);
                    ControlPaint.DrawCheckBox(g, cb, ButtonState.Flat | (chk ? ButtonState.Checked : ButtonState.Normal));
                }
            }
            else if (!string.IsNullOrEmpty(text))
            {
                DrawText(g, r, c, rc, layers, text, indent);
            }

            // sort glyph
            if (ShowSort && r == _rows.Fixed - 1 && c < _cols.Count && _cols[c].Sort != SortFlags.None && rc.Width > 16)
            {
                int x = rc.Right - 10, y = rc.Top + rc.Height / 2;
                bool asc = (_cols[c].Sort & SortFlags.Ascending) != 0;
                var pts = asc
                    ? new[] { new Point(x - 4, y + 2), new Point(x + 4, y + 2), new Point(x, y - 3) }
                    : new[] { new Point(x - 4, y - 2), new Point(x + 4, y - 2), new Point(x, y + 3) };
                using (var b = new SolidBrush(SystemColors.ControlDark)) g.FillPolygon(b, pts);
            }

            // ellipsis button of the current cell
            if (r == _row && c == _col && r >= _rows.Fixed && HasCellButton(r, c) && CanEditCell(r, c))
            {
                var br = CellButtonRect(rc);
                ControlPaint.DrawButton(g, br, ButtonState.Normal);
                using (var b = new SolidBrush(SystemColors.ControlText))
                using (var f = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                    g.DrawString("...", Font, b, br, f);
            }

            if (r == _row && c == _col && r >= _rows.Fixed && c >= _cols.Fixed && _focusRect != FocusRectEnum.None && !IsRowSelectMode && Focused)
            {
                var fr = new Rectangle(rc.Left + 1, rc.Top + 1, rc.Width - 3, rc.Height - 3);
                ControlPaint.DrawFocusRectangle(g, fr);
            }
        }

        private void DrawText(Graphics g, int r, int c, Rectangle rc, List<CellStyle> layers, string text, int indent)
        {
            var fore = (Color)Resolve(layers, "ForeColor");
            var font = (Font)Resolve(layers, "Font") ?? Font;
            var align = ResolveAlign(r, c, layers, text);
            var tr = new Rectangle(rc.Left + 2 + indent, rc.Top + 1, Math.Max(0, rc.Width - 4 - indent), Math.Max(0, rc.Height - 2));
            using (var b = new SolidBrush(fore))
            using (var sf = new StringFormat())
            {
                // Text is always drawn on a single line and cut off without an ellipsis, whatever
                // the cell style says. In C1FlexGrid the style's WordWrap and Trimming settings
                // decide wrapping and trimming.
                sf.Trimming = StringTrimming.None;
                sf.FormatFlags |= StringFormatFlags.NoWrap;
                string n = align.ToString();
                sf.Alignment = n.StartsWith("Left") ? StringAlignment.Near : n.StartsWith("Center") ? StringAlignment.Center : StringAlignment.Far;
                sf.LineAlignment = n.EndsWith("Top") ? StringAlignment.Near : n.EndsWith("Center") ? StringAlignment.Center : StringAlignment.Far;
                g.DrawString(text, font, b, tr, sf);
            }
        }

        /// <summary>Alignment of a cell; "General" puts numbers on the right and text on the left.</summary>
        private TextAlignEnum ResolveAlign(int r, int c, List<CellStyle> layers, string text)
        {
            TextAlignEnum? a = null;
            foreach (var s in layers)
            {
                if (s == _styles.Normal) break;
                if (s != null && s.Has("TextAlign")) { a = (TextAlignEnum)s.Values["TextAlign"]; break; }
            }
            bool isFixed = r < _rows.Fixed || c < _cols.Fixed;
            if (a == null)
            {
                if (isFixed && r < _rows.Fixed && _cols[c].HasTextAlignFixed) a = _cols[c].TextAlignFixed;
                else if (_rows[r]._textAlign.HasValue) a = _rows[r]._textAlign;
                else if (!isFixed && _cols[c]._textAlign.HasValue) a = _cols[c]._textAlign;
                else if (_styles.Normal.Has("TextAlign")) a = _styles.Normal.TextAlign;
            }
            var v = a ?? TextAlignEnum.GeneralCenter;
            if (v == TextAlignEnum.GeneralCenter)
                return !isFixed && IsNumericCell(r, c) ? TextAlignEnum.RightCenter : TextAlignEnum.LeftCenter;
            return v;
        }

        private bool IsNumericCell(int r, int c)
        {
            var v = GetData(r, c);
            if (v == null || v is DBNull) return false;
            if (GetCellDataMap(r, c) != null) return false;
            return v is int || v is long || v is short || v is decimal || v is double || v is float || v is byte;
        }

        private int DrawTreePart(Graphics g, int r, Rectangle rc)
        {
            var row = _rows[r];
            var node = row._node;
            if (node == null) return 0;
            int ind = _tree.Indent;
            int x = rc.Left + node.Level * ind;
            bool hasChildren = r + 1 < _rows.Count && node.SubtreeEnd() > r + 1;
            int cy = rc.Top + rc.Height / 2;
            if (hasChildren)
            {
                var box = new Rectangle(x + 2, cy - 4, 8, 8);
                using (var bb = new SolidBrush(SystemColors.Window)) g.FillRectangle(bb, box);
                using (var pen = new Pen(SystemColors.ControlDarkDark))
                {
                    g.DrawRectangle(pen, box);
                    g.DrawLine(pen, box.Left + 2, cy, box.Right - 2, cy);
                    if (node.Collapsed) g.DrawLine(pen, box.Left + 4, box.Top + 2, box.Left + 4, box.Bottom - 2);
                }
            }
            return (node.Level + 1) * ind;
        }

        /// <summary>True when (p) is on the +/- box of a node row in the tree column.</summary>
        private bool HitTreeGlyph(int r, int c, Point p)
        {
            if (c != _tree.Column || r < _rows.Fixed) return false;
            var node = _rows[r]._node;
            if (node == null) return false;
            var rc = CellDisplayRect(r, c);
            int x = rc.Left + node.Level * _tree.Indent;
            return p.X >= x && p.X < x + _tree.Indent;
        }

        #endregion
    }
}
