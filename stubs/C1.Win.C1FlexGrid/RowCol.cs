// Stand-in for ComponentOne's C1FlexGrid (rows, columns, their collections and outline nodes), written from the program's call sites.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing.Drawing2D;

namespace C1.Win.C1FlexGrid
{
    /// <summary>What rows and columns share.</summary>
    public abstract class RowCol
    {
        internal C1FlexGridBase grid;
        internal int index = -1;
        bool visible = true, allowEditing = true;
        string combo, format;
        IDictionary map;
        internal TextAlignEnum? align;
        internal CellStyle style;
        string caption;

        public int Index => index;
        public object UserData { get; set; }
        public bool AllowMerging { get; set; }
        public bool AllowResizing { get; set; } = true;
        Type dataType;
        /// <summary>As in the grid, the data type is kept in the element's own style, which it then has.</summary>
        public Type DataType { get { return dataType; } set { dataType = value; if (value != null && style == null) style = new CellStyle(null, grid); } }
        public bool Visible { get { return visible; } set { visible = value; grid?.LayoutChanged(); } }
        public bool AllowEditing { get { return allowEditing; } set { allowEditing = value; Invalidate(); } }
        public string ComboList { get { return combo; } set { combo = value; Invalidate(); } }
        public string Format { get { return format; } set { format = value; Invalidate(); } }
        public IDictionary DataMap { get { return map; } set { map = value; Invalidate(); } }
        public TextAlignEnum TextAlign { get { return align ?? TextAlignEnum.GeneralCenter; } set { align = value; Invalidate(); } }
        public CellStyle Style { get { return style; } set { style = value; Invalidate(); } }
        public CellStyle StyleNew => style ?? (style = new CellStyle(null, grid));

        /// <summary>A column's caption is its cell in the first fixed row; a row's, its cell in the first fixed column.</summary>
        public string Caption
        {
            get
            {
                int r, c;
                if (CaptionCell(out r, out c)) { object v = grid.GetData(r, c); return v == null || v is DBNull ? "" : v.ToString(); }
                return caption ?? "";
            }
            set
            {
                int r, c;
                caption = value;
                if (CaptionCell(out r, out c)) grid.SetData(r, c, value, false);
            }
        }
        internal abstract bool CaptionCell(out int r, out int c);

        public void Invalidate() { grid?.Invalidate(); }
    }

    public class Row : RowCol
    {
        internal Dictionary<Column, object> data;
        internal Dictionary<Column, CellStyle> cellStyles;
        internal DataRowView view;
        internal int level;
        internal bool collapsed;
        bool isNode;
        Node node;

        internal override bool CaptionCell(out int r, out int c)
        { r = index; c = 0; return grid != null && index >= 0 && grid.Cols.Fixed > 0; }

        public object this[int col] { get { return grid.GetData(index, col); } set { grid.SetData(index, col, value); } }
        public object this[string colName] { get { return grid[index, colName]; } set { grid[index, colName] = value; } }

        /// <summary>The DataRowView behind a bound row, else null.</summary>
        public object DataSource => view;

        public bool IsNode { get { return isNode; } set { isNode = value; grid?.LayoutChanged(); } }
        public Node Node => isNode ? (node ?? (node = new Node(this))) : null;
        public int HeightDisplay => grid == null ? 0 : grid.RowHeight(this);

        internal CellStyle GetCellStyle(Column c)
        {
            CellStyle s = null;
            if (cellStyles != null) cellStyles.TryGetValue(c, out s);
            return s;
        }
        internal void SetCellStyle(Column c, CellStyle s)
        {
            if (cellStyles == null) cellStyles = new Dictionary<Column, CellStyle>();
            cellStyles[c] = s;
        }
    }

    public class Column : RowCol
    {
        internal int width = -1;
        internal string field;
        internal TextAlignEnum? alignFixed;

        internal override bool CaptionCell(out int r, out int c)
        { r = 0; c = index; return grid != null && index >= 0 && grid.Rows.Count > 0 && grid.Rows.Fixed > 0; }

        public string Name { get; set; }
        /// <summary>-1 means the default width; 0 hides the column.</summary>
        public int Width { get { return width; } set { width = value; grid?.LayoutChanged(); } }
        public int WidthDisplay => grid == null ? 0 : grid.ColWidth(this);
        /// <summary>Right edge in unscrolled grid coordinates.</summary>
        public int Right => grid == null ? 0 : grid.ColLeft(index) + WidthDisplay;
    }

