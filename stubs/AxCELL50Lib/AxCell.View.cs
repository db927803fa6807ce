// Stand-in for the Cell ActiveX control (AxCELL50Lib.AxCell), written for this project; not the vendor's
// code. The on-screen part: headings, cells, selection, sheet tabs, scroll bars, the mouse and keys,
// in-place editing, the pop-up menu, and the dialogs the program opens.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using CELL50Lib;

namespace AxCELL50Lib
{
	public partial class AxCell
	{
		/// <summary>
		/// Draws the current sheet itself and turns mouse and keys into changes to it. CellArea,
		/// RowBands and ColBands turn row and column numbers into pixel strips: fixed rows and
		/// columns come first, then the sheet continues from TopRow and LeftCol. Painting,
		/// hit-testing and EnsureVisible all use those strips. SelectCell changes the active cell
		/// and the selection, widens the selection to cover merged cells, and then scrolls the cell
		/// into view. A single TextBox edits in place; CommitEdit stores a number when the trimmed
		/// text parses in the current culture and text otherwise, saving an undo step only if the
		/// text changed. Pop-up menu commands and the Ctrl+X, Ctrl+V and Delete keys run with
		/// _undoArmed set, so the first change they make saves an undo step.
		/// </summary>
		private const int HeadWidth = 40;
		private const int HeadHeight = 20;
		private const int StripHeight = 20;
		private const int ListButtonWidth = 20;

		private VScrollBar _vsb;
		private HScrollBar _hsb;
		private TextBox _editor;
		private bool _syncing;
		private bool _dragging;
		private int _dragKind; // 1 cells, 2 rows, 3 columns
		private CllFormat _painter;
		private readonly List<KeyValuePair<Rectangle, int>> _tabRects = new List<KeyValuePair<Rectangle, int>>();

		private void InitView()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer
				| ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
			TabStop = true;
			BackColor = SystemColors.AppWorkspace;
			_vsb = new VScrollBar();
			_hsb = new HScrollBar();
			_vsb.Scroll += delegate { if (!_syncing) { CommitEdit(); Cur.TopRow = _vsb.Value; Invalidate(); } };
			_hsb.Scroll += delegate { if (!_syncing) { CommitEdit(); Cur.LeftCol = _hsb.Value; Invalidate(); } };
			_editor = new TextBox();
			_editor.Visible = false;
			_editor.BorderStyle = BorderStyle.FixedSingle;
			_editor.KeyDown += Editor_KeyDown;
			_editor.Leave += delegate { CommitEdit(); };
			Controls.Add(_vsb);
			Controls.Add(_hsb);
			Controls.Add(_editor);
			Size = new Size(400, 300);
			LayoutBars();
		}

		#region layout

		private Rectangle CellArea
		{
			get
			{
				int w = Math.Max(ClientSize.Width - _vsb.Width - HeadWidth, 0);
				int h = Math.Max(ClientSize.Height - StripHeight - HeadHeight, 0);
				return new Rectangle(HeadWidth, HeadHeight, w, h);
			}
		}

		private int TabAreaWidth
		{
			get { return Math.Max((ClientSize.Width - _vsb.Width) * 55 / 100, ListButtonWidth); }
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			LayoutBars();
		}

		private void LayoutBars()
		{
			if (_vsb == null)
				return;
			int vw = SystemInformation.VerticalScrollBarWidth;
			_vsb.Bounds = new Rectangle(ClientSize.Width - vw, 0, vw, Math.Max(ClientSize.Height - StripHeight, 0));
			_hsb.Bounds = new Rectangle(TabAreaWidth, ClientSize.Height - StripHeight, Math.Max(ClientSize.Width - vw - TabAreaWidth, 0), StripHeight);
			SyncScrollBars();
		}

