/*
 * Tests the 报表输出 page of a single shared project window. Page() opens and fills that window on
 * first use and reopens it once it is disposed, so several tests see each other's saved reports
 * and options. Choose clicks a report in the tree, and Click presses a tool bar button found by
 * its text. Both run inside Answering, which closes or answers every window that opens and returns
 * the titles and message texts seen. Text flattens the cell control's sheet into lines, so the
 * tests can look for rows in it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using AxCELL50Lib;
using Business;
using Business.DataAccess.PrjReport.ReportClass;
using Business.PageControls.Report;
using C1.Win.C1Command;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>
    /// The 报表输出 page, on a project holding one unit price of each kind, used in the
    /// estimate lists, the annual investment and the money flow.
    /// </summary>
    public class ReportPageTests
    {
        /// <summary>The project's data, statements apart by ';' (the report tests of ReportPlugin fill their project with it too).</summary>
        public const string Seed = @"INSERT INTO ProjRation (RationID, RationCode, Name, Unit) VALUES (1, '10001', '人工挖土方', '100m3');
INSERT INTO ProjRationDetail (RationID, GljCode, Unit, Price, NewAmount, GljSort) VALUES (1, 'A0003', '工时', 5.62, 200, 1), (1, 'C00001', 't', 300, 2, 2), (1, 'J1001', '台时', 117.824, 3, 4);
INSERT INTO ProjPrice (PriceID, PriceCode, Name, Unit, Price, FeeSortID, PriceSort) VALUES (1, 'J001', '土方开挖', '100m3', 2582.8, 1, 1), (2, 'I001', '水轮机安装', '台', 2582.8, 2, 2);
INSERT INTO ProjPriceAndRation (PriceID, RationID, Amount) VALUES (1, 1, 1), (2, 1, 1);
DELETE FROM ProjTable WHERE TreeCode = '00010001';
INSERT INTO ProjTable (SortID, TreeCode, Code, Name, Unit, Amount, PriceID, PriceCode, Price, Total, TypeName, FixturePrice, FixtureTotal) VALUES
  (1, '00010001', '1', '坝基开挖', 'm3', 1000, 1, 'J001', 25.83, 25830, 1, 0, 0), (2, '00010001', '1', '水轮机', '台', 2, 2, 'I001', 2582.8, 5165.6, 0, 80000, 160000),
  (3, '00010001', '1', '弧形闸门', 't', 50, 2, 'I001', 2582.8, 129140, 0, 12000, 600000), (4, '00010001', '1', '导流洞', 'm', 300, 1, 'J001', 25.83, 7749, 1, 0, 0),
  (5, '00010001', '1', '工程建设监理费', '元', 1, -1, NULL, 0, 88000, 0, 0, 0);
UPDATE ProjTableSort SET SortTotal = CASE SortID WHEN 1 THEN 25830 WHEN 2 THEN 5165.6 WHEN 3 THEN 129140 WHEN 4 THEN 7749 ELSE 88000 END,
  SortFixtureTotal = CASE SortID WHEN 2 THEN 160000 WHEN 3 THEN 600000 ELSE 0 END;
INSERT INTO ProjTableYear (SortID, TreeID, TreeCode, Code, Name, TotalMoney, YP1) VALUES (1, 1, '0001', '一', '主体建筑工程', 25830, 25830);
UPDATE PrjMoneyFinal SET Total = 1015884.6, YP1 = 1015884.6 WHERE TreeID = 1;
INSERT INTO ProjMoneyFlowdetail (SortID, TreeID, TreeCode, MoneySort, Code, Name, TotalMoney, YP1) VALUES (1, 1, '0001', 1, '一', '建筑工程', 25830, 25830);
UPDATE PriceMaterial SET OrderPrice = 280, driveSortFee = 20 WHERE GljCode = 'C00001';
UPDATE PriceMaterial SET Memo = '当地采购' WHERE GljCode = 'C00005'";

        /// <summary>
        /// Runs Seed one statement at a time. Seed has no ';' at its end or inside its strings, so
        /// each split piece is a whole statement.
        /// </summary>
        static void Fill(PrjModule module)
        {
            foreach (string sql in Seed.Split(';')) module.ExecuteNonQuery(CommandType.Text, sql);
        }

        /// <summary>
        /// Shared by all Answering calls, including nested ones, so a form is handed to an answer
        /// once, even when it is seen again later or in an outer call.
        /// </summary>
        static readonly List<Form> answered = new List<Form>();

        /// <summary>Runs action; each window it opens is given once to answer, message boxes are answered OK. Returns their titles and texts.</summary>
        public static List<string> Answering(Action<Form> answer, Action action)
        {
            // A message box is recognised by its private msgbox_text field: its text is recorded
            // and it gets OK. Any other form records its title and goes to answer.
            List<string> seen = new List<string>();
            TheProgram.Answer(f =>
            {
                if (answered.Contains(f)) return;
                answered.Add(f);
                FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                seen.Add(text != null ? (string)text.GetValue(f) : f.Text);
                if (text != null) f.DialogResult = DialogResult.OK; else answer(f);
            }, action);
            return seen;
        }

        /// <summary>
        /// Matches by control name or by a prefix of its text. Every text starts with "", so
        /// Find&lt;TextBox&gt;(f, "") returns the first text box found.
        /// </summary>
        static T Find<T>(Control c, string name) where T : Control
        {
            return TheProgram.Find<T>(c, k => k.Name == name || k.Text.StartsWith(name));
        }

        internal static Action<Form> Press(string button)
        {
            return f => Find<Button>(f, button).PerformClick();
        }

        /// <summary>The sheet's rows as "a|b|c" lines, empty rows left out.</summary>
        static string Text(AxCell cell)
        {
            // Rows and columns are read from 1 up to GetRows(0) and GetCols(0) of sheet 0 and
            // joined with '|'. A row that is only separators is skipped, which gives lines such as
            // 坝基开挖|m3|1000.00|25.83|25830.00.
            StringBuilder sb = new StringBuilder();
            for (int r = 1; r < cell.GetRows(0); r++)
            {
                string line = "";
                for (int c = 1; c < cell.GetCols(0); c++) line += (c > 1 ? "|" : "") + cell.GetCellString(c, r, 0);
                if (line.Trim('|').Length > 0) sb.Append(line).Append('\n');
            }
            return sb.ToString();
        }

        /// <summary>
        /// Reads a fresh report list from the Reports folder, so options and templates come from
        /// what is stored and not from the page's objects.
        /// </summary>
        static ReportBase Report(PrjModule module, string name)
        {
            foreach (ReportBase r in ReportUtility.GetReportList(Application.StartupPath + @"\Reports", module))
                if (r.ToString() == name) return r;
            throw new InvalidOperationException(name + " is not in the list");
        }

        #region the page
        /// <summary>
        /// Kept across tests. Page() replaces both fields when the window has been closed.
        /// </summary>
        static FormItem window;
        static ReportControl page;

        /// <summary>The project window of a filled project, on its 报表输出 page.</summary>
        static ReportControl Page()
        {
            // The seed runs only when a window is opened, so a reopened window fills its new
            // project again.
            if (page == null || window.IsDisposed)
            {
                window = TheProgram.OpenWindow("报表页面");
                Fill(window.m_PrjModule);
                window.tabControl.SelectedIndex = 5;
                page = window.ctrlReport;
            }
            return page;
        }

        /// <summary>
        /// Looked up on every use, so it follows a reopened page.
        /// </summary>
        static AxCell Cell { get { return TheProgram.Field<AxCell>(Page(), "cell_Report"); } }

        static BaseTree Tree { get { return TheProgram.Field<BaseTree>(Page(), "m_ReportSort"); } }

        /// <summary>Clicks a report in the 报表类型 tree; a double click regenerates it.</summary>
        static List<string> Choose(string report, bool twice = false, Action<Form> answer = null)
        {
            // A report not found in the tree fails at once.
            BaseTree tree = Tree;
            int row = GridPages.RowOf(tree, 0, report);
            Assert.True(row > 0, report + " is not in the tree");
            return Answering(answer ?? (f => f.Close()), () =>
            {
                // Selects the first row before the report's row, so the selection always changes
                // and the page shows the report, even when it was already selected.
                tree.Row = tree.Rows.Fixed;
                tree.Row = row;
                // A double click is raised through the protected OnDoubleClick, which regenerates
                // the report.
                if (twice) typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(tree, new object[] { EventArgs.Empty });
            });
        }

        /// <summary>A button of the tool bar in window (the page's 报表 bar, or a dialog's).</summary>
        static C1Command Command(Control window, string text)
        {
            // Searches depth first. A C1ToolBar is searched by its command links only, and other
            // controls are searched by their children. Returns null when no command has the text.
            foreach (Control c in window.Controls)
            {
                if (c is C1ToolBar)
                    foreach (C1CommandLink link in ((C1ToolBar)c).CommandLinks)
                        if (link.Command.Text == text) return link.Command;
                C1Command found = c is C1ToolBar ? null : Command(c, text);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>
        /// By default every window the command opens is closed.
        /// </summary>
        static List<string> Click(string command, Action<Form> answer = null)
        {
            return Answering(answer ?? (f => f.Close()), () => TheProgram.Click(Command(Page(), command)));
        }

        [Fact]
        public void TheTreeListsTheReportsByCategoryAndAClickShowsOne()
        {
            BaseTree tree = Tree;
            Assert.Equal("1、概算表", tree[tree.Rows.Fixed, 1]);
            Assert.Equal("1.1、工程概算总表", tree[tree.Rows.Fixed + 1, 1]);
            // Category 2 comes after the last report of category 1.
            Assert.True(GridPages.RowOf(tree, 0, "2、概算附表") > GridPages.RowOf(tree, 0, "1.9、资金流量表"));
            Choose("1.3、建筑工程概算表");
            Assert.Contains("坝基开挖|m3|1000.00|25.83|25830.00", Text(Cell));
            // A category row leaves the shown report as it is.
            Choose("2、概算附表");
            Assert.Contains("坝基开挖", Text(Cell));
        }

        [Fact]
        public void ASavedReportIsShownAgainInsteadOfANewOne()
        {
            // Saving a shown report stores its file in ItemReports under the report's name.
            Choose("1.6、施工临时工程概算表");
            Cell.SetCellString(2, 2, 0, "改过的表头");
            Click("保存");
            Assert.NotNull(window.m_PrjModule.ExecuteScalar(CommandType.Text, "SELECT ReportFile FROM ItemReports WHERE Name = '1.6、施工临时工程概算表'"));
            Choose("1.7、独立费用概算表");
            Assert.DoesNotContain("改过的表头", Text(Cell));
            Choose("1.6、施工临时工程概算表");
            Assert.Contains("改过的表头", Text(Cell));
        }

        [Fact]
        public void RegeneratingPassesOverTheSavedCopy()
        {
            Choose("1.7、独立费用概算表");
            Cell.SetCellString(2, 2, 0, "改过");
            Click("保存");
            // 重新生成 builds the report from the data again, so the saved header is gone and the
            // seeded 工程建设监理费 row shows.
            Click("重新生成");
            Assert.DoesNotContain("改过", Text(Cell));
            Assert.Contains("工程建设监理费", Text(Cell));
            // A double click in the tree regenerates too.
            Cell.SetCellString(2, 2, 0, "又改过");
            Click("保存");
            Choose("1.7、独立费用概算表", true);
            Assert.DoesNotContain("又改过", Text(Cell));
        }

        [Fact]
        public void AReportThatCannotBeMadeIsReported()
        {
            // 选择材料 cancelled: 2.7 has no materials to sum, so nothing is made.
            Assert.Equal(new[] { "选择材料", "生成报表失败！" }, Choose("2.7、主要材料量汇总表", false, Press("取消")));
        }

        [Fact]
        public void TheShownReportIsExportedToAnExcelFile()
        {
            // In the save dialog, the empty combo box gets the file name and Save is pressed.
            Choose("1.4、机电设备及安装工程概算表");
            string file = Path.Combine(Path.GetTempPath(), "报表" + Guid.NewGuid().ToString("N") + ".xls");
            Click("导出", f =>
            {
                foreach (Control c in f.Controls)
                    if (c.GetType() == typeof(ComboBox) && c.Text == "") c.Text = file;
                Press("Save")(f);
            });
            // Row 4 of the Excel sheet is 水轮机, whose equipment total is 2 × 80000 = 160000 in
            // Seed.
            using (FileStream s = File.OpenRead(file))
            {
                NPOI.SS.UserModel.ISheet sheet = new NPOI.HSSF.UserModel.HSSFWorkbook(s).GetSheetAt(0);
                Assert.Equal("水轮机", sheet.GetRow(4).GetCell(1).StringCellValue);
                Assert.Equal(160000, sheet.GetRow(4).GetCell(6).NumericCellValue);
            }
            File.Delete(file);
        }

        [Fact]
        public void PageSetupTurnsTheSheet()
        {
            Choose("1.2、总概算表");
            // Types the settings into the dialog's first text box and confirms. The cell buffer
            // must then hold the same numbers, tab-separated after page.
            Click("页面设置", f => { Find<TextBox>(f, "").Text = "1 40 40 40 40"; Press("确定")(f); });
            object buffer = null;
            Cell.SaveToBuffer(ref buffer);
            Assert.Contains("page\t1\t40\t40\t40\t40", Encoding.UTF8.GetString((byte[])buffer));
        }

        [Fact]
        public void ThePreviewShowsTheSheetWhileThePageWaits()
        {
            Choose("1.2、总概算表");
            bool waiting = true;
            // The answer runs while the preview is open and records whether the page is disabled.
            // Once the preview closes, the page must be enabled again.
            List<string> shown = Click("预览", f => { waiting = !Page().Enabled; f.Close(); });
            Assert.Equal(new[] { "打印预览 - 总概算表" }, shown);
            Assert.True(waiting);
            Assert.True(Page().Enabled);
        }

        [Fact]
        public void ReportOptionsAreAskedForSavedAndTheReportRebuiltWithThem()
        {
            // 2.1 has no options yet: 费用设置 opens before it is generated, and saves its defaults.
            List<string> asked = Choose("2.1、建筑工程单价汇总表", false, Press("保存"));
            // 税金 shows as a column in the first build.
            Assert.Equal(new[] { "费用设置" }, asked);
            Assert.Contains("|税金", Text(Cell));
            // 报表选项: 税金 unchecked and saved, the rebuild is confirmed.
            asked = Click("报表选项", f =>
            {
                if (f.Text != "费用设置") { f.Close(); return; }
                CheckedListBox list = Find<CheckedListBox>(f, "chkLst");
                list.SetItemChecked(list.Items.IndexOf("税金"), false);
                Press("保存")(f);
            });
            // The rebuild question is a message box, so Answering confirms it with OK.
            Assert.Equal(new[] { "费用设置", "是否重新设置报表选项？" }, asked);
            Assert.DoesNotContain("税金", Text(Cell));
            Assert.Contains("J001|土方开挖|100m3", Text(Cell));
            // The option lives in the project, serialized: a new list of the reports reads it back.
            string option = (string)Report(window.m_PrjModule, "2.1、建筑工程单价汇总表").LoadOption();
            Assert.DoesNotContain("税金", option);
            Assert.EndsWith(",_False", option);
            // A report without options (1.1) asks nothing.
            Choose("1.1、工程概算总表");
            Assert.Empty(Click("报表选项"));
        }

        [Fact]
        public void TemplatesAreEditedSavedAndRestoredFromTheirBackups()
        {
            // Takes the report from a new list to learn its template file.
            ReportBase report = Report(Page().ItemForm.m_PrjModule, "2.4、次要材料预算价格汇总表");
            string saved = null;
            List<string> restoring = null;
            // Inside 模板管理, the 2.4 template is picked, its cell 1,1 edited and saved, and the file
            // read back. 全部恢复 asks for confirmation in a message box, which gets OK, and 退出 closes
            // the dialog.
            List<string> asked = Click("模板管理", f =>
            {
                BaseGrid tree = Find<BaseGrid>(f, "m_Flex1");
                tree.Row = GridPages.RowOf(tree, 0, "2.4、次要材料预算价格汇总表");
                Find<AxCell>(f, "m_Cell").SetCellString(1, 1, 0, "次要材料价格表");
                TheProgram.Click(Command(f, "保存"));
                saved = File.ReadAllText(report.TempletFileFullName);
                restoring = Answering(g => g.Close(), () => TheProgram.Click(Command(f, "全部恢复")));
                TheProgram.Click(Command(f, "退出"));
            });
            Assert.Equal(new[] { "模板管理" }, asked);
            Assert.Contains("t=次要材料价格表", saved);
            Assert.Equal(new[] { "是否恢复原始报表模板？" }, restoring);
            string restored = File.ReadAllText(report.TempletFileFullName);
            Assert.DoesNotContain("次要材料价格表", restored);
            Assert.Contains("t=次要材料预算价格汇总表", restored);
        }

        /// <summary>A right-click menu item of the shown report, as the cell control raises it.</summary>
        static void Menu(int id, int col1, int row1, int col2, int row2)
        {
            // Selects the range and then raises the private DoMenuCommand with the menu id, as a
            // right click on col1,row1 does.
            AxCell cell = Cell;
            TheProgram.Select(cell, col1, row1, col2, row2);
            typeof(AxCell).GetMethod("DoMenuCommand", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(cell, new object[] { id, 1, col1, row1 });
        }

        [Fact]
        public void TheShownReportIsEditedInPlaceFromItsMenu()
        {
            // The double click regenerates the report, so the sheet starts from freshly made rows
            // whatever earlier tests saved.
            Choose("1.3、建筑工程概算表", true);
            AxCell cell = Cell;
            int rows = cell.GetRows(0);
            Menu(1019, 1, 5, 6, 6);                 // 插入表行: two rows above 坝基开挖
            // Inserting over rows 5 to 6 adds two rows, so 坝基开挖 moves from row 5 to row 7.
            Assert.Equal(rows + 2, cell.GetRows(0));
            Assert.Equal("坝基开挖", cell.GetCellString(2, 7, 0));
            Menu(10162, 1, 5, 1, 5);                // 撤消
            Assert.Equal(rows, cell.GetRows(0));
            Menu(1001, 1, 5, 6, 5);                 // 复制 the row of 坝基开挖, 粘贴 two rows down
            Menu(1002, 1, 7, 1, 7);
            Assert.Equal("坝基开挖", cell.GetCellString(2, 7, 0));
            Menu(5001, 1, 7, 2, 7);                 // 合并, then 清除内容
            Menu(1008, 1, 7, 2, 7);
            Assert.Equal("", cell.GetCellString(2, 7, 0));
            Menu(1020, 1, 7, 1, 7);                 // 删除表行
            // The undo restored the row count, so deleting one row leaves rows − 1.
            Assert.Equal(rows - 1, cell.GetRows(0));
            Menu(1042, 1, 1, 1, 1);                 // 追加表页
            Assert.Equal(2, cell.GetTotalSheets());
        }
        #endregion
    }
}
