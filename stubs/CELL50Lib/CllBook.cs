// Stand-in for the Cell ActiveX control (CELL50Lib), written for this project; not the vendor's code.
// A workbook: the sheets one .cll file holds.
using System;
using System.Collections.Generic;

namespace CELL50Lib
{
	public sealed class CllBook
	{
		/// <summary>Size of a new sheet, heading row and column included.</summary>
		public const int NewSheetRows = 31;
		public const int NewSheetCols = 11;

		public readonly List<CllSheet> Sheets = new List<CllSheet>();
		public int CurSheet;

		/// <summary>A book with one blank sheet.</summary>
		public static CllBook CreateBlank()
		{
			CllBook b = new CllBook();
			b.Sheets.Add(b.NewSheet());
			return b;
		}

		/// <summary>A blank sheet with a label no other sheet of the book has ("Sheet1", "Sheet2", ...).</summary>
		public CllSheet NewSheet()
		{
			int n = Sheets.Count + 1;
			while (FindLabel("Sheet" + n) >= 0)
				n++;
			return new CllSheet("Sheet" + n, NewSheetRows, NewSheetCols);
		}

		public int FindLabel(string label)
		{
			for (int i = 0; i < Sheets.Count; i++)
				if (Sheets[i].Label == label)
					return i;
			return -1;
		}

		public CllSheet GetSheet(int index)
		{
			return index >= 0 && index < Sheets.Count ? Sheets[index] : null;
		}

		public CllBook Clone()
		{
			CllBook b = new CllBook();
			foreach (CllSheet s in Sheets)
				b.Sheets.Add(s.Clone());
			b.CurSheet = CurSheet;
			return b;
		}
	}
}