		private void SyncScrollBars()
		{
			if (_vsb == null)
				return;
			_syncing = true;
			try
			{
				CllSheet s = Cur;
				int rowsShown = Math.Max(1, CellArea.Height / CllSheet.DefaultRowHeight);
				_vsb.Minimum = 1;
				_vsb.LargeChange = rowsShown;
				_vsb.Maximum = Math.Max(1, s.RowCount - 1) + rowsShown - 1;
				_vsb.Value = Math.Max(1, Math.Min(s.TopRow, Math.Max(1, s.RowCount - 1)));
				int colsShown = Math.Max(1, CellArea.Width / CllSheet.DefaultColWidth);
				_hsb.Minimum = 1;
				_hsb.LargeChange = colsShown;
				_hsb.Maximum = Math.Max(1, s.ColCount - 1) + colsShown - 1;
				_hsb.Value = Math.Max(1, Math.Min(s.LeftCol, Math.Max(1, s.ColCount - 1)));
			}
			finally
			{
				_syncing = false;
			}
		}

		// The rows in view: the fixed rows first, then from the top row down.
		private List<Band> RowBands()
		{
			CllSheet s = Cur;
			Rectangle area = CellArea;
			List<Band> list = new List<Band>();
			int y = area.Top;
			int fixedEnd = 0;
			if (s.FixedRow2 >= 1)
			{
				for (int r = Math.Max(s.FixedRow1, 1); r <= s.FixedRow2 && r < s.RowCount && y < area.Bottom; r++)
					if (!s.Rows[r].Hidden)
					{
						list.Add(new Band(r, y, s.Rows[r].Height));
						y += s.Rows[r].Height;
					}
				fixedEnd = s.FixedRow2;
			}
			for (int r = Math.Max(s.TopRow, fixedEnd + 1); r < s.RowCount && y < area.Bottom; r++)
				if (!s.Rows[r].Hidden)
				{
					list.Add(new Band(r, y, s.Rows[r].Height));
					y += s.Rows[r].Height;
				}
			return list;
		}

		private List<Band> ColBands()
		{
			CllSheet s = Cur;
			Rectangle area = CellArea;
			List<Band> list = new List<Band>();
			int x = area.Left;
			int fixedEnd = 0;
			if (s.FixedCol2 >= 1)
			{
				for (int c = Math.Max(s.FixedCol1, 1); c <= s.FixedCol2 && c < s.ColCount && x < area.Right; c++)
					if (!s.Cols[c].Hidden)
					{
						list.Add(new Band(c, x, s.Cols[c].Width));
						x += s.Cols[c].Width;
					}
				fixedEnd = s.FixedCol2;
			}
			for (int c = Math.Max(s.LeftCol, fixedEnd + 1); c < s.ColCount && x < area.Right; c++)
				if (!s.Cols[c].Hidden)
				{
					list.Add(new Band(c, x, s.Cols[c].Width));
					x += s.Cols[c].Width;
				}
			return list;
		}

		private static int Find(List<Band> bands, int pos)
		{
			foreach (Band b in bands)
				if (pos >= b.Pos && pos < b.Pos + b.Size)
					return b.Index;
			return -1;
		}

		private static string ColName(int col)
		{
			string s = "";
			while (col > 0)
			{
				col--;
				s = (char)('A' + col % 26) + s;
				col /= 26;
			}
			return s;
		}

		/// <summary>Scrolls so that the cell is in view.</summary>
		private void EnsureVisible(int col, int row)
		{
			CllSheet s = Cur;
			if (row > s.FixedRow2)
			{
				if (row < s.TopRow)
					s.TopRow = row;
				else
					for (int guard = 0; guard < s.RowCount; guard++)
					{
						List<Band> rows = RowBands();
						Band last = rows.Count > 0 ? rows[rows.Count - 1] : new Band(0, 0, 0);
						bool inView = rows.Exists(b => b.Index == row) && (last.Index != row || last.Pos + last.Size <= CellArea.Bottom || rows.Count == 1);
						if (inView || s.TopRow >= row)
							break;
						s.TopRow++;
					}
			}
			if (col > s.FixedCol2)
			{
				if (col < s.LeftCol)
					s.LeftCol = col;
				else
					for (int guard = 0; guard < s.ColCount; guard++)
					{
						List<Band> cols = ColBands();
						Band last = cols.Count > 0 ? cols[cols.Count - 1] : new Band(0, 0, 0);
						bool inView = cols.Exists(b => b.Index == col) && (last.Index != col || last.Pos + last.Size <= CellArea.Right || cols.Count == 1);
						if (inView || s.LeftCol >= col)
							break;
						s.LeftCol++;
					}
			}
			SyncScrollBars();
			Invalidate();
		}

		#endregion

