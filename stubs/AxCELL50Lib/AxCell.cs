// Stand-in for the Cell ActiveX control (AxCELL50Lib.AxCell), written for this project; not the vendor's
// code. A Windows Forms control (no COM, no AxHost) that holds a CELL50Lib workbook, reads and writes it
// as a .cll file of this stand-in's own XML format (see CELL50Lib/CllFile.cs), shows and edits the
// current sheet, and exports to Excel through NPOI. Only the members the program calls are here.
//
// Conventions, as the callers use them: sheets count from 0; columns and rows from 1 (row 0 and
// column 0 are the headings), and GetCols/GetRows count the heading too, so the last data column is
// GetCols(sheet)-1. Areas are given as (col1, row1, col2, row2). Sizes are screen pixels.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using CELL50Lib;

namespace AxCELL50Lib
{
	[ToolboxItem(true)]
	public partial class AxCell : Control, ISupportInitialize
	{
		private const int MaxUndo = 20;

		// The copied block, shared by every AxCell of the process.
		private static CllClip _clip;

		private CllBook _book = CllBook.CreateBlank();
		private string _fileName;
		private readonly List<CllBook> _undo = new List<CllBook>();
		private readonly List<CllBook> _redo = new List<CllBook>();
		// Set while a user command runs (a chosen menu item): the first change it makes saves an undo step.
		private bool _undoArmed;
		private readonly List<MenuEntry> _menuItems = new List<MenuEntry>();

		private struct MenuEntry
		{
			public int Id;
			public string Text;
			public int Flags;
		}

		public AxCell()
		{
			InitView();
		}

		#region designer support

		/// <summary>The saved state of the ActiveX control in the designer's .resx. Kept as given
		/// (null is fine); the stand-in needs none of it.</summary>
		[Browsable(false)]
		[DefaultValue(null)]
		public AxHost.State OcxState { get; set; }

		/// <summary>The form or user control holding the control, as the designer sets it.</summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ContainerControl ContainingControl { get; set; }

		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}

		/// <summary>The control comes with no registration of its own; the given user, serial and key
		/// are not kept or checked.</summary>
		public void Login(string user, string serial, string key)
		{
		}

		#endregion

		#region events

		/// <summary>A pop-up menu is about to open; handlers fill it with AddPopMenu.</summary>
		public event _DCell2000Events_MenuStartEventHandler MenuStart;

		/// <summary>An item of the pop-up menu was chosen.</summary>
		public event _DCell2000Events_MenuCommandEventHandler MenuCommand;

		protected virtual void OnMenuStart(_DCell2000Events_MenuStartEvent e)
		{
			_DCell2000Events_MenuStartEventHandler h = MenuStart;
			if (h != null)
				h(this, e);
		}

		protected virtual void OnMenuCommand(_DCell2000Events_MenuCommandEvent e)
		{
			_DCell2000Events_MenuCommandEventHandler h = MenuCommand;
			if (h != null)
				h(this, e);
		}

		/// <summary>Adds an item to the pop-up menu being built in MenuStart. An empty text adds a
		/// separator; flags: 8 shows a check mark, 1 greys the item out.</summary>
		public void AddPopMenu(int id, string text, int flags)
		{
			MenuEntry m;
			m.Id = id;
			m.Text = text ?? "";
			m.Flags = flags;
			_menuItems.Add(m);
		}

		#endregion

		#region helpers

		private CllSheet SheetAt(int sheet)
		{
			return _book.GetSheet(sheet);
		}

		private CllSheet Cur
		{
			get
			{
				if (_book.CurSheet < 0 || _book.CurSheet >= _book.Sheets.Count)
					_book.CurSheet = 0;
				return _book.Sheets[_book.CurSheet];
			}
		}

		/// <summary>Called before every change: inside a user command the first change saves an undo step.</summary>
		private void Changing()
		{
			if (_undoArmed)
			{
				_undoArmed = false;
				PushUndo();
			}
		}

		private void PushUndo()
		{
			_undo.Add(_book.Clone());
			if (_undo.Count > MaxUndo)
				_undo.RemoveAt(0);
			_redo.Clear();
		}

		private void Changed()
		{
			Cur.ClampView();
			SyncScrollBars();
			Invalidate();
		}

