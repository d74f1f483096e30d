using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Business;
using C1.Win.C1Command;
using WaterCost.Ixtator;

namespace WaterCost.Tests
{
    /// <summary>
    /// The grids of the 取费管理 and 人工预算单价 pages of a project's window, and the user's clicks on them.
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

        /// <summary>工程单价's 取费管理 tab in a project's window, as the user opens it: the fee classes, and the fee
        /// items of the selected class in a tree.</summary>
        public static BaseGrid FetchFee(FormItem win, out BaseTree tree)
        {
            win.tabControl.SelectedIndex = 2;
            TheProgram.Field<Crownwood.Magic.Controls.TabControl>(win.ctrlPrjEngineerMain, "CrownEngineerMain").SelectedIndex = 3;
            Application.DoEvents();
            object page = TheProgram.Field<object>(win.ctrlPrjEngineerMain, "FetchFeeCtrl");
            tree = TheProgram.Field<BaseTree>(page, "m_FetchFeeTree");
            return TheProgram.Field<BaseGrid>(page, "m_GridFetchFee");
        }

        /// <summary>基础价格's 人工预算单价 tab in a project's window: the labour price list.</summary>
        public static BaseGrid Manual(FormItem win)
        {
            win.tabControl.SelectedIndex = 1;
            win.ctrlBasePrice.CrownBasePrice.SelectedIndex = 0;
            Application.DoEvents();
            return TheProgram.Field<BaseGrid>(win.ctrlBasePrice.PrjManCtl, "m_GridManual");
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
