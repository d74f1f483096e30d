// Stand-in for ComponentOne's C1FlexGrid (enums, event data, ranges, editor interface), written from the program's call sites.
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Text;
using System.Windows.Forms;

namespace C1.Win
{
    /// <summary>Contract of a custom cell editor.</summary>
    public interface IC1EmbeddedEditor
    {
        void C1EditorInitialize(object value, IDictionary editorAttributes);
        bool C1EditorKeyDownFinishEdit(KeyEventArgs e);
        string C1EditorFormat(object value, string mask);
        UITypeEditorEditStyle C1EditorGetStyle();
        object C1EditorGetValue();
        void C1EditorSetValue(object value);
        void C1EditorUpdateBounds(Rectangle rc);
        bool C1EditorValueIsValid();
    }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D }
}

namespace C1.Win.C1FlexGrid.Calculator
{
    // The program only names this namespace in using lines; a type keeps it in the assembly.
    internal static class NamespaceAnchor { }
}

namespace C1.Win.C1FlexGrid
{
    public enum AllowDraggingEnum { None, Columns, Rows, Both }
    [Flags] public enum AllowMergingEnum { None = 0, FixedOnly = 2, Spill = 4 }
    public enum AllowSortingEnum { None, SingleColumn, MultiColumn }
    public enum AutoSearchEnum { None, FromCursor }
    public enum DrawModeEnum { Normal, OwnerDraw }
    public enum FocusRectEnum { None, Light, Solid }
    public enum KeyActionEnum { None, MoveDown, MoveAcross }
    public enum NodeTypeEnum { Root, Parent, FirstChild, LastChild, FirstSibling, LastSibling, NextSibling, PreviousSibling }
    public enum SelectionModeEnum { Default, Cell, CellRange, Row, RowRange, Column, ColumnRange, ListBox }
    public enum TextAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom }
    public enum ImageAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, Scale, Stretch, Tile, Hide }

    public delegate void RowColEventHandler(object sender, RowColEventArgs e);
    public delegate void RangeEventHandler(object sender, RangeEventArgs e);
    public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);
    public delegate void BeforeMouseDownEventHandler(object sender, BeforeMouseDownEventArgs e);
    public delegate void SortColEventHandler(object sender, SortColEventArgs e);

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }

    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
        public bool Cancel { get; set; }
    }

    public class SortColEventArgs : EventArgs
    {
        public SortColEventArgs(int col) { Col = col; }
        public int Col { get; }
    }

    public class BeforeMouseDownEventArgs : EventArgs
    {
        public BeforeMouseDownEventArgs(MouseEventArgs e) { Button = e.Button; X = e.X; Y = e.Y; }
        public MouseButtons Button { get; }
        public int X { get; }
        public int Y { get; }
        public bool Cancel { get; set; }
    }

    /// <summary>Raised before a cell is painted: the handler may change the text, image and style the grid then paints.</summary>
    public class OwnerDrawCellEventArgs : EventArgs
    {
        internal OwnerDrawCellEventArgs(int row, int col, string text, CellStyle style) { Row = row; Col = col; Text = text; Style = style; }
        public int Row { get; }
        public int Col { get; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public CellStyle Style { get; set; }
    }

    /// <summary>A block of cells of one grid; r1/c1 is the anchor, r2/c2 the other corner.</summary>
    public struct CellRange
    {
        internal C1FlexGridBase grid;
        public int r1, c1, r2, c2;

        internal CellRange(C1FlexGridBase g, int row1, int col1, int row2, int col2)
        { grid = g; r1 = row1; c1 = col1; r2 = row2; c2 = col2; }

        public int TopRow => Math.Min(r1, r2);
        public int BottomRow => Math.Max(r1, r2);
        public int LeftCol => Math.Min(c1, c2);
        public int RightCol => Math.Max(c1, c2);
        public bool ContainsRow(int row) => row >= TopRow && row <= BottomRow;

        bool Valid => grid != null && TopRow >= 0 && LeftCol >= 0 && BottomRow < grid.Rows.Count && RightCol < grid.Cols.Count;

        /// <summary>The cells' display text, columns separated by tabs and rows by new lines.</summary>
        public string Clip
        {
            get
            {
                if (!Valid) return "";
                var sb = new StringBuilder();
                for (int r = TopRow; r <= BottomRow; r++)
                {
                    for (int c = LeftCol; c <= RightCol; c++)
                    {
                        if (c > LeftCol) sb.Append('\t');
                        sb.Append(grid.GetDataDisplay(r, c));
                    }
                    sb.Append("\r\n");
                }
                return sb.ToString();
            }
        }

        /// <summary>The style of the range's cells, created (and given to every cell) when they have none in common.</summary>
        public CellStyle StyleNew
        {
            get
            {
                if (!Valid) throw new InvalidOperationException("Invalid cell range.");
                CellStyle common = grid.Rows[TopRow].GetCellStyle(grid.Cols[LeftCol]);
                for (int r = TopRow; r <= BottomRow && common != null; r++)
                    for (int c = LeftCol; c <= RightCol; c++)
                        if (grid.Rows[r].GetCellStyle(grid.Cols[c]) != common) { common = null; break; }
                if (common != null) return common;
                var s = new CellStyle(null, grid);
                for (int r = TopRow; r <= BottomRow; r++)
                    for (int c = LeftCol; c <= RightCol; c++)
                        grid.Rows[r].SetCellStyle(grid.Cols[c], s);
                grid.Invalidate();
                return s;
            }
        }
    }
}