		private void SetBook(CllBook book)
		{
			CancelEdit();
			_book = book;
			_book.CurSheet = 0;
			foreach (CllSheet s in _book.Sheets)
				s.ClampView();
			_undo.Clear();
			_redo.Clear();
			Changed();
		}

		// The callers build Windows paths; on Unix a backslash is taken as the separator.
		private static string LocalPath(string path)
		{
			if (Path.DirectorySeparatorChar == '/' && path != null)
				return path.Replace('\\', '/');
			return path;
		}

		#endregion

		#region files

		/// <summary>Opens a .cll file. Returns 1 when opened, -1 when the file does not exist, -2 when it
		/// cannot be read, -3 when it is not a .cll file of this format. The password is not used (the
		/// format has none). On failure the content shown stays as it was.</summary>
		public int OpenFile(string fileName, string password)
		{
			if (string.IsNullOrEmpty(fileName))
				return -1;
			string path = LocalPath(fileName);
			if (!File.Exists(path))
				return -1;
			CllBook book;
			try
			{
				book = CllFile.Load(path);
			}
			catch (CllFormatException)
			{
				return -3;
			}
			catch (IOException)
			{
				return -2;
			}
			catch (UnauthorizedAccessException)
			{
				return -2;
			}
			SetBook(book);
			_fileName = path;
			return 1;
		}

		/// <summary>Saves the workbook as a .cll file (type 0, the only type the program uses). Returns 1
		/// when saved, 0 when the file cannot be written.</summary>
		public int SaveFile(string fileName, int type)
		{
			CommitEdit();
			if (string.IsNullOrEmpty(fileName))
				return 0;
			string path = LocalPath(fileName);
			try
			{
				CllFile.Save(_book, path);
			}
			catch (IOException)
			{
				return 0;
			}
			catch (UnauthorizedAccessException)
			{
				return 0;
			}
			_fileName = path;
			return 1;
		}

		/// <summary>Saves one sheet as a .cll file of its own; with no file name a save dialog asks for
		/// one. Returns 1 when saved, 0 otherwise.</summary>
		public int SaveSheet(int sheet, string fileName)
		{
			CommitEdit();
			CllSheet s = SheetAt(sheet);
			if (s == null)
				return 0;
			if (string.IsNullOrEmpty(fileName))
			{
				using (SaveFileDialog dlg = new SaveFileDialog())
				{
					dlg.DefaultExt = "cll";
					dlg.Filter = "Cell 文件|*.cll";
					dlg.FileName = s.Label;
					if (dlg.ShowDialog(FindForm()) != DialogResult.OK)
						return 0;
					fileName = dlg.FileName;
				}
			}
			CllBook one = new CllBook();
			one.Sheets.Add(s.Clone());
			try
			{
				CllFile.Save(one, LocalPath(fileName));
			}
			catch (IOException)
			{
				return 0;
			}
			catch (UnauthorizedAccessException)
			{
				return 0;
			}
			return 1;
		}

		/// <summary>Lets go of the open file. The content stays shown (the program saves it after this).</summary>
		public void closefile()
		{
			CommitEdit();
			_fileName = null;
		}

		/// <summary>Clears the control to one blank sheet.</summary>
		public void ResetContent()
		{
			SetBook(CllBook.CreateBlank());
			_fileName = null;
		}

		/// <summary>Writes every sheet to an Excel file through NPOI: .xlsx when the name ends so,
		/// otherwise .xls. Returns 1 when written, 0 when the file cannot be written.</summary>
		public int ExportExcelFile(string fileName)
		{
			CommitEdit();
			if (string.IsNullOrEmpty(fileName))
				return 0;
			try
			{
				ExcelExport.Write(_book, LocalPath(fileName));
			}
			catch (IOException)
			{
				return 0;
			}
			catch (UnauthorizedAccessException)
			{
				return 0;
			}
			return 1;
		}

		#endregion

		#region sheets

		public int GetTotalSheets()
		{
			return _book.Sheets.Count;
		}

		public int GetCurSheet()
		{
			return _book.CurSheet;
		}

