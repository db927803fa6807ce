// Stand-in for the Cell ActiveX control (AxCELL50Lib), written for this project; not the vendor's code.
// ExportExcelFile: writes every sheet of the workbook to .xls (HSSF) or .xlsx (XSSF) through NPOI.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using CELL50Lib;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;

namespace AxCELL50Lib
{
	/// <summary>
	/// Writes a whole CllBook to one Excel file through NPOI: the workbook is XSSF when the path
	/// ends in ".xlsx" (in any letter case) and HSSF otherwise, and FileMode.Create overwrites an
	/// existing file. Each book sheet becomes one Excel sheet, whose name has the characters Excel
	/// rejects replaced by "_", is cut to 31 characters and gets a "(2)", "(3)" suffix until no
	/// earlier name matches it, ignoring case. The 1-based rows, columns and merges shift to
	/// 0-based, and the Styles cache gives every cell with an equal format key the same style and
	/// font, so repeated formats do not add new style records.
	/// </summary>
	internal static class ExcelExport
	{
		public static void Write(CllBook book, string path)
		{
			bool xlsx = string.Equals(Path.GetExtension(path), ".xlsx", StringComparison.OrdinalIgnoreCase);
			IWorkbook wb = xlsx ? (IWorkbook)new XSSFWorkbook() : new HSSFWorkbook();
			Styles styles = new Styles(wb);
			HashSet<string> names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
			foreach (CllSheet s in book.Sheets)
				WriteSheet(wb, styles, s, UniqueName(s.Label, names));
			if (book.CurSheet >= 0 && book.CurSheet < book.Sheets.Count)
				wb.SetActiveSheet(book.CurSheet);
			using (FileStream fs = new FileStream(path, FileMode.Create, FileAccess.Write))
				wb.Write(fs);
		}

		private static string UniqueName(string label, HashSet<string> used)
		{
			string name = (label ?? "").Trim();
			foreach (char ch in new[] { '\\', '/', '?', '*', '[', ']', ':' })
				name = name.Replace(ch, '_');
			if (name.Length == 0)
				name = "Sheet" + (used.Count + 1);
			if (name.Length > 31)
				name = name.Substring(0, 31);
			string baseName = name;
			for (int n = 2; used.Contains(name); n++)
			{
				string suffix = "(" + n + ")";
				name = (baseName.Length + suffix.Length > 31 ? baseName.Substring(0, 31 - suffix.Length) : baseName) + suffix;
			}
			used.Add(name);
			return name;
		}

		// Sheet row r / column c (from 1) go to Excel row r-1 / column c-1.
		private static void WriteSheet(IWorkbook wb, Styles styles, CllSheet s, string name)
		{
			ISheet sh = wb.CreateSheet(name);
			for (int c = 1; c < s.ColCount; c++)
			{
				sh.SetColumnWidth(c - 1, Math.Min(255 * 256, (int)Math.Round(s.Cols[c].Width * 256 / 7.0)));
				if (s.Cols[c].Hidden)
					sh.SetColumnHidden(c - 1, true);
			}
			for (int r = 1; r < s.RowCount; r++)
			{
				CllRow src = s.Rows[r];
				IRow row = sh.CreateRow(r - 1);
				row.HeightInPoints = src.Height * 0.75f;
				if (src.Hidden)
					row.ZeroHeight = true;
				for (int c = 1; c < s.ColCount; c++)
				{
					CllCell cell = src.Cells[c];
					if (cell == null)
						continue;
					ICell x = row.CreateCell(c - 1);
					if (cell.Type == CllDataType.Number)
						x.SetCellValue(cell.Number);
					else if (cell.Type == CllDataType.Text)
						x.SetCellValue(cell.Text);
					if (cell.Format != null)
						x.CellStyle = styles.Get(cell.Format);
				}
			}
			foreach (CllArea m in s.Merges)
				sh.AddMergedRegion(new CellRangeAddress(m.R1 - 1, m.R2 - 1, m.C1 - 1, m.C2 - 1));

			CllPage p = s.Page;
			sh.PrintSetup.Landscape = p.Landscape;
			switch ((p.Paper ?? "").ToUpperInvariant())
			{
				case "A3": sh.PrintSetup.PaperSize = (short)PaperSize.A3; break;
				case "B5": sh.PrintSetup.PaperSize = (short)PaperSize.B5; break;
				case "LETTER": sh.PrintSetup.PaperSize = 1; break;
				default: sh.PrintSetup.PaperSize = (short)PaperSize.A4; break;
			}
			sh.SetMargin(MarginType.LeftMargin, p.MarginLeft / 25.4);
			sh.SetMargin(MarginType.TopMargin, p.MarginTop / 25.4);
			sh.SetMargin(MarginType.RightMargin, p.MarginRight / 25.4);
			sh.SetMargin(MarginType.BottomMargin, p.MarginBottom / 25.4);
			if (p.TopTitle1 > 0 && p.TopTitle2 >= p.TopTitle1)
				sh.RepeatingRows = new CellRangeAddress(p.TopTitle1 - 1, p.TopTitle2 - 1, -1, -1);
			sh.DisplayGridlines = true;
			sh.IsPrintGridlines = false;
		}

