// Stand-in for the Cell ActiveX control (AxCELL50Lib), written for this project; not the vendor's code.
// Draws the cells of a sheet (backgrounds, grid lines, merged cells, text, borders) on the screen and
// on preview pages.
using System;
using System.Collections.Generic;
using System.Drawing;
using CELL50Lib;

namespace AxCELL50Lib
{
	/// <summary>A row or column as laid out: its index, position and size in pixels.</summary>
	internal struct Band
	{
		public int Index;
		public int Pos;
		public int Size;

		public Band(int index, int pos, int size)
		{
			Index = index;
			Pos = pos;
			Size = size;
		}
	}

	internal static class SheetPainter
	{
		private static readonly Dictionary<string, Font> Fonts = new Dictionary<string, Font>();
		private static readonly Color GridColor = Color.FromArgb(208, 215, 229);

		public static Font GetFont(CllFormat f)
		{
			FontStyle style = FontStyle.Regular;
			if (f.Bold) style |= FontStyle.Bold;
			if (f.Italic) style |= FontStyle.Italic;
			if (f.Underline) style |= FontStyle.Underline;
			float size = f.FontSize > 0 ? f.FontSize : CllFormat.DefaultFontSize;
			string key = f.FontName + "|" + size + "|" + (int)style;
			Font font;
			if (!Fonts.TryGetValue(key, out font))
			{
				try
				{
					font = new Font(string.IsNullOrEmpty(f.FontName) ? CllFormat.DefaultFontName : f.FontName, size, style);
				}
				catch (ArgumentException)
				{
					font = new Font(FontFamily.GenericSansSerif, size, style);
				}
				Fonts[key] = font;
			}
			return font;
		}

		public static Color ToColor(int rgb, Color dflt)
		{
			return rgb < 0 ? dflt : Color.FromArgb((rgb >> 16) & 0xFF, (rgb >> 8) & 0xFF, rgb & 0xFF);
		}

		public static StringFormat GetStringFormat(CllFormat f, bool isNumber)
		{
			StringFormat sf = new StringFormat(StringFormatFlags.NoClip);
			CllAlign h = f.HorizontalAlign;
			if ((h & CllAlign.Center) != 0)
				sf.Alignment = StringAlignment.Center;
			else if ((h & CllAlign.Right) != 0)
				sf.Alignment = StringAlignment.Far;
			else if ((h & CllAlign.Left) != 0)
				sf.Alignment = StringAlignment.Near;
			else
				sf.Alignment = isNumber ? StringAlignment.Far : StringAlignment.Near;
			CllAlign v = f.VerticalAlign;
			if ((v & CllAlign.Top) != 0)
				sf.LineAlignment = StringAlignment.Near;
			else if ((v & CllAlign.Bottom) != 0)
				sf.LineAlignment = StringAlignment.Far;
			else
				sf.LineAlignment = StringAlignment.Center;
			if (!f.Wrap)
				sf.FormatFlags |= StringFormatFlags.NoWrap;
			sf.Trimming = StringTrimming.None;
			return sf;
		}

		/// <summary>Paints the cells of the given rows and columns. grid draws the light grid lines of
		/// the screen; borders and text are drawn in both cases.</summary>
		public static void Paint(Graphics g, CllSheet s, List<Band> rows, List<Band> cols, bool grid)
		{
			if (rows.Count == 0 || cols.Count == 0)
				return;
			Dictionary<int, Band> rowOf = new Dictionary<int, Band>();
			Dictionary<int, Band> colOf = new Dictionary<int, Band>();
			foreach (Band b in rows) rowOf[b.Index] = b;
			foreach (Band b in cols) colOf[b.Index] = b;

			// The merges in view, and for every cell they cover, the merge it belongs to.
			Dictionary<long, CllArea> covered = new Dictionary<long, CllArea>();
			List<CllArea> merges = new List<CllArea>();
			foreach (CllArea m in s.Merges)
			{
				bool any = false;
				foreach (Band rb in rows)
				{
					if (rb.Index < m.R1 || rb.Index > m.R2)
						continue;
					foreach (Band cb in cols)
						if (cb.Index >= m.C1 && cb.Index <= m.C2)
						{
							covered[Key(cb.Index, rb.Index)] = m;
							any = true;
						}
				}
				if (any)
					merges.Add(m);
			}

			using (Pen gridPen = new Pen(GridColor))
			{
				// Single cells.
				foreach (Band rb in rows)
					foreach (Band cb in cols)
					{
						if (covered.ContainsKey(Key(cb.Index, rb.Index)))
							continue;
						Rectangle rc = new Rectangle(cb.Pos, rb.Pos, cb.Size, rb.Size);
						CllCell cell = s.GetCell(cb.Index, rb.Index);
						PaintCell(g, cell, rc, grid ? gridPen : null);
					}
				// Merged cells, drawn as one over the part in view.
				foreach (CllArea m in merges)
					PaintCell(g, s.GetCell(m.C1, m.R1), AreaRect(m, rows, cols), grid ? gridPen : null);
			}

			// Borders, edge by edge; inside a merge only its outer edges count.
			foreach (Band rb in rows)
				foreach (Band cb in cols)
				{
					CllCell cell = s.GetCell(cb.Index, rb.Index);
					if (cell == null || cell.Format == null)
						continue;
					CllFormat f = cell.Format;
					if (f.Left == CllBorder.None && f.Top == CllBorder.None && f.Right == CllBorder.None && f.Bottom == CllBorder.None)
						continue;
					CllArea m;
					if (!covered.TryGetValue(Key(cb.Index, rb.Index), out m))
						m = new CllArea(cb.Index, rb.Index, cb.Index, rb.Index);
					int x1 = cb.Pos - 1, y1 = rb.Pos - 1, x2 = cb.Pos + cb.Size - 1, y2 = rb.Pos + rb.Size - 1;
					if (cb.Index == m.C1) Line(g, f.Left, x1, y1, x1, y2);
					if (rb.Index == m.R1) Line(g, f.Top, x1, y1, x2, y1);
					if (cb.Index == m.C2) Line(g, f.Right, x2, y1, x2, y2);
					if (rb.Index == m.R2) Line(g, f.Bottom, x1, y2, x2, y2);
				}
		}