		public void SetCurSheet(int sheet)
		{
			if (sheet < 0 || sheet >= _book.Sheets.Count || sheet == _book.CurSheet)
				return;
			CommitEdit();
			_book.CurSheet = sheet;
			Changed();
		}

		/// <summary>Inserts count blank sheets before sheet index (index = GetTotalSheets() appends).</summary>
		public void InsertSheet(int index, int count)
		{
			if (count <= 0)
				return;
			CommitEdit();
			Changing();
			index = Math.Max(0, Math.Min(index, _book.Sheets.Count));
			for (int i = 0; i < count; i++)
				_book.Sheets.Insert(index + i, _book.NewSheet());
			if (_book.CurSheet >= index)
				_book.CurSheet += count;
			Changed();
		}

		/// <summary>Deletes count sheets from sheet index; one blank sheet stays when all go.</summary>
		public void DeleteSheet(int index, int count)
		{
			if (index < 0 || index >= _book.Sheets.Count || count <= 0)
				return;
			CommitEdit();
			Changing();
			count = Math.Min(count, _book.Sheets.Count - index);
			_book.Sheets.RemoveRange(index, count);
			if (_book.Sheets.Count == 0)
				_book.Sheets.Add(_book.NewSheet());
			if (_book.CurSheet >= index + count)
				_book.CurSheet -= count;
			else if (_book.CurSheet >= index)
				_book.CurSheet = Math.Min(index, _book.Sheets.Count - 1);
			Changed();
		}

		/// <summary>Makes sheet dest a copy of sheet source (cells, sizes, merges, print settings);
		/// dest keeps its label.</summary>
		public void CopySheet(int dest, int source)
		{
			CllSheet from = SheetAt(source);
			CllSheet to = SheetAt(dest);
			if (from == null || to == null || dest == source)
				return;
			CommitEdit();
			Changing();
			CllSheet copy = from.Clone();
			copy.Label = to.Label;
			_book.Sheets[dest] = copy;
			Changed();
		}

