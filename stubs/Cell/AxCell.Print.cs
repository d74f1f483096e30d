// Stand-in for the Cell report control (AxCELL50Lib.AxCell), written from the program's call sites: printing, Excel files (through NPOI) and the control's dialogs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using HorizontalAlignment = NPOI.SS.UserModel.HorizontalAlignment;
using BorderStyle = NPOI.SS.UserModel.BorderStyle;
using PaperSize = System.Drawing.Printing.PaperSize;
using BorderStyle2 = System.Windows.Forms.BorderStyle;
using System.Drawing.Drawing2D;

namespace AxCELL50Lib
{
	public partial class AxCell
	{
		#region printing
		static bool HasPrinter { get { try { return PrinterSettings.InstalledPrinters.Count > 0; } catch { return false; } } }

		PrintDocument MakeDocument(Sheet s)
		{
			PrintDocument doc = new PrintDocument { DocumentName = s.Label };
			doc.DefaultPageSettings.Landscape = s.Landscape;
			doc.DefaultPageSettings.Margins = new Margins(s.ML, s.MR, s.MT, s.MB);
			if (!string.IsNullOrEmpty(s.Paper))
				try { foreach (PaperSize p in doc.PrinterSettings.PaperSizes) if (p.PaperName == s.Paper) doc.DefaultPageSettings.PaperSize = p; }
				catch { }
			List<List<int>> pages = null;
			int page = 0;
			doc.BeginPrint += (o, e) => { pages = null; page = 0; };
			doc.PrintPage += (o, e) => { e.HasMorePages = DrawPage(e.Graphics, s, e.MarginBounds, ref pages, page++); };
			return doc;
		}

		/// <summary>Draws one page of a sheet in 1/100 inch units: its rows, scaled down to the page width if wider, then the bottom title rows; true if more pages follow.</summary>
		static bool DrawPage(Graphics g, Sheet s, RectangleF mb, ref List<List<int>> pages, int page)
		{
			List<int> cols = new List<int>(), titles = new List<int>();
			for (int c = 1; c < s.ColCount; c++) if (!s.Cols[c].Hidden) cols.Add(c);
			if (s.BTitle1 > 0) for (int r = s.BTitle1; r <= s.BTitle2 && r < s.RowCount; r++) if (!s.Rows[r].Hidden) titles.Add(r);
			float width = 0, titleH = 0;
			foreach (int c in cols) width += s.Cols[c].W;
			foreach (int r in titles) titleH += s.Rows[r].H;
			float k = 100f / 96f;
			if (width * k > mb.Width) k = mb.Width / width;
			if (pages == null) pages = Paginate(s, titles, mb.Height / k - titleH);
			if (page >= pages.Count) return false;
			GraphicsState st = g.Save();
			g.TranslateTransform(mb.Left, mb.Top);
			g.ScaleTransform(k, k);
			DrawCells(g, s, cols, pages[page], 0, 0, false);
			float y = 0;
			foreach (int r in pages[page]) y += s.Rows[r].H;
			if (titles.Count > 0) DrawCells(g, s, cols, titles, 0, y, false);
			g.Restore(st);
			return page + 1 < pages.Count;
		}

		/// <summary>Splits the visible rows (without the bottom title rows) into pages of the given height, honouring page breaks.</summary>
		static List<List<int>> Paginate(Sheet s, List<int> titles, float height)
		{
			List<List<int>> pages = new List<List<int>>();
			List<int> page = new List<int>();
			float h = 0;
			for (int r = 1; r < s.RowCount; r++)
			{
				if (s.Rows[r].Hidden || titles.Contains(r)) continue;
				if (page.Count > 0 && (s.Rows[r].Break || h + s.Rows[r].H > height)) { pages.Add(page); page = new List<int>(); h = 0; }
				page.Add(r);
				h += s.Rows[r].H;
			}
			if (page.Count > 0 || pages.Count == 0) pages.Add(page);
			return pages;
		}