    /// <summary>What the row and column collections share: counts, fixed and frozen parts, default size.</summary>
    public abstract class RowColCollection : IEnumerable
    {
        internal readonly C1FlexGridBase grid;
        internal readonly List<RowCol> items = new List<RowCol>();
        internal int fixedCount = 1, frozen;
        int defaultSize;

        internal RowColCollection(C1FlexGridBase g, int size) { grid = g; defaultSize = size; }
        internal abstract RowCol Create();

        public int Count
        {
            get { return items.Count; }
            set
            {
                if (value < items.Count) RemoveRange(value, items.Count - value);
                else if (value > items.Count) { var add = new List<RowCol>(); while (items.Count + add.Count < value) add.Add(Create()); InsertItems(items.Count, add); }
            }
        }

        /// <summary>Fixed rows/columns lead the collection. Bound grids insert or remove them, unbound ones re-count.</summary>
        public int Fixed { get { return fixedCount; } set { grid.SetFixed(this, Math.Max(0, value)); } }
        public int Frozen { get { return frozen; } set { frozen = Math.Max(0, value); grid.LayoutChanged(); } }
        public int DefaultSize { get { return defaultSize; } set { defaultSize = value; grid.LayoutChanged(); } }

        internal void InsertItems(int at, IList<RowCol> list)
        {
            foreach (var it in list) it.grid = grid;
            items.InsertRange(at, list);
            Renumber(at);
            grid.StructureChanged(this, at, list.Count);
        }

        public void Remove(int index) { RemoveRange(index, 1); }

        public void RemoveRange(int index, int count)
        {
            if (count <= 0) return;
            for (int i = index; i < index + count; i++) items[i].index = -1;
            items.RemoveRange(index, count);
            Renumber(index);
            grid.StructureChanged(this, index, -count);
        }

        internal void Renumber(int from) { for (int i = Math.Max(0, from); i < items.Count; i++) items[i].index = i; }

        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class RowCollection : RowColCollection
    {
        internal RowCollection(C1FlexGridBase g) : base(g, 18) { }
        internal override RowCol Create() { return new Row(); }

        public Row this[int index] => (Row)items[index];
        public Row Add() { return Insert(items.Count); }
        public Row Insert(int index) { var r = new Row(); InsertItems(index, new RowCol[] { r }); return r; }
        public void Remove(Row row) { if (row != null && row.grid == grid && row.index >= 0) Remove(row.index); }
    }

    public class ColumnCollection : RowColCollection
    {
        internal ColumnCollection(C1FlexGridBase g) : base(g, 75) { }
        internal override RowCol Create() { return new Column(); }