		/// <summary>One cell style per distinct format (the .xls format allows about 4000).</summary>
		private sealed class Styles
		{
			private readonly IWorkbook _wb;
			private readonly Dictionary<string, ICellStyle> _styles = new Dictionary<string, ICellStyle>();
			private readonly Dictionary<string, IFont> _fonts = new Dictionary<string, IFont>();

			public Styles(IWorkbook wb)
			{
				_wb = wb;
			}

			private static string Key(CllFormat f)
			{
				return string.Join("|", f.FontName, f.FontSize.ToString(CultureInfo.InvariantCulture), f.Bold, f.Italic,
					f.Underline, f.Align, f.Wrap, f.ForeColor, f.BackColor, (int)f.Left, (int)f.Top, (int)f.Right,
					(int)f.Bottom, f.Digits);
			}

			public ICellStyle Get(CllFormat f)
			{
				string key = Key(f);
				ICellStyle st;
				if (_styles.TryGetValue(key, out st))
					return st;
				st = _wb.CreateCellStyle();
				st.SetFont(Font(f));
				CllAlign h = f.HorizontalAlign;
				st.Alignment = (h & CllAlign.Center) != 0 ? HorizontalAlignment.Center
					: (h & CllAlign.Right) != 0 ? HorizontalAlignment.Right
					: (h & CllAlign.Left) != 0 ? HorizontalAlignment.Left : HorizontalAlignment.General;
				CllAlign v = f.VerticalAlign;
				st.VerticalAlignment = (v & CllAlign.Top) != 0 ? VerticalAlignment.Top
					: (v & CllAlign.Bottom) != 0 ? VerticalAlignment.Bottom : VerticalAlignment.Center;
				st.WrapText = f.Wrap;
				st.BorderLeft = Border(f.Left);
				st.BorderTop = Border(f.Top);
				st.BorderRight = Border(f.Right);
				st.BorderBottom = Border(f.Bottom);
				if (f.BackColor >= 0)
				{
					st.FillPattern = FillPattern.SolidForeground;
					XSSFCellStyle xs = st as XSSFCellStyle;
					if (xs != null)
						xs.SetFillForegroundColor(new XSSFColor(Rgb(f.BackColor)));
					else
						st.FillForegroundColor = Indexed(f.BackColor);
				}
				if (f.Digits >= 0)
					st.DataFormat = _wb.CreateDataFormat().GetFormat(f.Digits == 0 ? "0" : "0." + new string('0', Math.Min(f.Digits, 15)));
				_styles[key] = st;
				return st;
			}

			private IFont Font(CllFormat f)
			{
				string key = string.Join("|", f.FontName, f.FontSize.ToString(CultureInfo.InvariantCulture), f.Bold, f.Italic, f.Underline, f.ForeColor);
				IFont font;
				if (_fonts.TryGetValue(key, out font))
					return font;
				font = _wb.CreateFont();
				font.FontName = f.FontName;
				font.FontHeightInPoints = f.FontSize;
				font.IsBold = f.Bold;
				font.IsItalic = f.Italic;
				font.Underline = f.Underline ? FontUnderlineType.Single : FontUnderlineType.None;
				if (f.ForeColor >= 0)
				{
					XSSFFont xf = font as XSSFFont;
					if (xf != null)
						xf.SetColor(new XSSFColor(Rgb(f.ForeColor)));
					else
						font.Color = Indexed(f.ForeColor);
				}
				_fonts[key] = font;
				return font;
			}

			private short Indexed(int rgb)
			{
				byte[] b = Rgb(rgb);
				HSSFPalette pal = ((HSSFWorkbook)_wb).GetCustomPalette();
				NPOI.HSSF.Util.HSSFColor c = pal.FindSimilarColor(b[0], b[1], b[2]);
				return c == null ? NPOI.HSSF.Util.HSSFColor.Black.Index : c.Indexed;
			}

			private static byte[] Rgb(int rgb)
			{
				return new byte[] { (byte)((rgb >> 16) & 0xFF), (byte)((rgb >> 8) & 0xFF), (byte)(rgb & 0xFF) };
			}

			private static BorderStyle Border(CllBorder b)
			{
				switch (b)
				{
					case CllBorder.Thin: return BorderStyle.Thin;
					case CllBorder.Thick: return BorderStyle.Medium;
					case CllBorder.Dashed: return BorderStyle.Dashed;
					default: return BorderStyle.None;
				}
			}
		}
	}
}
