// Stand-in for the Cell ActiveX control (CELL50Lib), written for this project; not the vendor's code.
// The .cll file format of this stand-in (not the vendor's format): UTF-8 XML, optionally gzip-compressed.
//
//   <cll version="1">
//     <sheet label="Sheet1" rows="31" cols="11" rowheight="20" colwidth="72" fixedrows="0,0" fixedcols="0,0">
//       <page paper="A4" landscape="0" margins="20,20,20,20" toptitle="0,0" bottomtitle="0,0"/>
//       <col c="2" width="120" hidden="1"/>
//       <row r="3" height="30" hidden="1"/>
//       <c c="1" r="1" t="s" font="宋体" size="16" bold="1" align="36">title</c>
//       <c c="3" r="5" t="n" digits="2">12.5</c>
//       <merge area="1,1,6,1"/>
//     </sheet>
//   </cll>
//
// rows/cols count the heading row/column 0, so data cells run from 1 to rows-1 / cols-1.
// rowheight/colwidth (pixels) are the sizes of rows/columns that have no <row>/<col> element.
// <c>: c = column, r = row; t = "s" text or "n" number (invariant culture), absent = format only.
// Cell attributes, all optional: font, size (points), bold, italic, underline, wrap (0/1), align
// (CllAlign flags: 1 left, 2 right, 4 centre, 8 top, 16 bottom, 32 middle), color and bg (#RRGGBB),
// border (left,top,right,bottom: 0 none, 1 thin, 2 thick, 3 dashed), digits (decimals shown), link.
// merge area = col1,row1,col2,row2. page: paper A4/A3/B5/Letter, margins in mm left,top,right,bottom,
// toptitle/bottomtitle = first,last row printed on every page (0,0 = none).
using System;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;

namespace CELL50Lib
{
	/// <summary>Thrown when a file is not a .cll file of this format.</summary>
	public class CllFormatException : Exception
	{
		public CllFormatException(string message) : base(message)
		{
		}

		public CllFormatException(string message, Exception inner) : base(message, inner)
		{
		}
	}

	public static class CllFile
	{
		private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

		#region reading

		public static CllBook Load(string path)
		{
			using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
				return Load(fs);
		}

		public static CllBook Load(Stream stream)
		{
			MemoryStream ms = new MemoryStream();
			stream.CopyTo(ms);
			ms.Position = 0;
			Stream input = ms;
			if (ms.Length >= 2 && ms.GetBuffer()[0] == 0x1F && ms.GetBuffer()[1] == 0x8B)
				input = new GZipStream(ms, CompressionMode.Decompress);
			XmlDocument doc = new XmlDocument();
			doc.PreserveWhitespace = true;
			try
			{
				doc.Load(input);
			}
			catch (XmlException ex)
			{
				throw new CllFormatException("not a .cll file: " + ex.Message, ex);
			}
			catch (InvalidDataException ex)
			{
				throw new CllFormatException("not a .cll file: " + ex.Message, ex);
			}
			XmlElement root = doc.DocumentElement;
			if (root == null || root.Name != "cll")
				throw new CllFormatException("not a .cll file: the root element is not <cll>");

			CllBook book = new CllBook();
			foreach (XmlNode n in root.ChildNodes)
			{
				XmlElement e = n as XmlElement;
				if (e != null && e.Name == "sheet")
					book.Sheets.Add(ReadSheet(e));
			}
			if (book.Sheets.Count == 0)
				throw new CllFormatException("the .cll file holds no sheet");
			return book;
		}

		private static CllSheet ReadSheet(XmlElement e)
		{
			int rows = Int(e, "rows", CllBook.NewSheetRows);
			int cols = Int(e, "cols", CllBook.NewSheetCols);
			CllSheet s = new CllSheet(e.GetAttribute("label"), rows, cols);
			int rowHeight = Int(e, "rowheight", CllSheet.DefaultRowHeight);
			int colWidth = Int(e, "colwidth", CllSheet.DefaultColWidth);
			foreach (CllRow r in s.Rows)
				r.Height = rowHeight;
			foreach (CllCol c in s.Cols)
				c.Width = colWidth;
			Pair(e, "fixedrows", out s.FixedRow1, out s.FixedRow2);
			Pair(e, "fixedcols", out s.FixedCol1, out s.FixedCol2);

			foreach (XmlNode n in e.ChildNodes)
			{
				XmlElement x = n as XmlElement;
				if (x == null)
					continue;
				switch (x.Name)
				{
					case "page":
						ReadPage(x, s.Page);
						break;
					case "col":
						{
							int c = Int(x, "c", -1);
							if (c >= 0 && c < s.ColCount)
							{
								s.Cols[c].Width = Int(x, "width", colWidth);
								s.Cols[c].Hidden = Int(x, "hidden", 0) != 0;
							}
						}
						break;
					case "row":
						{
							int r = Int(x, "r", -1);
							if (r >= 0 && r < s.RowCount)
							{
								s.Rows[r].Height = Int(x, "height", rowHeight);
								s.Rows[r].Hidden = Int(x, "hidden", 0) != 0;
							}
						}
						break;
					case "c":
						ReadCell(x, s);
						break;
					case "merge":
						{
							int[] a = Ints(x.GetAttribute("area"), 4);
							if (a != null)
								s.Merge(new CllArea(a[0], a[1], a[2], a[3]));
						}
						break;
				}
			}
			return s;
		}

