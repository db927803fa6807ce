// Stand-in for the Cell ActiveX control (CELL50Lib), written for this project; not the vendor's code.
// One sheet of a workbook: rows, columns, cells, merges, print settings and the view state.
using System;
using System.Collections.Generic;

namespace CELL50Lib
{
	/// <summary>A copied block of cells (values, formats and the merges inside it).</summary>
	public sealed class CllClip
	{
		public int Cols;
		public int Rows;
		/// <summary>[col, row] from 0; null for a blank cell.</summary>
		public CllCell[,] Cells;
		/// <summary>Merges inside the block, relative to its top-left cell (0-based).</summary>
		public readonly List<CllArea> Merges = new List<CllArea>();
	}

	/// <summary>
	/// One sheet. As in the Cell control, row 0 and column 0 are the headings, so the data cells run
	/// from column 1, row 1 to column ColCount-1, row RowCount-1, and ColCount/RowCount count the
	/// heading too. Sizes are screen pixels.
	/// </summary>
	public sealed class CllSheet
	{
		public const int DefaultRowHeight = 20;
		public const int DefaultColWidth = 72;

		public string Label;
		public readonly List<CllRow> Rows = new List<CllRow>();
		public readonly List<CllCol> Cols = new List<CllCol>();
		public readonly List<CllArea> Merges = new List<CllArea>();
		public CllPage Page = new CllPage();
		/// <summary>Rows/columns kept in view while scrolling (0 when none).</summary>
		public int FixedRow1, FixedRow2, FixedCol1, FixedCol2;

		// View state (not saved): first scrolled row/column, the active cell and the selection.
		public int TopRow = 1;
		public int LeftCol = 1;
		public int ActiveCol = 1;
		public int ActiveRow = 1;
		public CllArea Selection = new CllArea(1, 1, 1, 1);

		/// <summary>A sheet of rows x cols, both counting the heading row/column.</summary>
		public CllSheet(string label, int rows, int cols)
		{
			Label = label;
			rows = Math.Max(rows, 1);
			cols = Math.Max(cols, 1);
			for (int c = 0; c < cols; c++)
				Cols.Add(new CllCol(DefaultColWidth));
			for (int r = 0; r < rows; r++)
				Rows.Add(new CllRow(DefaultRowHeight, cols));
		}

		private CllSheet()
		{
		}

		public int RowCount
		{
			get { return Rows.Count; }
		}

		public int ColCount
		{
			get { return Cols.Count; }
		}

		public bool IsInside(int col, int row)
		{
			return col >= 1 && row >= 1 && col < ColCount && row < RowCount;
		}

		/// <summary>The cell, or null when it is blank or outside the sheet.</summary>
		public CllCell GetCell(int col, int row)
		{
			if (!IsInside(col, row))
				return null;
			return Rows[row].Cells[col];
		}

		/// <summary>The cell, made if blank; null when outside the sheet.</summary>
		public CllCell EnsureCell(int col, int row)
		{
			if (!IsInside(col, row))
				return null;
			CllCell c = Rows[row].Cells[col];
			if (c == null)
			{
				c = new CllCell();
				Rows[row].Cells[col] = c;
			}
			return c;
		}

		public CllFormat GetFormat(int col, int row)
		{
			CllCell c = GetCell(col, row);
			return c == null ? CllFormat.Default : c.GetFormat();
		}

		/// <summary>The area clipped to the data cells; false when nothing of it is left.</summary>
		public bool Clip(ref CllArea a)
		{
			a = new CllArea(Math.Max(a.C1, 1), Math.Max(a.R1, 1), Math.Min(a.C2, ColCount - 1), Math.Min(a.R2, RowCount - 1));
			return a.C1 <= a.C2 && a.R1 <= a.R2 && a.C1 >= 1 && a.R1 >= 1;
		}

		#region rows and columns

