// Stand-in for the Cell report control (AxCELL50Lib.AxCell), written from the program's call sites: the control's programming interface.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace AxCELL50Lib
{
	public delegate void _DCell2000Events_MenuStartEventHandler(object sender, _DCell2000Events_MenuStartEvent e);
	public delegate void _DCell2000Events_MenuCommandEventHandler(object sender, _DCell2000Events_MenuCommandEvent e);

	/// <summary>Raised before the context menu opens; section: 1 cells, 2 row header, 3 column header, 4 corner, 5 sheet tabs, 6 sheet list button.</summary>
	public class _DCell2000Events_MenuStartEvent
	{
		public int col, row, section;
		public _DCell2000Events_MenuStartEvent(int col, int row, int section) { this.col = col; this.row = row; this.section = section; }
	}

	/// <summary>Raised when an item added with AddPopMenu is clicked.</summary>
	public class _DCell2000Events_MenuCommandEvent
	{
		public int col, row, itemid;
		public _DCell2000Events_MenuCommandEvent(int col, int row, int itemid) { this.col = col; this.row = row; this.itemid = itemid; }
	}

	/// <summary>A workbook of report sheets shown, edited, printed and saved in one control.</summary>
	public partial class AxCell : Control, ISupportInitialize
	{
		List<Sheet> book = new List<Sheet>();
		int cur;
		string fileName;
		static Block clip;
		readonly List<string> undo = new List<string>(), redo = new List<string>();
		int sheetSerial, undoOps;

		public AxCell()
		{
			NewBook();
			InitView();
		}

		#region host members used by the designer code
		public ContainerControl ContainingControl { get; set; }
		public AxHost.State OcxState { get; set; }
		public void BeginInit() { }
		public void EndInit() { }
		#endregion

		Sheet S { get { return book[cur]; } }
		Sheet Sh(int i) { return i >= 0 && i < book.Count ? book[i] : null; }

		void NewBook()
		{
			book = new List<Sheet>();
			sheetSerial = 0;
			book.Add(NewSheet());
			cur = 0;
			ResetView();
		}

		Sheet NewSheet() { return new Sheet("Sheet" + (++sheetSerial), 11, 31); }

		void Changed() { if (IsHandleCreated) Invalidate(); }

		/// <summary>The control's licence call. No key is accepted: it always answers 0 (failure) and changes nothing.</summary>
		public int Login(string user, string serial, string key) { return 0; }

		#region files and buffers
		public int OpenFile(string path, string password)
		{
			try
			{
				if (!File.Exists(path)) return -1;
				byte[] data = File.ReadAllBytes(path);
				if (IsExcel(data)) return ImportExcelFile(path) > 0 ? 1 : -1;
				Load(Parse(data));
				fileName = path;
				return 1;
			}
			catch { return -1; }
		}

		public int SaveFile(string path, int type)
		{
			try { File.WriteAllBytes(path, Serialize(book)); fileName = path; return 1; }
			catch { return 0; }
		}

		/// <summary>Saves one sheet as a file of its own; an empty path asks for one.</summary>
		public int SaveSheet(int sheet, string path)
		{
			if (Sh(sheet) == null) return 0;
			if (string.IsNullOrEmpty(path))
			{
				using (SaveFileDialog d = new SaveFileDialog())
				{
					d.Filter = "Cell (*.cll)|*.cll"; d.DefaultExt = "cll"; d.FileName = book[sheet].Label;
					if (d.ShowDialog(this) != DialogResult.OK) return 0;
					path = d.FileName;
				}
			}
			try { File.WriteAllBytes(path, Serialize(new List<Sheet> { book[sheet] })); return 1; }
			catch { return 0; }
		}

		/// <summary>Forgets the file name; the sheets stay shown.</summary>
		public void closefile() { fileName = null; }

		public int SaveToBuffer(ref object buffer)
		{
			try { byte[] b = Serialize(book); buffer = b; return b.Length; }
			catch { return 0; }
		}

		public int ReadFromBuffer(object buffer)
		{
			try
			{
				byte[] b = buffer as byte[];
				if (b == null || b.Length == 0) return 0;
				Load(Parse(b));
				return 1;
			}
			catch { return 0; }
		}

		static byte[] Serialize(IList<Sheet> sheets)
		{
			StringWriter w = new StringWriter();
			Sheet.Write(w, sheets);
			return new UTF8Encoding(false).GetBytes(w.ToString());
		}

		static List<Sheet> Parse(byte[] data)
		{
			using (StreamReader r = new StreamReader(new MemoryStream(data), Encoding.UTF8, true)) return Sheet.Read(r);
		}

		static bool IsExcel(byte[] d)
		{
			return d.Length > 4 && ((d[0] == 0xD0 && d[1] == 0xCF && d[2] == 0x11 && d[3] == 0xE0) || (d[0] == (byte)'P' && d[1] == (byte)'K'));
		}

		void Load(List<Sheet> sheets)
		{
			book = sheets;
			sheetSerial = sheets.Count;
			cur = 0;
			undo.Clear(); redo.Clear();
			ResetView();
			Changed();
		}
		#endregion

		#region sheets
		public int GetTotalSheets() { return book.Count; }
		public int GetCurSheet() { return cur; }
		public void SetCurSheet(int sheet)
		{
			if (Sh(sheet) == null || sheet == cur) return;
			EndEdit(true);
			cur = sheet;
			ResetView();
			Changed();
		}
		public string GetSheetLabel(int sheet) { return Sh(sheet) == null ? "" : book[sheet].Label; }
		public void SetSheetLabel(int sheet, string label) { if (Sh(sheet) != null) { book[sheet].Label = label ?? ""; Changed(); } }

		public void InsertSheet(int index, int count)
		{
			index = Math.Max(0, Math.Min(index, book.Count));
			for (int i = 0; i < count; i++) book.Insert(index, NewSheet());
			if (count > 0 && cur >= index) cur += count;
			Changed();
		}

		public void DeleteSheet(int index, int count)
		{
			if (Sh(index) == null || count <= 0) return;
			count = Math.Min(count, book.Count - index);
			if (count >= book.Count) count = book.Count - 1;
			if (count <= 0) return;
			book.RemoveRange(index, count);
			if (cur >= book.Count) cur = book.Count - 1;
			ResetView();
			Changed();
		}

		/// <summary>Copies the contents of sheet src over sheet dest; dest keeps its label.</summary>
		public void CopySheet(int dest, int src)
		{
			if (Sh(dest) == null || Sh(src) == null || dest == src) return;
			Sheet s = book[src].Clone();
			s.Label = book[dest].Label;
			book[dest] = s;
			Changed();
		}
		#endregion

		#region rows and columns
		public int GetRows(int sheet) { return Sh(sheet) == null ? 0 : book[sheet].RowCount; }
		public int GetCols(int sheet) { return Sh(sheet) == null ? 0 : book[sheet].ColCount; }
		public void SetCols(int cols, int sheet) { if (Sh(sheet) != null) { book[sheet].SetCols(cols); ClampSel(); Changed(); } }
		public void InsertRow(int row, int count, int sheet) { if (Sh(sheet) != null) { book[sheet].InsertRows(row, count); Changed(); } }
		public void DeleteRow(int row, int count, int sheet) { if (Sh(sheet) != null) { book[sheet].DeleteRows(row, count); ClampSel(); Changed(); } }
		public void InsertCol(int col, int count, int sheet) { if (Sh(sheet) != null) { book[sheet].InsertCols(col, count); Changed(); } }
		public void DeleteCol(int col, int count, int sheet) { if (Sh(sheet) != null) { book[sheet].DeleteCols(col, count); ClampSel(); Changed(); } }

		/// <summary>Heights are in pixels; type is accepted for either unit flag and treated alike.</summary>
		public void SetRowHeight(int type, int height, int row, int sheet)
		{
			Sheet s = Sh(sheet);
			if (s != null && row >= 1 && row < s.RowCount && height >= 0) { s.Rows[row].H = height; Changed(); }
		}
		public int GetRowHeight(int type, int row, int sheet)
		{
			Sheet s = Sh(sheet);
			return s != null && row >= 1 && row < s.RowCount ? s.Rows[row].H : 0;
		}
		/// <summary>The height that shows every cell of the row on the current sheet in full, or 0 if the row is empty.</summary>
		public int GetRowBestHeight(int row) { return BestHeight(S, row); }

		public void SetRowHidden(int row1, int row2) { RowFlag(row1, row2, true); }
		public void SetRowUnhidden(int row1, int row2) { RowFlag(row1, row2, false); }
		void RowFlag(int r1, int r2, bool hide)
		{
			for (int r = Math.Max(1, Math.Min(r1, r2)); r <= Math.Max(r1, r2) && r < S.RowCount; r++) S.Rows[r].Hidden = hide;
			Changed();
		}
		public void SetColHidden(int col1, int col2) { ColFlag(col1, col2, true); }
		public void SetColUnhidden(int col1, int col2) { ColFlag(col1, col2, false); }
		void ColFlag(int c1, int c2, bool hide)
		{
			for (int c = Math.Max(1, Math.Min(c1, c2)); c <= Math.Max(c1, c2) && c < S.ColCount; c++) S.Cols[c].Hidden = hide;
			Changed();
		}

		/// <summary>flag 1 puts a page break before the row, 0 removes it (current sheet).</summary>
		public void SetRowPageBreak(int row, int flag)
		{
			if (row >= 1 && row < S.RowCount) { S.Rows[row].Break = flag != 0; Changed(); }
		}

		/// <summary>Rows printed at the foot of every page of the current sheet.</summary>
		public void PrintSetBottomTitle(int row1, int row2)
		{
			if (row1 < 1 || row2 < row1) { S.BTitle1 = S.BTitle2 = 0; return; }
			S.BTitle1 = row1; S.BTitle2 = Math.Min(row2, S.RowCount - 1);
		}
		public void PrintGetBottomTitle(ref int row1, ref int row2) { row1 = S.BTitle1; row2 = S.BTitle2; }
		#endregion

		#region cells
		public string GetCellString(int col, int row, int sheet) { return Sh(sheet) == null ? "" : book[sheet].Display(col, row); }
		public double GetCellDouble(int col, int row, int sheet) { return Sh(sheet) == null ? 0 : book[sheet].Value(col, row); }
		public void SetCellString(int col, int row, int sheet, string value)
		{
			CellData d = Sh(sheet) == null ? null : book[sheet].At(col, row);
			if (d == null) return;
			d.Text = value; d.Num = null; d.Formula = null;
			Changed();
		}
		public void SetCellDouble(int col, int row, int sheet, double value)
		{
			CellData d = Sh(sheet) == null ? null : book[sheet].At(col, row);
			if (d == null) return;
			d.Num = value; d.Text = null; d.Formula = null;
			Changed();
		}
		/// <summary>Short form of SetCellDouble.</summary>
		public void D(int col, int row, int sheet, double value) { SetCellDouble(col, row, sheet, value); }

		/// <summary>1 = number shown with GetCellDigital decimals, 0 = general.</summary>
		public int GetCellNumType(int col, int row, int sheet)
		{
			CellData d = Sh(sheet) == null ? null : book[sheet].Get(col, row);
			return d == null ? 0 : d.NumType;
		}
		public int GetCellDigital(int col, int row, int sheet)
		{
			CellData d = Sh(sheet) == null ? null : book[sheet].Get(col, row);
			return d == null ? 2 : d.Digits;
		}
		/// <summary>Alignment bits: 1 left, 2 right, 4 centre, 8 top, 16 bottom, 32 middle (36 = centred both ways).</summary>
		public void SetCellAlign(int col, int row, int sheet, int align)
		{
			CellData d = Sh(sheet) == null ? null : book[sheet].At(col, row);
			if (d != null) { d.Align = align; Changed(); }
		}

		void SetFormula(int col, int row, int sheet, string formula)
		{
			CellData d = Sh(sheet) == null ? null : book[sheet].At(col, row);
			if (d == null) return;
			d.Formula = string.IsNullOrEmpty(formula) ? null : (formula.StartsWith("=") ? formula : "=" + formula);
			d.Text = null; d.Num = null;
			Changed();
		}
		string GetFormula(int col, int row, int sheet)
		{
			CellData d = Sh(sheet) == null ? null : book[sheet].Get(col, row);
			return d == null || d.Formula == null ? "" : d.Formula;
		}

		/// <summary>flag 1 contents, 2 formulas, 32 everything.</summary>
		public void ClearArea(int col1, int row1, int col2, int row2, int sheet, int flag)
		{
			if (Sh(sheet) != null) { book[sheet].Clear(new Area(col1, row1, col2, row2), flag); Changed(); }
		}
		/// <summary>Clears the selection of the current sheet (flag as in ClearArea).</summary>
		public void Clear(int flag) { Area a = Selection; ClearArea(a.C1, a.R1, a.C2, a.R2, cur, flag); }

		public void MergeCells(int col1, int row1, int col2, int row2) { S.Merge(new Area(col1, row1, col2, row2)); Changed(); }
		public void UnmergeCells(int col1, int row1, int col2, int row2)
		{
			Area a = new Area(col1, row1, col2, row2);
			S.Merges.RemoveAll(m => m.Intersects(a));
			Changed();
		}
		#endregion

		#region clipboard
		public void CopyRange(int col1, int row1, int col2, int row2) { clip = S.Copy(new Area(col1, row1, col2, row2)) ?? clip; }
		public void CutRange(int col1, int row1, int col2, int row2)
		{
			CopyRange(col1, row1, col2, row2);
			ClearArea(col1, row1, col2, row2, cur, 32);
		}
		/// <summary>Pastes the last copied block at (col,row) of the current sheet: type 0 all, 1 contents, 2 formats; sameSize also takes heights and widths; skipBlank keeps cells where the source is blank.</summary>
		public void Paste(int col, int row, int type, int sameSize, int skipBlank)
		{
			if (clip == null) return;
			S.Paste(clip, col, row, type, sameSize != 0, skipBlank != 0);
			Changed();
		}
		#endregion

		#region undo
		string Snapshot() { return Encoding.UTF8.GetString(Serialize(book)) + "\ncur\t" + cur; }

		void Restore(string snap)
		{
			int i = snap.LastIndexOf("\ncur\t");
			int c = int.Parse(snap.Substring(i + 5));
			book = Parse(Encoding.UTF8.GetBytes(snap.Substring(0, i)));
			cur = Math.Min(c, book.Count - 1);
			ClampSel();
			Changed();
		}

		/// <summary>Runs a user action and records the state before it for Undo if it changed anything.</summary>
		void Undoable(Action a)
		{
			string before = Snapshot();
			int n = undoOps;
			a();
			if (undoOps != n) return;
			string after = Snapshot();
			if (after == before) return;
			undo.Add(before);
			if (undo.Count > 30) undo.RemoveAt(0);
			redo.Clear();
		}

		public void Undo()
		{
			if (undo.Count == 0) return;
			redo.Add(Snapshot());
			Restore(undo[undo.Count - 1]);
			undo.RemoveAt(undo.Count - 1);
			undoOps++;
		}

		public void Redo()
		{
			if (redo.Count == 0) return;
			undo.Add(Snapshot());
			Restore(redo[redo.Count - 1]);
			redo.RemoveAt(redo.Count - 1);
			undoOps++;
		}
		#endregion
	}
}