		/// <summary>Shows the print preview of a sheet; printing starts from its print button. Without an installed printer the pages are shown on an A4 (or the saved paper) page of the control's own.</summary>
		public int PrintPreview(int type, int sheet)
		{
			if (Sh(sheet) == null) return 0;
			EndEdit(true);
			try
			{
				if (HasPrinter)
					using (PrintPreviewDialog d = new PrintPreviewDialog { Width = 800, Height = 600 })
					{
						d.Document = MakeDocument(book[sheet]);
						d.ShowDialog(this);
					}
				else OwnPreview(book[sheet]);
				return 1;
			}
			catch (Exception ex) { MessageBox.Show(ex.Message); return 0; }
		}

		void OwnPreview(Sheet s)
		{
			Size paper = s.Paper == "A3" ? new Size(1169, 1654) : new Size(827, 1169);
			if (s.Landscape) paper = new Size(paper.Height, paper.Width);
			RectangleF mb = RectangleF.FromLTRB(s.ML, s.MT, paper.Width - s.MR, paper.Height - s.MB);
			List<Bitmap> images = new List<Bitmap>();
			List<List<int>> pages = null;
			for (bool more = true; more; )
			{
				Bitmap b = new Bitmap(paper.Width, paper.Height);
				using (Graphics g = Graphics.FromImage(b)) { g.Clear(Color.White); more = DrawPage(g, s, mb, ref pages, images.Count); }
				images.Add(b);
			}
			using (Form f = new Form { Text = "打印预览 - " + s.Label, Width = 900, Height = 700, StartPosition = FormStartPosition.CenterParent, ShowInTaskbar = false })
			{
				Panel top = new Panel { Dock = DockStyle.Top, Height = 30 };
				Panel view = new Panel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = Color.Gray };
				PictureBox pic = new PictureBox { SizeMode = PictureBoxSizeMode.AutoSize, Location = new Point(10, 10), BorderStyle = BorderStyle2.FixedSingle };
				Label lbl = new Label { Bounds = new Rectangle(180, 8, 200, 20) };
				Button prev = new Button { Text = "上一页", Bounds = new Rectangle(5, 3, 80, 24) }, next = new Button { Text = "下一页", Bounds = new Rectangle(90, 3, 80, 24) };
				int n = 0;
				Action show = () => { pic.Image = images[n]; lbl.Text = "第 " + (n + 1) + " 页 / 共 " + images.Count + " 页"; prev.Enabled = n > 0; next.Enabled = n + 1 < images.Count; };
				prev.Click += (o, e) => { n--; show(); };
				next.Click += (o, e) => { n++; show(); };
				view.Controls.Add(pic);
				top.Controls.AddRange(new Control[] { prev, next, lbl });
				f.Controls.Add(view); f.Controls.Add(top);
				show();
				f.ShowDialog(this);
			}
			foreach (Bitmap b in images) b.Dispose();
		}

		/// <summary>Page setup (paper, orientation, margins) of the current sheet.</summary>
		public void PrintPageSetup()
		{
			Sheet s = S;
			try
			{
				if (!HasPrinter) throw new InvalidOperationException("no printer");
				PageSettings ps = MakeDocument(s).DefaultPageSettings;
				using (PageSetupDialog d = new PageSetupDialog { PageSettings = ps, EnableMetric = false })
				{
					if (d.ShowDialog(this) != DialogResult.OK) return;
					s.Landscape = ps.Landscape;
					s.ML = ps.Margins.Left; s.MR = ps.Margins.Right; s.MT = ps.Margins.Top; s.MB = ps.Margins.Bottom;
					s.Paper = ps.PaperSize == null ? "" : ps.PaperSize.PaperName;
				}
			}
			catch
			{
				// Without a printer the system dialog cannot open: orientation and margins are asked for plainly.
				string v = Ask("页面设置", "方向(0 纵向, 1 横向) 左 上 右 下边距(1/100 英寸):",
					(s.Landscape ? "1" : "0") + " " + s.ML + " " + s.MT + " " + s.MR + " " + s.MB);
				if (v == null) return;
				string[] f = v.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
				int[] n = new int[5];
				for (int i = 0; i < 5; i++) if (f.Length <= i || !int.TryParse(f[i], out n[i])) return;
				s.Landscape = n[0] != 0; s.ML = n[1]; s.MT = n[2]; s.MR = n[3]; s.MB = n[4];
			}
		}
		#endregion

