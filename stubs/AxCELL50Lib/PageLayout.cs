// Stand-in for the Cell ActiveX control (AxCELL50Lib), written for this project; not the vendor's code.
// Splits a sheet into printed pages by its page settings (paper, orientation, margins, title rows),
// for PrintGetPages and the preview. Nothing is sent to a printer.
using System;
using System.Collections.Generic;
using System.Drawing;
using CELL50Lib;

namespace AxCELL50Lib
{
	internal sealed class PrintPage
	{
		public readonly List<int> Rows = new List<int>();
		public readonly List<int> Cols = new List<int>();
	}

	internal static class PageLayout
	{
		public static int MmToPx(int mm)
		{
			return (int)Math.Round(mm * 96 / 25.4);
		}

		private static List<int> TitleRows(CllSheet s, int first, int last)
		{
			List<int> list = new List<int>();
			if (first <= 0 || last < first)
				return list;
			for (int r = first; r <= last && r < s.RowCount; r++)
				if (!s.Rows[r].Hidden)
					list.Add(r);
			return list;
		}

		private static int Height(CllSheet s, List<int> rows)
		{
			int h = 0;
			foreach (int r in rows)
				h += s.Rows[r].Height;
			return h;
		}

		// Greedy split of sizes into groups that fit in room (at least one item a group).
		private static List<List<int>> Split(List<int> items, Func<int, int> size, int room)
		{
			List<List<int>> groups = new List<List<int>>();
			List<int> cur = new List<int>();
			int used = 0;
			foreach (int i in items)
			{
				int sz = size(i);
				if (cur.Count > 0 && used + sz > room)
				{
					groups.Add(cur);
					cur = new List<int>();
					used = 0;
				}
				cur.Add(i);
				used += sz;
			}
			if (cur.Count > 0)
				groups.Add(cur);
			return groups;
		}

		/// <summary>The pages of a sheet, down first and then across.</summary>
		public static List<PrintPage> Paginate(CllSheet s)
		{
			CllPage p = s.Page;
			int pw, ph;
			p.GetPaperSize(out pw, out ph);
			int width = Math.Max(MmToPx(pw - p.MarginLeft - p.MarginRight), 1);
			int height = Math.Max(MmToPx(ph - p.MarginTop - p.MarginBottom), 1);

			List<int> top = TitleRows(s, p.TopTitle1, p.TopTitle2);
			List<int> bottom = TitleRows(s, p.BottomTitle1, p.BottomTitle2);
			List<int> body = new List<int>();
			for (int r = 1; r < s.RowCount; r++)
				if (!s.Rows[r].Hidden && !top.Contains(r) && !bottom.Contains(r))
					body.Add(r);
			List<int> cols = new List<int>();
			for (int c = 1; c < s.ColCount; c++)
				if (!s.Cols[c].Hidden)
					cols.Add(c);

			List<PrintPage> pages = new List<PrintPage>();
			if (cols.Count == 0 || (body.Count == 0 && top.Count == 0 && bottom.Count == 0))
				return pages;
			int room = Math.Max(height - Height(s, top) - Height(s, bottom), 1);
			List<List<int>> rowGroups = Split(body, r => s.Rows[r].Height, room);
			if (rowGroups.Count == 0)
				rowGroups.Add(new List<int>());
			List<List<int>> colGroups = Split(cols, c => s.Cols[c].Width, width);
			foreach (List<int> cg in colGroups)
				foreach (List<int> rg in rowGroups)
				{
					PrintPage page = new PrintPage();
					page.Rows.AddRange(top);
					page.Rows.AddRange(rg);
					page.Rows.AddRange(bottom);
					page.Cols.AddRange(cg);
					pages.Add(page);
				}
			return pages;
		}

		/// <summary>One page drawn on a white bitmap of the paper's size at screen resolution.</summary>
		public static Bitmap Render(CllSheet s, PrintPage page)
		{
			int pw, ph;
			s.Page.GetPaperSize(out pw, out ph);
			Bitmap bmp = new Bitmap(MmToPx(pw), MmToPx(ph));
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.Clear(Color.White);
				List<Band> rows = new List<Band>();
				int y = MmToPx(s.Page.MarginTop);
				foreach (int r in page.Rows)
				{
					rows.Add(new Band(r, y, s.Rows[r].Height));
					y += s.Rows[r].Height;
				}
				List<Band> cols = new List<Band>();
				int x = MmToPx(s.Page.MarginLeft);
				foreach (int c in page.Cols)
				{
					cols.Add(new Band(c, x, s.Cols[c].Width));
					x += s.Cols[c].Width;
				}
				SheetPainter.Paint(g, s, rows, cols, false);
			}
			return bmp;
		}
	}
}
