// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// in-cell editing (text box, combo list, check box, hosted editor controls), mouse and keyboard.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase
    {
        private Control _editor;
        private int _editRow = -1, _editCol = -1;
        private bool _finishing;
        private GridTextBox _textEditor;
        private GridComboBox _comboEditor;
        private IDictionary _editMap;

        /// <summary>Text box used as the built-in editor; it keeps Enter, Tab, Escape and the arrows for the grid.</summary>
        private sealed class GridTextBox : TextBox
        {
            protected override bool IsInputKey(Keys keyData)
            {
                switch (keyData & Keys.KeyCode)
                {
                    case Keys.Enter: case Keys.Tab: case Keys.Escape: case Keys.Up: case Keys.Down: return true;
                }
                return base.IsInputKey(keyData);
            }
        }

        private sealed class GridComboBox : ComboBox
        {
            protected override bool IsInputKey(Keys keyData)
            {
                switch (keyData & Keys.KeyCode)
                {
                    case Keys.Enter: case Keys.Tab: case Keys.Escape: return true;
                }
                return base.IsInputKey(keyData);
            }
        }

        internal bool CanEditCell(int row, int col)
        {
            if (!AllowEditing || row < _rows.Fixed || col < _cols.Fixed || row >= _rows.Count || col >= _cols.Count) return false;
            return _cols[col].AllowEditing && _rows[row].AllowEditing;
        }

        internal bool HasCellButton(int row, int col)
        {
            var list = GetCellComboList(row, col);
            return list != null && (list == "..." || list == "|...");
        }

        private static Rectangle CellButtonRect(Rectangle rc)
        {
            int w = Math.Min(18, rc.Width);
            return new Rectangle(rc.Right - w - 1, rc.Top + 1, w, Math.Max(1, rc.Height - 3));
        }

        public bool StartEditing(int row, int col) => StartEditingCore(row, col, '\0', false);

        private bool StartEditingCore(int row, int col, char first, bool dropDown)
        {
            if (_editor != null && !FinishEditing(false)) return false;
            if (!CanEditCell(row, col)) return false;
            if (row != _row || col != _col) { if (!SetSelection(row, col, row, col, true)) return false; }
            else ShowCell(row, col);

            var be = new RowColEventArgs(row, col);
            OnBeforeEdit(be);
            if (be.Cancel) return false;

            // Check boxes toggle at once, without an editor.
            if (GetCellDataType(row, col) == typeof(bool) && GetCellDataMap(row, col) == null && _cols[col].Editor == null)
            {
                var cur = GetData(row, col);
                bool b = cur is bool cb ? cb : (cur != null && !(cur is DBNull) && bool.TryParse(cur.ToString(), out var pb) && pb);
                SetData(row, col, !b, true);
                OnAfterEdit(new RowColEventArgs(row, col));
                return true;
            }

            // An ellipsis-only cell is edited through its button.
            if (GetCellComboList(row, col) == "..." && _cols[col].Editor == null)
            {
                OnCellButtonClick(new RowColEventArgs(row, col));
                return true;
            }

            _editRow = row; _editCol = col;
            object value = GetData(row, col);
            if (value is DBNull) value = null;
            Control ed = _cols[col].Editor;
            string combo = GetCellComboList(row, col);
            _editMap = GetCellDataMap(row, col);
            if (ed != null)
            {
                if (ed is C1.Win.IC1EmbeddedEditor emb) emb.C1EditorInitialize(value, null);
                else ed.Text = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
            }
            else if (_editMap != null || (!string.IsNullOrEmpty(combo) && combo != "..." && combo != "|..."))
            {
                if (_comboEditor == null) _comboEditor = new GridComboBox { Visible = false, IntegralHeight = false };
                var cbx = _comboEditor;
                cbx.Items.Clear();
                if (_editMap != null)
                {
                    cbx.DropDownStyle = ComboBoxStyle.DropDownList;
                    foreach (DictionaryEntry de in _editMap) cbx.Items.Add(de.Value?.ToString() ?? "");
                    cbx.SelectedIndex = -1;
                    if (value != null && _editMap.Contains(value)) cbx.SelectedItem = _editMap[value]?.ToString() ?? "";
                }
                else
                {
                    bool editable = combo.StartsWith("|", StringComparison.Ordinal);
                    cbx.DropDownStyle = editable ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
                    string list = editable ? combo.Substring(1) : combo;
                    if (list.EndsWith("|", StringComparison.Ordinal)) list = list.Substring(0, list.Length - 1);
                    foreach (var item in list.Split('|'))
                        if (item != "...") cbx.Items.Add(item);
                    string text = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
                    int idx = cbx.Items.IndexOf(text);
                    if (editable) cbx.Text = first != '\0' ? first.ToString() : text;
                    else cbx.SelectedIndex = idx;
                }
                ed = cbx;
            }
            else
            {
                if (_textEditor == null) _textEditor = new GridTextBox { Visible = false, BorderStyle = System.Windows.Forms.BorderStyle.None, AutoSize = false };
                _textEditor.Text = first != '\0' ? first.ToString() : (value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture));
                ed = _textEditor;
            }

            _editor = ed;
            if (ed.Parent != this) Controls.Add(ed);
            if (ed is TextBoxBase tb0 && ed == _textEditor)
            {
                var layers = StyleLayers(row, col, false);
                tb0.Font = (Font)Resolve(layers, "Font") ?? Font;
                tb0.BackColor = (Color)Resolve(layers, "BackColor");
            }
            PlaceEditor();
            ed.Visible = true;
            ed.BringToFront();
            ed.KeyDown += Editor_KeyDown;
            ed.Leave += Editor_Leave;
            ed.Focus();
            if (ed is TextBox tb)
            {
                if (first != '\0') tb.SelectionStart = tb.TextLength; else tb.SelectAll();
            }
            if (dropDown && ed is ComboBox cb2) cb2.DroppedDown = true;
            return true;
        }

        private void PlaceEditor()
        {
            if (_editor == null) return;
            var rc = CellDisplayRect(_editRow, _editCol);
            if (_editor is C1.Win.IC1EmbeddedEditor emb) { emb.C1EditorUpdateBounds(rc); return; }
            if (_editor is ComboBox) _editor.SetBounds(rc.Left, rc.Top, rc.Width, rc.Height);
            else _editor.SetBounds(rc.Left + 2, rc.Top + Math.Max(0, (rc.Height - _editor.Font.Height) / 2), Math.Max(1, rc.Width - 4), Math.Max(_editor.Font.Height, 1));
        }

        private object EditorValue()
        {
            if (_editor is C1.Win.IC1EmbeddedEditor emb) return emb.C1EditorGetValue();
            if (_editor is ComboBox cb && _editMap != null)
            {
                string shown = cb.Text;
                foreach (DictionaryEntry de in _editMap)
                    if ((de.Value?.ToString() ?? "") == shown) return de.Key;
                return GetData(_editRow, _editCol);
            }
            return _editor.Text;
        }

        public bool FinishEditing() => FinishEditing(false);

        /// <summary>
        /// Ends editing: the value is stored, then AfterEdit. With <paramref name="cancel"/> the editor closes and nothing is stored.
        /// </summary>
        public bool FinishEditing(bool cancel)
        {
            if (_editor == null) return true;
            if (_finishing) return false;
            _finishing = true;
            try
            {
                int r = _editRow, c = _editCol;
                if (!cancel)
                {
                    if (_editor is C1.Win.IC1EmbeddedEditor emb && !emb.C1EditorValueIsValid()) return false;
                    object value = EditorValue();
                    if (r < _rows.Count && c < _cols.Count)
                    {
                        object old = GetData(r, c);
                        if (old is DBNull) old = null;
                        Type t = GetCellDataType(r, c);
                        if (t != null && !TryCoerce(value, t, out _)) { System.Media.SystemSounds.Beep.Play(); return false; }
                        HideEditor();
                        string oldText = old == null ? "" : Convert.ToString(old, CultureInfo.CurrentCulture);
                        string newText = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
                        if (!(value is string) || oldText != newText || (old == null) != (value == null || newText.Length == 0))
                            SetData(r, c, value, true);
                        OnAfterEdit(new RowColEventArgs(r, c));
                    }
                    else HideEditor();
                }
                else HideEditor();
                return true;
            }
            finally { _finishing = false; }
        }

        private void HideEditor()
        {
            var ed = _editor;
            if (ed == null) return;
            _editor = null;
            ed.KeyDown -= Editor_KeyDown;
            ed.Leave -= Editor_Leave;
            bool hadFocus = ed.ContainsFocus;
            ed.Visible = false;
            if (hadFocus && CanFocus) Focus();
            InvalidateGrid();
        }

        private void Editor_Leave(object sender, EventArgs e)
        {
            if (_editor != null && !_finishing) BeginInvokeSafe(() =>
            {
                if (_editor == null || _editor.ContainsFocus) return;
                // A hosted drop-down editor keeps editing while its drop-down form has the focus.
                if (_editor is C1.Win.IC1EmbeddedEditor emb && emb.C1EditorGetStyle() == System.Drawing.Design.UITypeEditorEditStyle.DropDown)
                {
                    var active = Form.ActiveForm;
                    if (active != null && active != FindForm()) return;
                }
                FinishEditing(false);
            });
        }

        private void BeginInvokeSafe(Action a)
        {
            if (IsHandleCreated) BeginInvoke(a); else a();
        }

        private void Editor_KeyDown(object sender, KeyEventArgs e)
        {
            if (_editor is C1.Win.IC1EmbeddedEditor emb && !(e.KeyCode == Keys.Escape))
            {
                if (!emb.C1EditorKeyDownFinishEdit(e)) return;
            }
            switch (e.KeyCode)
            {
                case Keys.Escape:
                    e.Handled = true; e.SuppressKeyPress = true;
                    FinishEditing(true);
                    break;
                // In this stub, Enter ends the edit and then always moves down. C1FlexGrid instead
                // follows its KeyActionEnter setting.
                case Keys.Enter:
                    e.Handled = true; e.SuppressKeyPress = true;
                    if (FinishEditing(false)) MoveByAction(KeyActionEnum.MoveDown);
                    break;
                case Keys.Tab:
                    e.Handled = true; e.SuppressKeyPress = true;
                    if (FinishEditing(false)) MoveByAction(KeyActionTab == KeyActionEnum.None ? KeyActionEnum.MoveAcross : KeyActionTab, e.Shift);
                    break;
                case Keys.Up:
                case Keys.Down:
                    if (_editor is ComboBox) return;
                    if (_editor is TextBox t && t.Multiline) return;
                    e.Handled = true;
                    if (FinishEditing(false)) MoveCursor(e.KeyCode == Keys.Up ? -1 : 1, 0, false);
                    break;
            }
        }

        private void MoveByAction(KeyActionEnum action, bool back = false)
        {
            switch (action)
            {
                case KeyActionEnum.MoveDown: MoveCursor(back ? -1 : 1, 0, false); break;
                case KeyActionEnum.MoveAcross:
                    if (!back && _col >= _cols.Count - 1)
                    {
                        if (_row < _rows.Count - 1) SetSelection(_row + 1, _cols.Fixed, _row + 1, _cols.Fixed, true);
                    }
                    else if (back && _col <= _cols.Fixed)
                    {
                        if (_row > _rows.Fixed) SetSelection(_row - 1, _cols.Count - 1, _row - 1, _cols.Count - 1, true);
                    }
                    else MoveCursor(0, back ? -1 : 1, false);
                    break;
            }
        }

        private int NextShownRow(int from, int step)
        {
            EnsureLayout();
            int r = from + step;
            while (r >= _rows.Fixed && r < _rows.Count && !_rowShown[r]) r += step;
            if (r < _rows.Fixed || r >= _rows.Count) return from;
            return r;
        }

        private int NextShownCol(int from, int step)
        {
            int c = from + step;
            while (c >= _cols.Fixed && c < _cols.Count && !_cols[c].Visible) c += step;
            if (c < _cols.Fixed || c >= _cols.Count) return from;
            return c;
        }

        private void MoveCursor(int dRow, int dCol, bool extend)
        {
            if (_rows.Count <= _rows.Fixed) return;
            int baseRow = extend ? _rowSel : _row, baseCol = extend ? _colSel : _col;
            if (baseRow < _rows.Fixed) baseRow = _rows.Fixed - (dRow > 0 ? 1 : 0);
            if (baseCol < _cols.Fixed) baseCol = _cols.Fixed;
            int r = baseRow, c = baseCol;
            if (dRow != 0) r = NextShownRow(Math.Max(baseRow, _rows.Fixed - 1), dRow);
            if (dCol != 0) c = NextShownCol(baseCol, dCol);
            if (r < _rows.Fixed) r = NextShownRow(_rows.Fixed - 1, 1);
            bool range = _selectionMode == SelectionModeEnum.Default || _selectionMode == SelectionModeEnum.CellRange
                         || _selectionMode == SelectionModeEnum.RowRange || _selectionMode == SelectionModeEnum.ListBox;
            if (extend && range) SetSelection(_row, _col, r, c, true);
            else SetSelection(r, c, r, c, true);
        }

        #region keyboard

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right:
                case Keys.PageUp: case Keys.PageDown: case Keys.Home: case Keys.End:
                    return true;
                case Keys.Enter: return true;
                case Keys.Tab: return KeyActionTab != KeyActionEnum.None && (keyData & (Keys.Control | Keys.Alt)) == 0;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || _editor != null) return;
            bool shift = e.Shift;
            switch (e.KeyCode)
            {
                case Keys.Up: MoveCursor(-1, 0, shift); e.Handled = true; break;
                case Keys.Down: MoveCursor(1, 0, shift); e.Handled = true; break;
                case Keys.Left: if (!IsRowSelectMode || true) MoveCursor(0, -1, shift); e.Handled = true; break;
                case Keys.Right: MoveCursor(0, 1, shift); e.Handled = true; break;
                case Keys.PageDown:
                case Keys.PageUp:
                    {
                        int page = Math.Max(1, BottomRow - TopRow);
                        int target = Clamp(_row + (e.KeyCode == Keys.PageDown ? page : -page), _rows.Fixed, _rows.Count - 1);
                        SetSelection(target, _col, target, _col, true);
                        e.Handled = true;
                        break;
                    }
                case Keys.Home:
                    if (e.Control) SetSelection(_rows.Fixed, _col, _rows.Fixed, _col, true);
                    else SetSelection(_row, _cols.Fixed, _row, _cols.Fixed, true);
                    e.Handled = true; break;
                case Keys.End:
                    if (e.Control) SetSelection(_rows.Count - 1, _col, _rows.Count - 1, _col, true);
                    else SetSelection(_row, _cols.Count - 1, _row, _cols.Count - 1, true);
                    e.Handled = true; break;
                // Enter always moves the cursor down here. C1FlexGrid instead takes the move from
                // KeyActionEnter.
                case Keys.Enter:
                    MoveByAction(KeyActionEnum.MoveDown); e.Handled = true;
                    break;
                case Keys.Tab:
                    if (KeyActionTab != KeyActionEnum.None) { MoveByAction(KeyActionTab, shift); e.Handled = true; }
                    break;
                case Keys.F2:
                    StartEditing(_row, _col); e.Handled = true; break;
                case Keys.F4:
                    if (CanEditCell(_row, _col)) StartEditingCore(_row, _col, '\0', true);
                    e.Handled = true; break;
                case Keys.Space:
                    if (CanEditCell(_row, _col) && GetCellDataType(_row, _col) == typeof(bool)) { StartEditing(_row, _col); e.Handled = true; e.SuppressKeyPress = true; }
                    break;
            }
        }

        private string _searchText = "";
        private DateTime _searchTime;

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || _editor != null || char.IsControl(e.KeyChar)) return;
            if (CanEditCell(_row, _col) && GetCellDataType(_row, _col) != typeof(bool) && GetCellComboList(_row, _col) != "...")
            {
                string combo = GetCellComboList(_row, _col);
                bool list = GetCellDataMap(_row, _col) != null || (!string.IsNullOrEmpty(combo) && !combo.StartsWith("|", StringComparison.Ordinal) && combo != "...");
                StartEditingCore(_row, _col, list ? '\0' : e.KeyChar, false);
                e.Handled = true;
                return;
            }
            if (AutoSearch != AutoSearchEnum.None && _col >= 0)
            {
                if ((DateTime.Now - _searchTime).TotalSeconds > 1) _searchText = "";
                _searchTime = DateTime.Now;
                _searchText += e.KeyChar;
                int start = AutoSearch == AutoSearchEnum.FromCursor ? Math.Max(_row, _rows.Fixed) : _rows.Fixed;
                int found = FindRow(_searchText, start, _col, false, false, true);
                if (found >= 0) SetSelection(found, _col, found, _col, true);
                e.Handled = true;
            }
        }

        #endregion

        #region mouse

        private bool _mouseSelecting;
        private int _resizingCol = -1;
        private int _resizeStartX, _resizeStartWidth;
        private int _downRow = -1, _downCol = -1;
        private bool _downWasCurrent;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            var bm = new BeforeMouseDownEventArgs(e.Button);
            OnBeforeMouseDown(bm);
            if (bm.Cancel) { base.OnMouseDown(e); return; }
            if (CanFocus && !Focused && (_editor == null || !_editor.ContainsFocus)) Focus();
            if (_editor != null && !FinishEditing(false)) { base.OnMouseDown(e); return; }

            if (e.Button == MouseButtons.Left)
            {
                int edge = ColResizeEdge(e.Location);
                if (edge >= 0)
                {
                    _resizingCol = edge;
                    _resizeStartX = e.X;
                    _resizeStartWidth = ColWidthDisplay(_cols[edge]);
                    base.OnMouseDown(e);
                    return;
                }
            }

            var hi = HitTestCell(e.Location);
            _downRow = hi.Row; _downCol = hi.Col;
            _downWasCurrent = hi.Row == _row && hi.Col == _col;
            if (hi.Row >= 0 && hi.Col >= 0)
            {
                if (e.Button == MouseButtons.Left && HitTreeGlyph(hi.Row, hi.Col, e.Location))
                {
                    var node = _rows[hi.Row]._node;
                    node.Collapsed = !node.Collapsed;
                }
                else if (hi.Row < _rows.Fixed && hi.Col >= _cols.Fixed)
                {
                    // header: sorting happens on click (mouse up)
                }
                else if (e.Button == MouseButtons.Left || !Selection.Contains(hi.Row, hi.Col))
                {
                    if (e.Button == MouseButtons.Left)
                    {
                        int r = hi.Row, c = hi.Col;
                        bool rowHeader = c < _cols.Fixed;
                        if (r < _rows.Fixed) r = _row;
                        if (rowHeader) c = Math.Max(_col, _cols.Fixed);
                        bool extend = (ModifierKeys & Keys.Shift) != 0 && _selectionMode != SelectionModeEnum.Row;
                        if (extend) SetSelection(_row, _col, r, rowHeader ? _cols.Count - 1 : c, false);
                        else if (rowHeader && !IsRowSelectMode)
                            SetSelection(r, _cols.Fixed, r, _cols.Count - 1, false);
                        else SetSelection(r, c, r, c, false);
                        _mouseSelecting = _selectionMode != SelectionModeEnum.Row;
                        if (hi.Row >= _rows.Fixed && hi.Col >= _cols.Fixed) ShowCell(hi.Row, hi.Col);
                    }
                }
            }
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (_resizingCol >= 0)
            {
                _cols[_resizingCol].Width = Math.Max(0, _resizeStartWidth + e.X - _resizeStartX);
            }
            else if (_mouseSelecting && e.Button == MouseButtons.Left)
            {
                var hi = HitTestCell(e.Location);
                if (hi.Row >= _rows.Fixed && hi.Col >= 0)
                    SetSelection(_row, _col, hi.Row, Math.Max(hi.Col, _cols.Fixed), true);
            }
            else if (e.Button == MouseButtons.None)
            {
                Cursor = ColResizeEdge(e.Location) >= 0 ? Cursors.VSplit : Cursors.Default;
            }
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            _mouseSelecting = false;
            if (_resizingCol >= 0)
            {
                int c = _resizingCol;
                _resizingCol = -1;
                OnAfterResizeColumn(new RowColEventArgs(-1, c));
                base.OnMouseUp(e);
                return;
            }
            var hi = HitTestCell(e.Location);
            if (e.Button == MouseButtons.Left && hi.Row == _downRow && hi.Col == _downCol && hi.Row >= 0 && hi.Col >= 0)
            {
                int r = hi.Row, c = hi.Col;
                if (r == _rows.Fixed - 1 && c >= _cols.Fixed && AllowSorting != AllowSortingEnum.None && _cols[c].AllowSorting != AllowSortingEnum.None
                    && ColResizeEdge(e.Location) < 0)
                {
                    var order = (_cols[c].Sort & SortFlags.Ascending) != 0 ? SortFlags.Descending : SortFlags.Ascending;
                    Sort(order, c);
                }
                else if (r >= _rows.Fixed && c >= _cols.Fixed && r == _row && c == _col && !HitTreeGlyph(r, c, e.Location))
                {
                    var rc = CellDisplayRect(r, c);
                    if (HasCellButton(r, c) && CanEditCell(r, c) && CellButtonRect(rc).Contains(e.Location))
                    {
                        // The button counts as editing: BeforeEdit may refuse it.
                        var be = new RowColEventArgs(r, c);
                        OnBeforeEdit(be);
                        if (!be.Cancel) OnCellButtonClick(new RowColEventArgs(r, c));
                    }
                    else if (CanEditCell(r, c) && GetCellDataType(r, c) == typeof(bool) && GetCellDataMap(r, c) == null)
                        StartEditing(r, c);
                    else if (_downWasCurrent && CanEditCell(r, c) && (GetCellDataMap(r, c) != null || (GetCellComboList(r, c) is string cl && cl.Length > 0 && cl != "...")))
                        StartEditingCore(r, c, '\0', true);
                }
            }
            base.OnMouseUp(e);
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            if (_editor != null) return;
            var hi = HitTestCell(PointToClient(Cursor.Position));
            if (hi.Row >= _rows.Fixed && hi.Col >= _cols.Fixed && hi.Row == _row && hi.Col == _col
                && CanEditCell(hi.Row, hi.Col) && GetCellDataType(hi.Row, hi.Col) != typeof(bool) && !HitTreeGlyph(hi.Row, hi.Col, PointToClient(Cursor.Position)))
                StartEditing(hi.Row, hi.Col);
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); InvalidateGrid(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); InvalidateGrid(); }

        #endregion

        #region auto size

        private int _autoSizeRowLimit = 5000;

        public void AutoSizeCols() => AutoSizeCols(0, _cols.Count - 1, 0);
        public void AutoSizeCols(int extraSpace) => AutoSizeCols(0, _cols.Count - 1, extraSpace);
        public void AutoSizeCol(int col) => AutoSizeCols(col, col, 0);

        /// <summary>Sets the columns' widths to their widest text (all rows, header included).</summary>
        public void AutoSizeCols(int col1, int col2, int extraSpace)
        {
            EnsureLayout();
            using (var bmp = new Bitmap(1, 1))
            using (var g = Graphics.FromImage(bmp))
            {
                for (int c = Math.Max(0, col1); c <= Math.Min(col2, _cols.Count - 1); c++)
                {
                    if (!_cols[c].Visible) continue;
                    int w = 0;
                    int limit = Math.Min(_rows.Count, _autoSizeRowLimit);
                    for (int r = 0; r < limit; r++)
                    {
                        if (r < _rowShown.Length && !_rowShown[r]) continue;
                        bool isBool = r >= _rows.Fixed && c >= _cols.Fixed && GetCellDataType(r, c) == typeof(bool) && GetCellDataMap(r, c) == null;
                        string text = isBool ? "" : GetDataDisplay(r, c);
                        int cw = isBool ? 16 : 0;
                        if (text.Length > 0)
                        {
                            var font = (Font)Resolve(StyleLayers(r, c, false), "Font") ?? Font;
                            cw = (int)Math.Ceiling(g.MeasureString(text, font).Width) + 6;
                        }
                        if (c == _tree.Column && r >= _rows.Fixed && _rows[r]._node != null) cw += (_rows[r]._level + 1) * _tree.Indent;
                        if (cw > w) w = cw;
                    }
                    _cols[c].Width = Math.Max(8, w + extraSpace);
                }
            }
            LayoutChanged();
        }

        #endregion
    }
}
