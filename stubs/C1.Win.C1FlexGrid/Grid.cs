// Stand-in for ComponentOne's C1FlexGrid (the grid control: data, binding, painting, selection, editing), written from the program's call sites.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Windows.Forms;
using C1.Win.C1FlexGrid.Util.BaseControls;

namespace C1.Win.C1FlexGrid
{
    public class C1FlexGrid : C1FlexGridBase
    {
        public C1FlexGrid() { }
    }

    public class C1FlexGridBase : Util.BaseControls.ScrollableControl, ISupportInitialize
    {
        readonly RowCollection rows;
        readonly ColumnCollection cols;
        readonly GridTree tree;
        CellStyleCollection styles;
        int row = -1, col = -1, rowSel = -1, colSel = -1;
        object dataSource;
        DataView view;
        bool pendingRebuild, layoutDirty = true, redraw = true;
        string columnInfo = "", styleInfo = "";

        // layout, in unscrolled pixels
        int[] rowTop = { 0 }, colLeft = { 0 }, treeMask = new int[0];
        bool[] hasKids = new bool[0];
        int fixedW, fixedH;

        public C1FlexGridBase()
        {
            rows = new RowCollection(this);
            cols = new ColumnCollection(this);
            tree = new GridTree(this);
            styles = new CellStyleCollection("") { Owner = this };
            cols.Count = 10;
            rows.Count = 50;
            row = rowSel = 1; col = colSel = 1;
            textEditor.Visible = false; comboEditor.Visible = false;
            textEditor.Owner = comboEditor.Owner = this;
            comboEditor.DropDownClosed += (s, e) => { if (editor == comboEditor && comboEditor.DropDownStyle == ComboBoxStyle.DropDownList) FinishEditing(); };
            Controls.Add(textEditor);
            Controls.Add(comboEditor);
        }

        #region properties
        public RowCollection Rows { get { if (pendingRebuild) RebuildRows(); return rows; } }
        public ColumnCollection Cols => cols;
        public GridTree Tree => tree;
        public CellStyleCollection Styles { get { return styles; } set { styles = value ?? new CellStyleCollection(""); styles.Owner = this; Invalidate(); } }

        public bool AllowEditing { get; set; } = true;
        /// <summary>
        /// Only stored here: this stub never reads AllowDelete and handles no Delete key. In
        /// C1FlexGrid, setting AllowDelete lets the user delete the selected rows of a bound grid
        /// with the Delete key.
        /// </summary>
        public bool AllowDelete { get; set; }
        /// <summary>
        /// Only stored here: no mouse drag ever moves a column in this stub. In C1FlexGrid, the
        /// default Columns value lets the user drag a column header to a new place.
        /// </summary>
        public AllowDraggingEnum AllowDragging { get; set; } = AllowDraggingEnum.Columns;
        public AllowSortingEnum AllowSorting { get; set; } = AllowSortingEnum.SingleColumn;
        public AutoSearchEnum AutoSearch { get; set; }
        /// <summary>
        /// Only stored here: binding a data source or loading data leaves column widths as they
        /// are. In C1FlexGrid, AutoResize sizes the columns to their contents when data is loaded.
        /// </summary>
        public bool AutoResize { get; set; } = true;
        /// <summary>
        /// Only stored here: no tip is shown while scrolling. In C1FlexGrid, ScrollTips shows a tip
        /// with the row being scrolled to while the scroll bar thumb is dragged.
        /// </summary>
        public bool ScrollTips { get; set; }
        public KeyActionEnum KeyActionTab { get; set; } = KeyActionEnum.MoveAcross;
        AllowMergingEnum merging; public AllowMergingEnum AllowMerging { get { return merging; } set { merging = value; Invalidate(); } }
        DrawModeEnum drawMode; public DrawModeEnum DrawMode { get { return drawMode; } set { drawMode = value; Invalidate(); } }
        bool extendLast; public bool ExtendLastCol { get { return extendLast; } set { extendLast = value; LayoutChanged(); } }
        FocusRectEnum focusRect = FocusRectEnum.Light; public FocusRectEnum FocusRect { get { return focusRect; } set { focusRect = value; Invalidate(); } }
        bool showCursor; public bool ShowCursor { get { return showCursor; } set { showCursor = value; Invalidate(); } }
        SelectionModeEnum selMode; public SelectionModeEnum SelectionMode { get { return selMode; } set { selMode = value; Invalidate(); } }
        public bool Redraw { get { return redraw; } set { redraw = value; if (value) LayoutChanged(); } }

        public override Font Font
        {
            get { return styles?.Normal.Font ?? base.Font; }
            set { base.Font = value; if (styles != null) styles.Normal.Font = value; LayoutChanged(); }
        }

        /// <summary>Applies the designer's style string, "Name{Key:Value;...}" entries separated by tabs.</summary>
        public string StyleInfo { get { return styleInfo; } set { styleInfo = value ?? ""; styles.Parse(styleInfo); LayoutChanged(); } }

