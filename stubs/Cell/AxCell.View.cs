// Stand-in for the Cell report control (AxCELL50Lib.AxCell), written from the program's call sites: painting, selection, editing and the context menu.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace AxCELL50Lib
{
	public partial class AxCell
	{
		const int HeadH = 20, HeadW = 40, TabH = 20, BtnW = 20;
		VScrollBar vsb;
		HScrollBar hsb;
		TextBox editBox;
		int topRow = 1, leftCol = 1, ac = 1, ar = 1, ec = 1, er = 1, tabFirst;
		bool selecting, painter;
		CellData painterFormat;
		int resizeCol, resizeRow, resizeStart, resizeOrig;
		List<KeyValuePair<int, string>> menuItems;
		List<int> menuFlags;
		static readonly Dictionary<string, Font> fonts = new Dictionary<string, Font>();

		public event _DCell2000Events_MenuStartEventHandler MenuStart;
		public event _DCell2000Events_MenuCommandEventHandler MenuCommand;

		void InitView()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
			BackColor = Color.White;
			vsb = new VScrollBar { Minimum = 1 };
			hsb = new HScrollBar { Minimum = 1 };
			vsb.Scroll += (s, e) => { topRow = Math.Max(1, e.NewValue); Invalidate(); };
			hsb.Scroll += (s, e) => { leftCol = Math.Max(1, e.NewValue); Invalidate(); };
			editBox = new TextBox { Visible = false, BorderStyle = BorderStyle.FixedSingle };
			editBox.KeyDown += EditKeyDown;
			editBox.Leave += (s, e) => EndEdit(true);
			Controls.Add(vsb); Controls.Add(hsb); Controls.Add(editBox);
		}

		void ResetView()
		{
			if (editBox != null) EndEdit(false);
			topRow = leftCol = ac = ar = ec = er = 1;
		}

		void ClampSel()
		{
			ac = Clamp(ac, S.ColCount); ec = Clamp(ec, S.ColCount); ar = Clamp(ar, S.RowCount); er = Clamp(er, S.RowCount);
			topRow = Clamp(topRow, S.RowCount); leftCol = Clamp(leftCol, S.ColCount);
		}
		static int Clamp(int v, int count) { return Math.Max(1, Math.Min(v, Math.Max(1, count - 1))); }

		/// <summary>The selection on the current sheet, widened to whole merged ranges.</summary>
		Area Selection
		{
			get
			{
				Area a = new Area(ac, ar, ec, er);
				for (bool grown = true; grown; )
				{
					grown = false;
					foreach (Area m in S.Merges)
						if (m.Intersects(a) && (m.C1 < a.C1 || m.R1 < a.R1 || m.C2 > a.C2 || m.R2 > a.R2))
						{ a = new Area(Math.Min(a.C1, m.C1), Math.Min(a.R1, m.R1), Math.Max(a.C2, m.C2), Math.Max(a.R2, m.R2)); grown = true; }
				}
				return a;
			}
		}

		public int GetCurrentCol() { return ac; }
		public int GetCurrentRow() { return ar; }
		/// <summary>Fills (col1,row1,col2,row2) of the selection.</summary>
		public void GetSelectRange(ref int col1, ref int row1, ref int col2, ref int row2)
		{
			Area a = Selection;
			col1 = a.C1; row1 = a.R1; col2 = a.C2; row2 = a.R2;
		}
		void SetSelectRange(int col1, int row1, int col2, int row2)
		{
			ac = Clamp(col1, S.ColCount); ar = Clamp(row1, S.RowCount); ec = Clamp(col2, S.ColCount); er = Clamp(row2, S.RowCount);
			Changed();
		}
		/// <summary>Selects a cell named like "B3" on the given sheet.</summary>
		public void GoTo(string cell, int sheet)
		{
			int p = 0, c, r;
			if (!Sheet.ParseRef((cell ?? "").Trim(), ref p, out c, out r)) return;
			SetCurSheet(sheet);
			SetSelectRange(c, r, c, r);
			ScrollTo(ac, ar);
		}
		public void SetTopRow(int row) { topRow = Clamp(row, S.RowCount); Changed(); }
		public void ReDraw() { Invalidate(); }

		Rectangle Body { get { return new Rectangle(HeadW, HeadH, Math.Max(0, ClientSize.Width - HeadW - vsb.Width), Math.Max(0, ClientSize.Height - HeadH - TabH)); } }

		List<int> VisibleCols(out List<int> xs)
		{
			List<int> list = new List<int>(); xs = new List<int>();
			int x = HeadW, right = Body.Right;
			for (int c = leftCol; c < S.ColCount && x < right; c++)
				if (!S.Cols[c].Hidden) { list.Add(c); xs.Add(x); x += S.Cols[c].W; }
			xs.Add(x);
			return list;
		}

		List<int> VisibleRows(out List<int> ys)
		{
			List<int> list = new List<int>(); ys = new List<int>();
			int y = HeadH, bottom = Body.Bottom;
			for (int r = topRow; r < S.RowCount && y < bottom; r++)
				if (!S.Rows[r].Hidden) { list.Add(r); ys.Add(y); y += S.Rows[r].H; }
			ys.Add(y);
			return list;
		}

		/// <summary>Screen rectangle of an area, clipped to the visible cells.</summary>
		Rectangle AreaRect(Area a)
		{
			List<int> xs, ys;
			List<int> cols = VisibleCols(out xs), rows = VisibleRows(out ys);
			int i1 = cols.FindIndex(c => c >= a.C1), i2 = cols.FindLastIndex(c => c <= a.C2);
			int j1 = rows.FindIndex(r => r >= a.R1), j2 = rows.FindLastIndex(r => r <= a.R2);
			if (i1 < 0 || i2 < i1 || j1 < 0 || j2 < j1) return Rectangle.Empty;
			return Rectangle.FromLTRB(xs[i1], ys[j1], xs[i2 + 1], ys[j2 + 1]);
		}

		#region painting
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.Clear(Color.White);
			UpdateScroll();
			List<int> xs, ys;
			List<int> cols = VisibleCols(out xs), rows = VisibleRows(out ys);
			Rectangle body = Body;
			g.SetClip(body);
			DrawCells(g, S, cols, rows, HeadW, HeadH, true);
			Area sel = Selection;
			Rectangle sr = AreaRect(sel);
			if (!sr.IsEmpty)
			{
				using (Brush b = new SolidBrush(Color.FromArgb(50, SystemColors.Highlight))) g.FillRectangle(b, sr);
				using (Pen p = new Pen(Color.Black, 2)) g.DrawRectangle(p, sr.X, sr.Y, sr.Width - 1, sr.Height - 1);
			}
			g.ResetClip();
			Font hf = Font;
			using (StringFormat sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
			{
				for (int i = 0; i < cols.Count; i++)
				{
					Rectangle r = new Rectangle(xs[i], 0, xs[i + 1] - xs[i], HeadH);
					bool on = cols[i] >= sel.C1 && cols[i] <= sel.C2;
					g.FillRectangle(on ? SystemBrushes.ControlDark : SystemBrushes.Control, r);
					g.DrawRectangle(SystemPens.ControlDarkDark, r.X, r.Y, r.Width, r.Height - 1);
					g.DrawString(Sheet.ColName(cols[i]), hf, SystemBrushes.ControlText, r, sf);
				}
				for (int j = 0; j < rows.Count; j++)
				{
					Rectangle r = new Rectangle(0, ys[j], HeadW, ys[j + 1] - ys[j]);
					bool on = rows[j] >= sel.R1 && rows[j] <= sel.R2;
					g.FillRectangle(on ? SystemBrushes.ControlDark : SystemBrushes.Control, r);
					g.DrawRectangle(SystemPens.ControlDarkDark, r.X, r.Y, r.Width - 1, r.Height);
					if (S.Rows[rows[j]].Break) g.DrawLine(Pens.Blue, HeadW, ys[j], body.Right, ys[j]);
					g.DrawString(rows[j].ToString(CultureInfo.InvariantCulture), hf, SystemBrushes.ControlText, r, sf);
				}
				g.FillRectangle(SystemBrushes.Control, 0, 0, HeadW, HeadH);
				// sheet tabs and the sheet list button
				int ty = ClientSize.Height - TabH;
				g.FillRectangle(SystemBrushes.Control, 0, ty, ClientSize.Width, TabH);
				g.DrawRectangle(SystemPens.ControlDark, 0, ty, BtnW - 1, TabH - 1);
				g.DrawString("≡", hf, SystemBrushes.ControlText, new Rectangle(0, ty, BtnW, TabH), sf);
				foreach (KeyValuePair<int, Rectangle> t in TabRects(g))
				{
					g.FillRectangle(t.Key == cur ? Brushes.White : SystemBrushes.Control, t.Value);
					g.DrawRectangle(SystemPens.ControlDarkDark, t.Value);
					g.DrawString(book[t.Key].Label, hf, SystemBrushes.ControlText, t.Value, sf);
				}
			}
		}

		List<KeyValuePair<int, Rectangle>> TabRects(Graphics g)
		{
			List<KeyValuePair<int, Rectangle>> list = new List<KeyValuePair<int, Rectangle>>();
			int ty = ClientSize.Height - TabH, limit = hsb.Left;
			tabFirst = Math.Min(tabFirst, cur);
			for (int pass = 0; pass < book.Count; pass++)
			{
				list.Clear();
				int x = BtnW + 2;
				for (int i = tabFirst; i < book.Count; i++)
				{
					int w = (int)g.MeasureString(book[i].Label, Font).Width + 16;
					if (x + w > limit && i > tabFirst) break;
					list.Add(new KeyValuePair<int, Rectangle>(i, new Rectangle(x, ty, w, TabH - 1)));
					x += w;
				}
				if (list.Exists(t => t.Key == cur) || tabFirst >= cur) break;
				tabFirst++;
			}
			return list;
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout(e);
			int w = ClientSize.Width, vw = SystemInformation.VerticalScrollBarWidth;
			vsb.SetBounds(w - vw, 0, vw, Math.Max(0, ClientSize.Height - TabH));
			hsb.SetBounds(w / 2, ClientSize.Height - TabH, Math.Max(10, w / 2 - vw), TabH);
		}

		void UpdateScroll()
		{
			int vm = Math.Max(1, S.RowCount - 1 + vsb.LargeChange - 1), hm = Math.Max(1, S.ColCount - 1 + hsb.LargeChange - 1);
			if (vsb.Maximum != vm) vsb.Maximum = vm;
			if (hsb.Maximum != hm) hsb.Maximum = hm;
			int tv = Math.Min(Math.Max(1, topRow), vm), lv = Math.Min(Math.Max(1, leftCol), hm);
			if (vsb.Value != tv) vsb.Value = tv;
			if (hsb.Value != lv) hsb.Value = lv;
		}

		static Font GetFont(CellData d, Font def)
		{
			string name = d == null || d.FontName == null ? "宋体" : d.FontName;
			float size = d == null || d.FontSize <= 0 ? 9f : d.FontSize;
			FontStyle st = (FontStyle)((d == null ? 0 : d.Style) & 7);
			if (d != null && d.Link != null) st |= FontStyle.Underline;
			string key = name + "|" + size + "|" + (int)st;
			Font f;
			if (!fonts.TryGetValue(key, out f))
			{
				try { f = new Font(name, size, st); }
				catch { f = new Font(FontFamily.GenericSansSerif, size, st); }
				fonts[key] = f;
			}
			return f;
		}

		/// <summary>Draws the given (visible) columns and rows of a sheet from (x0,y0), in pixels, with merged ranges, borders and, on screen, grid lines.</summary>
		internal static void DrawCells(Graphics g, Sheet s, IList<int> cols, IList<int> rows, float x0, float y0, bool grid)
		{
			float[] xs = new float[cols.Count + 1], ys = new float[rows.Count + 1];
			xs[0] = x0; ys[0] = y0;
			for (int i = 0; i < cols.Count; i++) xs[i + 1] = xs[i] + s.Cols[cols[i]].W;
			for (int j = 0; j < rows.Count; j++) ys[j + 1] = ys[j] + s.Rows[rows[j]].H;
			using (Pen gp = new Pen(Color.FromArgb(220, 220, 220)))
			using (StringFormat sf = new StringFormat())
				for (int j = 0; j < rows.Count; j++)
					for (int i = 0; i < cols.Count; i++)
					{
						int c = cols[i], r = rows[j];
						Area m = s.MergeAt(c, r);
						int i2 = i, j2 = j, border;
						CellData d;
						if (m != null)
						{
							if ((i > 0 && cols[i - 1] >= m.C1) || (j > 0 && rows[j - 1] >= m.R1)) continue;
							while (i2 + 1 < cols.Count && cols[i2 + 1] <= m.C2) i2++;
							while (j2 + 1 < rows.Count && rows[j2 + 1] <= m.R2) j2++;
							d = s.Get(m.C1, m.R1);
							border = 0;
							for (int y = m.R1; y <= m.R2; y++)
								for (int x = m.C1; x <= m.C2; x++) { CellData e = s.Get(x, y); if (e != null) border |= e.Border; }
							c = m.C1; r = m.R1;
						}
						else { d = s.Get(c, r); border = d == null ? 0 : d.Border; }
						RectangleF rc = RectangleF.FromLTRB(xs[i], ys[j], xs[i2 + 1], ys[j2 + 1]);
						if (rc.Width <= 0 || rc.Height <= 0) continue;
						if (m != null || (d != null && d.Back != 0))
							using (Brush b = new SolidBrush(d != null && d.Back != 0 ? Color.FromArgb(d.Back) : Color.White)) g.FillRectangle(b, rc);
						if (grid) g.DrawRectangle(gp, rc.X, rc.Y, rc.Width, rc.Height);
						string text = s.Display(c, r);
						if (text.Length > 0)
						{
							bool number = d != null && (d.Num.HasValue || d.Formula != null);
							int al = d == null ? 0 : d.Align;
							sf.Alignment = (al & 4) != 0 ? StringAlignment.Center : (al & 2) != 0 ? StringAlignment.Far : (al & 1) != 0 ? StringAlignment.Near : number ? StringAlignment.Far : StringAlignment.Near;
							sf.LineAlignment = (al & 8) != 0 ? StringAlignment.Near : (al & 16) != 0 ? StringAlignment.Far : StringAlignment.Center;
							sf.FormatFlags = (d != null && d.Wrap) || text.IndexOf('\n') >= 0 ? 0 : StringFormatFlags.NoWrap;
							RectangleF tr = RectangleF.Inflate(rc, -2, -1);
							Color fc = d != null && d.Fore != 0 ? Color.FromArgb(d.Fore) : d != null && d.Link != null ? Color.Blue : Color.Black;
							using (Brush b = new SolidBrush(fc)) g.DrawString(text, GetFont(d, null), b, tr, sf);
						}
						if (border != 0)
						{
							if ((border & 1) != 0) g.DrawLine(Pens.Black, rc.Left, rc.Top, rc.Left, rc.Bottom);
							if ((border & 2) != 0) g.DrawLine(Pens.Black, rc.Left, rc.Top, rc.Right, rc.Top);
							if ((border & 4) != 0) g.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom);
							if ((border & 8) != 0) g.DrawLine(Pens.Black, rc.Left, rc.Bottom, rc.Right, rc.Bottom);
						}
					}
		}

		static int BestHeight(Sheet s, int row)
		{
			if (row < 1 || row >= s.RowCount) return 0;
			int best = 0;
			using (Bitmap bm = new Bitmap(1, 1))
			using (Graphics g = Graphics.FromImage(bm))
				for (int c = 1; c < s.ColCount; c++)
				{
					string t = s.Display(c, row);
					if (t.Length == 0) continue;
					CellData d = s.Get(c, row);
					Area m = s.MergeAt(c, row);
					int w = 0;
					for (int x = m == null ? c : m.C1; x <= (m == null ? c : m.C2); x++) w += s.Cols[x].W;
					bool wrap = (d != null && d.Wrap) || t.IndexOf('\n') >= 0;
					SizeF sz = g.MeasureString(t, GetFont(d, null), wrap ? Math.Max(1, w - 4) : 100000);
					if (m != null && m.R2 > m.R1) continue;
					best = Math.Max(best, (int)Math.Ceiling(sz.Height) + 4);
				}
			return best;
		}
		#endregion

		#region mouse and keyboard
		/// <summary>0 none, 1 cells, 2 row header, 3 column header, 4 corner, 5 sheet tabs, 6 sheet list button.</summary>
		int HitTest(Point p, out int col, out int row)
		{
			col = row = 0;
			int ty = ClientSize.Height - TabH;
			if (p.Y >= ty)
			{
				if (p.X < BtnW) return 6;
				if (p.X >= hsb.Left) return 0;
				col = -1;
				using (Graphics g = CreateGraphics())
					foreach (KeyValuePair<int, Rectangle> t in TabRects(g)) if (t.Value.Contains(p)) { col = t.Key; return 5; }
				return 5;
			}
			if (p.X >= Body.Right) return 0;
			List<int> xs, ys;
			List<int> cols = VisibleCols(out xs), rows = VisibleRows(out ys);
			for (int i = 0; i < cols.Count; i++) if (p.X >= xs[i] && p.X < xs[i + 1]) col = cols[i];
			for (int j = 0; j < rows.Count; j++) if (p.Y >= ys[j] && p.Y < ys[j + 1]) row = rows[j];
			if (p.X < HeadW && p.Y < HeadH) return 4;
			if (p.X < HeadW) return row > 0 ? 2 : 0;
			if (p.Y < HeadH) return col > 0 ? 3 : 0;
			return col > 0 && row > 0 ? 1 : 0;
		}

		/// <summary>The column whose right edge (or row whose bottom edge) is under the mouse in a header.</summary>
		int EdgeAt(Point p, bool column)
		{
			List<int> pos;
			List<int> items = column ? VisibleCols(out pos) : VisibleRows(out pos);
			int v = column ? p.X : p.Y;
			for (int i = 0; i < items.Count; i++) if (Math.Abs(v - pos[i + 1]) <= 2) return items[i];
			return 0;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			Focus();
			EndEdit(true);
			int c, r, sec = HitTest(e.Location, out c, out r);
			if (e.Button == MouseButtons.Left)
			{
				if (sec == 3 && (resizeCol = EdgeAt(e.Location, true)) > 0) { resizeStart = e.X; resizeOrig = S.Cols[resizeCol].W; return; }
				if (sec == 2 && (resizeRow = EdgeAt(e.Location, false)) > 0) { resizeStart = e.Y; resizeOrig = S.Rows[resizeRow].H; return; }
				bool shift = (ModifierKeys & Keys.Shift) != 0;
				switch (sec)
				{
					case 1: if (shift) { ec = c; er = r; } else { ac = ec = c; ar = er = r; } selecting = true; break;
					case 2: if (!shift) { ac = 1; ar = r; } ec = S.ColCount - 1; er = r; selecting = true; break;
					case 3: if (!shift) { ac = c; ar = 1; } ec = c; er = S.RowCount - 1; selecting = true; break;
					case 4: ac = ar = 1; ec = S.ColCount - 1; er = S.RowCount - 1; break;
					case 5: SetCurSheet(c); break;
					case 6: ShowMenu(e.Location, 6, 0, 0); break;
				}
				Invalidate();
			}
			else if (e.Button == MouseButtons.Right)
			{
				// A right click outside the selection selects the cell, row or column under the mouse first.
				Area a = Selection;
				if (sec == 1 && !a.Contains(c, r)) { ac = ec = c; ar = er = r; }
				else if (sec == 2 && (r < a.R1 || r > a.R2 || a.C1 > 1 || a.C2 < S.ColCount - 1)) { ac = 1; ec = S.ColCount - 1; ar = er = r; }
				else if (sec == 3 && (c < a.C1 || c > a.C2 || a.R1 > 1 || a.R2 < S.RowCount - 1)) { ar = 1; er = S.RowCount - 1; ac = ec = c; }
				Invalidate();
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			int c, r, sec = HitTest(e.Location, out c, out r);
			if (resizeCol > 0) { S.Cols[resizeCol].W = Math.Max(2, resizeOrig + e.X - resizeStart); Invalidate(); return; }
			if (resizeRow > 0) { S.Rows[resizeRow].H = Math.Max(2, resizeOrig + e.Y - resizeStart); Invalidate(); return; }
			Cursor = sec == 3 && EdgeAt(e.Location, true) > 0 ? Cursors.VSplit : sec == 2 && EdgeAt(e.Location, false) > 0 ? Cursors.HSplit : painter ? Cursors.Cross : Cursors.Default;
			if (!selecting || e.Button != MouseButtons.Left) return;
			if (c > 0 && (sec == 1 || sec == 3)) ec = c;
			if (r > 0 && (sec == 1 || sec == 2)) er = r;
			Invalidate();
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			resizeCol = resizeRow = 0;
			if (selecting && painter && e.Button == MouseButtons.Left)
			{
				Area a = Selection;
				Undoable(() => { for (int y = a.R1; y <= a.R2; y++) for (int x = a.C1; x <= a.C2; x++) S.At(x, y).CopyFormat(painterFormat); });
				painter = false;
				Invalidate();
			}
			selecting = false;
			if (e.Button == MouseButtons.Right)
			{
				int c, r, sec = HitTest(e.Location, out c, out r);
				if (sec == 5 && c >= 0 && c < book.Count) SetCurSheet(c);
				if (sec > 0) ShowMenu(e.Location, sec, c, r);
			}
		}

		protected override void OnMouseDoubleClick(MouseEventArgs e)
		{
			base.OnMouseDoubleClick(e);
			int c, r;
			if (HitTest(e.Location, out c, out r) == 1) BeginEdit(null);
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			topRow = Clamp(topRow - e.Delta / 40, S.RowCount);
			Invalidate();
		}

		protected override bool IsInputKey(Keys k)
		{
			switch (k & Keys.KeyCode)
			{
				case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Enter: case Keys.Tab: return true;
			}
			return base.IsInputKey(k);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			int dc = 0, dr = 0;
			switch (e.KeyCode)
			{
				case Keys.Up: dr = -1; break;
				case Keys.Down: case Keys.Enter: dr = 1; break;
				case Keys.Left: dc = -1; break;
				case Keys.Right: case Keys.Tab: dc = 1; break;
				case Keys.PageUp: dr = -20; break;
				case Keys.PageDown: dr = 20; break;
				case Keys.F2: BeginEdit(null); return;
				case Keys.Delete: Undoable(() => Clear(1)); return;
				default:
					if (!e.Control) return;
					Area a = Selection;
					if (e.KeyCode == Keys.C) CopyRange(a.C1, a.R1, a.C2, a.R2);
					else if (e.KeyCode == Keys.X) Undoable(() => CutRange(a.C1, a.R1, a.C2, a.R2));
					else if (e.KeyCode == Keys.V) Undoable(() => Paste(a.C1, a.R1, 0, 0, 0));
					else if (e.KeyCode == Keys.Z) Undo();
					else if (e.KeyCode == Keys.Y) Redo();
					return;
			}
			e.Handled = true;
			Area m = S.MergeAt(ac, ar);
			if (m != null && dr > 0) dr += m.R2 - ar;
			if (m != null && dc > 0) dc += m.C2 - ac;
			if (e.Shift && e.KeyCode != Keys.Enter && e.KeyCode != Keys.Tab) { ec = Clamp(ec + dc, S.ColCount); er = Clamp(er + dr, S.RowCount); ScrollTo(ec, er); }
			else { ac = ec = Clamp(ac + dc, S.ColCount); ar = er = Clamp(ar + dr, S.RowCount); ScrollTo(ac, ar); }
			Invalidate();
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (!char.IsControl(e.KeyChar)) { BeginEdit(e.KeyChar.ToString()); e.Handled = true; }
		}

		void ScrollTo(int c, int r)
		{
			if (r < topRow) topRow = r;
			if (c < leftCol) leftCol = c;
			List<int> p;
			while (r > topRow && !VisibleRows(out p).Contains(r + 1) && r + 1 < S.RowCount) topRow++;
			while (c > leftCol && !VisibleCols(out p).Contains(c + 1) && c + 1 < S.ColCount) leftCol++;
		}

		void BeginEdit(string start)
		{
			Area m = S.MergeAt(ac, ar);
			if (m != null) { ac = m.C1; ar = m.R1; }
			ec = ac; er = ar;
			ScrollTo(ac, ar);
			Rectangle rc = AreaRect(m ?? new Area(ac, ar, ac, ar));
			if (rc.IsEmpty) return;
			CellData d = S.Get(ac, ar);
			editBox.Font = GetFont(d, null);
			editBox.Bounds = rc;
			editBox.Text = start ?? (d != null && d.Formula != null ? d.Formula : S.Display(ac, ar));
			editBox.Tag = new Point(ac, ar);
			editBox.Visible = true;
			editBox.Focus();
			editBox.SelectionStart = editBox.Text.Length;
		}

		void EditKeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Enter) { EndEdit(true); OnKeyDown(new KeyEventArgs(Keys.Down)); e.Handled = true; }
			else if (e.KeyCode == Keys.Escape) { EndEdit(false); e.Handled = true; }
		}

		void EndEdit(bool commit)
		{
			if (!editBox.Visible) return;
			editBox.Visible = false;
			Point p = (Point)editBox.Tag;
			string t = editBox.Text;
			if (commit && t != (S.Get(p.X, p.Y) != null && S.Get(p.X, p.Y).Formula != null ? S.Get(p.X, p.Y).Formula : S.Display(p.X, p.Y)))
				Undoable(() =>
				{
					double v;
					if (t.StartsWith("=") && t.Length > 1) SetFormula(p.X, p.Y, cur, t);
					else if (t.Trim().Length > 0 && double.TryParse(t.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v)) SetCellDouble(p.X, p.Y, cur, v);
					else SetCellString(p.X, p.Y, cur, t);
				});
			Focus();
			Invalidate();
		}
		#endregion

		#region context menu
		/// <summary>Adds an item to the context menu while MenuStart runs: empty text is a separator, flag 8 checks it, flag 1 greys it.</summary>
		public void AddPopMenu(int id, string text, int flag)
		{
			if (menuItems == null) return;
			menuItems.Add(new KeyValuePair<int, string>(id, text ?? ""));
			menuFlags.Add(flag);
		}

		void ShowMenu(Point at, int section, int col, int row)
		{
			if (MenuStart == null) return;
			if (section == 1) { col = ac; row = ar; }
			menuItems = new List<KeyValuePair<int, string>>(); menuFlags = new List<int>();
			try { MenuStart(this, new _DCell2000Events_MenuStartEvent(col, row, section)); }
			finally
			{
				List<KeyValuePair<int, string>> items = menuItems; List<int> flags = menuFlags;
				menuItems = null; menuFlags = null;
				if (items.Count > 0)
				{
					ContextMenuStrip menu = new ContextMenuStrip();
					for (int i = 0; i < items.Count; i++)
					{
						if (items[i].Value.Length == 0) { menu.Items.Add(new ToolStripSeparator()); continue; }
						int id = items[i].Key;
						ToolStripMenuItem mi = new ToolStripMenuItem(items[i].Value) { Checked = (flags[i] & 8) != 0, Enabled = (flags[i] & 1) == 0 };
						mi.Click += (s, e) => BeginInvoke((MethodInvoker)(() => DoMenuCommand(id, section, col, row)));
						menu.Items.Add(mi);
					}
					menu.Show(this, at);
				}
			}
		}

		void DoMenuCommand(int id, int section, int col, int row)
		{
			Undoable(() => { if (MenuCommand != null) MenuCommand(this, new _DCell2000Events_MenuCommandEvent(col, row, id)); });
			// The sheet list (section 6) numbers the sheets from 1050 on; choosing one shows it.
			if (section == 6 && id >= 1050 && id < 1050 + book.Count) SetCurSheet(id - 1050);
			Invalidate();
		}

		/// <summary>Takes the format of the current cell; the next selection made with the mouse receives it.</summary>
		public void FormatPainter()
		{
			CellData d = S.Get(ac, ar);
			painterFormat = d == null ? new CellData() : d.FormatOnly();
			painter = true;
			Cursor = Cursors.Cross;
		}
		#endregion
	}
}
