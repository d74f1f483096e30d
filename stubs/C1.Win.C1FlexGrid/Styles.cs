// Stand-in for ComponentOne's C1FlexGrid (cell styles and the StyleInfo string), written from the program's call sites.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

namespace C1.Win.C1FlexGrid
{
    /// <summary>Cell border: only the colour is set by callers; style, width and direction come from StyleInfo.</summary>
    public class CellBorder
    {
        readonly CellStyle owner;
        internal Color? color;
        internal bool? none;
        internal CellBorder(CellStyle s) { owner = s; }

        public Color Color
        {
            get { return color ?? owner.parent?.Border.Color ?? SystemColors.Control; }
            set { color = value; owner.Changed(); }
        }
        internal bool Hidden => none ?? owner.parent?.Border.Hidden ?? false;
    }

    /// <summary>A set of cell attributes. Unset attributes come from the parent style (Normal for named styles).</summary>
    public class CellStyle
    {
        internal CellStyle parent;
        internal C1FlexGridBase grid;
        internal CellStyleCollection coll;
        internal Color? back, fore;
        internal Font font;
        internal TextAlignEnum? align;
        internal ImageAlignEnum? imgAlign;
        internal string combo;
        CellBorder border;

        internal CellStyle(CellStyle parent, C1FlexGridBase grid) { this.parent = parent; this.grid = grid; }

        public string Name { get; internal set; }

        internal void Changed() { (grid ?? coll?.Owner)?.Invalidate(); }

        public Color BackColor { get { return back ?? parent?.BackColor ?? SystemColors.Window; } set { back = value; Changed(); } }
        public Color ForeColor { get { return fore ?? parent?.ForeColor ?? SystemColors.WindowText; } set { fore = value; Changed(); } }
        public Font Font { get { return font ?? parent?.Font; } set { font = value; Changed(); } }
        public TextAlignEnum TextAlign { get { return align ?? parent?.TextAlign ?? TextAlignEnum.GeneralCenter; } set { align = value; Changed(); } }
        public ImageAlignEnum ImageAlign { get { return imgAlign ?? parent?.ImageAlign ?? ImageAlignEnum.LeftCenter; } set { imgAlign = value; Changed(); } }
        public string ComboList { get { return combo ?? parent?.ComboList; } set { combo = value; Changed(); } }
        public CellBorder Border => border ?? (border = new CellBorder(this));

        /// <summary>Copies every attribute this style defines (not inherited ones) over those of s.</summary>
        internal void MergeInto(CellStyle s)
        {
            if (back.HasValue) s.back = back;
            if (fore.HasValue) s.fore = fore;
            if (font != null) s.font = font;
            if (align.HasValue) s.align = align;
            if (imgAlign.HasValue) s.imgAlign = imgAlign;
            if (combo != null) s.combo = combo;
            if (border != null && border.color.HasValue) s.Border.color = border.color;
            if (border != null && border.none.HasValue) s.Border.none = border.none;
        }

        /// <summary>Applies "Key:Value;Key:Value;" as written by the designer.</summary>
        internal void Parse(string body)
        {
            foreach (string item in body.Split(';'))
            {
                int k = item.IndexOf(':');
                if (k <= 0) continue;
                string key = item.Substring(0, k).Trim(), val = item.Substring(k + 1).Trim();
                switch (key)
                {
                    case "BackColor": back = ParseColor(val); break;
                    case "ForeColor": fore = ParseColor(val); break;
                    case "Font": font = ParseFont(val) ?? font; break;
                    case "TextAlign": align = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val, true); break;
                    case "ImageAlign": imgAlign = (ImageAlignEnum)Enum.Parse(typeof(ImageAlignEnum), val, true); break;
                    case "ComboList": combo = val; break;
                    case "Border":
                        string[] p = val.Split(',');
                        Border.none = p[0].Trim().Equals("None", StringComparison.OrdinalIgnoreCase);
                        if (p.Length > 2) Border.color = ParseColor(p[2]);
                        break;
                }
            }
        }