		#region Excel
		/// <summary>Writes every sheet to an Excel 97-2003 (.xls) file; 1 on success, 0 on failure.</summary>
		public int ExportExcelFile(string path)
		{
			try
			{
				HSSFWorkbook wb = new HSSFWorkbook();
				Dictionary<string, ICellStyle> styles = new Dictionary<string, ICellStyle>();
				HashSet<string> names = new HashSet<string>();
				foreach (Sheet s in book)
				{
					string name = SheetName(s.Label, names);
					ISheet sh = wb.CreateSheet(name);
					sh.PrintSetup.Landscape = s.Landscape;
					for (int c = 1; c < s.ColCount; c++)
					{
						sh.SetColumnWidth(c - 1, Math.Min(255 * 256, s.Cols[c].W * 256 / 7));
						if (s.Cols[c].Hidden) sh.SetColumnHidden(c - 1, true);
					}
					for (int r = 1; r < s.RowCount; r++)
					{
						RowInfo ri = s.Rows[r];
						IRow row = sh.CreateRow(r - 1);
						row.HeightInPoints = ri.H * 0.75f;
						if (ri.Hidden) row.ZeroHeight = true;
						if (ri.Break && r > 1) sh.SetRowBreak(r - 2);
						for (int c = 1; c < s.ColCount; c++)
						{
							CellData d = ri.C[c];
							if (d == null) continue;
							ICell cell = row.CreateCell(c - 1);
							if (d.Formula != null)
							{
								try { cell.SetCellFormula(d.Formula.TrimStart('=')); }
								catch { cell.SetCellValue(s.Value(c, r)); }
							}
							else if (d.Num.HasValue) cell.SetCellValue(d.Num.Value);
							else if (!string.IsNullOrEmpty(d.Text)) cell.SetCellValue(d.Text);
							if (d.HasFormat) cell.CellStyle = Style(wb, styles, d);
						}
					}
					foreach (Area m in s.Merges) sh.AddMergedRegion(new CellRangeAddress(m.R1 - 1, m.R2 - 1, m.C1 - 1, m.C2 - 1));
				}
				using (FileStream f = File.Create(path)) wb.Write(f);
				return 1;
			}
			catch { return 0; }
		}

		static string SheetName(string label, HashSet<string> used)
		{
			string n = (label ?? "").Trim();
			foreach (char ch in "[]:*?/\\") n = n.Replace(ch, '_');
			if (n.Length == 0) n = "Sheet";
			if (n.Length > 28) n = n.Substring(0, 28);
			string b = n;
			for (int i = 2; !used.Add(n.ToUpperInvariant()); i++) n = b + "(" + i + ")";
			return n;
		}

