// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// named cell styles, their collection and the StyleInfo text format.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

namespace C1.Win.C1FlexGrid
{
    /// <summary>
    /// A set of display attributes. Attributes that are not set fall back to the Normal style of
    /// the collection (Normal itself falls back to the built-in defaults).
    /// </summary>
    public class CellStyle
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>();
        internal CellStyleCollection Owner;
        private CellBorder _border;

        internal CellStyle(CellStyleCollection owner, string name)
        {
            Owner = owner;
            Name = name;
        }

        internal string Name { get; set; }

        internal bool Has(string key) => Values.ContainsKey(key);

        internal object Get(string key)
        {
            if (Values.TryGetValue(key, out var v)) return v;
            var normal = Owner?.NormalOrNull;
            if (normal != null && normal != this && normal.Values.TryGetValue(key, out v)) return v;
            return CellStyleCollection.Default(key, Owner);
        }

        internal void Set(string key, object value)
        {
            Values[key] = value;
            Owner?.Changed();
        }

        public Color BackColor { get => (Color)Get("BackColor"); set => Set("BackColor", value); }
        public Color ForeColor { get => (Color)Get("ForeColor"); set => Set("ForeColor", value); }
        /// <summary>
        /// Font and Format are internal in this stub, whereas C1FlexGrid's CellStyle exposes both
        /// as public properties.
        /// </summary>
        internal Font Font { get => (Font)Get("Font"); set => Set("Font", value); }
        public TextAlignEnum TextAlign { get => (TextAlignEnum)Get("TextAlign"); set => Set("TextAlign", value); }
        internal string Format { get => (string)Get("Format"); set => Set("Format", value); }
        public string ComboList { get => (string)Get("ComboList"); set => Set("ComboList", value); }

        public CellBorder Border => _border ?? (_border = new CellBorder(this));

        /// <summary>Copies every attribute set on <paramref name="source"/> into this style.</summary>
        internal void MergeWith(CellStyle source)
        {
            if (source == null) return;
            foreach (var kv in source.Values) Values[kv.Key] = kv.Value;
            Owner?.Changed();
        }

        /// <summary>Parses "Key:Value;Key:Value;" as written in StyleInfo.</summary>
        internal void ParseString(string text)
        {
            if (string.IsNullOrEmpty(text)) return;
            foreach (var part in text.Split(';'))
            {
                int colon = part.IndexOf(':');
                if (colon <= 0) continue;
                string key = part.Substring(0, colon).Trim();
                string val = part.Substring(colon + 1).Trim();
                try { ApplyAttribute(key, val); } catch (Exception) { /* an attribute the stand-in cannot read is skipped */ }
            }
        }