		/// <summary>The rectangle the part of the area in view covers; empty when none of it is.</summary>
		public static Rectangle AreaRect(CllArea a, List<Band> rows, List<Band> cols)
		{
			Rectangle rc = Rectangle.Empty;
			foreach (Band rb in rows)
			{
				if (rb.Index < a.R1 || rb.Index > a.R2)
					continue;
				foreach (Band cb in cols)
					if (cb.Index >= a.C1 && cb.Index <= a.C2)
					{
						Rectangle one = new Rectangle(cb.Pos, rb.Pos, cb.Size, rb.Size);
						rc = rc.IsEmpty ? one : Rectangle.Union(rc, one);
					}
			}
			return rc;
		}

		private static long Key(int col, int row)
		{
			return ((long)row << 32) | (uint)col;
		}

		private static void Line(Graphics g, CllBorder b, int x1, int y1, int x2, int y2)
		{
			if (b == CllBorder.None)
				return;
			using (Pen p = new Pen(Color.Black, b == CllBorder.Thick ? 2f : 1f))
			{
				if (b == CllBorder.Dashed)
					p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
				g.DrawLine(p, x1, y1, x2, y2);
			}
		}

		private static void PaintCell(Graphics g, CllCell cell, Rectangle rc, Pen gridPen)
		{
			CllFormat f = cell == null ? CllFormat.Default : cell.GetFormat();
			if (f.BackColor >= 0)
				using (SolidBrush b = new SolidBrush(ToColor(f.BackColor, Color.White)))
					g.FillRectangle(b, rc);
			else
				g.FillRectangle(Brushes.White, rc);
			if (gridPen != null)
			{
				g.DrawLine(gridPen, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1);
				g.DrawLine(gridPen, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1);
			}
			if (cell == null || cell.Type == CllDataType.Empty)
				return;
			string text = cell.DisplayText;
			if (text.Length == 0)
				return;
			CllFormat use = f;
			Color color = ToColor(f.ForeColor, Color.Black);
			if (cell.Link != null && f.ForeColor < 0)
			{
				use = f.Clone();
				use.Underline = true;
				color = Color.Blue;
			}
			Rectangle textRc = Rectangle.Inflate(rc, -2, -1);
			if (textRc.Width <= 0 || textRc.Height <= 0)
				return;
			Region old = g.Clip;
			g.SetClip(rc, System.Drawing.Drawing2D.CombineMode.Intersect);
			using (StringFormat sf = GetStringFormat(use, cell.Type == CllDataType.Number))
			using (SolidBrush brush = new SolidBrush(color))
				g.DrawString(text, GetFont(use), brush, textRc, sf);
			g.Clip = old;
		}

		/// <summary>Width and height in pixels the cell's text needs (wrapped at maxWidth when the
		/// cell wraps), padding included. g is any graphics of screen resolution.</summary>
		public static Size Measure(Graphics g, CllCell cell, int maxWidth)
		{
			if (cell == null || cell.Type == CllDataType.Empty)
				return Size.Empty;
			CllFormat f = cell.GetFormat();
			using (StringFormat sf = GetStringFormat(f, cell.Type == CllDataType.Number))
			{
				SizeF sz = f.Wrap
					? g.MeasureString(cell.DisplayText, GetFont(f), Math.Max(maxWidth - 4, 1), sf)
					: g.MeasureString(cell.DisplayText, GetFont(f), new PointF(0, 0), sf);
				return new Size((int)Math.Ceiling(sz.Width) + 6, (int)Math.Ceiling(sz.Height) + 4);
			}
		}
	}
}