		static ICellStyle Style(HSSFWorkbook wb, Dictionary<string, ICellStyle> cache, CellData d)
		{
			string key = d.NumType + "|" + d.Digits + "|" + d.Align + "|" + d.Style + "|" + d.Border + "|" + d.FontName + "|" + d.FontSize + "|" + d.Wrap;
			ICellStyle st;
			if (cache.TryGetValue(key, out st)) return st;
			st = wb.CreateCellStyle();
			if (d.NumType == 1 && d.Digits >= 0) st.DataFormat = wb.CreateDataFormat().GetFormat(d.Digits == 0 ? "0" : "0." + new string('0', d.Digits));
			st.Alignment = (d.Align & 4) != 0 ? HorizontalAlignment.Center : (d.Align & 2) != 0 ? HorizontalAlignment.Right : (d.Align & 1) != 0 ? HorizontalAlignment.Left : HorizontalAlignment.General;
			st.VerticalAlignment = (d.Align & 8) != 0 ? VerticalAlignment.Top : (d.Align & 16) != 0 ? VerticalAlignment.Bottom : VerticalAlignment.Center;
			if ((d.Border & 1) != 0) st.BorderLeft = BorderStyle.Thin;
			if ((d.Border & 2) != 0) st.BorderTop = BorderStyle.Thin;
			if ((d.Border & 4) != 0) st.BorderRight = BorderStyle.Thin;
			if ((d.Border & 8) != 0) st.BorderBottom = BorderStyle.Thin;
			st.WrapText = d.Wrap;
			IFont f = wb.CreateFont();
			f.FontName = d.FontName ?? "宋体";
			f.FontHeightInPoints = d.FontSize > 0 ? d.FontSize : 9;
			f.IsBold = (d.Style & 1) != 0;
			f.IsItalic = (d.Style & 2) != 0;
			if ((d.Style & 4) != 0) f.Underline = FontUnderlineType.Single;
			st.SetFont(f);
			return cache[key] = st;
		}

		/// <summary>Replaces the workbook with the sheets of an Excel file (.xls or .xlsx): values, merges, sizes; 1 on success, 0 on failure.</summary>
		int ImportExcelFile(string path)
		{
			try
			{
				IWorkbook wb;
				using (FileStream f = File.OpenRead(path)) wb = WorkbookFactory.Create(f);
				DataFormatter fmt = new DataFormatter();
				List<Sheet> sheets = new List<Sheet>();
				for (int i = 0; i < wb.NumberOfSheets; i++)
				{
					ISheet sh = wb.GetSheetAt(i);
					int rows = sh.LastRowNum + 1, cols = 1;
					for (int r = 0; r < rows; r++) { IRow row = sh.GetRow(r); if (row != null) cols = Math.Max(cols, (int)row.LastCellNum); }
					Sheet s = new Sheet(sh.SheetName, cols + 1, rows + 1);
					for (int c = 1; c < s.ColCount; c++) s.Cols[c].W = Math.Max(8, (int)(Convert.ToDouble(sh.GetColumnWidth(c - 1)) * 7 / 256));
					for (int r = 1; r < s.RowCount; r++)
					{
						IRow row = sh.GetRow(r - 1);
						if (row == null) continue;
						s.Rows[r].H = Math.Max(8, (int)(row.HeightInPoints / 0.75f));
						s.Rows[r].Hidden = row.ZeroHeight;
						foreach (ICell cell in row)
						{
							CellData d = s.At(cell.ColumnIndex + 1, r);
							if (d == null) continue;
							CellType t = cell.CellType == CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
							if (t == CellType.Numeric && !DateUtil.IsCellDateFormatted(cell)) d.Num = cell.NumericCellValue;
							else if (t == CellType.String) d.Text = cell.StringCellValue;
							else if (t != CellType.Blank && t != CellType.Error) d.Text = fmt.FormatCellValue(cell);
						}
					}
					for (int m = 0; m < sh.NumMergedRegions; m++)
					{
						CellRangeAddress a = sh.GetMergedRegion(m);
						s.Merge(new Area(a.FirstColumn + 1, a.FirstRow + 1, a.LastColumn + 1, a.LastRow + 1));
					}
					sheets.Add(s);
				}
				if (sheets.Count == 0) return 0;
				Load(sheets);
				fileName = path;
				return 1;
			}
			catch { return 0; }
		}
		#endregion