		/// <summary>Inserts n rows before row at (at = RowCount appends). The new rows take the
		/// height, cell formats and one-row merges of the row above (of row at when at is 1).</summary>
		public void InsertRows(int at, int n)
		{
			if (n <= 0)
				return;
			at = Math.Max(1, Math.Min(at, RowCount));
			int src = at - 1 >= 1 ? at - 1 : (at < RowCount ? at : -1);
			List<CllRow> added = new List<CllRow>(n);
			for (int k = 0; k < n; k++)
			{
				CllRow r = src > 0 ? Rows[src].Clone(false) : new CllRow(DefaultRowHeight, ColCount);
				r.Hidden = false;
				added.Add(r);
			}
			Rows.InsertRange(at, added);

			int srcAfter = src < at ? src : src + n;
			for (int i = 0; i < Merges.Count; i++)
			{
				CllArea m = Merges[i];
				if (m.R1 >= at) m.R1 += n;
				if (m.R2 >= at) m.R2 += n;
				Merges[i] = m;
			}
			if (src > 0)
			{
				int count = Merges.Count;
				for (int i = 0; i < count; i++)
				{
					CllArea m = Merges[i];
					if (m.R1 == srcAfter && m.R2 == srcAfter)
						for (int k = 0; k < n; k++)
							Merges.Add(new CllArea(m.C1, at + k, m.C2, at + k));
				}
			}
			ShiftOnInsert(ref Page.TopTitle1, ref Page.TopTitle2, at, n);
			ShiftOnInsert(ref Page.BottomTitle1, ref Page.BottomTitle2, at, n);
			ShiftOnInsert(ref FixedRow1, ref FixedRow2, at, n);
		}

		/// <summary>Deletes n rows from row at.</summary>
		public void DeleteRows(int at, int n)
		{
			at = Math.Max(at, 1);
			if (at >= RowCount)
				return;
			n = Math.Min(n, RowCount - at);
			if (n <= 0)
				return;
			Rows.RemoveRange(at, n);
			for (int i = Merges.Count - 1; i >= 0; i--)
			{
				CllArea m = Merges[i];
				int a = m.R1, b = m.R2;
				if (!ShiftOnDelete(ref a, ref b, at, n))
				{
					Merges.RemoveAt(i);
					continue;
				}
				m.R1 = a;
				m.R2 = b;
				if (m.IsSingleCell)
					Merges.RemoveAt(i);
				else
					Merges[i] = m;
			}
			ShiftRangeOnDelete(ref Page.TopTitle1, ref Page.TopTitle2, at, n);
			ShiftRangeOnDelete(ref Page.BottomTitle1, ref Page.BottomTitle2, at, n);
			ShiftRangeOnDelete(ref FixedRow1, ref FixedRow2, at, n);
			ClampView();
		}

		/// <summary>Inserts n columns before column at (at = ColCount appends). The new columns take
		/// the width, cell formats and one-column merges of the column to the left.</summary>
		public void InsertCols(int at, int n)
		{
			if (n <= 0)
				return;
			at = Math.Max(1, Math.Min(at, ColCount));
			int src = at - 1 >= 1 ? at - 1 : (at < ColCount ? at : -1);
			List<CllCol> added = new List<CllCol>(n);
			for (int k = 0; k < n; k++)
				added.Add(new CllCol(src > 0 ? Cols[src].Width : DefaultColWidth));
			Cols.InsertRange(at, added);
			foreach (CllRow row in Rows)
			{
				CllCell model = src > 0 ? row.Cells[src] : null;
				CllCell[] cells = new CllCell[n];
				for (int k = 0; k < n; k++)
					cells[k] = model == null ? null : model.CloneFormatOnly();
				row.Cells.InsertRange(at, cells);
			}

			int srcAfter = src < at ? src : src + n;
			for (int i = 0; i < Merges.Count; i++)
			{
				CllArea m = Merges[i];
				if (m.C1 >= at) m.C1 += n;
				if (m.C2 >= at) m.C2 += n;
				Merges[i] = m;
			}
			if (src > 0)
			{
				int count = Merges.Count;
				for (int i = 0; i < count; i++)
				{
					CllArea m = Merges[i];
					if (m.C1 == srcAfter && m.C2 == srcAfter)
						for (int k = 0; k < n; k++)
							Merges.Add(new CllArea(at + k, m.R1, at + k, m.R2));
				}
			}
			ShiftOnInsert(ref FixedCol1, ref FixedCol2, at, n);
		}