		public void SetSheetLabel(int sheet, string label)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null)
				return;
			Changing();
			s.Label = label ?? "";
			Invalidate();
		}

		public string GetSheetLabel(int sheet)
		{
			CllSheet s = SheetAt(sheet);
			return s == null ? "" : s.Label;
		}

		#endregion

		#region size of a sheet

		public int GetCols(int sheet)
		{
			CllSheet s = SheetAt(sheet);
			return s == null ? 0 : s.ColCount;
		}

		public int GetRows(int sheet)
		{
			CllSheet s = SheetAt(sheet);
			return s == null ? 0 : s.RowCount;
		}

		/// <summary>Sets the column count (heading column included): columns are added or taken away at the right.</summary>
		public void SetCols(int cols, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null)
				return;
			CommitEdit();
			Changing();
			s.SetColCount(cols);
			Changed();
		}

		/// <summary>Inserts count rows before row (row = GetRows(sheet) appends); they take the format of the row above.</summary>
		public void InsertRow(int row, int count, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || count <= 0)
				return;
			CommitEdit();
			Changing();
			s.InsertRows(row, count);
			Changed();
		}

		public void DeleteRow(int row, int count, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || count <= 0)
				return;
			CommitEdit();
			Changing();
			s.DeleteRows(row, count);
			Changed();
		}

		/// <summary>Inserts count columns before col (col = GetCols(sheet) appends); they take the format of the column to the left.</summary>
		public void InsertCol(int col, int count, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || count <= 0)
				return;
			CommitEdit();
			Changing();
			s.InsertCols(col, count);
			Changed();
		}

		public void DeleteCol(int col, int count, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || count <= 0)
				return;
			CommitEdit();
			Changing();
			s.DeleteCols(col, count);
			Changed();
		}

		#endregion

		#region cell values

		/// <summary>Sets a text; cells outside the sheet are left alone.</summary>
		public void SetCellString(int col, int row, int sheet, string text)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || !s.IsInside(col, row))
				return;
			Changing();
			CllCell c = s.EnsureCell(col, row);
			c.SetText(text);
			if (c.IsBlank)
				s.Rows[row].Cells[col] = null;
			Invalidate();
		}

		/// <summary>Sets a number; cells outside the sheet are left alone.</summary>
		public void SetCellDouble(int col, int row, int sheet, double value)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || !s.IsInside(col, row))
				return;
			Changing();
			s.EnsureCell(col, row).SetNumber(value);
			Invalidate();
		}

		/// <summary>Sets a number, as SetCellDouble.</summary>
		public void D(int col, int row, int sheet, double value)
		{
			SetCellDouble(col, row, sheet, value);
		}

		/// <summary>The cell's text as shown (a number with its decimals); "" for a blank cell or one outside the sheet.</summary>
		public string GetCellString(int col, int row, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			CllCell c = s == null ? null : s.GetCell(col, row);
			return c == null ? "" : c.DisplayText;
		}

		/// <summary>The cell's number; a text that reads as a number gives that number, anything else 0.</summary>
		public double GetCellDouble(int col, int row, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			CllCell c = s == null ? null : s.GetCell(col, row);
			return c == null ? 0 : c.NumberValue;
		}

		/// <summary>0 blank, 1 number, 2 text.</summary>
		public int GetCellDataType(int col, int row, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			CllCell c = s == null ? null : s.GetCell(col, row);
			return c == null ? (int)CllDataType.Empty : (int)c.Type;
		}

		/// <summary>Clears an area of a sheet: flag 1 values, 2 formulas (the model has none), 4 formats, 32 everything.</summary>
		public void ClearArea(int col1, int row1, int col2, int row2, int sheet, int flag)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null)
				return;
			Changing();
			s.ClearArea(new CllArea(col1, row1, col2, row2), (CllClear)flag);
			Invalidate();
		}

		/// <summary>Clears the selection of the current sheet, flags as in ClearArea.</summary>
		public void Clear(int flag)
		{
			CommitEdit();
			Changing();
			Cur.ClearArea(Cur.Selection, (CllClear)flag);
			Invalidate();
		}

		#endregion

		#region formats

		/// <summary>Sets the alignment: CllAlign flags (1 left, 2 right, 4 centre, 8 top, 16 bottom, 32 middle).</summary>
		public void SetCellAlign(int col, int row, int sheet, int align)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || !s.IsInside(col, row))
				return;
			Changing();
			s.EnsureCell(col, row).EnsureFormat().Align = align;
			Invalidate();
		}

		/// <summary>The font size in points.</summary>
		public double GetCellFontSize(int col, int row, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			return s == null ? CllFormat.DefaultFontSize : s.GetFormat(col, row).FontSize;
		}

		public void SetCellFontSize(int col, int row, int sheet, float size)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || !s.IsInside(col, row) || size <= 0)
				return;
			Changing();
			s.EnsureCell(col, row).EnsureFormat().FontSize = size;
			Invalidate();
		}

		/// <summary>Merges an area of the current sheet.</summary>
		public void MergeCells(int col1, int row1, int col2, int row2)
		{
			CommitEdit();
			Changing();
			Cur.Merge(new CllArea(col1, row1, col2, row2));
			Invalidate();
		}

		/// <summary>Undoes every merge of the current sheet that overlaps the area.</summary>
		public void UnmergeCells(int col1, int row1, int col2, int row2)
		{
			CommitEdit();
			Changing();
			Cur.Unmerge(new CllArea(col1, row1, col2, row2));
			Invalidate();
		}

		/// <summary>The merge holding a cell of the current sheet (the cell alone when it is not merged).</summary>
		public void GetMergeRange(int col, int row, ref int col1, ref int row1, ref int col2, ref int row2)
		{
			CllArea a = Cur.GetMergeArea(col, row);
			col1 = a.C1;
			row1 = a.R1;
			col2 = a.C2;
			row2 = a.R2;
		}

		#endregion

		#region column widths and row heights

		// The first argument of the width/height members is a unit (every caller passes 1); sizes are
		// always screen pixels here.

		public int GetColWidth(int unit, int col, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			return s == null || col < 0 || col >= s.ColCount ? 0 : s.Cols[col].Width;
		}

		public void SetColWidth(int unit, int width, int col, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || col < 1 || col >= s.ColCount || width < 0)
				return;
			Changing();
			s.Cols[col].Width = width;
			Changed();
		}

		public void SetRowHeight(int unit, int height, int row, int sheet)
		{
			CllSheet s = SheetAt(sheet);
			if (s == null || row < 1 || row >= s.RowCount || height < 0)
				return;
			Changing();
			s.Rows[row].Height = height;
			Changed();
		}

		/// <summary>The width the texts of a column of the current sheet need (cells merged across
		/// columns left out); the default width when the column holds no text.</summary>
		public int GetColBestWidth(int col)
		{
			CllSheet s = Cur;
			if (col < 1 || col >= s.ColCount)
				return 0;
			int best = 0;
			using (Bitmap bmp = new Bitmap(1, 1))
			using (Graphics g = Graphics.FromImage(bmp))
				for (int r = 1; r < s.RowCount; r++)
				{
					CllCell c = s.Rows[r].Cells[col];
					if (c == null || c.Type == CllDataType.Empty)
						continue;
					CllArea m = s.GetMergeArea(col, r);
					if (m.C1 != m.C2)
						continue;
					best = Math.Max(best, SheetPainter.Measure(g, c, s.Cols[col].Width).Width);
				}
			return best > 0 ? best : CllSheet.DefaultColWidth;
		}

		/// <summary>The height the texts of a row of the current sheet need (cells merged across rows
		/// left out); the default height when the row holds no text.</summary>
		public int GetRowBestHeight(int row)
		{
			CllSheet s = Cur;
			if (row < 1 || row >= s.RowCount)
				return 0;
			int best = 0;
			using (Bitmap bmp = new Bitmap(1, 1))
			using (Graphics g = Graphics.FromImage(bmp))
				for (int c = 1; c < s.ColCount; c++)
				{
					CllCell cell = s.Rows[row].Cells[c];
					if (cell == null || cell.Type == CllDataType.Empty)
						continue;
					CllArea m = s.GetMergeArea(c, row);
					if (m.R1 != m.R2)
						continue;
					int width = 0;
					for (int k = m.C1; k <= m.C2; k++)
						width += s.Cols[k].Width;
					best = Math.Max(best, SheetPainter.Measure(g, cell, width).Height);
				}
			return best > 0 ? best : CllSheet.DefaultRowHeight;
		}

		public void SetRowHidden(int row1, int row2)
		{
			SetRowsHidden(row1, row2, true);
		}

		public void SetRowUnhidden(int row1, int row2)
		{
			SetRowsHidden(row1, row2, false);
		}

		public void SetColHidden(int col1, int col2)
		{
			SetColsHidden(col1, col2, true);
		}

		public void SetColUnhidden(int col1, int col2)
		{
			SetColsHidden(col1, col2, false);
		}

		private void SetRowsHidden(int row1, int row2, bool hidden)
		{
			CllSheet s = Cur;
			CommitEdit();
			Changing();
			for (int r = Math.Max(Math.Min(row1, row2), 1); r <= Math.Max(row1, row2) && r < s.RowCount; r++)
				s.Rows[r].Hidden = hidden;
			Changed();
		}

		private void SetColsHidden(int col1, int col2, bool hidden)
		{
			CllSheet s = Cur;
			CommitEdit();
			Changing();
			for (int c = Math.Max(Math.Min(col1, col2), 1); c <= Math.Max(col1, col2) && c < s.ColCount; c++)
				s.Cols[c].Hidden = hidden;
			Changed();
		}

		#endregion

		#region selection, clipboard, undo

		/// <summary>The selected area of the current sheet.</summary>
		public void GetSelectRange(ref int col1, ref int row1, ref int col2, ref int row2)
		{
			CllArea a = Cur.Selection;
			col1 = a.C1;
			row1 = a.R1;
			col2 = a.C2;
			row2 = a.R2;
		}

		public int GetCurrentCol()
		{
			return Cur.ActiveCol;
		}

		public int GetCurrentRow()
		{
			return Cur.ActiveRow;
		}

		/// <summary>Scrolls the current sheet so that row is the first row shown below the fixed rows.</summary>
		public void SetTopRow(int row)
		{
			Cur.TopRow = row;
			Changed();
		}

		/// <summary>Keeps rows row1..row2 of the current sheet in view while scrolling; row2 -1 undoes it.</summary>
		public void SetFixedRow(int row1, int row2)
		{
			CllSheet s = Cur;
			Changing();
			if (row2 < 0 || row2 < row1 || row1 < 1)
				s.FixedRow1 = s.FixedRow2 = 0;
			else
			{
				s.FixedRow1 = row1;
				s.FixedRow2 = Math.Min(row2, s.RowCount - 1);
			}
			Changed();
		}

		/// <summary>Keeps columns col1..col2 of the current sheet in view while scrolling; col2 -1 undoes it.</summary>
		public void SetFixedCol(int col1, int col2)
		{
			CllSheet s = Cur;
			Changing();
			if (col2 < 0 || col2 < col1 || col1 < 1)
				s.FixedCol1 = s.FixedCol2 = 0;
			else
			{
				s.FixedCol1 = col1;
				s.FixedCol2 = Math.Min(col2, s.ColCount - 1);
			}
			Changed();
		}

		/// <summary>Copies an area of the current sheet (values, formats, merges inside it).</summary>
		public void CopyRange(int col1, int row1, int col2, int row2)
		{
			CommitEdit();
			CllClip clip = Cur.Copy(new CllArea(col1, row1, col2, row2));
			if (clip != null)
				_clip = clip;
		}

		/// <summary>Copies an area of the current sheet and clears it.</summary>
		public void CutRange(int col1, int row1, int col2, int row2)
		{
			CopyRange(col1, row1, col2, row2);
			Changing();
			Cur.ClearArea(new CllArea(col1, row1, col2, row2), CllClear.All);
			Invalidate();
		}

		/// <summary>Pastes the copied block on the current sheet with its top-left cell at (col, row).
		/// Values, formats and merges are all pasted; the last three arguments (0 or 1 in the
		/// program) do not change that.</summary>
		public void Paste(int col, int row, int option1, int option2, int option3)
		{
			if (_clip == null)
				return;
			CommitEdit();
			Changing();
			Cur.Paste(_clip, col, row);
			Invalidate();
		}

		public void Undo()
		{
			CommitEdit();
			if (_undo.Count == 0)
				return;
			_redo.Add(_book.Clone());
			_book = _undo[_undo.Count - 1];
			_undo.RemoveAt(_undo.Count - 1);
			Changed();
		}

		public void Redo()
		{
			CommitEdit();
			if (_redo.Count == 0)
				return;
			_undo.Add(_book.Clone());
			_book = _redo[_redo.Count - 1];
			_redo.RemoveAt(_redo.Count - 1);
			Changed();
		}

		/// <summary>Repaints the control.</summary>
		public void ReDraw()
		{
			Changed();
		}

		#endregion

		#region printing

		// Printing is a device: this stand-in sends nothing to a printer. Pages are worked out from
		// the page settings so the page counts and the preview are right.

		/// <summary>The rows printed at the bottom of every page of the current sheet (0, 0 when none).</summary>
		public void PrintGetBottomTitle(ref int startRow, ref int endRow)
		{
			CllPage p = Cur.Page;
			startRow = p.BottomTitle1;
			endRow = p.BottomTitle2;
		}

		/// <summary>The number of printed pages of a sheet.</summary>
		public int PrintGetPages(int sheet)
		{
			CllSheet s = SheetAt(sheet);
			return s == null ? 0 : PageLayout.Paginate(s).Count;
		}

		/// <summary>Shows the pages of a sheet in a preview window (stand-in: no printer is used; the
		/// first argument is not needed).</summary>
		public void PrintPreview(int option, int sheet)
		{
			CommitEdit();
			CllSheet s = SheetAt(sheet);
			if (s == null)
				return;
			using (PreviewForm f = new PreviewForm(s))
				f.ShowDialog(FindForm());
		}

		/// <summary>Page settings of the current sheet (paper, orientation, margins) in a small dialog
		/// (stand-in for the printer's page setup).</summary>
		public void PrintPageSetup()
		{
			CommitEdit();
			using (PageSetupForm f = new PageSetupForm(Cur.Page))
				if (f.ShowDialog(FindForm()) == DialogResult.OK)
				{
					PushUndo();
					Cur.Page = f.Result;
					Invalidate();
				}
		}

		#endregion
	}
}