		#region painting

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			CllSheet s = Cur;
			Rectangle area = CellArea;
			using (SolidBrush bg = new SolidBrush(BackColor))
				g.FillRectangle(bg, ClientRectangle);
			List<Band> rows = RowBands();
			List<Band> cols = ColBands();

			g.SetClip(area);
			SheetPainter.Paint(g, s, rows, cols, true);
			Rectangle sel = SheetPainter.AreaRect(s.Selection, rows, cols);
			CllArea activeArea = s.GetMergeArea(s.ActiveCol, s.ActiveRow);
			if (!sel.IsEmpty && !(activeArea.Contains(s.Selection.C1, s.Selection.R1) && activeArea.Contains(s.Selection.C2, s.Selection.R2)))
				using (SolidBrush b = new SolidBrush(Color.FromArgb(60, 51, 153, 255)))
					g.FillRectangle(b, sel);
			Rectangle act = SheetPainter.AreaRect(activeArea, rows, cols);
			if (!act.IsEmpty)
				using (Pen p = new Pen(Color.Black, 2f))
					g.DrawRectangle(p, act.X, act.Y, act.Width - 1, act.Height - 1);
			g.ResetClip();

			// Headings.
			using (Font hf = new Font(FontFamily.GenericSansSerif, 8f))
			using (StringFormat sf = new StringFormat())
			using (SolidBrush headBack = new SolidBrush(Color.FromArgb(236, 236, 236)))
			using (SolidBrush headSel = new SolidBrush(Color.FromArgb(255, 213, 141)))
			using (Pen headLine = new Pen(Color.FromArgb(160, 160, 160)))
			{
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				g.FillRectangle(headBack, 0, 0, HeadWidth, HeadHeight);
				g.DrawRectangle(headLine, 0, 0, HeadWidth - 1, HeadHeight - 1);
				g.SetClip(new Rectangle(area.Left, 0, area.Width, HeadHeight));
				foreach (Band cb in cols)
				{
					Rectangle rc = new Rectangle(cb.Pos, 0, cb.Size, HeadHeight);
					bool on = cb.Index >= s.Selection.C1 && cb.Index <= s.Selection.C2;
					g.FillRectangle(on ? headSel : headBack, rc);
					g.DrawRectangle(headLine, rc.X - 1, rc.Y, rc.Width, rc.Height - 1);
					g.DrawString(ColName(cb.Index), hf, Brushes.Black, rc, sf);
				}
				g.SetClip(new Rectangle(0, area.Top, HeadWidth, area.Height));
				foreach (Band rb in rows)
				{
					Rectangle rc = new Rectangle(0, rb.Pos, HeadWidth, rb.Size);
					bool on = rb.Index >= s.Selection.R1 && rb.Index <= s.Selection.R2;
					g.FillRectangle(on ? headSel : headBack, rc);
					g.DrawRectangle(headLine, rc.X, rc.Y - 1, rc.Width - 1, rc.Height);
					g.DrawString(rb.Index.ToString(CultureInfo.InvariantCulture), hf, Brushes.Black, rc, sf);
				}
				g.ResetClip();
				PaintTabs(g, hf, headBack, headLine);
			}
			base.OnPaint(e);
		}

		private void PaintTabs(Graphics g, Font font, Brush back, Pen line)
		{
			_tabRects.Clear();
			int top = ClientSize.Height - StripHeight;
			Rectangle strip = new Rectangle(0, top, TabAreaWidth, StripHeight);
			g.FillRectangle(back, strip);
			Rectangle list = new Rectangle(0, top, ListButtonWidth, StripHeight);
			g.DrawRectangle(line, list.X, list.Y, list.Width - 1, list.Height - 1);
			using (StringFormat sf = new StringFormat())
			{
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				sf.FormatFlags = StringFormatFlags.NoWrap;
				g.DrawString("≡", font, Brushes.Black, list, sf);
				_tabRects.Add(new KeyValuePair<Rectangle, int>(list, -1));
				int x = ListButtonWidth + 2;
				g.SetClip(strip);
				for (int i = 0; i < _book.Sheets.Count && x < strip.Right; i++)
				{
					string label = _book.Sheets[i].Label ?? "";
					int w = (int)g.MeasureString(label, font).Width + 16;
					Rectangle rc = new Rectangle(x, top, w, StripHeight - 1);
					if (i == _book.CurSheet)
						g.FillRectangle(Brushes.White, rc);
					g.DrawRectangle(line, rc);
					g.DrawString(label, font, Brushes.Black, rc, sf);
					_tabRects.Add(new KeyValuePair<Rectangle, int>(rc, i));
					x += w;
				}
				g.ResetClip();
			}
		}

		#endregion

		#region mouse

		// 0 nothing, 1 cells, 2 row headings, 3 column headings, 4 the corner, 5 a tab, 6 the sheet list button.
		private int HitTest(Point pt, out int col, out int row, out int tab)
		{
			col = row = tab = -1;
			Rectangle area = CellArea;
			if (pt.Y >= ClientSize.Height - StripHeight)
			{
				foreach (KeyValuePair<Rectangle, int> t in _tabRects)
					if (t.Key.Contains(pt))
					{
						tab = t.Value;
						return tab < 0 ? 6 : 5;
					}
				return 0;
			}
			if (pt.X >= area.Right)
				return 0;
			if (pt.Y < HeadHeight && pt.X < HeadWidth)
				return 4;
			if (pt.Y < HeadHeight)
			{
				col = Find(ColBands(), pt.X);
				return col > 0 ? 3 : 0;
			}
			if (pt.X < HeadWidth)
			{
				row = Find(RowBands(), pt.Y);
				return row > 0 ? 2 : 0;
			}
			col = Find(ColBands(), pt.X);
			row = Find(RowBands(), pt.Y);
			return col > 0 && row > 0 ? 1 : 0;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			CommitEdit();
			Focus();
			int col, row, tab;
			int hit = HitTest(e.Location, out col, out row, out tab);
			CllSheet s = Cur;
			if (e.Button == MouseButtons.Right)
			{
				if (hit == 1 && !s.Selection.Contains(col, row))
					SelectCell(col, row, false);
				else if (hit == 5)
					SetCurSheet(tab);
				if (hit == 1 || hit == 2 || hit == 3 || hit == 5 || hit == 6)
					ShowPopMenu(hit, e.Location);
				return;
			}
			if (e.Button != MouseButtons.Left)
				return;
			bool shift = (ModifierKeys & Keys.Shift) != 0;
			switch (hit)
			{
				case 1:
					SelectCell(col, row, shift);
					_dragging = true;
					_dragKind = 1;
					break;
				case 2:
					if (!shift)
					{
						s.ActiveRow = row;
						s.ActiveCol = Math.Max(s.LeftCol, 1);
					}
					s.Selection = new CllArea(1, s.ActiveRow, s.ColCount - 1, row);
					_dragging = true;
					_dragKind = 2;
					Invalidate();
					break;
				case 3:
					if (!shift)
					{
						s.ActiveCol = col;
						s.ActiveRow = Math.Max(s.TopRow, 1);
					}
					s.Selection = new CllArea(s.ActiveCol, 1, col, s.RowCount - 1);
					_dragging = true;
					_dragKind = 3;
					Invalidate();
					break;
				case 4:
					s.Selection = new CllArea(1, 1, s.ColCount - 1, s.RowCount - 1);
					Invalidate();
					break;
				case 5:
					SetCurSheet(tab);
					break;
				case 6:
					ShowSheetList(e.Location);
					break;
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if (!_dragging)
				return;
			CllSheet s = Cur;
			Point pt = new Point(Math.Max(e.X, HeadWidth), Math.Max(e.Y, HeadHeight));
			int col = Find(ColBands(), pt.X);
			int row = Find(RowBands(), pt.Y);
			if (_dragKind == 1 && col > 0 && row > 0)
				SelectCell(col, row, true);
			else if (_dragKind == 2 && row > 0)
			{
				s.Selection = new CllArea(1, s.ActiveRow, s.ColCount - 1, row);
				Invalidate();
			}
			else if (_dragKind == 3 && col > 0)
			{
				s.Selection = new CllArea(s.ActiveCol, 1, col, s.RowCount - 1);
				Invalidate();
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (_dragging && _painter != null && e.Button == MouseButtons.Left)
				ApplyPainter();
			_dragging = false;
		}

		protected override void OnMouseDoubleClick(MouseEventArgs e)
		{
			base.OnMouseDoubleClick(e);
			if (e.Button == MouseButtons.Left && HitTest(e.Location, out _, out _, out _) == 1)
				BeginEdit(null);
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			CommitEdit();
			CllSheet s = Cur;
			s.TopRow = Math.Max(1, Math.Min(s.TopRow - e.Delta / 120 * 3, Math.Max(1, s.RowCount - 1)));
			SyncScrollBars();
			Invalidate();
		}

		/// <summary>Makes (col, row) the active cell, or with extend stretches the selection to it.</summary>
		private void SelectCell(int col, int row, bool extend)
		{
			CllSheet s = Cur;
			if (!s.IsInside(col, row))
				return;
			CllArea a;
			if (extend)
			{
				CllArea m1 = s.GetMergeArea(s.ActiveCol, s.ActiveRow);
				CllArea m2 = s.GetMergeArea(col, row);
				a = new CllArea(Math.Min(m1.C1, m2.C1), Math.Min(m1.R1, m2.R1), Math.Max(m1.C2, m2.C2), Math.Max(m1.R2, m2.R2));
			}
			else
			{
				s.ActiveCol = col;
				s.ActiveRow = row;
				a = s.GetMergeArea(col, row);
			}
			s.Selection = a;
			EnsureVisible(col, row);
		}

		private void ShowPopMenu(int section, Point pt)
		{
			_menuItems.Clear();
			OnMenuStart(new _DCell2000Events_MenuStartEvent(section));
			if (_menuItems.Count == 0)
				return;
			ContextMenuStrip menu = new ContextMenuStrip();
			foreach (MenuEntry m in _menuItems)
			{
				if (m.Text.Length == 0)
				{
					int n = menu.Items.Count;
					if (n > 0 && !(menu.Items[n - 1] is ToolStripSeparator))
						menu.Items.Add(new ToolStripSeparator());
					continue;
				}
				ToolStripMenuItem item = new ToolStripMenuItem(m.Text);
				item.Checked = (m.Flags & 8) != 0;
				item.Enabled = (m.Flags & 1) == 0;
				int id = m.Id;
				item.Click += delegate { RunMenuCommand(id); };
				menu.Items.Add(item);
			}
			_menuItems.Clear();
			menu.Show(this, pt);
		}

		private void RunMenuCommand(int id)
		{
			_undoArmed = true;
			try
			{
				OnMenuCommand(new _DCell2000Events_MenuCommandEvent(id));
			}
			finally
			{
				_undoArmed = false;
			}
			Invalidate();
		}

		private void ShowSheetList(Point pt)
		{
			ContextMenuStrip menu = new ContextMenuStrip();
			for (int i = 0; i < _book.Sheets.Count; i++)
			{
				ToolStripMenuItem item = new ToolStripMenuItem(_book.Sheets[i].Label);
				item.Checked = i == _book.CurSheet;
				int index = i;
				item.Click += delegate { SetCurSheet(index); };
				menu.Items.Add(item);
			}
			menu.Show(this, pt);
		}

		#endregion

		#region keys

		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData & Keys.KeyCode)
			{
				case Keys.Up:
				case Keys.Down:
				case Keys.Left:
				case Keys.Right:
				case Keys.Enter:
				case Keys.Tab:
					return true;
			}
			return base.IsInputKey(keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if (e.Handled)
				return;
			CllSheet s = Cur;
			CllArea m = s.GetMergeArea(s.ActiveCol, s.ActiveRow);
			int page = Math.Max(1, CellArea.Height / CllSheet.DefaultRowHeight - 1);
			if (e.Control)
			{
				switch (e.KeyCode)
				{
					case Keys.C: CopyRange(s.Selection.C1, s.Selection.R1, s.Selection.C2, s.Selection.R2); break;
					case Keys.X: RunUserCommand(() => CutRange(s.Selection.C1, s.Selection.R1, s.Selection.C2, s.Selection.R2)); break;
					case Keys.V: RunUserCommand(() => Paste(s.ActiveCol, s.ActiveRow, 0, 0, 0)); break;
					case Keys.Z: Undo(); break;
					case Keys.Y: Redo(); break;
					default: return;
				}
				e.Handled = true;
				return;
			}
			switch (e.KeyCode)
			{
				case Keys.Up: MoveActive(s.ActiveCol, PrevRow(s, m.R1, 1), e.Shift); break;
				case Keys.Down: MoveActive(s.ActiveCol, NextRow(s, m.R2, 1), e.Shift); break;
				case Keys.Left: MoveActive(PrevCol(s, m.C1), s.ActiveRow, e.Shift); break;
				case Keys.Right: MoveActive(NextCol(s, m.C2), s.ActiveRow, e.Shift); break;
				case Keys.Tab: MoveActive(NextCol(s, m.C2), s.ActiveRow, false); break;
				case Keys.Enter: MoveActive(s.ActiveCol, NextRow(s, m.R2, 1), false); break;
				case Keys.PageDown: MoveActive(s.ActiveCol, NextRow(s, m.R2, page), e.Shift); break;
				case Keys.PageUp: MoveActive(s.ActiveCol, PrevRow(s, m.R1, page), e.Shift); break;
				case Keys.F2: BeginEdit(null); break;
				case Keys.Delete: RunUserCommand(() => Clear((int)CllClear.Content)); break;
				default: return;
			}
			e.Handled = true;
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (!e.Handled && !char.IsControl(e.KeyChar) && !_editor.Visible)
			{
				BeginEdit(e.KeyChar.ToString());
				e.Handled = true;
			}
		}

		private void RunUserCommand(Action a)
		{
			_undoArmed = true;
			try
			{
				a();
			}
			finally
			{
				_undoArmed = false;
			}
		}

		private static int NextRow(CllSheet s, int from, int n)
		{
			int r = from;
			for (int i = 0; i < n; i++)
			{
				int next = r + 1;
				while (next < s.RowCount && s.Rows[next].Hidden)
					next++;
				if (next >= s.RowCount)
					break;
				r = next;
			}
			return r;
		}

		private static int PrevRow(CllSheet s, int from, int n)
		{
			int r = from;
			for (int i = 0; i < n; i++)
			{
				int prev = r - 1;
				while (prev >= 1 && s.Rows[prev].Hidden)
					prev--;
				if (prev < 1)
					break;
				r = prev;
			}
			return r;
		}

		private static int NextCol(CllSheet s, int from)
		{
			int c = from + 1;
			while (c < s.ColCount && s.Cols[c].Hidden)
				c++;
			return c < s.ColCount ? c : from;
		}

		private static int PrevCol(CllSheet s, int from)
		{
			int c = from - 1;
			while (c >= 1 && s.Cols[c].Hidden)
				c--;
			return c >= 1 ? c : from;
		}

		private void MoveActive(int col, int row, bool extend)
		{
			CommitEdit();
			SelectCell(col, row, extend);
		}

		#endregion

		#region in-place editing

		private void BeginEdit(string start)
		{
			CllSheet s = Cur;
			EnsureVisible(s.ActiveCol, s.ActiveRow);
			Rectangle rc = SheetPainter.AreaRect(s.GetMergeArea(s.ActiveCol, s.ActiveRow), RowBands(), ColBands());
			if (rc.IsEmpty)
				return;
			CllCell cell = s.GetCell(s.ActiveCol, s.ActiveRow);
			_editor.Font = SheetPainter.GetFont(cell == null ? CllFormat.Default : cell.GetFormat());
			_editor.Bounds = new Rectangle(rc.X, rc.Y, Math.Max(rc.Width, 40), Math.Max(rc.Height, _editor.PreferredHeight));
			_editor.Text = start ?? (cell == null ? "" : cell.DisplayText);
			_editor.Tag = new Point(s.ActiveCol, s.ActiveRow);
			_editor.Visible = true;
			_editor.Focus();
			_editor.SelectionStart = _editor.Text.Length;
		}

		/// <summary>Stores the text being typed: a number when it reads as one, else a text.</summary>
		private void CommitEdit()
		{
			if (_editor == null || !_editor.Visible)
				return;
			_editor.Visible = false;
			Point at = (Point)_editor.Tag;
			CllSheet s = Cur;
			if (!s.IsInside(at.X, at.Y))
				return;
			string text = _editor.Text;
			CllCell old = s.GetCell(at.X, at.Y);
			if ((old == null ? "" : old.DisplayText) == text)
				return;
			PushUndo();
			CllCell cell = s.EnsureCell(at.X, at.Y);
			double d;
			if (text.Trim().Length > 0 && double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out d))
				cell.SetNumber(d);
			else
				cell.SetText(text);
			if (cell.IsBlank)
				s.Rows[at.Y].Cells[at.X] = null;
			Invalidate();
		}

		private void CancelEdit()
		{
			if (_editor != null)
				_editor.Visible = false;
		}

		private void Editor_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				CancelEdit();
				Focus();
				e.Handled = e.SuppressKeyPress = true;
			}
			else if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab)
			{
				CommitEdit();
				Focus();
				CllSheet s = Cur;
				CllArea m = s.GetMergeArea(s.ActiveCol, s.ActiveRow);
				if (e.KeyCode == Keys.Enter)
					MoveActive(s.ActiveCol, NextRow(s, m.R2, 1), false);
				else
					MoveActive(NextCol(s, m.C2), s.ActiveRow, false);
				e.Handled = e.SuppressKeyPress = true;
			}
		}

		#endregion

		#region dialogs

		/// <summary>Format of the selected cells: font, alignment, wrapping, decimals, borders, colours.
		/// Only what is changed in the dialog is applied to each selected cell.</summary>
		public void CellPropertyDlg()
		{
			CommitEdit();
			CllSheet s = Cur;
			CllFormat before = s.GetFormat(s.ActiveCol, s.ActiveRow).Clone();
			using (CellFormatForm f = new CellFormatForm(before))
			{
				if (f.ShowDialog(FindForm()) != DialogResult.OK)
					return;
				PushUndo();
				CllArea a = s.Selection;
				if (!s.Clip(ref a))
					return;
				for (int r = a.R1; r <= a.R2; r++)
					for (int c = a.C1; c <= a.C2; c++)
						f.ApplyChanges(s.EnsureCell(c, r).EnsureFormat());
				Invalidate();
			}
		}

		/// <summary>Takes the format of the active cell; the next area selected with the mouse gets it.</summary>
		public void FormatPainter()
		{
			CommitEdit();
			CllSheet s = Cur;
			_painter = s.GetFormat(s.ActiveCol, s.ActiveRow).Clone();
			Cursor = Cursors.Cross;
		}

		private void ApplyPainter()
		{
			CllFormat f = _painter;
			_painter = null;
			Cursor = Cursors.Default;
			CllSheet s = Cur;
			CllArea a = s.Selection;
			if (!s.Clip(ref a))
				return;
			PushUndo();
			for (int r = a.R1; r <= a.R2; r++)
				for (int c = a.C1; c <= a.C2; c++)
					s.EnsureCell(c, r).Format = f.SameAs(CllFormat.Default) ? null : f.Clone();
			Invalidate();
		}

		/// <summary>The model keeps no formulas: this asks for the content of the cell (a number or a text).</summary>
		public void FormulaWizard(int col, int row)
		{
			CommitEdit();
			CllSheet s = Cur;
			if (!s.IsInside(col, row))
				return;
			CllCell cell = s.GetCell(col, row);
			string text = InputForm.Ask(FindForm(), "输入公式", ColName(col) + row.ToString(CultureInfo.InvariantCulture) + " =", cell == null ? "" : cell.DisplayText);
			if (text == null)
				return;
			PushUndo();
			cell = s.EnsureCell(col, row);
			double d;
			if (text.Trim().Length > 0 && double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out d))
				cell.SetNumber(d);
			else
				cell.SetText(text);
			Invalidate();
		}

		/// <summary>Asks for the link of the active cell; an empty answer removes it.</summary>
		public void HyperlinkDlg()
		{
			CommitEdit();
			CllSheet s = Cur;
			CllCell cell = s.GetCell(s.ActiveCol, s.ActiveRow);
			string link = InputForm.Ask(FindForm(), "超级链接", "链接地址:", cell == null ? "" : cell.Link ?? "");
			if (link == null)
				return;
			PushUndo();
			cell = s.EnsureCell(s.ActiveCol, s.ActiveRow);
			cell.Link = link.Trim().Length == 0 ? null : link.Trim();
			Invalidate();
		}

		/// <summary>Find dialog over the current sheet, starting with the given text.</summary>
		public void FindDialogEx(int option, string text)
		{
			CommitEdit();
			using (FindForm f = new FindForm(this, text, null))
				f.ShowDialog(FindForm());
		}

		/// <summary>Find-and-replace dialog over the current sheet.</summary>
		public void ReplaceDialog(string findText, string replaceText)
		{
			CommitEdit();
			using (FindForm f = new FindForm(this, findText, replaceText ?? ""))
				f.ShowDialog(FindForm());
		}

		/// <summary>Dialog to put the sheets in another order.</summary>
		public void SortStyleSheetDlg()
		{
			CommitEdit();
			List<string> labels = new List<string>();
			foreach (CllSheet s in _book.Sheets)
				labels.Add(s.Label);
			using (SheetOrderForm f = new SheetOrderForm(labels))
			{
				if (f.ShowDialog(FindForm()) != DialogResult.OK)
					return;
				PushUndo();
				CllSheet current = Cur;
				List<CllSheet> old = new List<CllSheet>(_book.Sheets);
				_book.Sheets.Clear();
				foreach (int i in f.Order)
					_book.Sheets.Add(old[i]);
				_book.CurSheet = _book.Sheets.IndexOf(current);
				Changed();
			}
		}

		/// <summary>Finds the next cell of the current sheet after the active one (row by row, wrapping)
		/// whose shown text holds text; selects it. False when none does.</summary>
		internal bool FindNext(string text, bool matchCase)
		{
			if (string.IsNullOrEmpty(text))
				return false;
			CllSheet s = Cur;
			StringComparison cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			int cols = s.ColCount - 1, rows = s.RowCount - 1;
			int total = cols * rows;
			int start = (s.ActiveRow - 1) * cols + (s.ActiveCol - 1);
			for (int k = 1; k <= total; k++)
			{
				int i = (start + k) % total;
				int r = i / cols + 1, c = i % cols + 1;
				CllCell cell = s.GetCell(c, r);
				if (cell != null && cell.Type != CllDataType.Empty && cell.DisplayText.IndexOf(text, cmp) >= 0)
				{
					SelectCell(c, r, false);
					return true;
				}
			}
			return false;
		}

		/// <summary>Replaces text in the active cell when it holds it; then finds the next one.</summary>
		internal bool ReplaceCurrent(string text, string with, bool matchCase)
		{
			CllSheet s = Cur;
			CllCell cell = s.GetCell(s.ActiveCol, s.ActiveRow);
			if (cell != null && cell.Type != CllDataType.Empty && Contains(cell.DisplayText, text, matchCase))
			{
				PushUndo();
				ReplaceIn(cell, text, with, matchCase);
				Invalidate();
			}
			return FindNext(text, matchCase);
		}

		/// <summary>Replaces text in every cell of the current sheet; returns how many cells changed.</summary>
		internal int ReplaceAll(string text, string with, bool matchCase)
		{
			if (string.IsNullOrEmpty(text))
				return 0;
			CllSheet s = Cur;
			int n = 0;
			for (int r = 1; r < s.RowCount; r++)
				for (int c = 1; c < s.ColCount; c++)
				{
					CllCell cell = s.GetCell(c, r);
					if (cell == null || cell.Type == CllDataType.Empty || !Contains(cell.DisplayText, text, matchCase))
						continue;
					if (n == 0)
						PushUndo();
					ReplaceIn(cell, text, with, matchCase);
					n++;
				}
			Invalidate();
			return n;
		}

		private static bool Contains(string s, string text, bool matchCase)
		{
			return !string.IsNullOrEmpty(text) && s.IndexOf(text, matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase) >= 0;
		}

		private static void ReplaceIn(CllCell cell, string text, string with, bool matchCase)
		{
			string s = cell.DisplayText;
			StringComparison cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			int pos = 0, i;
			while ((i = s.IndexOf(text, pos, cmp)) >= 0)
			{
				sb.Append(s, pos, i - pos).Append(with);
				pos = i + text.Length;
			}
			sb.Append(s, pos, s.Length - pos);
			string result = sb.ToString();
			double d;
			if (cell.Type == CllDataType.Number && double.TryParse(result, NumberStyles.Float, CultureInfo.CurrentCulture, out d))
				cell.SetNumber(d);
			else
				cell.SetText(result);
		}

		#endregion
	}
}