        /// <summary>Applies the designer's column string: "count,fixed,0,0,0,defaultWidth,Columns:" then "index{Key:Value;...}" entries separated by tabs.</summary>
        public string ColumnInfo
        {
            get { return columnInfo; }
            set
            {
                columnInfo = value ?? "";
                int k = columnInfo.IndexOf("Columns:", StringComparison.Ordinal);
                string[] h = (k < 0 ? columnInfo : columnInfo.Substring(0, k)).Split(',');
                int n;
                if (h.Length > 0 && int.TryParse(h[0], out n)) cols.Count = n;
                if (h.Length > 1 && int.TryParse(h[1], out n)) cols.Fixed = n;
                if (h.Length > 5 && int.TryParse(h[5], out n) && n > 0) cols.DefaultSize = n;
                if (k < 0) return;
                foreach (string entry in columnInfo.Substring(k + 8).Split('\t'))
                {
                    int a = entry.IndexOf('{'), b = entry.LastIndexOf('}');
                    if (a <= 0 || b < a || !int.TryParse(entry.Substring(0, a), out n) || n < 0 || n >= cols.Count) continue;
                    Column c = cols[n];
                    foreach (string item in entry.Substring(a + 1, b - a - 1).Split(';'))
                    {
                        int p = item.IndexOf(':');
                        if (p <= 0) continue;
                        string key = item.Substring(0, p).Trim(), val = item.Substring(p + 1).Trim();
                        // Only the keys below are applied to a column. Any other key in an entry
                        // is passed over without error, whereas C1FlexGrid reads the other keys of
                        // its designer column string as well.
                        switch (key)
                        {
                            case "Width": c.Width = int.Parse(val, CultureInfo.InvariantCulture); break;
                            case "Visible": c.Visible = bool.Parse(val); break;
                            case "AllowResizing": c.AllowResizing = bool.Parse(val); break;
                            case "AllowEditing": c.AllowEditing = bool.Parse(val); break;
                            case "AllowMerging": c.AllowMerging = bool.Parse(val); break;
                            case "Name": c.Name = val; break;
                            case "Caption": c.Caption = val; break;
                            case "Format": c.Format = val; break;
                            case "ComboList": c.ComboList = val; break;
                            case "DataType": c.DataType = Type.GetType(val, false); break;
                            case "TextAlign": c.align = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val, true); break;
                            case "TextAlignFixed": c.alignFixed = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val, true); break;
                        }
                    }
                }
                LayoutChanged();
            }
        }

        public void BeginInit() { }
        public void EndInit() { LayoutChanged(); }
        #endregion

        #region events
        public event RowColEventHandler BeforeEdit, AfterEdit, CellButtonClick, AfterResizeColumn;
        public event RangeEventHandler BeforeRowColChange, AfterRowColChange;
        public event EventHandler RowColChange, SelChange;
        public event OwnerDrawCellEventHandler OwnerDrawCell;
        public event BeforeMouseDownEventHandler BeforeMouseDown;
        public event SortColEventHandler AfterSort;
        #endregion

        #region data
        public object this[int row, int col] { get { return GetData(row, col); } set { SetData(row, col, value); } }

        public object this[int row, string colName]
        {
            get { return GetData(row, ColIndex(colName)); }
            set { SetData(row, ColIndex(colName), value); }
        }

        int ColIndex(string name)
        {
            int c = cols.IndexOf(name);
            if (c < 0) throw new ArgumentException("Column '" + name + "' not found.");
            return c;
        }

        public object GetData(int row, int col)
        {
            Row r = Rows[row];
            Column c = cols[col];
            if (r.view != null && c.field != null)
            {
                try { return r.view.Row[c.field]; } catch (DeletedRowInaccessibleException) { return null; } catch (RowNotInTableException) { return null; }
            }
            object v = null;
            if (r.data != null) r.data.TryGetValue(c, out v);
            return v;
        }

        public bool SetData(int row, int col, object value) { return SetData(row, col, value, true); }

        /// <summary>Stores a value; a bound cell writes its DataRow. With coerce, the value is converted to the column's type; a value that does not convert is kept as it is (unbound) and false returned.</summary>
        public bool SetData(int row, int col, object value, bool coerce)
        {
            Row r = Rows[row];
            Column c = cols[col];
            bool ok = true;
            if (r.view != null && c.field != null)
            {
                DataColumn dc = r.view.Row.Table.Columns[c.field];
                object v = value == null || (value is string && ((string)value).Length == 0 && dc.DataType != typeof(string)) ? DBNull.Value : value;
                if (!(v is DBNull) && !dc.DataType.IsInstanceOfType(v)) v = Convert.ChangeType(v, dc.DataType, CultureInfo.CurrentCulture);
                r.view.Row[c.field] = v;
            }
            else
            {
                Type t = c.DataType;
                if (coerce && t != null && value != null && row >= rows.Fixed && !t.IsInstanceOfType(value) && !(value is DBNull))
                {
                    if (value is string && ((string)value).Trim().Length == 0 && t != typeof(string)) value = null;
                    else try { value = Convert.ChangeType(value, t, CultureInfo.CurrentCulture); } catch (Exception) { ok = false; }
                }
                if (r.data == null) r.data = new Dictionary<Column, object>();
                r.data[c] = value;
            }
            Invalidate();
            return ok;
        }

        /// <summary>The cell's text as shown: through the DataMap, then the Format.</summary>
        public string GetDataDisplay(int row, int col) { return FormatValue(row, col, GetData(row, col)); }

        string FormatValue(int r, int c, object v)
        {
            if (v == null || v is DBNull) return "";
            bool data = r >= rows.Fixed && c >= cols.Fixed;
            if (data)
            {
                IDictionary map = Rows[r].DataMap ?? cols[c].DataMap;
                if (map != null)
                {
                    if (map.Contains(v)) return Convert.ToString(map[v]);
                    string s = Convert.ToString(v);
                    foreach (DictionaryEntry de in map) if (Convert.ToString(de.Key) == s) return Convert.ToString(de.Value);
                }
                string fmt = cols[c].Format;
                if (!string.IsNullOrEmpty(fmt) && v is IFormattable && !(v is bool))
                    try { return ((IFormattable)v).ToString(fmt, CultureInfo.CurrentCulture); } catch (FormatException) { }
            }
            return v.ToString();
        }

        /// <summary>Inserts a row at index row and fills it from firstCol on.</summary>
        public Row AddItem(object[] items, int row, int firstCol)
        {
            Row r = Rows.Insert(row);
            for (int i = 0; items != null && i < items.Length && firstCol + i < cols.Count; i++) SetData(row, firstCol + i, items[i]);
            return r;
        }

        public void RemoveItem(int row) { Rows.Remove(row); }

        /// <summary>First row from start whose cell in col shows the text (or holds the value); -1 if none.</summary>
        public int FindRow(object key, int rowStart, int col, bool wrap)
        {
            string s = key as string;
            return Find(rowStart, wrap, r => s != null ? GetDataDisplay(r, col) == s || Convert.ToString(GetData(r, col)) == s : Equals(GetData(r, col), key));
        }

        public int FindRow(string str, int rowStart, int col, bool caseSensitive, bool fullMatch, bool wrap)
        {
            var cmp = caseSensitive ? StringComparison.CurrentCulture : StringComparison.CurrentCultureIgnoreCase;
            return Find(rowStart, wrap, r =>
            {
                string t = GetDataDisplay(r, col);
                return fullMatch ? string.Equals(t, str, cmp) : t.StartsWith(str ?? "", cmp);
            });
        }

        int Find(int start, bool wrap, Func<int, bool> match)
        {
            int n = Rows.Count;
            start = Math.Max(start, rows.Fixed);
            for (int r = start; r < n; r++) if (match(r)) return r;
            if (wrap) for (int r = rows.Fixed; r < start && r < n; r++) if (match(r)) return r;
            return -1;
        }
        #endregion

        #region binding
        /// <summary>A DataTable (through its DefaultView), a DataView or null. Columns are made from the table's, named after them.</summary>
        public object DataSource
        {
            get { return dataSource; }
            set
            {
                FinishEditing(true);
                if (view != null) view.ListChanged -= OnListChanged;
                DataTable was = view?.Table;
                dataSource = value;
                // Only a DataView or a DataTable binds here. Any other value, such as a
                // BindingSource or a list of objects, still sets DataSource but leaves view null,
                // so the grid stays unbound. C1FlexGrid binds those sources too.
                view = value as DataView ?? (value as DataTable)?.DefaultView;
                if (view != null) view.ListChanged += OnListChanged;
                BindColumns(was);
                RebuildRows();
                bool any = rows.Count > rows.Fixed;
                Select(any ? rows.Fixed : -1, any ? Math.Min(Math.Max(col, cols.Fixed), cols.Count - 1) : col, any ? rows.Fixed : -1, any ? Math.Min(Math.Max(col, cols.Fixed), cols.Count - 1) : col, false);
            }
        }

        /// <summary>Bound to the table it was bound to, a column keeps its settings.</summary>
        void BindColumns(DataTable was)
        {
            if (view == null) { foreach (Column c in cols) c.field = null; return; }
            var kept = new Dictionary<string, Column>();
            for (int i = cols.Fixed; i < cols.Count && was == view.Table; i++) if (cols[i].field != null) kept[cols[i].field] = cols[i];
            if (cols.Count > cols.Fixed) cols.RemoveRange(cols.Fixed, cols.Count - cols.Fixed);
            var list = new List<RowCol>();
            Column k;
            foreach (DataColumn dc in view.Table.Columns)
                list.Add(kept.TryGetValue(dc.ColumnName, out k) ? k : new Column { Name = dc.ColumnName, field = dc.ColumnName, DataType = dc.DataType });
            cols.InsertItems(cols.Count, list);
            if (rows.Count == 0 && rows.Fixed > 0) rows.Count = rows.Fixed;
            if (rows.Fixed > 0)
                foreach (DataColumn dc in view.Table.Columns) SetData(0, cols.IndexOf(dc.ColumnName), dc.Caption, false);
        }

        void RebuildRows()
        {
            pendingRebuild = false;
            int keep = row, keepSel = rowSel;
            bool wasEmpty = true;
            for (int r = rows.Fixed; r < rows.Count; r++) if (rows[r].view != null) wasEmpty = false;
            if (rows.Count > rows.Fixed) rows.RemoveRange(rows.Fixed, rows.Count - rows.Fixed);
            if (view == null) return;
            var list = new List<RowCol>(view.Count);
            foreach (DataRowView drv in view) list.Add(new Row { view = drv });
            rows.InsertItems(rows.Fixed, list);
            bool any = rows.Count > rows.Fixed;
            // The cursor follows the binding's position, which moves to the first item when an empty list gets one.
            if (keep < 0 && wasEmpty && any) keep = keepSel = rows.Fixed;
            row = keep < 0 ? keep : !any ? -1 : Math.Max(rows.Fixed, Math.Min(keep, rows.Count - 1));
            rowSel = row < 0 ? row : Math.Max(rows.Fixed, Math.Min(keepSel, rows.Count - 1));
        }

        void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.ItemChanged) { Invalidate(); return; }
            if (e.ListChangedType == ListChangedType.PropertyDescriptorAdded || e.ListChangedType == ListChangedType.PropertyDescriptorDeleted
                || e.ListChangedType == ListChangedType.PropertyDescriptorChanged) { DataSource = dataSource; return; }
            if (editor != null) FinishEditing(true);
            pendingRebuild = true;
            LayoutChanged();
        }

        /// <summary>Fixed rows or columns of a bound grid are inserted or removed in front of the data; an unbound grid only re-counts.</summary>
        internal void SetFixed(RowColCollection c, int value)
        {
            if (view != null && c.fixedCount != value)
            {
                int diff = value - c.fixedCount, at = c.fixedCount;
                if (diff > 0)
                {
                    var list = new List<RowCol>();
                    for (int i = 0; i < diff; i++) list.Add(c.Create());
                    c.fixedCount = value;
                    c.InsertItems(at, list);
                }
                else
                {
                    c.fixedCount = value;
                    c.RemoveRange(at + diff, -diff);
                }
            }
            else
            {
                c.fixedCount = value;
                if (c.Count < value) c.Count = value;
            }
            LayoutChanged();
        }
        #endregion

        #region layout
        internal void LayoutChanged() { layoutDirty = true; Invalidate(); }

        /// <summary>Called after rows or columns were inserted (delta &gt; 0) or removed at index at: the cursor stays on the same cells.</summary>
        internal void StructureChanged(RowColCollection c, int at, int delta)
        {
            bool isRows = c == rows;
            int cur = isRows ? row : col, sel = isRows ? rowSel : colSel;
            Func<int, int> move = i => i < at ? i : delta > 0 ? i + delta : i >= at - delta ? i + delta : Math.Min(at, c.Count - 1);
            cur = move(cur); sel = cur < 0 ? cur : move(sel);
            if (cur >= c.Count || cur < c.Fixed && delta < 0) cur = c.Count > c.Fixed ? Math.Max(c.Fixed, Math.Min(cur, c.Count - 1)) : -1;
            if (sel >= c.Count || sel < 0 || sel < c.Fixed && cur >= c.Fixed) sel = cur;
            if (isRows) { row = cur; rowSel = sel; } else { col = cur; colSel = sel; }
            LayoutChanged();
        }

        int FixedRows => Math.Min(rows.Count, rows.Fixed + rows.Frozen);
        int FixedCols => Math.Min(cols.Count, cols.Fixed + cols.Frozen);

        void EnsureLayout()
        {
            if (pendingRebuild) RebuildRows();
            if (!layoutDirty) return;
            layoutDirty = false;
            int n = rows.Count;
            rowTop = new int[n + 1];
            treeMask = new int[n];
            hasKids = new bool[n];
            int hideBelow = int.MaxValue;
            for (int i = 0; i < n; i++)
            {
                Row r = rows[i];
                bool hidden = false;
                if (i >= rows.Fixed)
                {
                    if (r.IsNode && r.level <= hideBelow) hideBelow = int.MaxValue;
                    hidden = hideBelow != int.MaxValue;
                    if (!hidden && r.IsNode && r.collapsed) hideBelow = r.level;
                    if (r.IsNode) hasKids[i] = i + 1 < n && (!rows[i + 1].IsNode || rows[i + 1].level > r.level);
                }
                // Every shown row gets rows.DefaultSize here, so no row can be taller or shorter
                // than the others. In C1FlexGrid, a row can have its own height.
                rowTop[i + 1] = rowTop[i] + (r.Visible && !hidden ? rows.DefaultSize : 0);
            }
            // tree lines: bit k set when a later node of level k follows with no shallower node between
            bool[] later = new bool[33];
            for (int i = n - 1; i >= rows.Fixed; i--)
            {
                Row r = rows[i];
                if (!r.IsNode || rowTop[i + 1] == rowTop[i] && r.Visible) { if (r.IsNode) { int L0 = Math.Max(0, Math.Min(31, r.level)); later[L0] = true; for (int k = L0 + 1; k < 33; k++) later[k] = false; } continue; }
                int L = Math.Max(0, Math.Min(31, r.level)), m = 0;
                for (int k = 1; k <= L; k++) if (later[k]) m |= 1 << k;
                treeMask[i] = m;
                later[L] = true;
                for (int k = L + 1; k < 33; k++) later[k] = false;
            }
            int nc = cols.Count;
            colLeft = new int[nc + 1];
            for (int i = 0; i < nc; i++)
            {
                Column c = cols[i];
                colLeft[i + 1] = colLeft[i] + (!c.Visible ? 0 : c.width < 0 ? cols.DefaultSize : c.width);
            }
            fixedH = rowTop[FixedRows];
            fixedW = colLeft[FixedCols];
            UpdateScrollBars(colLeft[nc], rowTop[n], fixedW, fixedH);
            if (extendLast && nc > 0 && colLeft[nc] < ViewRect.Width)
            {
                int last = nc - 1;
                while (last > 0 && colLeft[last + 1] == colLeft[last]) last--;
                if (colLeft[last + 1] > colLeft[last]) colLeft[nc] = colLeft[last + 1] = colLeft[last + 1] + ViewRect.Width - colLeft[nc];
                for (int i = last + 2; i <= nc; i++) colLeft[i] = colLeft[last + 1];
            }
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); LayoutChanged(); }

        internal override void OnScrolled() { if (editor != null) FinishEditing(); base.OnScrolled(); }

        internal int RowHeight(Row r) { EnsureLayout(); return r.index < 0 ? 0 : rowTop[r.index + 1] - rowTop[r.index]; }
        internal int ColWidth(Column c) { EnsureLayout(); return c.index < 0 ? 0 : colLeft[c.index + 1] - colLeft[c.index]; }
        internal int ColLeft(int c) { EnsureLayout(); return c < 0 ? 0 : colLeft[c]; }

        /// <summary>Row -1 gives the column's bounds over all rows, column -1 the row's over all columns.</summary>
        Rectangle CellRect(int r, int c)
        {
            int x = c < 0 ? ViewRect.X : ViewRect.X + colLeft[c] - (c >= FixedCols ? ScrollX : 0);
            int y = r < 0 ? ViewRect.Y : ViewRect.Y + rowTop[r] - (r >= FixedRows ? ScrollY : 0);
            return new Rectangle(x, y, c < 0 ? colLeft[colLeft.Length - 1] : colLeft[c + 1] - colLeft[c], r < 0 ? rowTop[rowTop.Length - 1] : rowTop[r + 1] - rowTop[r]);
        }

        public Rectangle GetCellRect(int row, int col) { return GetCellRect(row, col, false); }

        /// <summary>The cell's rectangle in client coordinates; with show, the grid scrolls to it first.</summary>
        public Rectangle GetCellRect(int row, int col, bool show)
        {
            EnsureLayout();
            if (show) ShowCell(row, col);
            return CellRect(row, col);
        }

        void ShowCell(int r, int c)
        {
            EnsureLayout();
            if (r >= FixedRows && r < rows.Count)
            {
                int top = rowTop[r] - fixedH, bottom = rowTop[r + 1] - fixedH, page = ViewRect.Height - fixedH;
                if (top < ScrollY) ScrollTo(vbar, top);
                else if (bottom > ScrollY + page) ScrollTo(vbar, bottom - page);
            }
            if (c >= FixedCols && c < cols.Count)
            {
                int left = colLeft[c] - fixedW, right = colLeft[c + 1] - fixedW, page = ViewRect.Width - fixedW;
                if (left < ScrollX || right - left > page) ScrollTo(hbar, left);
                else if (right > ScrollX + page) ScrollTo(hbar, right - page);
            }
        }

        static int Hit(int[] edges, int from, int to, int pos)
        {
            for (int i = from; i < to; i++) if (pos >= edges[i] && pos < edges[i + 1]) return i;
            return -1;
        }

        void HitTest(Point p, out int r, out int c)
        {
            EnsureLayout();
            r = c = -1;
            if (!ViewRect.Contains(p)) return;
            int x = p.X - ViewRect.X, y = p.Y - ViewRect.Y;
            c = x < fixedW ? Hit(colLeft, 0, FixedCols, x) : Hit(colLeft, FixedCols, cols.Count, x + ScrollX);
            r = y < fixedH ? Hit(rowTop, 0, FixedRows, y) : Hit(rowTop, FixedRows, rows.Count, y + ScrollY);
        }

        public int MouseRow { get { int r, c; HitTest(PointToClient(MousePosition), out r, out c); return r; } }
        public int MouseCol { get { int r, c; HitTest(PointToClient(MousePosition), out r, out c); return c; } }

        public void AutoSizeCols() { AutoSizeCols(0); }
        public void AutoSizeCols(int extraSpace) { for (int c = 0; c < cols.Count; c++) AutoSize(c, extraSpace); }
        public void AutoSizeCol(int col) { AutoSize(col, 0); }

        void AutoSize(int c, int extra)
        {
            int n = Math.Min(Rows.Count, 1000), w = 0;
            using (Graphics g = CreateGraphics())
                for (int r = 0; r < n; r++)
                {
                    string t = GetDataDisplay(r, c);
                    if (t.Length > 0) w = Math.Max(w, TextRenderer.MeasureText(g, t, Font).Width);
                    if (c == tree.Column && rows[r].IsNode) w = Math.Max(w, TextRenderer.MeasureText(g, t, Font).Width + TreeIndent(rows[r]));
                }
            cols[c].Width = Math.Max(w + 6 + extra, 16);
        }
        #endregion

        #region selection
        public int Row { get { if (pendingRebuild) RebuildRows(); return row; } set { int r = Clamp(Math.Min(value, Rows.Count - 1), Rows.Count); int c = r < 0 ? col : col < 0 ? Math.Min(cols.Fixed, cols.Count - 1) : col; Select(r, c, r, c, true); } }
        public int Col { get { return col; } set { int c = Clamp(value, cols.Count); Select(row, c, row, c, true); } }
        public int RowSel => rowSel;

        static int Clamp(int v, int count) { return v < 0 || v >= count ? -1 : v; }

        /// <summary>The selected block as the SelectionMode shapes it, top row first.</summary>
        public CellRange Selection
        {
            get
            {
                int r1 = Math.Min(row, rowSel), r2 = Math.Max(row, rowSel), c1 = Math.Min(col, colSel), c2 = Math.Max(col, colSel);
                switch (selMode)
                {
                    case SelectionModeEnum.Row: r1 = r2 = row; c1 = cols.Fixed; c2 = cols.Count - 1; break;
                    case SelectionModeEnum.RowRange:
                    case SelectionModeEnum.ListBox: c1 = cols.Fixed; c2 = cols.Count - 1; break;
                    case SelectionModeEnum.Column: c1 = c2 = col; r1 = rows.Fixed; r2 = rows.Count - 1; break;
                    case SelectionModeEnum.ColumnRange: r1 = rows.Fixed; r2 = rows.Count - 1; break;
                    case SelectionModeEnum.Cell: r1 = r2 = row; c1 = c2 = col; break;
                }
                return new CellRange(this, r1, c1, r2, c2);
            }
        }

        public void Select(CellRange rg) { Select(rg.r1, rg.c1, rg.r2, rg.c2, true); }

        public CellRange GetCellRange(int row, int col) { return new CellRange(this, row, col, row, col); }
        public CellRange GetCellRange(int row1, int col1, int row2, int col2) { return new CellRange(this, row1, col1, row2, col2); }

        bool Select(int r, int c, int rs, int cs, bool show)
        {
            if (editor != null) FinishEditing();
            bool moves = r != row || c != col;
            var oldR = new CellRange(this, row, col, row, col);
            var newR = new CellRange(this, r, c, r, c);
            if (moves && BeforeRowColChange != null)
            {
                var e = new RangeEventArgs(oldR, newR);
                BeforeRowColChange(this, e);
                if (e.Cancel) return false;
            }
            bool changed = moves || rs != rowSel || cs != colSel;
            row = r; col = c; rowSel = rs; colSel = cs;
            if (show && rs >= 0 && cs >= 0) ShowCell(rs, cs);
            if (!changed) return true;
            Invalidate();
            if (moves)
            {
                AfterRowColChange?.Invoke(this, new RangeEventArgs(oldR, newR));
                RowColChange?.Invoke(this, EventArgs.Empty);
                // An editable cell that takes the cursor asks BeforeEdit before it is painted, which may give it its
                // drop-down button: once what moved the cursor is done, and only while the cursor stays there.
                if (CanEdit(r, c) && IsHandleCreated)
                    BeginInvoke((MethodInvoker)delegate { if (row == r && col == c && CanEdit(r, c)) BeforeEdit?.Invoke(this, new RowColEventArgs(r, c)); });
            }
            SelChange?.Invoke(this, EventArgs.Empty);
            return true;
        }

        bool IsSelected(int r, int c)
        {
            if (row < 0 || r < rows.Fixed || c < cols.Fixed) return false;
            var s = Selection;
            bool inside = r >= s.TopRow && r <= s.BottomRow && c >= s.LeftCol && c <= s.RightCol;
            if (!inside) return false;
            bool cellModes = selMode == SelectionModeEnum.Default || selMode == SelectionModeEnum.Cell || selMode == SelectionModeEnum.CellRange;
            return !(cellModes && r == row && c == col);
        }

        bool RangeMode => selMode == SelectionModeEnum.Default || selMode == SelectionModeEnum.CellRange || selMode == SelectionModeEnum.RowRange
            || selMode == SelectionModeEnum.ColumnRange || selMode == SelectionModeEnum.ListBox;

        void MoveCursor(int dr, int dc, bool extend)
        {
            EnsureLayout();
            int r = extend ? rowSel : row, c = extend ? colSel : col;
            if (r < 0) r = rows.Fixed - (dr > 0 ? 1 : 0);
            if (c < 0) c = cols.Fixed;
            r = Step(r, dr, rows.Fixed, rows.Count, rowTop);
            c = Step(c, dc, cols.Fixed, cols.Count, colLeft);
            if (r < 0 || c < 0) return;
            if (extend && RangeMode) Select(row, col, r, c, true); else Select(r, c, r, c, true);
        }

        static int Step(int i, int d, int min, int count, int[] edges)
        {
            if (count <= min) return -1;
            int target = i, dir = Math.Sign(d), left = Math.Abs(d);
            for (int j = i + dir; left > 0 && j >= min && j < count; j += dir)
                if (edges[j + 1] > edges[j]) { target = j; left--; }
            return Math.Max(min, Math.Min(count - 1, target));
        }
        #endregion

        #region painting
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!redraw) return;
            EnsureLayout();
            Graphics g = e.Graphics;
            using (var b = new SolidBrush(styles.EmptyArea.BackColor)) g.FillRectangle(b, ViewRect);
            var done = new HashSet<long>();
            int fr = FixedRows, fc = FixedCols;
            PaintArea(g, done, fr, rows.Count, fc, cols.Count, new Rectangle(ViewRect.X + fixedW, ViewRect.Y + fixedH, ViewRect.Width - fixedW, ViewRect.Height - fixedH));
            PaintArea(g, done, fr, rows.Count, 0, fc, new Rectangle(ViewRect.X, ViewRect.Y + fixedH, fixedW, ViewRect.Height - fixedH));
            PaintArea(g, done, 0, fr, fc, cols.Count, new Rectangle(ViewRect.X + fixedW, ViewRect.Y, ViewRect.Width - fixedW, fixedH));
            PaintArea(g, done, 0, fr, 0, fc, new Rectangle(ViewRect.X, ViewRect.Y, fixedW, fixedH));
            base.OnPaint(e);
        }

        void PaintArea(Graphics g, HashSet<long> done, int r0, int r1, int c0, int c1, Rectangle clip)
        {
            clip.Intersect(ViewRect);
            if (clip.Width <= 0 || clip.Height <= 0) return;
            var state = g.Save();
            g.SetClip(clip);
            for (int r = r0; r < r1 && Fits(r, c0); r++)
            {
                if (rowTop[r + 1] == rowTop[r]) continue;
                Rectangle rr = CellRect(r, c0);
                if (rr.Bottom <= clip.Top) continue;
                if (rr.Top >= clip.Bottom) break;
                for (int c = c0; c < c1 && Fits(r, c); c++)
                {
                    if (colLeft[c + 1] == colLeft[c]) continue;
                    Rectangle rc = CellRect(r, c);
                    if (rc.Right <= clip.Left) continue;
                    if (rc.Left >= clip.Right) break;
                    int mr1 = r, mc1 = c, mr2 = r, mc2 = c;
                    // Only fixed cells are ever merged here, whatever the AllowMerging mode. In
                    // C1FlexGrid, modes such as Free also merge scrollable data cells with equal
                    // contents.
                    if (merging != AllowMergingEnum.None && (r < rows.Fixed || c < cols.Fixed)) Merged(r, c, out mr1, out mc1, out mr2, out mc2);
                    if (mr1 != mr2 || mc1 != mc2)
                    {
                        long key = ((long)mr1 << 40) ^ ((long)mc1 << 20) ^ ((long)mr2 << 10) ^ mc2;
                        if (!done.Add(key)) continue;
                        Rectangle a = CellRect(mr1, mc1), z = CellRect(mr2, mc2);
                        rc = Rectangle.FromLTRB(a.Left, a.Top, z.Right, z.Bottom);
                    }
                    PaintCell(g, mr1, mc1, rc);
                }
            }
            g.Restore(state);
        }

        /// <summary>False once an owner-draw handler has changed the rows or columns under the paint; the repaint that the change asked for follows.</summary>
        bool Fits(int r, int c) { return r < rows.Count && c < cols.Count && rowTop.Length == rows.Count + 1 && colLeft.Length == cols.Count + 1; }

        /// <summary>Fixed cells with equal text merge across a row that allows merging, else down a column that does.</summary>
        void Merged(int r, int c, out int r1, out int c1, out int r2, out int c2)
        {
            r1 = r2 = r; c1 = c2 = c;
            string t = GetDataDisplay(r, c);
            if (t.Trim().Length == 0) return;
            bool fixedRow = r < rows.Fixed;
            int cmin = c < cols.Fixed ? 0 : cols.Fixed, cmax = c < cols.Fixed ? cols.Fixed - 1 : cols.Count - 1;
            if (rows[r].AllowMerging)
            {
                while (c1 > cmin && GetDataDisplay(r, c1 - 1) == t) c1--;
                while (c2 < cmax && GetDataDisplay(r, c2 + 1) == t) c2++;
            }
            if (c1 == c2 && cols[c].AllowMerging && fixedRow)
            {
                while (r1 > 0 && GetDataDisplay(r1 - 1, c) == t && !HMerged(r1 - 1, c, t)) r1--;
                while (r2 < rows.Fixed - 1 && GetDataDisplay(r2 + 1, c) == t && !HMerged(r2 + 1, c, t)) r2++;
            }
        }

        bool HMerged(int r, int c, string t)
        {
            return rows[r].AllowMerging && ((c > 0 && GetDataDisplay(r, c - 1) == t) || (c + 1 < cols.Count && GetDataDisplay(r, c + 1) == t));
        }

        /// <summary>The attributes a cell is painted with: base style, column, row and cell styles, alignment, highlight.</summary>
        CellStyle RenderStyle(int r, int c, bool isFixed)
        {
            Row rw = rows[r];
            Column cl = cols[c];
            CellStyle b = isFixed ? styles.Fixed : (r - rows.Fixed) % 2 == 1 ? styles.Alternate : styles.Normal;
            var s = new CellStyle(null, null)
            {
                back = b.BackColor, fore = b.ForeColor, font = b.Font ?? base.Font, align = b.TextAlign, imgAlign = b.ImageAlign, combo = null
            };
            s.Border.color = b.Border.Color; s.Border.none = b.Border.Hidden;
            if (!isFixed) { cl.style?.MergeInto(s); rw.style?.MergeInto(s); }
            if (isFixed && cl.alignFixed.HasValue) s.align = cl.alignFixed;
            if (!isFixed && cl.align.HasValue) s.align = cl.align;
            if (rw.align.HasValue) s.align = rw.align;
            CellStyle cs = rw.GetCellStyle(cl);
            cs?.MergeInto(s);
            if (IsSelected(r, c)) { s.back = styles.Highlight.BackColor; s.fore = styles.Highlight.ForeColor; }
            return s;
        }

        void PaintCell(Graphics g, int r, int c, Rectangle rc)
        {
            bool isFixed = r < rows.Fixed || c < cols.Fixed;
            CellStyle st = RenderStyle(r, c, isFixed);
            object v = GetData(r, c);
            bool check = !isFixed && IsBoolCell(r, c, v);
            string text = check ? "" : FormatValue(r, c, v);
            Image img = null;
            if (drawMode == DrawModeEnum.OwnerDraw && OwnerDrawCell != null)
            {
                var e = new OwnerDrawCellEventArgs(r, c, text, st);
                OwnerDrawCell(this, e);
                text = e.Text ?? ""; img = e.Image; st = e.Style ?? st;
                if (!Fits(r, c)) return;
            }
            using (var b = new SolidBrush(st.BackColor)) g.FillRectangle(b, rc);
            Rectangle inner = Rectangle.FromLTRB(rc.Left + 2, rc.Top + 1, rc.Right - 2, rc.Bottom - 1);
            Row rw = rows[r];
            if (c == tree.Column && rw.IsNode && r >= rows.Fixed) inner.X += PaintTree(g, r, rc) - 2;
            if (showCursor && c == 0 && cols.Fixed > 0 && r == row && r >= rows.Fixed) PaintCursorGlyph(g, rc, st.ForeColor);
            if (r == row && c == col && editor == null && CanEdit(r, c) && HasButton(r, c))
            {
                var br = new Rectangle(rc.Right - 16, rc.Top + 1, 15, rc.Height - 2);
                ControlPaint.DrawButton(g, br, ButtonState.Normal);
                string glyph = CellComboList(r, c) == "..." ? "..." : "▼";
                TextRenderer.DrawText(g, glyph, base.Font, br, SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.NoPadding);
                inner.Width -= 16;
            }
            if (check)
            {
                var cb = new Rectangle(rc.Left + (rc.Width - 13) / 2, rc.Top + (rc.Height - 13) / 2, 13, 13);
                ControlPaint.DrawCheckBox(g, cb, (v is bool && (bool)v ? ButtonState.Checked : ButtonState.Normal) | ButtonState.Flat);
            }
            if (img != null && st.ImageAlign != ImageAlignEnum.Hide)
            {
                Rectangle ir = Align(inner, img.Size, (TextAlignEnum)Math.Min((int)st.ImageAlign, (int)TextAlignEnum.RightBottom));
                g.DrawImage(img, ir);
                if (st.ImageAlign.ToString().StartsWith("Right")) inner.Width -= img.Width;
                else if (st.ImageAlign.ToString().StartsWith("Left")) { inner.X += img.Width; inner.Width -= img.Width; }
            }
            if (text.Length > 0) TextRenderer.DrawText(g, text, st.Font ?? base.Font, inner, st.ForeColor, TextFlags(st.TextAlign, v));
            if (!st.Border.Hidden)
                using (var p = new Pen(st.Border.Color))
                {
                    g.DrawLine(p, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1);
                    g.DrawLine(p, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1);
                }
            if (r == row && c == col && !isFixed && focusRect != FocusRectEnum.None && Focused && editor == null && !IsSelected(r, c))
                ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(rc, -1, -1));
        }

        static Rectangle Align(Rectangle box, Size sz, TextAlignEnum a)
        {
            int h = (int)a / 3, v = (int)a % 3;
            int x = h == 0 ? box.Left : h == 1 ? box.Left + (box.Width - sz.Width) / 2 : box.Right - sz.Width;
            int y = v == 0 ? box.Top : v == 1 ? box.Top + (box.Height - sz.Height) / 2 : box.Bottom - sz.Height;
            return new Rectangle(x, y, sz.Width, sz.Height);
        }

        static TextFormatFlags TextFlags(TextAlignEnum a, object v)
        {
            var f = TextFormatFlags.NoPrefix | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine | TextFormatFlags.NoPadding;
            int i = (int)a;
            int h = i >= 9 ? (IsNumber(v) ? 2 : 0) : i / 3, vert = i >= 9 ? i - 9 : i % 3;
            f |= h == 1 ? TextFormatFlags.HorizontalCenter : h == 2 ? TextFormatFlags.Right : TextFormatFlags.Left;
            f |= vert == 0 ? TextFormatFlags.Top : vert == 1 ? TextFormatFlags.VerticalCenter : TextFormatFlags.Bottom;
            return f;
        }

        static bool IsNumber(object v)
        {
            return v is decimal || v is double || v is float || v is int || v is long || v is short || v is byte || v is uint || v is ulong || v is ushort || v is sbyte;
        }

        int TreeIndent(Row r) { return 2 + (Math.Max(0, r.level) + 1) * GridTree.Indent; }

        /// <summary>Draws the outline lines and the +/- button of a node row; returns the indent of its text.</summary>
        int PaintTree(Graphics g, int r, Rectangle rc)
        {
            Row rw = rows[r];
            int L = Math.Max(0, rw.level), mid = rc.Top + rc.Height / 2;
            Func<int, int> x = lvl => rc.Left + 2 + lvl * GridTree.Indent + GridTree.Indent / 2;
            using (var p = new Pen(SystemColors.ControlDark) { DashStyle = tree.LineStyle })
            {
                int m = treeMask[r];
                for (int k = 1; k < L; k++) if ((m & (1 << k)) != 0) g.DrawLine(p, x(k - 1), rc.Top, x(k - 1), rc.Bottom);
                if (L > 0)
                {
                    g.DrawLine(p, x(L - 1), rc.Top, x(L - 1), (m & (1 << L)) != 0 ? rc.Bottom : mid);
                    g.DrawLine(p, x(L - 1), mid, x(L) - 4, mid);
                }
            }
            if (hasKids[r])
            {
                var box = new Rectangle(x(L) - 4, mid - 4, 8, 8);
                using (var wb = new SolidBrush(SystemColors.Window)) g.FillRectangle(wb, box);
                g.DrawRectangle(SystemPens.ControlDark, box);
                g.DrawLine(SystemPens.ControlText, box.Left + 2, mid, box.Right - 2, mid);
                if (rw.collapsed) g.DrawLine(SystemPens.ControlText, box.Left + 4, box.Top + 2, box.Left + 4, box.Bottom - 2);
            }
            return TreeIndent(rw);
        }

        static void PaintCursorGlyph(Graphics g, Rectangle rc, Color color)
        {
            int cx = rc.Left + rc.Width / 2 - 2, cy = rc.Top + rc.Height / 2;
            using (var b = new SolidBrush(color))
                g.FillPolygon(b, new[] { new Point(cx, cy - 4), new Point(cx + 4, cy), new Point(cx, cy + 4) });
        }
        #endregion

        #region editing
        sealed class EditBox : TextBox
        {
            internal C1FlexGridBase Owner;
            protected override bool IsInputKey(Keys k) { return Owner.EditorKey(k) || base.IsInputKey(k); }
            protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); if (!e.Handled) Owner.EditorKeyDown(e); }
            protected override void OnLeave(EventArgs e) { base.OnLeave(e); Owner.EditorLeft(this); }
        }
        sealed class EditCombo : ComboBox
        {
            internal C1FlexGridBase Owner;
            protected override bool IsInputKey(Keys k) { return Owner.EditorKey(k) || base.IsInputKey(k); }
            protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); if (!e.Handled && (!DroppedDown || e.KeyCode == Keys.Enter)) Owner.EditorKeyDown(e); }
            protected override void OnLeave(EventArgs e) { base.OnLeave(e); Owner.EditorLeft(this); }
        }

        readonly EditBox textEditor = new EditBox();
        readonly EditCombo comboEditor = new EditCombo();
        Control editor;
        int editRow, editCol, startIndex;
        string startText;
        List<object> editKeys;

        bool EditorKey(Keys k)
        {
            Keys code = k & Keys.KeyCode;
            return code == Keys.Enter || code == Keys.Escape || code == Keys.Tab;
        }

        void EditorKeyDown(KeyEventArgs e)
        {
            bool combo = editor == comboEditor;
            switch (e.KeyCode)
            {
                case Keys.Escape: FinishEditing(true); Focus(); break;
                case Keys.Enter: FinishEditing(); Focus(); MoveCursor(1, 0, false); break;
                case Keys.Tab: FinishEditing(); Focus(); TabMove(e.Shift); break;
                case Keys.Up: if (combo) return; FinishEditing(); Focus(); MoveCursor(-1, 0, false); break;
                case Keys.Down: if (combo) return; FinishEditing(); Focus(); MoveCursor(1, 0, false); break;
                default: return;
            }
            e.Handled = true;
            e.SuppressKeyPress = true;
        }

        void EditorLeft(Control c) { if (editor == c) FinishEditing(); }

        bool CanEdit(int r, int c)
        {
            return AllowEditing && r >= rows.Fixed && c >= cols.Fixed && r < rows.Count && c < cols.Count
                && cols[c].AllowEditing && rows[r].AllowEditing && ColWidth(cols[c]) > 0 && RowHeight(rows[r]) > 0;
        }

        bool IsBoolCell(int r, int c, object v)
        {
            return v is bool || ((v == null || v is DBNull) && cols[c].DataType == typeof(bool) && cols[c].DataMap == null);
        }

        string CellComboList(int r, int c)
        {
            string s = rows[r].GetCellStyle(cols[c])?.ComboList;
            if (string.IsNullOrEmpty(s)) s = rows[r].ComboList;
            if (string.IsNullOrEmpty(s)) s = cols[c].ComboList;
            return string.IsNullOrEmpty(s) ? null : s;
        }

        bool HasButton(int r, int c) { return CellComboList(r, c) != null || rows[r].DataMap != null || cols[c].DataMap != null; }

        /// <summary>Starts editing a cell after BeforeEdit; a check box cell toggles at once.</summary>
        bool StartEditing(int r, int c, char? first, bool drop)
        {
            FinishEditing();
            if (!CanEdit(r, c)) return false;
            var be = new RowColEventArgs(r, c);
            BeforeEdit?.Invoke(this, be);
            if (be.Cancel) return false;
            object v = GetData(r, c);
            if (IsBoolCell(r, c, v))
            {
                try { SetData(r, c, !(v is bool && (bool)v)); } catch (Exception) { return false; }
                AfterEdit?.Invoke(this, new RowColEventArgs(r, c));
                return true;
            }
            ShowCell(r, c);
            Rectangle rc = CellRect(r, c);
            string list = CellComboList(r, c);
            IDictionary map = rows[r].DataMap ?? cols[c].DataMap;
            editRow = r; editCol = c;
            editKeys = null;
            if (map != null || (list != null && list != "..."))
            {
                var cb = comboEditor;
                cb.Items.Clear();
                string shown = GetDataDisplay(r, c);
                if (map != null)
                {
                    editKeys = new List<object>();
                    foreach (DictionaryEntry de in map) { editKeys.Add(de.Key); cb.Items.Add(Convert.ToString(de.Value)); }
                    cb.DropDownStyle = ComboBoxStyle.DropDownList;
                }
                else
                {
                    bool editable = list.StartsWith("|");
                    foreach (string item in (editable ? list.Substring(1) : list).Split('|')) cb.Items.Add(item);
                    cb.DropDownStyle = editable ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
                }
                cb.SelectedIndex = cb.Items.IndexOf(shown);
                if (cb.DropDownStyle == ComboBoxStyle.DropDown) cb.Text = first.HasValue ? first.Value.ToString() : shown;
                startIndex = cb.SelectedIndex; startText = cb.Text;
                editor = cb;
            }
            else
            {
                var tb = textEditor;
                tb.Text = first.HasValue ? first.Value.ToString() : GetDataDisplay(r, c);
                startText = first.HasValue ? null : tb.Text;
                editor = tb;
            }
            editor.Font = RenderStyle(r, c, false).Font ?? base.Font;
            editor.Bounds = new Rectangle(rc.X, rc.Y, Math.Max(rc.Width, 20), rc.Height);
            editor.Visible = true;
            editor.BringToFront();
            editor.Focus();
            if (editor == textEditor) { if (first.HasValue) textEditor.SelectionStart = textEditor.Text.Length; else textEditor.SelectAll(); }
            if (drop && editor == comboEditor) comboEditor.DroppedDown = true;
            Invalidate();
            return true;
        }

        public bool FinishEditing() { return FinishEditing(false); }

        /// <summary>Ends editing: the editor's value goes into the cell (unless cancelled or unchanged) and AfterEdit is raised.</summary>
        bool FinishEditing(bool cancel)
        {
            if (editor == null) return true;
            Control ed = editor;
            editor = null;
            int r = editRow, c = editCol;
            bool valid = r < Rows.Count && c < cols.Count;
            if (!cancel && valid)
            {
                object value = null;
                bool changed;
                if (ed == comboEditor && editKeys != null)
                {
                    changed = comboEditor.SelectedIndex != startIndex && comboEditor.SelectedIndex >= 0;
                    if (changed) value = editKeys[comboEditor.SelectedIndex];
                }
                else
                {
                    changed = ed.Text != startText;
                    value = ed.Text;
                }
                if (changed) try { SetData(r, c, value); } catch (Exception) { }
            }
            bool focus = ed.ContainsFocus;
            ed.Visible = false;
            if (focus) Focus();
            Invalidate();
            if (!cancel && valid) AfterEdit?.Invoke(this, new RowColEventArgs(r, c));
            return true;
        }

        void TabMove(bool back)
        {
            if (KeyActionTab == KeyActionEnum.MoveDown) { MoveCursor(back ? -1 : 1, 0, false); return; }
            int c = col, r = row;
            int n = Step(c, back ? -1 : 1, cols.Fixed, cols.Count, colLeft);
            if (n == c) { int nr = Step(r, back ? -1 : 1, rows.Fixed, rows.Count, rowTop); if (nr != r && nr >= 0) Select(nr, back ? cols.Count - 1 : cols.Fixed, nr, back ? cols.Count - 1 : cols.Fixed, true); }
            else if (n >= 0) Select(r, n, r, n, true);
        }
        #endregion

        #region mouse and keyboard
        int resizeCol = -1, resizeStart, resizeWidth;
        bool dragging;
        bool sortDesc;
        int sortCol = -1;
        string search = "";
        DateTime searchTime;

        int ResizeEdge(Point p)
        {
            int r, c;
            HitTest(p, out r, out c);
            if (r < 0 || r >= rows.Fixed) return -1;
            for (int i = 0; i < cols.Count; i++)
            {
                if (colLeft[i + 1] == colLeft[i]) continue;
                Rectangle rc = CellRect(0, i);
                if (Math.Abs(p.X - rc.Right) <= 3 && cols[i].AllowResizing) return i;
            }
            return -1;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (!Focused && !ContainsFocus) Focus();
            var be = new BeforeMouseDownEventArgs(e);
            BeforeMouseDown?.Invoke(this, be);
            if (be.Cancel) { base.OnMouseDown(e); return; }
            if (editor != null) FinishEditing();
            if (e.Button == MouseButtons.Left)
            {
                int r, c;
                HitTest(e.Location, out r, out c);
                int edge = ResizeEdge(e.Location);
                bool shift = (ModifierKeys & Keys.Shift) != 0;
                if (edge >= 0) { resizeCol = edge; resizeStart = e.X; resizeWidth = ColWidth(cols[edge]); }
                else if (r >= 0 && c >= 0)
                {
                    if (r < rows.Fixed && c >= cols.Fixed)
                    {
                        if (selMode == SelectionModeEnum.Column || selMode == SelectionModeEnum.ColumnRange) Select(rows.Fixed, shift ? col : c, rows.Count - 1, c, true);
                        else if (AllowSorting != AllowSortingEnum.None) SortBy(c);
                    }
                    else if (c < cols.Fixed && r >= rows.Fixed)
                    {
                        int cc = col < cols.Fixed ? Math.Min(cols.Fixed, cols.Count - 1) : col;
                        if (shift && RangeMode) Select(row, cc, r, cols.Count - 1, true); else Select(r, cc, r, cc, true);
                        dragging = RangeMode;
                    }
                    else if (r >= rows.Fixed)
                    {
                        bool wasCursor = r == row && c == col;
                        if (shift && RangeMode && row >= 0) Select(row, col, r, c, true);
                        else if (!Select(r, c, r, c, true)) { base.OnMouseDown(e); return; }
                        dragging = RangeMode;
                        CellClick(r, c, e.Location, wasCursor);
                    }
                }
            }
            base.OnMouseDown(e);
        }

        void CellClick(int r, int c, Point p, bool wasCursor)
        {
            Rectangle rc = CellRect(r, c);
            Row rw = rows[r];
            if (c == tree.Column && rw.IsNode && hasKids[r])
            {
                int gx = rc.Left + 2 + Math.Max(0, rw.level) * GridTree.Indent;
                if (p.X >= gx && p.X < gx + GridTree.Indent) { rw.Node.Collapsed = !rw.collapsed; return; }
            }
            if (!CanEdit(r, c)) return;
            if (IsBoolCell(r, c, GetData(r, c)))
            {
                var cb = new Rectangle(rc.Left + (rc.Width - 13) / 2, rc.Top + (rc.Height - 13) / 2, 13, 13);
                if (cb.Contains(p)) StartEditing(r, c, null, false);
                return;
            }
            if (wasCursor && HasButton(r, c) && p.X >= rc.Right - 16)
            {
                if (CellComboList(r, c) == "...")
                {
                    var be = new RowColEventArgs(r, c);
                    BeforeEdit?.Invoke(this, be);
                    // The button belongs to the cell's edit, which ends (AfterEdit) once the click is handled.
                    if (!be.Cancel) { CellButtonClick?.Invoke(this, new RowColEventArgs(r, c)); AfterEdit?.Invoke(this, new RowColEventArgs(r, c)); }
                }
                else StartEditing(r, c, null, true);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (resizeCol >= 0)
            {
                cols[resizeCol].Width = Math.Max(0, resizeWidth + e.X - resizeStart);
                Update();
            }
            else if (dragging && e.Button == MouseButtons.Left)
            {
                int r, c;
                HitTest(e.Location, out r, out c);
                if (r >= rows.Fixed && (c >= cols.Fixed || selMode == SelectionModeEnum.RowRange || selMode == SelectionModeEnum.ListBox))
                    Select(row, col, r, c < cols.Fixed ? colSel : c, true);
            }
            else if (e.Button == MouseButtons.None)
                Cursor = ResizeEdge(e.Location) >= 0 ? Cursors.VSplit : Cursors.Default;
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            dragging = false;
            if (resizeCol >= 0)
            {
                int c = resizeCol;
                resizeCol = -1;
                AfterResizeColumn?.Invoke(this, new RowColEventArgs(-1, c));
            }
            base.OnMouseUp(e);
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            int r, c;
            Point p = PointToClient(MousePosition);
            HitTest(p, out r, out c);
            if (r < 0 && ClientRectangle.Contains(p)) return;   // on the empty area, off the cells
            base.OnDoubleClick(e);
            if (r == row && c == col && editor == null && ContainsFocus && !IsBoolCell(r, c, r >= 0 && c >= 0 ? GetData(r, c) : null))
                StartEditing(r, c, null, false);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            ScrollTo(vbar, ScrollY - Math.Sign(e.Delta) * 3 * rows.DefaultSize);
            base.OnMouseWheel(e);
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.PageUp: case Keys.PageDown:
                case Keys.Home: case Keys.End: case Keys.Enter: return true;
                case Keys.Tab: return KeyActionTab != KeyActionEnum.None && (keyData & Keys.Control) == 0;
            }
            return base.IsInputKey(keyData);
        }

        /// <summary>A typed character is the grid's (it edits or searches), not a mnemonic of the form's menus and bars; Alt+letter still is.</summary>
        protected override bool IsInputChar(char charCode) { return true; }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            int page = Math.Max(1, (ViewRect.Height - fixedH) / Math.Max(1, rows.DefaultSize));
            bool shift = e.Shift;
            switch (e.KeyCode)
            {
                case Keys.Up: MoveCursor(-1, 0, shift); break;
                case Keys.Down: MoveCursor(1, 0, shift); break;
                case Keys.Left: MoveCursor(0, -1, shift); break;
                case Keys.Right: MoveCursor(0, 1, shift); break;
                case Keys.PageUp: MoveCursor(-page, 0, shift); break;
                case Keys.PageDown: MoveCursor(page, 0, shift); break;
                case Keys.Home: MoveCursor(e.Control ? -rows.Count : 0, e.Control ? 0 : -cols.Count, shift); break;
                case Keys.End: MoveCursor(e.Control ? rows.Count : 0, e.Control ? 0 : cols.Count, shift); break;
                case Keys.Enter: MoveCursor(1, 0, false); break;
                case Keys.Tab: TabMove(shift); break;
                case Keys.F2: if (row >= 0 && col >= 0) StartEditing(row, col, null, false); break;
                case Keys.Space: if (row >= 0 && col >= 0 && CanEdit(row, col) && IsBoolCell(row, col, GetData(row, col))) { StartEditing(row, col, null, false); e.SuppressKeyPress = true; } else return; break;
                default: return;
            }
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || e.KeyChar < ' ' || row < 0 || col < 0) return;
            if (CanEdit(row, col) && !IsBoolCell(row, col, GetData(row, col)))
            {
                StartEditing(row, col, e.KeyChar, false);
                e.Handled = true;
            }
            else if (AutoSearch != AutoSearchEnum.None)
            {
                if ((DateTime.Now - searchTime).TotalSeconds > 1) search = "";
                searchTime = DateTime.Now;
                search += e.KeyChar;
                int c = Math.Max(col, cols.Fixed);
                int r = FindRow(search, AutoSearch == AutoSearchEnum.FromCursor && row >= rows.Fixed ? row : rows.Fixed, c, false, false, true);
                if (r >= 0) Select(r, col, r, col, true);
                e.Handled = true;
            }
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }

        /// <summary>Header-click sort of the scrollable rows (outline grids are left as they are), then AfterSort.</summary>
        void SortBy(int c)
        {
            int n = Rows.Count, f = rows.Fixed;
            if (n - f < 2) return;
            for (int i = f; i < n; i++) if (rows[i].IsNode) return;
            sortDesc = sortCol == c && !sortDesc;
            sortCol = c;
            // The Row objects are reordered only inside the grid, even when it is bound; the
            // DataView's own order is left untouched. The next RebuildRows builds the rows again
            // from the view, which puts back the view's order. C1FlexGrid sorts a bound grid
            // through its data source instead.
            var list = new List<RowCol>(rows.items.GetRange(f, n - f));
            var order = new Dictionary<RowCol, int>();
            for (int i = 0; i < list.Count; i++) order[list[i]] = i;
            Row cur = row >= f && row < n ? rows[row] : null;
            list.Sort((a, b) =>
            {
                int k = CompareValues(GetData(a.index, c), GetData(b.index, c));
                if (sortDesc) k = -k;
                return k != 0 ? k : order[a] - order[b];
            });
            rows.items.RemoveRange(f, n - f);
            rows.items.AddRange(list);
            rows.Renumber(f);
            if (cur != null) { row = rowSel = cur.index; }
            LayoutChanged();
            AfterSort?.Invoke(this, new SortColEventArgs(c));
        }

        static int CompareValues(object a, object b)
        {
            bool na = a == null || a is DBNull, nb = b == null || b is DBNull;
            if (na || nb) return na == nb ? 0 : na ? -1 : 1;
            if (IsNumber(a) && IsNumber(b)) return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b));
            if (a.GetType() == b.GetType() && a is IComparable) return ((IComparable)a).CompareTo(b);
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        }
        #endregion
    }
}
