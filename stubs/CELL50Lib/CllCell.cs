// Stand-in for the Cell ActiveX control (CELL50Lib), written for this project; not the vendor's code.
// One cell, its format, and the row/column records of a sheet.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace CELL50Lib
{
	/// <summary>Format of one cell. Colours are 0xRRGGBB, -1 for the default.</summary>
	public sealed class CllFormat
	{
		public const string DefaultFontName = "宋体";
		public const float DefaultFontSize = 9f;

		/// <summary>The format of a cell that has none of its own. Never change it.</summary>
		public static readonly CllFormat Default = new CllFormat();

		public string FontName = DefaultFontName;
		public float FontSize = DefaultFontSize;
		public bool Bold;
		public bool Italic;
		public bool Underline;
		/// <summary>CllAlign flags.</summary>
		public int Align;
		public bool Wrap;
		public int ForeColor = -1;
		public int BackColor = -1;
		public CllBorder Left;
		public CllBorder Top;
		public CllBorder Right;
		public CllBorder Bottom;
		/// <summary>Decimals shown for a number; -1 shows it as it is (up to 10 decimals).</summary>
		public int Digits = -1;

		public CllFormat Clone()
		{
			return (CllFormat)MemberwiseClone();
		}

		public bool SameAs(CllFormat o)
		{
			return o != null && FontName == o.FontName && FontSize == o.FontSize && Bold == o.Bold
				&& Italic == o.Italic && Underline == o.Underline && Align == o.Align && Wrap == o.Wrap
				&& ForeColor == o.ForeColor && BackColor == o.BackColor && Left == o.Left && Top == o.Top
				&& Right == o.Right && Bottom == o.Bottom && Digits == o.Digits;
		}

		public CllAlign HorizontalAlign
		{
			get { return (CllAlign)Align & CllAlign.HorizontalMask; }
		}

		public CllAlign VerticalAlign
		{
			get { return (CllAlign)Align & CllAlign.VerticalMask; }
		}
	}

	/// <summary>One cell: a text or a number (no formulas), its format and an optional link.</summary>
	public sealed class CllCell
	{
		public CllDataType Type;
		public string Text;
		public double Number;
		/// <summary>Null for the default format.</summary>
		public CllFormat Format;
		public string Link;

		public void SetText(string text)
		{
			if (string.IsNullOrEmpty(text))
			{
				ClearValue();
				return;
			}
			Type = CllDataType.Text;
			Text = text;
			Number = 0;
		}

		public void SetNumber(double value)
		{
			Type = CllDataType.Number;
			Number = value;
			Text = null;
		}

		public void ClearValue()
		{
			Type = CllDataType.Empty;
			Text = null;
			Number = 0;
		}

		public CllFormat GetFormat()
		{
			return Format ?? CllFormat.Default;
		}

		public CllFormat EnsureFormat()
		{
			if (Format == null)
				Format = new CllFormat();
			return Format;
		}

		/// <summary>The text shown for the cell (and returned by GetCellString).</summary>
		public string DisplayText
		{
			get
			{
				switch (Type)
				{
					case CllDataType.Text:
						return Text;
					case CllDataType.Number:
						return FormatNumber(Number, GetFormat().Digits);
					default:
						return "";
				}
			}
		}

		/// <summary>The value as a number: the number itself, a text that reads as a number, else 0.</summary>
		public double NumberValue
		{
			get
			{
				if (Type == CllDataType.Number)
					return Number;
				if (Type == CllDataType.Text)
				{
					double d;
					string s = Text.Trim();
					if (double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out d)
						|| double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out d))
						return d;
				}
				return 0;
			}
		}

		public static string FormatNumber(double value, int digits)
		{
			if (double.IsNaN(value) || double.IsInfinity(value))
				return value.ToString(CultureInfo.CurrentCulture);
			if (digits >= 0)
				return value.ToString("F" + Math.Min(digits, 15), CultureInfo.CurrentCulture);
			return value.ToString("0.##########", CultureInfo.CurrentCulture);
		}

		public bool IsBlank
		{
			get { return Type == CllDataType.Empty && Format == null && Link == null; }
		}

		public CllCell Clone()
		{
			CllCell c = (CllCell)MemberwiseClone();
			if (Format != null)
				c.Format = Format.Clone();
			return c;
		}

		/// <summary>A cell with this cell's format and no value (for inserted rows and columns).</summary>
		public CllCell CloneFormatOnly()
		{
			if (Format == null)
				return null;
			CllCell c = new CllCell();
			c.Format = Format.Clone();
			return c;
		}
	}

	/// <summary>One row: its height in pixels, hidden flag, and one entry per column (null = blank).</summary>
	public sealed class CllRow
	{
		public int Height;
		public bool Hidden;
		public readonly List<CllCell> Cells;

		public CllRow(int height, int cols)
		{
			Height = height;
			Cells = new List<CllCell>(cols);
			for (int i = 0; i < cols; i++)
				Cells.Add(null);
		}

		public CllRow Clone(bool withValues)
		{
			CllRow r = new CllRow(Height, 0);
			r.Hidden = withValues && Hidden;
			foreach (CllCell c in Cells)
				r.Cells.Add(c == null ? null : (withValues ? c.Clone() : c.CloneFormatOnly()));
			return r;
		}
	}

	/// <summary>One column: its width in pixels and hidden flag.</summary>
	public sealed class CllCol
	{
		public int Width;
		public bool Hidden;

		public CllCol(int width)
		{
			Width = width;
		}

		public CllCol Clone()
		{
			return (CllCol)MemberwiseClone();
		}
	}

	/// <summary>A block of cells from column C1, row R1 to column C2, row R2 (inclusive).</summary>
	public struct CllArea
	{
		public int C1, R1, C2, R2;

		public CllArea(int c1, int r1, int c2, int r2)
		{
			C1 = Math.Min(c1, c2);
			C2 = Math.Max(c1, c2);
			R1 = Math.Min(r1, r2);
			R2 = Math.Max(r1, r2);
		}

		public bool Contains(int col, int row)
		{
			return col >= C1 && col <= C2 && row >= R1 && row <= R2;
		}

		public bool Intersects(CllArea o)
		{
			return o.C1 <= C2 && o.C2 >= C1 && o.R1 <= R2 && o.R2 >= R1;
		}

		public bool IsSingleCell
		{
			get { return C1 == C2 && R1 == R2; }
		}

		public override string ToString()
		{
			return C1 + "," + R1 + "," + C2 + "," + R2;
		}
	}

	/// <summary>Print settings of a sheet. Margins in millimetres; title rows 0 when unset.</summary>
	public sealed class CllPage
	{
		public string Paper = "A4";
		public bool Landscape;
		public int MarginLeft = 20;
		public int MarginTop = 20;
		public int MarginRight = 20;
		public int MarginBottom = 20;
		/// <summary>Rows printed at the top of every page.</summary>
		public int TopTitle1, TopTitle2;
		/// <summary>Rows printed at the bottom of every page.</summary>
		public int BottomTitle1, BottomTitle2;

		public CllPage Clone()
		{
			return (CllPage)MemberwiseClone();
		}

		/// <summary>Paper width and height in millimetres, after the orientation.</summary>
		public void GetPaperSize(out int width, out int height)
		{
			switch ((Paper ?? "").ToUpperInvariant())
			{
				case "A3": width = 297; height = 420; break;
				case "B5": width = 182; height = 257; break;
				case "LETTER": width = 216; height = 279; break;
				default: width = 210; height = 297; break;
			}
			if (Landscape)
			{
				int t = width;
				width = height;
				height = t;
			}
		}
	}
}