		#region dialogs
		/// <summary>Asks for one line of text; null if cancelled.</summary>
		string Ask(string title, string prompt, string value)
		{
			using (Form f = new Form { Text = title, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(360, 100), MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false })
			{
				TextBox t = new TextBox { Text = value ?? "", Bounds = new Rectangle(10, 32, 340, 22) };
				Button ok = new Button { Text = "确定", DialogResult = DialogResult.OK, Bounds = new Rectangle(190, 66, 75, 24) };
				Button no = new Button { Text = "取消", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(275, 66, 75, 24) };
				f.Controls.AddRange(new Control[] { new Label { Text = prompt, Bounds = new Rectangle(10, 8, 340, 20) }, t, ok, no });
				f.AcceptButton = ok; f.CancelButton = no;
				return f.ShowDialog(this) == DialogResult.OK ? t.Text : null;
			}
		}

		/// <summary>Asks for the formula of a cell (e.g. =SUM(B2:B9)*2) and sets it.</summary>
		public void FormulaWizard(int col, int row)
		{
			if (!S.Valid(col, row)) return;
			string v = Ask("输入公式", "单元格 " + Sheet.ColName(col) + row + " 的公式:", GetFormula(col, row, cur));
			if (v != null) Undoable(() => SetFormula(col, row, cur, v.Trim()));
		}

		/// <summary>Asks for the hyperlink of the current cell.</summary>
		public void HyperlinkDlg()
		{
			CellData d = S.Get(ac, ar);
			string v = Ask("超链接", "链接地址:", d == null ? "" : d.Link);
			if (v != null) Undoable(() => S.At(ac, ar).Link = v.Length == 0 ? null : v);
			Invalidate();
		}

		/// <summary>Orders the sheets: the labels can be moved up and down.</summary>
		public void SortStyleSheetDlg()
		{
			using (Form f = new Form { Text = "表页排序", FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(300, 240), MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false })
			{
				ListBox lb = new ListBox { Bounds = new Rectangle(10, 10, 190, 220) };
				foreach (Sheet s in book) lb.Items.Add(new SheetItem(s));
				lb.SelectedIndex = cur;
				Button up = new Button { Text = "上移", Bounds = new Rectangle(210, 10, 80, 24) };
				Button down = new Button { Text = "下移", Bounds = new Rectangle(210, 40, 80, 24) };
				Button ok = new Button { Text = "确定", DialogResult = DialogResult.OK, Bounds = new Rectangle(210, 176, 80, 24) };
				Button no = new Button { Text = "取消", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(210, 206, 80, 24) };
				EventHandler move = (s, e) =>
				{
					int i = lb.SelectedIndex, j = i + (s == up ? -1 : 1);
					if (i < 0 || j < 0 || j >= lb.Items.Count) return;
					object o = lb.Items[i]; lb.Items.RemoveAt(i); lb.Items.Insert(j, o); lb.SelectedIndex = j;
				};
				up.Click += move; down.Click += move;
				f.Controls.AddRange(new Control[] { lb, up, down, ok, no });
				f.AcceptButton = ok; f.CancelButton = no;
				if (f.ShowDialog(this) != DialogResult.OK) return;
				Sheet current = S;
				Undoable(() =>
				{
					book = new List<Sheet>();
					foreach (SheetItem it in lb.Items) book.Add(it.S);
					cur = book.IndexOf(current);
				});
				Invalidate();
			}
		}

		class SheetItem
		{
			public readonly Sheet S;
			public SheetItem(Sheet s) { S = s; }
			public override string ToString() { return S.Label; }
		}