        public Column this[int index] => (Column)items[index];
        /// <summary>The column of that Name, or null.</summary>
        public Column this[string name] { get { int i = IndexOf(name); return i < 0 ? null : this[i]; } }
        public Column Add() { var c = new Column(); InsertItems(items.Count, new RowCol[] { c }); return c; }
        public int IndexOf(string name)
        {
            for (int i = 0; i < items.Count; i++) if (string.Equals(((Column)items[i]).Name, name, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }
    }

    /// <summary>An outline node: a row with IsNode set. The tree follows the row order and the levels.</summary>
    public class Node
    {
        readonly Row row;
        internal Node(Row r) { row = r; }

        public Row Row => row;
        public int Level { get { return row.level; } set { row.level = value; row.grid?.LayoutChanged(); } }
        public bool Collapsed { get { return row.collapsed; } set { row.collapsed = value; row.grid?.LayoutChanged(); } }
        public bool Expanded { get { return !Collapsed; } set { Collapsed = !value; } }
        public Node Parent => GetNode(NodeTypeEnum.Parent);
        public int Children => Kids(row.index + 1, SubtreeEnd()).Count;

        RowCollection Rows => row.grid.Rows;

        /// <summary>Index of the last row below this node that belongs to it.</summary>
        internal int SubtreeEnd()
        {
            int j = row.index + 1;
            while (j < Rows.Count && (!Rows[j].IsNode || Rows[j].level > row.level)) j++;
            return j - 1;
        }

        /// <summary>The direct children among rows from..to.</summary>
        List<Node> Kids(int from, int to)
        {
            var list = new List<Node>();
            int lvl = int.MaxValue;
            for (int j = from; j <= to; j++)
            {
                Row r = Rows[j];
                if (r.IsNode && r.level <= lvl) { list.Add(r.Node); lvl = r.level; }
            }
            return list;
        }

        List<Node> Siblings()
        {
            Node p = Parent;
            return p != null ? p.Kids(p.row.index + 1, p.SubtreeEnd()) : Kids(Rows.Fixed, Rows.Count - 1);
        }

        public Node GetNode(NodeTypeEnum type)
        {
            if (row.grid == null || row.index < 0) return null;
            switch (type)
            {
                case NodeTypeEnum.Parent:
                    for (int j = row.index - 1; j >= Rows.Fixed; j--)
                        if (Rows[j].IsNode && Rows[j].level < row.level) return Rows[j].Node;
                    return null;
                case NodeTypeEnum.Root:
                    Node n = this;
                    for (Node p = n.Parent; p != null; p = p.Parent) n = p;
                    return n;
                case NodeTypeEnum.FirstChild:
                case NodeTypeEnum.LastChild:
                    var kids = Kids(row.index + 1, SubtreeEnd());
                    return kids.Count == 0 ? null : type == NodeTypeEnum.FirstChild ? kids[0] : kids[kids.Count - 1];
                default:
                    var sib = Siblings();
                    int k = sib.IndexOf(this);
                    if (type == NodeTypeEnum.FirstSibling) return sib.Count > 0 ? sib[0] : this;
                    if (type == NodeTypeEnum.LastSibling) return sib.Count > 0 ? sib[sib.Count - 1] : this;
                    if (type == NodeTypeEnum.NextSibling) return k >= 0 && k + 1 < sib.Count ? sib[k + 1] : null;
                    return k > 0 ? sib[k - 1] : null;
            }
        }

        /// <summary>Inserts a node row at the place the type names, with data in the tree column.</summary>
        public Node AddNode(NodeTypeEnum type, object data)
        {
            int at, lvl = row.level;
            switch (type)
            {
                case NodeTypeEnum.FirstChild: at = row.index + 1; lvl++; break;
                case NodeTypeEnum.LastChild: at = SubtreeEnd() + 1; lvl++; break;
                case NodeTypeEnum.NextSibling: at = SubtreeEnd() + 1; break;
                case NodeTypeEnum.PreviousSibling: at = row.index; break;
                case NodeTypeEnum.FirstSibling: at = Parent != null ? Parent.row.index + 1 : Rows.Fixed; break;
                case NodeTypeEnum.LastSibling: at = Parent != null ? Parent.SubtreeEnd() + 1 : Rows.Count; break;
                default: throw new ArgumentException("A node cannot be added as " + type + ".");
            }
            Row r = Rows.Insert(at);
            r.level = lvl;
            r.IsNode = true;
            int tc = row.grid.Tree.Column;
            if (data != null && tc >= 0 && tc < row.grid.Cols.Count) row.grid.SetData(at, tc, data);
            return r.Node;
        }
    }

    /// <summary>Outline settings: the column that shows the tree, its line style, and expanding to a level.</summary>
    public class GridTree
    {
        readonly C1FlexGridBase grid;
        int column = -1;
        DashStyle lineStyle = DashStyle.Dot;
        internal GridTree(C1FlexGridBase g) { grid = g; }
        /// <summary>
        /// The tree indent is fixed at 14 pixels in this stub and cannot be changed from outside,
        /// unlike C1FlexGrid, whose GridTree exposes Indent as a public property the program can
        /// set.
        /// </summary>
        internal const int Indent = 14;

        public int Column { get { return column; } set { column = value; grid.Invalidate(); } }
        public DashStyle LineStyle { get { return lineStyle; } set { lineStyle = value; grid.Invalidate(); } }

        /// <summary>Expands the nodes above the level and collapses the others.</summary>
        public void Show(int level)
        {
            for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
            {
                Row r = grid.Rows[i];
                if (r.IsNode) r.collapsed = r.level >= level;
            }
            grid.LayoutChanged();
        }
    }
}
