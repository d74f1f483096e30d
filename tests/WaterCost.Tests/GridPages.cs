using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using Business;
using C1.Win.C1Command;
using UI;
using WaterCost.Ixtator;

namespace WaterCost.Tests
{
    /// <summary>
    /// The grids of the 取费管理 and 人工预算单价 pages of an opened project, built and bound as the
    /// pages' LoadInitial and DataFromSource2UI do, and the user's clicks, edits and answers on them.
    /// </summary>
    public static class GridPages
    {
        /// <summary>A new project opened as its window opens it: the property page loads the project's settings first.</summary>
        public static PrjModule Open(string name)
        {
            PrjModule module = TheProgram.OpenProject(name);
            module.m_PrjProperty.UpdateData(false, null, null);
            return module;
        }

        /// <summary>FetchFeeCtrl: the fee classes, and the fee items of the selected class in a tree.</summary>
        public static BaseGrid FetchFee(PrjModule module, out BaseTree tree)
        {
            C1CommandHolder holder = new C1CommandHolder();
            BaseGrid grid = new BaseGrid();
            tree = new BaseTree();
            Show(grid, tree);
            grid.InitialBaseGrid(null, module.m_PrjFetchfee);
            grid.GridName = "FetchFee_Main";
            grid.UIElement = new UIElement(holder);
            grid.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.FetchFee;
            tree.UserData = new TextBox();
            tree.InitialBaseTree(null, module.m_PrjFetchFeeDetail);
            tree.GridName = "FetchFee_detail";
            tree.ParentGrid = grid;
            tree.UIElement = new UIElement(holder);
            grid.UpdateData(true, null, null);
            grid.Row = grid.Rows.Fixed;
            return grid;
        }

        /// <summary>PManualCalCtrl's labour price list.</summary>
        public static BaseGrid Manual(PrjModule module)
        {
            BaseGrid grid = new BaseGrid();
            Show(grid);
            grid.InitialBaseGrid(null, module.m_PrjManual);
            grid.GridName = "ManualCal_Main";
            grid.UIElement = new UIElement(new C1CommandHolder());
            grid.TheClipFormatFormatEnum = Business.Static.ClipBoardFormatEnum.ManualMain;
            grid.UpdateData(true, null, null);
            return grid;
        }

        static void Show(params Control[] grids)
        {
            Form form = new Form();
            foreach (Control c in grids)
            {
                c.Dock = DockStyle.Top;
                c.Height = 300;
                form.Controls.Add(c);
            }
            form.Show();
        }

        /// <summary>The grid row whose column col (counted after the fixed column) shows text.</summary>
        public static int RowOf(BaseGrid grid, int col, string text)
        {
            for (int r = grid.Rows.Fixed; r < grid.Rows.Count; r++)
                if (text.Equals(Convert.ToString(grid[r, grid.ColFixed + col]))) return r;
            return -1;
        }

        /// <summary>Selects rows from..to and clicks the command in the grid's right-click menu.</summary>
        public static void Click(BaseGrid grid, C1Command command, int from, int to)
        {
            grid.Select(grid.GetCellRange(from, grid.ColFixed, to, grid.Cols.Count - 1));
            foreach (ToolStripItem item in grid.ContextMenuStrip.Items)
                if (item.Text == command.Text) { item.PerformClick(); return; }
            throw new InvalidOperationException(command.Text + " is not in the menu");
        }

        public static void Click(BaseGrid grid, C1Command command, int row)
        {
            Click(grid, command, row, row);
        }

        /// <summary>Types text into a cell and leaves it, as the user edits one.</summary>
        public static void Edit(BaseGrid grid, int row, int col, string text)
        {
            grid.Select(grid.GetCellRange(row, col));
            typeof(C1.Win.C1FlexGrid.C1FlexGridBase).GetMethod("StartEditing", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(grid, new object[] { row, col, null, false });
            foreach (Control c in grid.Controls)
                if (c is TextBox && c.Visible) c.Text = text;
            grid.FinishEditing();
        }

        /// <summary>Runs action, answering each message box it shows; returns their texts.</summary>
        public static List<string> Answering(DialogResult answer, Action action)
        {
            return TheProgram.Answer(action, null, answer);
        }

        /// <summary>One column of a query's rows, joined by commas.</summary>
        public static string Column(PrjModule module, string sql)
        {
            List<string> values = new List<string>();
            foreach (DataRow r in module.ExecuteDataset(CommandType.Text, sql).Tables[0].Rows)
                values.Add(Convert.ToString(r[0]));
            return string.Join(",", values.ToArray());
        }
    }
}