        internal void ApplyAttribute(string key, string val)
        {
            switch (key)
            {
                case "BackColor": BackColor = ParseColor(val); break;
                case "ForeColor": ForeColor = ParseColor(val); break;
                case "Font": Font = ParseFont(val); break;
                case "TextAlign": TextAlign = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val, true); break;
                case "Format": Format = val.Trim('"'); break;
                case "Border":
                    // "Style,Width,Color,Direction": the stand-in draws every grid line flat and one pixel wide.
                    var p = val.Split(',');
                    if (p.Length > 2) Border.Color = ParseColor(p[2].Trim());
                    break;
            }
        }

        internal static Color ParseColor(string val)
        {
            val = val.Trim();
            var parts = val.Split(',');
            if (parts.Length == 3)
                return Color.FromArgb(int.Parse(parts[0].Trim()), int.Parse(parts[1].Trim()), int.Parse(parts[2].Trim()));
            if (parts.Length == 4)
                return Color.FromArgb(int.Parse(parts[0].Trim()), int.Parse(parts[1].Trim()), int.Parse(parts[2].Trim()), int.Parse(parts[3].Trim()));
            var c = Color.FromName(val);
            if (c.IsKnownColor) return c;
            return ColorTranslator.FromHtml(val);
        }

        internal static Font ParseFont(string val)
        {
            // "宋体, 9pt", "Tahoma, 8.25pt, style=Bold", "宋体, 12world"
            var parts = val.Split(',');
            string family = parts[0].Trim();
            float size = 9f;
            var unit = GraphicsUnit.Point;
            var style = FontStyle.Regular;
            for (int i = 1; i < parts.Length; i++)
            {
                string p = parts[i].Trim();
                if (p.StartsWith("style=", StringComparison.OrdinalIgnoreCase))
                {
                    foreach (var s in p.Substring(6).Split('|', ' '))
                        if (s.Length > 0) style |= (FontStyle)Enum.Parse(typeof(FontStyle), s.Trim(), true);
                    continue;
                }
                int k = 0;
                while (k < p.Length && (char.IsDigit(p[k]) || p[k] == '.')) k++;
                if (k == 0) continue;
                size = float.Parse(p.Substring(0, k), CultureInfo.InvariantCulture);
                string u = p.Substring(k).Trim().ToLowerInvariant();
                if (u == "px" || u == "pixel") unit = GraphicsUnit.Pixel;
                else if (u == "world") unit = GraphicsUnit.World;
                else if (u == "in") unit = GraphicsUnit.Inch;
                else if (u == "mm") unit = GraphicsUnit.Millimeter;
            }
            return new Font(family, size, style, unit);
        }
    }

    /// <summary>Cell border of a style.</summary>
    public class CellBorder
    {
        private readonly CellStyle _style;
        internal CellBorder(CellStyle style) { _style = style; }
        public Color Color { get => (Color)_style.Get("Border.Color"); set => _style.Set("Border.Color", value); }
    }

    /// <summary>
    /// The grid's named styles: the built-in ones the grid draws with (Normal, Fixed, Highlight, …)
    /// and those the code adds.
    /// </summary>
    public class CellStyleCollection
    {
        private readonly Dictionary<string, CellStyle> _byName = new Dictionary<string, CellStyle>(StringComparer.OrdinalIgnoreCase);
        internal C1FlexGridBase Grid;
        private int _anonymous;

        /// <summary>
        /// The stub builds only these six built-in styles, so other built-in style names that
        /// C1FlexGrid provides, such as Focus or Search, give null from this collection's indexer.
        /// </summary>
        internal static readonly string[] BuiltIn = { "Normal", "Alternate", "Fixed", "Highlight", "Frozen", "EmptyArea" };

        /// <summary>Builds the built-in styles and reads a StyleInfo text (empty: defaults only).</summary>
        public CellStyleCollection(string styleInfo)
        {
            foreach (var n in BuiltIn) AddInternal(n);
            Fixed.BackColor = SystemColors.Control;
            Fixed.ForeColor = SystemColors.ControlText;
            Highlight.BackColor = SystemColors.Highlight;
            Highlight.ForeColor = SystemColors.HighlightText;
            Frozen.BackColor = Color.Beige;
            EmptyArea.BackColor = SystemColors.AppWorkspace;
            Parse(styleInfo);
        }

        private CellStyle AddInternal(string name)
        {
            var s = new CellStyle(this, name);
            if (name != null) _byName[name] = s;
            return s;
        }

        internal CellStyle NormalOrNull => _byName.TryGetValue("Normal", out var s) ? s : null;

        internal void Changed() => Grid?.InvalidateGrid();

        internal static object Default(string key, CellStyleCollection owner)
        {
            switch (key)
            {
                case "BackColor": return SystemColors.Window;
                case "ForeColor": return SystemColors.WindowText;
                case "Font": return owner?.Grid?.Font ?? System.Windows.Forms.Control.DefaultFont;
                case "TextAlign": return TextAlignEnum.GeneralCenter;
                case "Border.Color": return SystemColors.ControlDark;
                default: return null;
            }
        }

        public CellStyle this[string name] => _byName.TryGetValue(name, out var s) ? s : null;

        public CellStyle Normal => this["Normal"];
        public CellStyle Alternate => this["Alternate"];
        public CellStyle Fixed => this["Fixed"];
        /// <summary>
        /// Highlight, Frozen and EmptyArea are internal in this stub, while C1FlexGrid exposes its
        /// built-in styles as public properties of the collection.
        /// </summary>
        internal CellStyle Highlight => this["Highlight"];
        internal CellStyle Frozen => this["Frozen"];
        internal CellStyle EmptyArea => this["EmptyArea"];

        /// <summary>Adds a style based on Normal; a name already present returns that style.</summary>
        public CellStyle Add(string name)
        {
            if (name != null && _byName.TryGetValue(name, out var s)) return s;
            return AddInternal(name);
        }

        /// <summary>A style with no name (used for per-row, per-column and per-cell styles).</summary>
        internal CellStyle AddAnonymous()
        {
            return new CellStyle(this, "_" + (_anonymous++).ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>Reads "Name{Key:Value;…}\tName{…}" text into the styles, adding unknown names.</summary>
        internal void Parse(string styleInfo)
        {
            if (string.IsNullOrEmpty(styleInfo)) return;
            string text = styleInfo.Trim();
            if (text.StartsWith("<", StringComparison.Ordinal))
            {
                ParseXml(text);
                return;
            }
            int pos = 0;
            while (pos < text.Length)
            {
                int open = text.IndexOf('{', pos);
                if (open < 0) break;
                int close = text.IndexOf('}', open);
                if (close < 0) break;
                string name = text.Substring(pos, open - pos).Trim('\t', ' ', '\r', '\n');
                string body = text.Substring(open + 1, close - open - 1);
                if (name.Length > 0) Add(name).ParseString(body);
                pos = close + 1;
            }
        }

        /// <summary>The XML form: &lt;Styles&gt;&lt;Normal&gt;&lt;Font Size=".."/&gt;&lt;Border Color=".."/&gt;…</summary>
        private void ParseXml(string text)
        {
            var doc = new System.Xml.XmlDocument();
            try { doc.LoadXml(text); } catch (System.Xml.XmlException) { return; }
            if (doc.DocumentElement == null) return;
            foreach (System.Xml.XmlNode node in doc.DocumentElement.ChildNodes)
            {
                if (!(node is System.Xml.XmlElement el)) continue;
                var style = Add(el.Name);
                foreach (System.Xml.XmlNode child in el.ChildNodes)
                {
                    if (!(child is System.Xml.XmlElement c)) continue;
                    try
                    {
                        if (c.Name == "Font" && c.HasAttribute("Size"))
                        {
                            var f = style.Font;
                            style.Font = new Font(f.FontFamily, float.Parse(c.GetAttribute("Size"), CultureInfo.InvariantCulture), f.Style);
                        }
                        else if (c.Name == "Border" && c.HasAttribute("Color"))
                            style.Border.Color = CellStyle.ParseColor(c.GetAttribute("Color"));
                        else if ((c.Name == "BackColor" || c.Name == "ForeColor") && c.HasAttribute("Color"))
                            style.ApplyAttribute(c.Name, c.GetAttribute("Color"));
                    }
                    catch (Exception) { /* unreadable attribute skipped */ }
                }
            }
        }
    }
}