		/// <summary>Deletes n columns from column at.</summary>
		public void DeleteCols(int at, int n)
		{
			at = Math.Max(at, 1);
			if (at >= ColCount)
				return;
			n = Math.Min(n, ColCount - at);
			if (n <= 0)
				return;
			Cols.RemoveRange(at, n);
			foreach (CllRow row in Rows)
				row.Cells.RemoveRange(at, n);
			for (int i = Merges.Count - 1; i >= 0; i--)
			{
				CllArea m = Merges[i];
				int a = m.C1, b = m.C2;
				if (!ShiftOnDelete(ref a, ref b, at, n))
				{
					Merges.RemoveAt(i);
					continue;
				}
				m.C1 = a;
				m.C2 = b;
				if (m.IsSingleCell)
					Merges.RemoveAt(i);
				else
					Merges[i] = m;
			}
			ShiftRangeOnDelete(ref FixedCol1, ref FixedCol2, at, n);
			ClampView();
		}

		/// <summary>Sets the column count (heading included): appends or deletes columns at the end.</summary>
		public void SetColCount(int cols)
		{
			cols = Math.Max(cols, 1);
			if (cols > ColCount)
				InsertCols(ColCount, cols - ColCount);
			else if (cols < ColCount)
				DeleteCols(cols, ColCount - cols);
		}

		private static void ShiftOnInsert(ref int first, ref int last, int at, int n)
		{
			if (first <= 0 && last <= 0)
				return;
			if (first >= at) first += n;
			if (last >= at) last += n;
		}

		// Maps an inclusive range over a deletion of n lines from at; false when nothing is left.
		private static bool ShiftOnDelete(ref int first, ref int last, int at, int n)
		{
			int f = first < at ? first : (first >= at + n ? first - n : at);
			int l = last < at ? last : (last >= at + n ? last - n : at - 1);
			first = f;
			last = l;
			return l >= f;
		}

		private static void ShiftRangeOnDelete(ref int first, ref int last, int at, int n)
		{
			if (first <= 0 && last <= 0)
				return;
			if (!ShiftOnDelete(ref first, ref last, at, n))
			{
				first = 0;
				last = 0;
			}
		}

		/// <summary>Keeps the view state inside the sheet.</summary>
		public void ClampView()
		{
			int maxRow = Math.Max(RowCount - 1, 1);
			int maxCol = Math.Max(ColCount - 1, 1);
			TopRow = Math.Max(1, Math.Min(TopRow, maxRow));
			LeftCol = Math.Max(1, Math.Min(LeftCol, maxCol));
			ActiveRow = Math.Max(1, Math.Min(ActiveRow, maxRow));
			ActiveCol = Math.Max(1, Math.Min(ActiveCol, maxCol));
			CllArea s = Selection;
			Selection = new CllArea(Math.Min(Math.Max(s.C1, 1), maxCol), Math.Min(Math.Max(s.R1, 1), maxRow),
				Math.Min(Math.Max(s.C2, 1), maxCol), Math.Min(Math.Max(s.R2, 1), maxRow));
		}

		#endregion

		#region merges

		/// <summary>Merges the area (clipped to the sheet); merges it overlaps are dropped first.</summary>
		public void Merge(CllArea a)
		{
			if (!Clip(ref a))
				return;
			Unmerge(a);
			if (!a.IsSingleCell)
				Merges.Add(a);
		}

		/// <summary>Drops every merge that overlaps the area.</summary>
		public void Unmerge(CllArea a)
		{
			for (int i = Merges.Count - 1; i >= 0; i--)
				if (Merges[i].Intersects(a))
					Merges.RemoveAt(i);
		}