		/// <summary>Format of the selected cells: number digits, alignment, wrapping, borders, font and colours.</summary>
		public void CellPropertyDlg()
		{
			EndEdit(true);
			Area a = Selection;
			CellData d = (S.Get(ac, ar) ?? new CellData()).FormatOnly();
			using (Form f = new Form { Text = "单元格属性", FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(330, 250), MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false })
			{
				CheckBox num = new CheckBox { Text = "数值, 小数位数", Checked = d.NumType == 1, Bounds = new Rectangle(10, 10, 140, 22) };
				NumericUpDown dig = new NumericUpDown { Minimum = 0, Maximum = 10, Value = Math.Max(0, Math.Min(10, d.Digits)), Bounds = new Rectangle(160, 10, 60, 22) };
				ComboBox h = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Bounds = new Rectangle(90, 40, 100, 22) };
				h.Items.AddRange(new object[] { "常规", "左对齐", "居中", "右对齐" });
				h.SelectedIndex = (d.Align & 1) != 0 ? 1 : (d.Align & 4) != 0 ? 2 : (d.Align & 2) != 0 ? 3 : 0;
				ComboBox v = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Bounds = new Rectangle(90, 70, 100, 22) };
				v.Items.AddRange(new object[] { "居中", "顶端", "底端" });
				v.SelectedIndex = (d.Align & 8) != 0 ? 1 : (d.Align & 16) != 0 ? 2 : 0;
				CheckBox wrap = new CheckBox { Text = "自动换行", Checked = d.Wrap, Bounds = new Rectangle(10, 100, 140, 22) };
				CheckBox border = new CheckBox { Text = "边框", Checked = d.Border == 15, ThreeState = d.Border != 0 && d.Border != 15, Bounds = new Rectangle(160, 100, 140, 22) };
				if (border.ThreeState) border.CheckState = CheckState.Indeterminate;
				Button font = new Button { Text = "字体...", Bounds = new Rectangle(10, 135, 90, 24) };
				Button fore = new Button { Text = "文字颜色...", Bounds = new Rectangle(110, 135, 100, 24) };
				Button back = new Button { Text = "背景颜色...", Bounds = new Rectangle(220, 135, 100, 24) };
				font.Click += (s, e) =>
				{
					using (FontDialog fd = new FontDialog { Font = GetFont(d, null) })
						if (fd.ShowDialog(f) == DialogResult.OK) { d.FontName = fd.Font.Name; d.FontSize = fd.Font.Size; d.Style = (int)fd.Font.Style & 7; }
				};
				EventHandler color = (s, e) =>
				{
					using (ColorDialog cd = new ColorDialog())
						if (cd.ShowDialog(f) == DialogResult.OK) { if (s == fore) d.Fore = cd.Color.ToArgb(); else d.Back = cd.Color.ToArgb(); }
				};
				fore.Click += color; back.Click += color;
				Button ok = new Button { Text = "确定", DialogResult = DialogResult.OK, Bounds = new Rectangle(160, 215, 75, 24) };
				Button no = new Button { Text = "取消", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(245, 215, 75, 24) };
				f.Controls.AddRange(new Control[] { num, dig, new Label { Text = "水平对齐", Bounds = new Rectangle(10, 43, 80, 20) }, h,
					new Label { Text = "垂直对齐", Bounds = new Rectangle(10, 73, 80, 20) }, v, wrap, border, font, fore, back, ok, no });
				f.AcceptButton = ok; f.CancelButton = no;
				if (f.ShowDialog(this) != DialogResult.OK) return;
				d.NumType = num.Checked ? 1 : 0;
				d.Digits = (int)dig.Value;
				d.Align = new[] { 0, 1, 4, 2 }[h.SelectedIndex] | new[] { 32, 8, 16 }[v.SelectedIndex];
				d.Wrap = wrap.Checked;
				Undoable(() =>
				{
					for (int y = a.R1; y <= a.R2; y++)
						for (int x = a.C1; x <= a.C2; x++)
						{
							CellData t = S.At(x, y);
							int b = t.Border;
							t.CopyFormat(d);
							t.Border = border.CheckState == CheckState.Indeterminate ? b : border.Checked ? 15 : 0;
						}
				});
				Invalidate();
			}
		}
		#endregion
	}
}