        internal static Color ParseColor(string s)
        {
            s = s.Trim();
            string[] rgb = s.Split(',');
            if (rgb.Length >= 3)
            {
                int[] v = Array.ConvertAll(rgb, x => int.Parse(x.Trim(), CultureInfo.InvariantCulture));
                return v.Length == 4 ? Color.FromArgb(v[0], v[1], v[2], v[3]) : Color.FromArgb(v[0], v[1], v[2]);
            }
            if (s.StartsWith("#")) return ColorTranslator.FromHtml(s);
            return Color.FromName(s);
        }

        /// <summary>"Family, 9pt[, style=Bold]"; units pt, px and world (world taken as pixels).</summary>
        internal static Font ParseFont(string s)
        {
            string[] p = s.Split(',');
            if (p.Length < 2) return null;
            string size = p[1].Trim().ToLowerInvariant();
            GraphicsUnit unit = GraphicsUnit.Point;
            int i = 0;
            while (i < size.Length && (char.IsDigit(size[i]) || size[i] == '.')) i++;
            string u = size.Substring(i).Trim();
            if (u == "px" || u == "world") unit = GraphicsUnit.Pixel;
            float em;
            if (!float.TryParse(size.Substring(0, i), NumberStyles.Float, CultureInfo.InvariantCulture, out em) || em <= 0) return null;
            FontStyle fs = FontStyle.Regular;
            for (int j = 2; j < p.Length; j++)
            {
                string t = p[j].Trim();
                if (t.StartsWith("style=", StringComparison.OrdinalIgnoreCase)) t = t.Substring(6);
                FontStyle one;
                if (Enum.TryParse(t, true, out one)) fs |= one;
            }
            try { return new Font(p[0].Trim(), em, fs, unit); } catch (ArgumentException) { return null; }
        }
    }

    /// <summary>The grid's named styles: the built-in ones plus those added by name.</summary>
    public class CellStyleCollection
    {
        readonly Dictionary<string, CellStyle> map = new Dictionary<string, CellStyle>(StringComparer.OrdinalIgnoreCase);
        internal C1FlexGridBase Owner;

        public CellStyleCollection(string styleInfo)
        {
            var normal = Make("Normal", null);
            normal.back = SystemColors.Window; normal.fore = SystemColors.WindowText;
            normal.Border.color = SystemColors.Control;
            var fix = Make("Fixed", normal);
            fix.back = SystemColors.Control; fix.fore = SystemColors.ControlText; fix.Border.color = SystemColors.ControlDark;
            var hi = Make("Highlight", normal);
            hi.back = SystemColors.Highlight; hi.fore = SystemColors.HighlightText;
            Make("Alternate", normal); Make("Focus", normal); Make("Frozen", normal);
            Make("EmptyArea", normal).back = SystemColors.AppWorkspace;
            if (!string.IsNullOrEmpty(styleInfo)) Parse(styleInfo);
        }

        CellStyle Make(string name, CellStyle parent)
        {
            var s = new CellStyle(parent, null) { Name = name, coll = this };
            map[name] = s;
            return s;
        }

        public CellStyle Normal => map["Normal"];
        public CellStyle Alternate => map["Alternate"];
        public CellStyle Fixed => map["Fixed"];
        public CellStyle Highlight => map["Highlight"];
        public CellStyle EmptyArea => map["EmptyArea"];

        CellStyle Find(string name) { CellStyle s; return map.TryGetValue(name, out s) ? s : null; }

        /// <summary>Adds a style based on Normal. A name in use gets a numbered one, as each call makes a new style.</summary>
        public CellStyle Add(string name)
        {
            string n = name;
            for (int i = 1; map.ContainsKey(n); i++) n = name + i;
            return Make(n, Normal);
        }

        /// <summary>Applies a StyleInfo string: "Name{Key:Value;...}" entries separated by tabs.</summary>
        internal void Parse(string info)
        {
            foreach (string entry in info.Split('\t', '\n'))
            {
                int a = entry.IndexOf('{'), b = entry.LastIndexOf('}');
                if (a <= 0 || b < a) continue;
                string name = entry.Substring(0, a).Trim();
                CellStyle s = Find(name) ?? Make(name, Normal);
                s.Parse(entry.Substring(a + 1, b - a - 1));
            }
            Owner?.Invalidate();
        }
    }
}