		private static void ReadPage(XmlElement x, CllPage p)
		{
			if (x.HasAttribute("paper"))
				p.Paper = x.GetAttribute("paper");
			p.Landscape = Int(x, "landscape", 0) != 0;
			int[] m = Ints(x.GetAttribute("margins"), 4);
			if (m != null)
			{
				p.MarginLeft = m[0];
				p.MarginTop = m[1];
				p.MarginRight = m[2];
				p.MarginBottom = m[3];
			}
			Pair(x, "toptitle", out p.TopTitle1, out p.TopTitle2);
			Pair(x, "bottomtitle", out p.BottomTitle1, out p.BottomTitle2);
		}

		private static void ReadCell(XmlElement x, CllSheet s)
		{
			CllCell cell = s.EnsureCell(Int(x, "c", -1), Int(x, "r", -1));
			if (cell == null)
				return;
			string t = x.GetAttribute("t");
			string text = x.InnerText;
			if (t == "s")
				cell.SetText(text);
			else if (t == "n")
			{
				double d;
				if (double.TryParse(text.Trim(), NumberStyles.Float, Inv, out d))
					cell.SetNumber(d);
				else
					cell.SetText(text);
			}
			if (x.HasAttribute("link"))
				cell.Link = x.GetAttribute("link");

			CllFormat f = new CllFormat();
			if (x.HasAttribute("font")) f.FontName = x.GetAttribute("font");
			if (x.HasAttribute("size"))
			{
				float size;
				if (float.TryParse(x.GetAttribute("size"), NumberStyles.Float, Inv, out size) && size > 0)
					f.FontSize = size;
			}
			f.Bold = Int(x, "bold", 0) != 0;
			f.Italic = Int(x, "italic", 0) != 0;
			f.Underline = Int(x, "underline", 0) != 0;
			f.Wrap = Int(x, "wrap", 0) != 0;
			f.Align = Int(x, "align", 0);
			f.ForeColor = Color(x.GetAttribute("color"));
			f.BackColor = Color(x.GetAttribute("bg"));
			int[] b = Ints(x.GetAttribute("border"), 4);
			if (b != null)
			{
				f.Left = (CllBorder)b[0];
				f.Top = (CllBorder)b[1];
				f.Right = (CllBorder)b[2];
				f.Bottom = (CllBorder)b[3];
			}
			f.Digits = Int(x, "digits", -1);
			if (!f.SameAs(CllFormat.Default))
				cell.Format = f;
			if (cell.IsBlank)
				s.Rows[Int(x, "r", -1)].Cells[Int(x, "c", -1)] = null;
		}

		private static int Int(XmlElement e, string name, int dflt)
		{
			int v;
			string s = e.GetAttribute(name);
			return s.Length > 0 && int.TryParse(s.Trim(), NumberStyles.Integer, Inv, out v) ? v : dflt;
		}

		private static int[] Ints(string s, int count)
		{
			if (string.IsNullOrEmpty(s))
				return null;
			string[] parts = s.Split(',');
			if (parts.Length != count)
				return null;
			int[] a = new int[count];
			for (int i = 0; i < count; i++)
				if (!int.TryParse(parts[i].Trim(), NumberStyles.Integer, Inv, out a[i]))
					return null;
			return a;
		}

		private static void Pair(XmlElement e, string name, out int a, out int b)
		{
			int[] v = Ints(e.GetAttribute(name), 2);
			a = v == null ? 0 : v[0];
			b = v == null ? 0 : v[1];
		}

		private static int Color(string s)
		{
			int v;
			if (s != null && s.Length == 7 && s[0] == '#'
				&& int.TryParse(s.Substring(1), NumberStyles.HexNumber, Inv, out v))
				return v;
			return -1;
		}

		#endregion

		#region writing

		public static void Save(CllBook book, string path)
		{
			using (FileStream fs = new FileStream(path, FileMode.Create, FileAccess.Write))
				Save(book, fs);
		}

		public static void Save(CllBook book, Stream stream)
		{
			XmlWriterSettings set = new XmlWriterSettings();
			set.Encoding = new UTF8Encoding(false);
			set.Indent = true;
			set.IndentChars = " ";
			set.NewLineHandling = NewLineHandling.Entitize;
			using (XmlWriter w = XmlWriter.Create(stream, set))
			{
				w.WriteStartDocument();
				w.WriteStartElement("cll");
				w.WriteAttributeString("version", "1");
				foreach (CllSheet s in book.Sheets)
					WriteSheet(w, s);
				w.WriteEndElement();
				w.WriteEndDocument();
			}
		}