		/// <summary>The merge holding the cell, or the cell alone.</summary>
		public CllArea GetMergeArea(int col, int row)
		{
			foreach (CllArea m in Merges)
				if (m.Contains(col, row))
					return m;
			return new CllArea(col, row, col, row);
		}

		#endregion

		#region areas

		/// <summary>Clears the area by CllClear flags (1 values, 4 formats, 32 everything).</summary>
		public void ClearArea(CllArea a, CllClear what)
		{
			if (!Clip(ref a))
				return;
			bool all = (what & CllClear.All) != 0;
			for (int r = a.R1; r <= a.R2; r++)
			{
				List<CllCell> cells = Rows[r].Cells;
				for (int c = a.C1; c <= a.C2; c++)
				{
					CllCell cell = cells[c];
					if (cell == null)
						continue;
					if (all)
					{
						cells[c] = null;
						continue;
					}
					if ((what & CllClear.Content) != 0)
						cell.ClearValue();
					if ((what & CllClear.Format) != 0)
						cell.Format = null;
					if (cell.IsBlank)
						cells[c] = null;
				}
			}
			if (all)
				for (int i = Merges.Count - 1; i >= 0; i--)
				{
					CllArea m = Merges[i];
					if (a.Contains(m.C1, m.R1) && a.Contains(m.C2, m.R2))
						Merges.RemoveAt(i);
				}
		}

		/// <summary>Copies the area (clipped to the sheet); null when nothing of it is inside.</summary>
		public CllClip Copy(CllArea a)
		{
			if (!Clip(ref a))
				return null;
			CllClip clip = new CllClip();
			clip.Cols = a.C2 - a.C1 + 1;
			clip.Rows = a.R2 - a.R1 + 1;
			clip.Cells = new CllCell[clip.Cols, clip.Rows];
			for (int r = 0; r < clip.Rows; r++)
				for (int c = 0; c < clip.Cols; c++)
				{
					CllCell cell = Rows[a.R1 + r].Cells[a.C1 + c];
					clip.Cells[c, r] = cell == null ? null : cell.Clone();
				}
			foreach (CllArea m in Merges)
				if (a.Contains(m.C1, m.R1) && a.Contains(m.C2, m.R2))
					clip.Merges.Add(new CllArea(m.C1 - a.C1, m.R1 - a.R1, m.C2 - a.C1, m.R2 - a.R1));
			return clip;
		}

		/// <summary>Pastes the block with its top-left cell at (col, row); what falls outside is dropped.</summary>
		public void Paste(CllClip clip, int col, int row)
		{
			if (clip == null)
				return;
			CllArea target = new CllArea(col, row, col + clip.Cols - 1, row + clip.Rows - 1);
			if (!Clip(ref target))
				return;
			Unmerge(target);
			for (int r = 0; r < clip.Rows; r++)
				for (int c = 0; c < clip.Cols; c++)
				{
					if (!IsInside(col + c, row + r))
						continue;
					CllCell cell = clip.Cells[c, r];
					Rows[row + r].Cells[col + c] = cell == null ? null : cell.Clone();
				}
			foreach (CllArea m in clip.Merges)
				Merge(new CllArea(m.C1 + col, m.R1 + row, m.C2 + col, m.R2 + row));
		}

		#endregion

		/// <summary>A deep copy, view state included.</summary>
		public CllSheet Clone()
		{
			CllSheet s = new CllSheet();
			s.Label = Label;
			foreach (CllCol c in Cols)
				s.Cols.Add(c.Clone());
			foreach (CllRow r in Rows)
				s.Rows.Add(r.Clone(true));
			s.Merges.AddRange(Merges);
			s.Page = Page.Clone();
			s.FixedRow1 = FixedRow1;
			s.FixedRow2 = FixedRow2;
			s.FixedCol1 = FixedCol1;
			s.FixedCol2 = FixedCol2;
			s.TopRow = TopRow;
			s.LeftCol = LeftCol;
			s.ActiveCol = ActiveCol;
			s.ActiveRow = ActiveRow;
			s.Selection = Selection;
			return s;
		}
	}
}
