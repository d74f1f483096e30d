// Stand-in for the Cell report control (AxCELL50Lib), written from the program's call sites: the workbook model and its text file format.
//
// File format (templates .cll, SaveFile/OpenFile, SaveToBuffer/ReadFromBuffer): UTF-8 text, one record per line, fields
// separated by TAB; in text values a backslash escapes itself, TAB (\t), line feed (\n) and carriage return (\r).
// The first line is "CELL<TAB>1". "sheet<TAB>label" starts a sheet; the lines after it describe that sheet:
// "dim<TAB>cols<TAB>rows" (counts including the header row and column 0, so the last index is count-1),
// "col<TAB>c<TAB>width<TAB>hidden" and "row<TAB>r<TAB>height<TAB>hidden<TAB>pagebreak" (pixels, 0/1; only for
// non-default rows and columns), "merge<TAB>c1<TAB>r1<TAB>c2<TAB>r2", "btitle<TAB>r1<TAB>r2" (bottom print title rows),
// "page<TAB>landscape<TAB>left<TAB>top<TAB>right<TAB>bottom<TAB>paper" (margins in 1/100 inch, paper name may be empty)
// and one line per non-empty cell "c<TAB>col<TAB>row" followed by key=value fields: t text, v number, x formula,
// k hyperlink, n number type (1 = number with fixed digits), d digits, a alignment (1 left, 2 right, 4 centre,
// 8 top, 16 bottom, 32 middle), f font name, s font size (points), y style (1 bold, 2 italic, 4 underline),
// fc/bc text/back colour (ARGB hex), b borders (1 left, 2 top, 4 right, 8 bottom), w wrap (1).
// Columns and rows are 1-based, sheets 0-based. Unknown keys and lines are ignored.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace AxCELL50Lib
{
	internal class CellData
	{
		public string Text, Formula, Link, FontName;
		public double? Num;
		public int NumType, Digits = 2, Align, Style, Border, Fore, Back;
		public float FontSize;
		public bool Wrap;

		public CellData Clone() { return (CellData)MemberwiseClone(); }
		public bool HasContent { get { return !string.IsNullOrEmpty(Text) || Num.HasValue || !string.IsNullOrEmpty(Formula); } }
		public bool HasFormat { get { return NumType != 0 || Digits != 2 || Align != 0 || Style != 0 || Border != 0 || Fore != 0 || Back != 0 || FontName != null || FontSize != 0 || Wrap; } }
		public void ClearContent() { Text = null; Num = null; Formula = null; Link = null; }
		public CellData FormatOnly()
		{
			CellData c = Clone(); c.ClearContent(); return c;
		}
		public void CopyFormat(CellData f)
		{
			if (f == null) f = new CellData();
			NumType = f.NumType; Digits = f.Digits; Align = f.Align; Style = f.Style; Border = f.Border;
			Fore = f.Fore; Back = f.Back; FontName = f.FontName; FontSize = f.FontSize; Wrap = f.Wrap;
		}
	}

	internal class Area
	{
		public int C1, R1, C2, R2;
		public Area(int c1, int r1, int c2, int r2)
		{
			C1 = Math.Min(c1, c2); C2 = Math.Max(c1, c2); R1 = Math.Min(r1, r2); R2 = Math.Max(r1, r2);
		}
		public bool Contains(int c, int r) { return c >= C1 && c <= C2 && r >= R1 && r <= R2; }
		public bool Intersects(Area a) { return a.C1 <= C2 && a.C2 >= C1 && a.R1 <= R2 && a.R2 >= R1; }
		public Area Clone() { return new Area(C1, R1, C2, R2); }
	}

	internal class RowInfo
	{
		public List<CellData> C = new List<CellData>();
		public int H = Sheet.DefaultRowHeight;
		public bool Hidden, Break;
		public RowInfo Clone()
		{
			RowInfo r = (RowInfo)MemberwiseClone();
			r.C = new List<CellData>();
			foreach (CellData c in C) r.C.Add(c == null ? null : c.Clone());
			return r;
		}
	}

	internal class ColInfo
	{
		public int W = Sheet.DefaultColWidth;
		public bool Hidden;
		public ColInfo Clone() { return (ColInfo)MemberwiseClone(); }
	}

	/// <summary>A block copied by CopyRange/CutRange: cells with formats, merges and sizes.</summary>
	internal class Block
	{
		public CellData[,] Cells;
		public List<Area> Merges = new List<Area>();
		public int[] Heights, Widths;
	}

	internal class Sheet
	{
		public const int DefaultRowHeight = 18, DefaultColWidth = 72;
		public string Label = "";
		public List<RowInfo> Rows = new List<RowInfo>();
		public List<ColInfo> Cols = new List<ColInfo>();
		public List<Area> Merges = new List<Area>();
		public int BTitle1, BTitle2;
		public bool Landscape;
		public int ML = 50, MT = 50, MR = 50, MB = 50;
		public string Paper = "";

		public Sheet(string label, int cols, int rows)
		{
			Label = label;
			SetCols(cols);
			SetRows(rows);
		}

		public int RowCount { get { return Rows.Count; } }
		public int ColCount { get { return Cols.Count; } }
		public bool Valid(int c, int r) { return c >= 1 && r >= 1 && c < Cols.Count && r < Rows.Count; }

		public CellData Get(int c, int r) { return Valid(c, r) ? Rows[r].C[c] : null; }
		public CellData At(int c, int r)
		{
			if (!Valid(c, r)) return null;
			CellData d = Rows[r].C[c];
			if (d == null) Rows[r].C[c] = d = new CellData();
			return d;
		}

		public void SetCols(int n)
		{
			n = Math.Max(1, n);
			while (Cols.Count > n) Cols.RemoveAt(Cols.Count - 1);
			while (Cols.Count < n) Cols.Add(new ColInfo());
			foreach (RowInfo r in Rows) FitRow(r);
			Merges.RemoveAll(a => a.C1 >= n);
			foreach (Area a in Merges) a.C2 = Math.Min(a.C2, n - 1);
		}

		public void SetRows(int n)
		{
			n = Math.Max(1, n);
			if (Rows.Count > n) Rows.RemoveRange(n, Rows.Count - n);
			while (Rows.Count < n) { RowInfo r = new RowInfo(); FitRow(r); Rows.Add(r); }
			Merges.RemoveAll(a => a.R1 >= n);
			foreach (Area a in Merges) a.R2 = Math.Min(a.R2, n - 1);
		}

		void FitRow(RowInfo r)
		{
			while (r.C.Count > Cols.Count) r.C.RemoveAt(r.C.Count - 1);
			while (r.C.Count < Cols.Count) r.C.Add(null);
		}

		public Area MergeAt(int c, int r)
		{
			foreach (Area a in Merges) if (a.Contains(c, r)) return a;
			return null;
		}

		public void Merge(Area a)
		{
			a = Clip(a);
			if (a == null) return;
			Merges.RemoveAll(m => m.Intersects(a));
			if (a.C1 != a.C2 || a.R1 != a.R2) Merges.Add(a);
		}

		public Area Clip(Area a)
		{
			int c1 = Math.Max(1, a.C1), r1 = Math.Max(1, a.R1), c2 = Math.Min(Cols.Count - 1, a.C2), r2 = Math.Min(Rows.Count - 1, a.R2);
			return (c1 > c2 || r1 > r2) ? null : new Area(c1, r1, c2, r2);
		}

		/// <summary>Inserts n rows before row at (at = RowCount appends); new rows take the format and height of the row above.</summary>
		public void InsertRows(int at, int n)
		{
			if (n <= 0) return;
			at = Math.Max(1, Math.Min(at, Rows.Count));
			RowInfo model = at - 1 >= 1 ? Rows[at - 1] : null;
			for (int i = 0; i < n; i++)
			{
				RowInfo r = new RowInfo();
				FitRow(r);
				if (model != null)
				{
					r.H = model.H;
					for (int c = 0; c < r.C.Count; c++) if (model.C[c] != null && model.C[c].HasFormat) r.C[c] = model.C[c].FormatOnly();
				}
				Rows.Insert(at, r);
			}
			foreach (Area a in Merges)
			{
				if (a.R1 >= at) { a.R1 += n; a.R2 += n; }
				else if (a.R2 >= at) a.R2 += n;
			}
			if (BTitle1 >= at) { BTitle1 += n; BTitle2 += n; }
			else if (BTitle2 >= at) BTitle2 += n;
		}

		public void DeleteRows(int at, int n)
		{
			if (at < 1 || at >= Rows.Count || n <= 0) return;
			n = Math.Min(n, Rows.Count - at);
			Rows.RemoveRange(at, n);
			int last = at + n - 1;
			List<Area> keep = new List<Area>();
			foreach (Area a in Merges)
			{
				int r1 = Shrink(a.R1, at, last, n, true), r2 = Shrink(a.R2, at, last, n, false);
				if (r1 > r2) continue;
				a.R1 = r1; a.R2 = r2;
				if (a.C1 != a.C2 || a.R1 != a.R2) keep.Add(a);
			}
			Merges = keep;
			if (BTitle1 > 0)
			{
				int b1 = Shrink(BTitle1, at, last, n, true), b2 = Shrink(BTitle2, at, last, n, false);
				if (b1 > b2) BTitle1 = BTitle2 = 0; else { BTitle1 = b1; BTitle2 = b2; }
			}
		}

		static int Shrink(int v, int at, int last, int n, bool start)
		{
			if (v < at) return v;
			if (v > last) return v - n;
			return start ? at : at - 1;
		}

		public void InsertCols(int at, int n)
		{
			if (n <= 0) return;
			at = Math.Max(1, Math.Min(at, Cols.Count));
			ColInfo model = at - 1 >= 1 ? Cols[at - 1] : null;
			for (int i = 0; i < n; i++)
			{
				ColInfo ci = new ColInfo();
				if (model != null) ci.W = model.W;
				Cols.Insert(at, ci);
				foreach (RowInfo r in Rows)
				{
					CellData m = at - 1 >= 1 ? r.C[at - 1] : null;
					r.C.Insert(at, m != null && m.HasFormat ? m.FormatOnly() : null);
				}
			}
			foreach (Area a in Merges)
			{
				if (a.C1 >= at) { a.C1 += n; a.C2 += n; }
				else if (a.C2 >= at) a.C2 += n;
			}
		}

		public void DeleteCols(int at, int n)
		{
			if (at < 1 || at >= Cols.Count || n <= 0) return;
			n = Math.Min(n, Cols.Count - at);
			Cols.RemoveRange(at, n);
			foreach (RowInfo r in Rows) r.C.RemoveRange(at, n);
			int last = at + n - 1;
			List<Area> keep = new List<Area>();
			foreach (Area a in Merges)
			{
				int c1 = Shrink(a.C1, at, last, n, true), c2 = Shrink(a.C2, at, last, n, false);
				if (c1 > c2) continue;
				a.C1 = c1; a.C2 = c2;
				if (a.C1 != a.C2 || a.R1 != a.R2) keep.Add(a);
			}
			Merges = keep;
		}

		/// <summary>flag 1 clears contents, 2 formulas, 32 everything (contents, formats, merges).</summary>
		public void Clear(Area a, int flag)
		{
			a = Clip(a);
			if (a == null) return;
			for (int r = a.R1; r <= a.R2; r++)
				for (int c = a.C1; c <= a.C2; c++)
				{
					CellData d = Rows[r].C[c];
					if (d == null) continue;
					if ((flag & 32) != 0) Rows[r].C[c] = null;
					else
					{
						if ((flag & 1) != 0) d.ClearContent();
						if ((flag & 2) != 0 && d.Formula != null) d.Formula = null;
					}
				}
			if ((flag & 32) != 0) Merges.RemoveAll(m => m.C1 >= a.C1 && m.C2 <= a.C2 && m.R1 >= a.R1 && m.R2 <= a.R2);
		}

		public Block Copy(Area a)
		{
			a = Clip(a);
			if (a == null) return null;
			Block b = new Block();
			b.Cells = new CellData[a.R2 - a.R1 + 1, a.C2 - a.C1 + 1];
			b.Heights = new int[a.R2 - a.R1 + 1];
			b.Widths = new int[a.C2 - a.C1 + 1];
			for (int r = a.R1; r <= a.R2; r++)
			{
				b.Heights[r - a.R1] = Rows[r].H;
				for (int c = a.C1; c <= a.C2; c++)
				{
					CellData d = Rows[r].C[c];
					b.Cells[r - a.R1, c - a.C1] = d == null ? null : d.Clone();
				}
			}
			for (int c = a.C1; c <= a.C2; c++) b.Widths[c - a.C1] = Cols[c].W;
			foreach (Area m in Merges)
				if (m.C1 >= a.C1 && m.C2 <= a.C2 && m.R1 >= a.R1 && m.R2 <= a.R2)
					b.Merges.Add(new Area(m.C1 - a.C1, m.R1 - a.R1, m.C2 - a.C1, m.R2 - a.R1));
			return b;
		}

		/// <summary>type 0 all, 1 contents only, 2 formats only; sameSize also takes row heights and column widths; skipBlank keeps target cells where the source is empty.</summary>
		public void Paste(Block b, int col, int row, int type, bool sameSize, bool skipBlank)
		{
			if (b == null) return;
			int rows = b.Cells.GetLength(0), cols = b.Cells.GetLength(1);
			for (int i = 0; i < rows; i++)
			{
				int r = row + i;
				if (r < 1 || r >= Rows.Count) continue;
				if (sameSize) Rows[r].H = b.Heights[i];
				for (int j = 0; j < cols; j++)
				{
					int c = col + j;
					if (c < 1 || c >= Cols.Count) continue;
					CellData s = b.Cells[i, j];
					if (skipBlank && (s == null || !s.HasContent)) continue;
					if (type == 0) Rows[r].C[c] = s == null ? null : s.Clone();
					else
					{
						CellData d = At(c, r);
						if (type == 1) { d.Text = s == null ? null : s.Text; d.Num = s == null ? null : s.Num; d.Formula = s == null ? null : s.Formula; }
						else d.CopyFormat(s);
					}
				}
			}
			if (sameSize)
				for (int j = 0; j < cols; j++) if (col + j >= 1 && col + j < Cols.Count) Cols[col + j].W = b.Widths[j];
			if (type != 1)
			{
				Merges.RemoveAll(m => m.Intersects(new Area(col, row, col + cols - 1, row + rows - 1)));
				foreach (Area m in b.Merges) Merge(new Area(m.C1 + col, m.R1 + row, m.C2 + col, m.R2 + row));
			}
		}

		public Sheet Clone()
		{
			Sheet s = (Sheet)MemberwiseClone();
			s.Rows = new List<RowInfo>();
			foreach (RowInfo r in Rows) s.Rows.Add(r.Clone());
			s.Cols = new List<ColInfo>();
			foreach (ColInfo c in Cols) s.Cols.Add(c.Clone());
			s.Merges = new List<Area>();
			foreach (Area a in Merges) s.Merges.Add(a.Clone());
			return s;
		}

		#region values and formulas
		public static string FormatNumber(CellData d, double v)
		{
			if (d != null && d.NumType == 1 && d.Digits >= 0) return v.ToString("F" + d.Digits, CultureInfo.InvariantCulture);
			return v.ToString("0.##########", CultureInfo.InvariantCulture);
		}

		public string Display(int c, int r)
		{
			CellData d = Get(c, r);
			if (d == null) return "";
			if (!string.IsNullOrEmpty(d.Formula))
			{
				double v;
				try { v = new Formula(this, d.Formula).Eval(); }
				catch { return "#ERR"; }
				return FormatNumber(d, v);
			}
			if (d.Num.HasValue) return FormatNumber(d, d.Num.Value);
			return d.Text ?? "";
		}

		public double Value(int c, int r)
		{
			CellData d = Get(c, r);
			if (d == null) return 0;
			if (!string.IsNullOrEmpty(d.Formula)) { try { return new Formula(this, d.Formula).Eval(); } catch { return 0; } }
			if (d.Num.HasValue) return d.Num.Value;
			double v;
			return double.TryParse((d.Text ?? "").Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v) ? v : 0;
		}

		/// <summary>Parses a reference like "B3" into column and row; false if it is none.</summary>
		public static bool ParseRef(string s, ref int pos, out int col, out int row)
		{
			int p = pos; col = 0; row = 0;
			while (p < s.Length && char.IsLetter(s[p]) && s[p] < 128) { col = col * 26 + (char.ToUpperInvariant(s[p]) - 'A' + 1); p++; }
			int q = p;
			while (p < s.Length && char.IsDigit(s[p])) { row = row * 10 + (s[p] - '0'); p++; }
			if (col == 0 || p == q) return false;
			pos = p;
			return true;
		}

		public static string ColName(int c)
		{
			string s = "";
			for (; c > 0; c = (c - 1) / 26) s = (char)('A' + (c - 1) % 26) + s;
			return s;
		}

		/// <summary>Evaluates "=" formulas: numbers, cell references, + - * /, brackets and SUM/AVERAGE/MAX/MIN over ranges and lists.</summary>
		class Formula
		{
			readonly Sheet sh; readonly string s; int p; static int depth;
			public Formula(Sheet sheet, string text) { sh = sheet; s = text.TrimStart('=').Replace(" ", ""); }
			public double Eval()
			{
				if (++depth > 50) { depth--; throw new InvalidOperationException("circular"); }
				try { p = 0; double v = Sum(); if (p != s.Length) throw new FormatException(); return v; }
				finally { depth--; }
			}
			double Sum()
			{
				double v = Term();
				while (p < s.Length && (s[p] == '+' || s[p] == '-')) v = s[p++] == '+' ? v + Term() : v - Term();
				return v;
			}
			double Term()
			{
				double v = Unary();
				while (p < s.Length && (s[p] == '*' || s[p] == '/')) v = s[p++] == '*' ? v * Unary() : v / Unary();
				return v;
			}
			double Unary()
			{
				if (p < s.Length && s[p] == '-') { p++; return -Unary(); }
				if (p < s.Length && s[p] == '(') { p++; double v = Sum(); Expect(')'); return v; }
				if (p < s.Length && (char.IsDigit(s[p]) || s[p] == '.'))
				{
					int q = p;
					while (p < s.Length && (char.IsDigit(s[p]) || s[p] == '.')) p++;
					return double.Parse(s.Substring(q, p - q), CultureInfo.InvariantCulture);
				}
				int c, r, save = p;
				if (ParseRef(s, ref p, out c, out r)) return sh.Value(c, r);
				p = save;
				while (p < s.Length && char.IsLetter(s[p])) p++;
				string fn = s.Substring(save, p - save).ToUpperInvariant();
				Expect('(');
				List<double> list = new List<double>();
				while (true)
				{
					int c1, r1, c2, r2, q = p;
					if (ParseRef(s, ref p, out c1, out r1) && p < s.Length && s[p] == ':')
					{
						p++;
						if (!ParseRef(s, ref p, out c2, out r2)) throw new FormatException();
						Area a = new Area(c1, r1, c2, r2);
						for (int y = a.R1; y <= a.R2; y++) for (int x = a.C1; x <= a.C2; x++) list.Add(sh.Value(x, y));
					}
					else { p = q; list.Add(Sum()); }
					if (p < s.Length && s[p] == ',') { p++; continue; }
					break;
				}
				Expect(')');
				double sum = 0, max = double.MinValue, min = double.MaxValue;
				foreach (double d in list) { sum += d; max = Math.Max(max, d); min = Math.Min(min, d); }
				// Only SUM, AVERAGE, MAX and MIN are recognised here. Any other name, such as IF
				// or ROUND, throws FormatException, which Display shows as "#ERR" and Value turns
				// into 0. The real Cell control's formula engine accepts a much larger set of
				// functions.
				switch (fn)
				{
					case "SUM": return sum;
					case "AVERAGE": return list.Count == 0 ? 0 : sum / list.Count;
					case "MAX": return list.Count == 0 ? 0 : max;
					case "MIN": return list.Count == 0 ? 0 : min;
				}
				throw new FormatException(fn);
			}
			void Expect(char ch) { if (p >= s.Length || s[p] != ch) throw new FormatException(); p++; }
		}
		#endregion

		#region text format
		static string Esc(string s)
		{
			StringBuilder b = new StringBuilder();
			foreach (char ch in s)
				switch (ch)
				{
					case '\\': b.Append("\\\\"); break;
					case '\t': b.Append("\\t"); break;
					case '\n': b.Append("\\n"); break;
					case '\r': b.Append("\\r"); break;
					default: b.Append(ch); break;
				}
			return b.ToString();
		}

		static string Unesc(string s)
		{
			if (s.IndexOf('\\') < 0) return s;
			StringBuilder b = new StringBuilder();
			for (int i = 0; i < s.Length; i++)
			{
				if (s[i] != '\\' || i + 1 == s.Length) { b.Append(s[i]); continue; }
				char n = s[++i];
				b.Append(n == 't' ? '\t' : n == 'n' ? '\n' : n == 'r' ? '\r' : n);
			}
			return b.ToString();
		}

		static string I(int v) { return v.ToString(CultureInfo.InvariantCulture); }
		static int I(string s) { int v; int.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out v); return v; }

		public static void Write(TextWriter w, IList<Sheet> sheets)
		{
			w.Write("CELL\t1\n");
			foreach (Sheet s in sheets)
			{
				w.Write("sheet\t" + Esc(s.Label) + "\n");
				w.Write("dim\t" + I(s.ColCount) + "\t" + I(s.RowCount) + "\n");
				for (int c = 1; c < s.ColCount; c++)
					if (s.Cols[c].W != DefaultColWidth || s.Cols[c].Hidden)
						w.Write("col\t" + I(c) + "\t" + I(s.Cols[c].W) + "\t" + (s.Cols[c].Hidden ? "1" : "0") + "\n");
				for (int r = 1; r < s.RowCount; r++)
				{
					RowInfo ri = s.Rows[r];
					if (ri.H != DefaultRowHeight || ri.Hidden || ri.Break)
						w.Write("row\t" + I(r) + "\t" + I(ri.H) + "\t" + (ri.Hidden ? "1" : "0") + "\t" + (ri.Break ? "1" : "0") + "\n");
				}
				foreach (Area a in s.Merges) w.Write("merge\t" + I(a.C1) + "\t" + I(a.R1) + "\t" + I(a.C2) + "\t" + I(a.R2) + "\n");
				if (s.BTitle1 > 0) w.Write("btitle\t" + I(s.BTitle1) + "\t" + I(s.BTitle2) + "\n");
				w.Write("page\t" + (s.Landscape ? "1" : "0") + "\t" + I(s.ML) + "\t" + I(s.MT) + "\t" + I(s.MR) + "\t" + I(s.MB) + "\t" + Esc(s.Paper ?? "") + "\n");
				for (int r = 1; r < s.RowCount; r++)
					for (int c = 1; c < s.ColCount; c++)
					{
						CellData d = s.Rows[r].C[c];
						if (d == null || !(d.HasContent || d.HasFormat || d.Link != null)) continue;
						StringBuilder b = new StringBuilder("c\t" + I(c) + "\t" + I(r));
						if (!string.IsNullOrEmpty(d.Text)) b.Append("\tt=" + Esc(d.Text));
						if (d.Num.HasValue) b.Append("\tv=" + d.Num.Value.ToString("R", CultureInfo.InvariantCulture));
						if (!string.IsNullOrEmpty(d.Formula)) b.Append("\tx=" + Esc(d.Formula));
						if (d.Link != null) b.Append("\tk=" + Esc(d.Link));
						if (d.NumType != 0) b.Append("\tn=" + I(d.NumType));
						if (d.Digits != 2) b.Append("\td=" + I(d.Digits));
						if (d.Align != 0) b.Append("\ta=" + I(d.Align));
						if (d.FontName != null) b.Append("\tf=" + Esc(d.FontName));
						if (d.FontSize != 0) b.Append("\ts=" + d.FontSize.ToString(CultureInfo.InvariantCulture));
						if (d.Style != 0) b.Append("\ty=" + I(d.Style));
						if (d.Fore != 0) b.Append("\tfc=" + d.Fore.ToString("X8"));
						if (d.Back != 0) b.Append("\tbc=" + d.Back.ToString("X8"));
						if (d.Border != 0) b.Append("\tb=" + I(d.Border));
						if (d.Wrap) b.Append("\tw=1");
						w.Write(b.Append('\n').ToString());
					}
			}
		}

		public static List<Sheet> Read(TextReader rd)
		{
			string line = rd.ReadLine();
			if (line == null || !line.StartsWith("CELL\t")) throw new InvalidDataException("not a cell file");
			List<Sheet> list = new List<Sheet>();
			Sheet s = null;
			while ((line = rd.ReadLine()) != null)
			{
				string[] f = line.TrimEnd('\r').Split('\t');
				if (f[0] == "sheet") { s = new Sheet(f.Length > 1 ? Unesc(f[1]) : "", 1, 1); list.Add(s); continue; }
				if (s == null) continue;
				switch (f[0])
				{
					case "dim": s.SetCols(I(f[1])); s.SetRows(I(f[2])); break;
					case "col":
						if (I(f[1]) >= 1 && I(f[1]) < s.ColCount) { s.Cols[I(f[1])].W = I(f[2]); s.Cols[I(f[1])].Hidden = f.Length > 3 && f[3] == "1"; }
						break;
					case "row":
						if (I(f[1]) >= 1 && I(f[1]) < s.RowCount)
						{
							RowInfo ri = s.Rows[I(f[1])];
							ri.H = I(f[2]); ri.Hidden = f.Length > 3 && f[3] == "1"; ri.Break = f.Length > 4 && f[4] == "1";
						}
						break;
					case "merge": s.Merge(new Area(I(f[1]), I(f[2]), I(f[3]), I(f[4]))); break;
					case "btitle": s.BTitle1 = I(f[1]); s.BTitle2 = I(f[2]); break;
					case "page":
						s.Landscape = f[1] == "1"; s.ML = I(f[2]); s.MT = I(f[3]); s.MR = I(f[4]); s.MB = I(f[5]);
						s.Paper = f.Length > 6 ? Unesc(f[6]) : "";
						break;
					case "c":
						CellData d = s.At(I(f[1]), I(f[2]));
						if (d == null) break;
						for (int i = 3; i < f.Length; i++)
						{
							int eq = f[i].IndexOf('=');
							if (eq < 0) continue;
							string k = f[i].Substring(0, eq), v = Unesc(f[i].Substring(eq + 1));
							switch (k)
							{
								case "t": d.Text = v; break;
								case "v": d.Num = double.Parse(v, CultureInfo.InvariantCulture); break;
								case "x": d.Formula = v; break;
								case "k": d.Link = v; break;
								case "n": d.NumType = I(v); break;
								case "d": d.Digits = I(v); break;
								case "a": d.Align = I(v); break;
								case "f": d.FontName = v; break;
								case "s": d.FontSize = float.Parse(v, CultureInfo.InvariantCulture); break;
								case "y": d.Style = I(v); break;
								case "fc": d.Fore = int.Parse(v, NumberStyles.HexNumber); break;
								case "bc": d.Back = int.Parse(v, NumberStyles.HexNumber); break;
								case "b": d.Border = I(v); break;
								case "w": d.Wrap = v == "1"; break;
							}
						}
						break;
				}
			}
			if (list.Count == 0) throw new InvalidDataException("no sheet");
			return list;
		}
		#endregion
	}
}