		private static void WriteSheet(XmlWriter w, CllSheet s)
		{
			w.WriteStartElement("sheet");
			w.WriteAttributeString("label", s.Label ?? "");
			w.WriteAttributeString("rows", s.RowCount.ToString(Inv));
			w.WriteAttributeString("cols", s.ColCount.ToString(Inv));
			w.WriteAttributeString("rowheight", CllSheet.DefaultRowHeight.ToString(Inv));
			w.WriteAttributeString("colwidth", CllSheet.DefaultColWidth.ToString(Inv));
			w.WriteAttributeString("fixedrows", s.FixedRow1.ToString(Inv) + "," + s.FixedRow2.ToString(Inv));
			w.WriteAttributeString("fixedcols", s.FixedCol1.ToString(Inv) + "," + s.FixedCol2.ToString(Inv));

			CllPage p = s.Page;
			w.WriteStartElement("page");
			w.WriteAttributeString("paper", p.Paper ?? "A4");
			w.WriteAttributeString("landscape", p.Landscape ? "1" : "0");
			w.WriteAttributeString("margins", string.Format(Inv, "{0},{1},{2},{3}", p.MarginLeft, p.MarginTop, p.MarginRight, p.MarginBottom));
			w.WriteAttributeString("toptitle", string.Format(Inv, "{0},{1}", p.TopTitle1, p.TopTitle2));
			w.WriteAttributeString("bottomtitle", string.Format(Inv, "{0},{1}", p.BottomTitle1, p.BottomTitle2));
			w.WriteEndElement();

			for (int c = 0; c < s.ColCount; c++)
			{
				CllCol col = s.Cols[c];
				if (col.Width == CllSheet.DefaultColWidth && !col.Hidden)
					continue;
				w.WriteStartElement("col");
				w.WriteAttributeString("c", c.ToString(Inv));
				w.WriteAttributeString("width", col.Width.ToString(Inv));
				if (col.Hidden)
					w.WriteAttributeString("hidden", "1");
				w.WriteEndElement();
			}
			for (int r = 0; r < s.RowCount; r++)
			{
				CllRow row = s.Rows[r];
				if (row.Height == CllSheet.DefaultRowHeight && !row.Hidden)
					continue;
				w.WriteStartElement("row");
				w.WriteAttributeString("r", r.ToString(Inv));
				w.WriteAttributeString("height", row.Height.ToString(Inv));
				if (row.Hidden)
					w.WriteAttributeString("hidden", "1");
				w.WriteEndElement();
			}
			for (int r = 1; r < s.RowCount; r++)
				for (int c = 1; c < s.ColCount; c++)
				{
					CllCell cell = s.Rows[r].Cells[c];
					if (cell != null && !cell.IsBlank)
						WriteCell(w, c, r, cell);
				}
			foreach (CllArea m in s.Merges)
			{
				w.WriteStartElement("merge");
				w.WriteAttributeString("area", string.Format(Inv, "{0},{1},{2},{3}", m.C1, m.R1, m.C2, m.R2));
				w.WriteEndElement();
			}
			w.WriteEndElement();
		}

		private static void WriteCell(XmlWriter w, int c, int r, CllCell cell)
		{
			w.WriteStartElement("c");
			w.WriteAttributeString("c", c.ToString(Inv));
			w.WriteAttributeString("r", r.ToString(Inv));
			if (cell.Type == CllDataType.Text)
				w.WriteAttributeString("t", "s");
			else if (cell.Type == CllDataType.Number)
				w.WriteAttributeString("t", "n");
			CllFormat f = cell.Format;
			CllFormat d = CllFormat.Default;
			if (f != null)
			{
				if (f.FontName != d.FontName) w.WriteAttributeString("font", f.FontName ?? "");
				if (f.FontSize != d.FontSize) w.WriteAttributeString("size", f.FontSize.ToString("R", Inv));
				if (f.Bold) w.WriteAttributeString("bold", "1");
				if (f.Italic) w.WriteAttributeString("italic", "1");
				if (f.Underline) w.WriteAttributeString("underline", "1");
				if (f.Wrap) w.WriteAttributeString("wrap", "1");
				if (f.Align != 0) w.WriteAttributeString("align", f.Align.ToString(Inv));
				if (f.ForeColor >= 0) w.WriteAttributeString("color", "#" + f.ForeColor.ToString("X6", Inv));
				if (f.BackColor >= 0) w.WriteAttributeString("bg", "#" + f.BackColor.ToString("X6", Inv));
				if (f.Left != 0 || f.Top != 0 || f.Right != 0 || f.Bottom != 0)
					w.WriteAttributeString("border", string.Format(Inv, "{0},{1},{2},{3}", (int)f.Left, (int)f.Top, (int)f.Right, (int)f.Bottom));
				if (f.Digits >= 0) w.WriteAttributeString("digits", f.Digits.ToString(Inv));
			}
			if (cell.Link != null)
				w.WriteAttributeString("link", cell.Link);
			if (cell.Type == CllDataType.Text)
				w.WriteString(cell.Text);
			else if (cell.Type == CllDataType.Number)
				w.WriteString(cell.Number.ToString("R", Inv));
			w.WriteEndElement();
		}

		#endregion
	}
}
