/*
 * Drives the fee-class grid of 取费管理 and the material and labour grids of 基础价格 in real project
 * windows through their tool bar and right-click menu, then checks the database and the grids.
 * TheProgram.Answer answers the dialogs these commands open. The answerers are Func<Form,bool>
 * values built by FileName and Press and chained with ||, so each form goes to the first answerer
 * that recognises it. Export tests write a temp file that an import or a BinaryReader then reads
 * back. The import option rules are also tested directly on ImportExportFunction.ImportRecord.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using Business.Dialog.Special;
using UI.Setting;
using VbLibrary;
using Business;
using Business.FetchFee;
using Business.Function;
using WaterCost.Ixtator;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>The grid tool bar (and its right-click menu) on 取费管理's fee classes: add, delete and its "used" refusal, copy and paste.</summary>
    public class GridTests
    {
        /// <summary>
        /// Fee classes in id order and joined by commas, so "建筑工程,安装工程" is a project's two starting
        /// classes in order.
        /// </summary>
        const string Classes = "SELECT FeeSort FROM ItemFetchFeeSort ORDER BY FeeSortID";

        [Fact]
        public void AClassInUseIsRefusedAndAnUnusedOneGoesWithItsItems()
        {
            FormItem win = TheProgram.OpenWindow("删除测试");
            PrjModule module = win.m_PrjModule;
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(win, out tree);
            // A unit price that refers to FeeSortID 1 makes the first class count as used.
            module.ExecuteNonQuery(CommandType.Text, "INSERT INTO ProjPrice (PriceCode, Name, FeeSortID, UserName) VALUES ('JZ001', '土方开挖', 1, 'admin')");

            // Yes answers the confirmation, and the returned list holds both message texts in
            // order, the question and then the refusal, while the class list stays unchanged.
            var told = TheProgram.Answer(DialogResult.Yes, () => GridPages.Click(grid, grid.UIElement.COMM_DELETE, grid.Rows.Fixed));
            Assert.Equal(new[] { "确认是否删除，点击[是]删除,[否]取消", "该记录在项目中已经被使用，无法删除!" }, told);
            Assert.Equal("建筑工程,安装工程", GridPages.Column(module, Classes));

            // The second row is unused, so it goes, and its items in ItemFetchFee go with it: the
            // count for FeeSortID 2 drops to 0 and the grid keeps one data row.
            TheProgram.Answer(DialogResult.Yes, () => GridPages.Click(grid, grid.UIElement.COMM_DELETE, grid.Rows.Fixed + 1));
            Assert.Equal("建筑工程", GridPages.Column(module, Classes));
            Assert.Equal("0", GridPages.Column(module, "SELECT COUNT(*) FROM ItemFetchFee WHERE FeeSortID = 2"));
            Assert.Equal(grid.Rows.Fixed + 1, grid.Rows.Count);
        }

        [Fact]
        public void ACopiedClassIsPastedWithItsItemsOnlyIntoItsOwnProject()
        {
            FormItem win = TheProgram.OpenWindow("复制测试");
            PrjModule module = win.m_PrjModule;
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(win, out tree);
            // Paste stays disabled until something has been copied.
            Assert.False(grid.UIElement.COMM_PASTE.Enabled);
            GridPages.Click(grid, grid.UIElement.COMM_COPY, grid.Rows.Fixed + 1);
            Assert.True(grid.UIElement.COMM_PASTE.Enabled);

            FormItem otherWin = TheProgram.OpenWindow("复制测试2");
            PrjModule other = otherWin.m_PrjModule;
            BaseTree otherTree;
            BaseGrid otherGrid = GridPages.FetchFee(otherWin, out otherTree);
            // Pasting into another project's grid and tree must add nothing there: the other
            // project still has only its two classes.
            ClipboardFunction.Paste(otherGrid);
            ClipboardFunction.Paste(tree);
            Assert.Equal("建筑工程,安装工程", GridPages.Column(other, Classes));

            // Pasted into its own project, the copy is appended as a third class named with _复制,
            // and its items match class 2's item by item on TreeCode, Name and Fee.
            GridPages.Click(grid, grid.UIElement.COMM_PASTE, grid.Rows.Fixed);
            Assert.Equal("建筑工程,安装工程,安装工程_复制", GridPages.Column(module, Classes));
            Assert.Equal(GridPages.Column(module, "SELECT CONCAT(TreeCode, Name, Fee) FROM ItemFetchFee WHERE FeeSortID = 2 ORDER BY TreeCode"),
                GridPages.Column(module, "SELECT CONCAT(TreeCode, Name, Fee) FROM ItemFetchFee WHERE FeeSortID = 3 ORDER BY TreeCode"));
            Assert.Equal("安装工程_复制", grid[grid.Rows.Count - 1, grid.ColFixed + PrjFetchFeeCols.ColFeeSort]);
        }

        [Fact]
        public void AnAddedClassIsSavedAndShownLast()
        {
            FormItem win = TheProgram.OpenWindow("添加测试");
            PrjModule module = win.m_PrjModule;
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(win, out tree);
            GridPages.Click(grid, grid.UIElement.COMM_ADD, grid.Rows.Fixed);
            // The count goes from 2 to 3, and the selection moves to the new last row.
            Assert.Equal(3, GridPages.Column(module, Classes).Split(',').Length);
            Assert.Equal(grid.Rows.Count - 1, grid.Row);
        }

        [Fact]
        public void ADraggedColumnWidthIsSavedAndTheGridOpensWithItNextTime()
        {
            // The drag writes into this shared config file, so its bytes are kept and written back
            // in finally, even when an assertion fails.
            string config = Application.StartupPath + "\\ApplicationConfig.xml";
            byte[] saved = File.ReadAllBytes(config);
            try
            {
                FormItem win = TheProgram.OpenWindow("列宽测试");
                PrjModule module = win.m_PrjModule;
                BaseTree tree;
                BaseGrid grid = GridPages.FetchFee(win, out tree);
                // The drag starts on the right border of the header cell, moves 40 pixels right
                // with the left button held, and is then released, so the expected width is
                // rc.Width + 40.
                int c = grid.ColFixed + PrjFetchFeeCols.ColFeeSort;
                Rectangle rc = grid.GetCellRect(0, c);
                Mouse(grid, "OnMouseDown", rc.Right, rc.Top + 3);
                Mouse(grid, "OnMouseMove", rc.Right + 40, rc.Top + 3);
                Mouse(grid, "OnMouseUp", rc.Right + 40, rc.Top + 3);
                // The width is read back from the GridStatus that ConfigManager stores under the
                // grid's name, indexed by the absolute column c.
                Assert.Equal(rc.Width + 40, ((GridStatus)ConfigManager.Read(grid.GridName)).colWidths[c]);

                // A second project window has to open its grid with the stored width.
                BaseGrid again = GridPages.FetchFee(TheProgram.OpenWindow("列宽测试2"), out tree);
                Assert.Equal(rc.Width + 40, again.Cols[c].Width);
            }
            finally { File.WriteAllBytes(config, saved); }
        }

        [Fact]
        public void FeeClassesAreExportedWithTheProjectsNormLibraryAndVersion()
        {
            FormItem win = TheProgram.OpenWindow("导出测试");
            PrjModule module = win.m_PrjModule;
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(win, out tree);
            // A GUID name in the temp folder keeps runs from reading each other's files.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".FetchFee");
            TheProgram.Answer(() => TheProgram.Click(grid.UIElement.COMM_EXPORT), FileName(file));
            using (FileStream s = File.OpenRead(file))
            {
                BinaryReader r = new BinaryReader(s);
                // The file layout is two Int32 values, the project's RationSortID and VerInfo,
                // followed by a BinaryFormatter DataSet whose table 0 holds the 2 classes and
                // table 1 every row of ItemFetchFee.
                Assert.Equal(module.m_PrjProperty.RationSortID, r.ReadInt32());
                Assert.Equal(module.m_PrjProperty.VerInfo, r.ReadInt32());
                DataSet ds = (DataSet)new BinaryFormatter().Deserialize(s);
                Assert.Equal(2, ds.Tables[0].Rows.Count);
                Assert.Equal(Convert.ToInt32(GridPages.Column(module, "SELECT COUNT(*) FROM ItemFetchFee")), ds.Tables[1].Rows.Count);
            }
            File.Delete(file);
        }

        [Fact]
        public void LabourPricesImportedFromAFileReplaceTheClashingOnesAfterOneQuestion()
        {
            // The source project exports its labour prices. The target then appends 改 to every
            // name, so every imported code clashes and the names tell which copy won.
            FormItem fromWin = TheProgram.OpenWindow("导入来源");
            PrjModule from = fromWin.m_PrjModule;
            BaseGrid source = GridPages.Manual(fromWin);
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".Manual");
            TheProgram.Answer(() => TheProgram.Click(source.UIElement.COMM_EXPORT), FileName(file));

            FormItem win = TheProgram.OpenWindow("导入测试");
            PrjModule module = win.m_PrjModule;
            BaseGrid grid = GridPages.Manual(win);
            module.ExecuteNonQuery(CommandType.Text, "UPDATE PriceManual SET Name = CONCAT(Name, '改')");
            // Counts the ImportErrorAction dialogs. ++asked > 0 is true after every increment, so
            // counting never blocks the Press that follows. Ticking 以后都这样处理 before 覆盖 should make
            // the first clash the only question.
            int asked = 0;
            TheProgram.Answer(() => TheProgram.Click(grid.UIElement.COMM_IMPORT), f => FileName(file)(f) || Press("ImportPre", "确 定")(f)
                || Press("ImportActionOption", "确定")(f) || f is ImportErrorAction && ++asked > 0 && Press("ImportErrorAction", "以后都这样处理", "覆盖")(f));
            File.Delete(file);
            Assert.Equal(1, asked);
            // After the replacements, the target's names in code order equal the source's, so no 改
            // name is left.
            Assert.Equal(GridPages.Column(from, "SELECT Name FROM PriceManual ORDER BY GljCode"), GridPages.Column(module, "SELECT Name FROM PriceManual ORDER BY GljCode"));
        }

        [Fact]
        public void MaterialsImportedUnderNewCodesComeWithAllTheirValues()
        {
            const string Values = "SELECT CONCAT_WS(',', TreeID, Name, Unit, Price, LimitPrice, driveSortFee) FROM PriceMaterial ";
            // A material with code CV2001 is added in the source and exported from the material
            // grid.
            FormItem fromWin = BasePriceTests.Open("材料导入来源", 2);
            fromWin.m_PrjModule.ExecuteNonQuery(CommandType.Text, "INSERT INTO PriceMaterial (TreeID, GljCode, Name, Unit, Price, LimitPrice, driveSortFee) VALUES (1, 'CV2001', '钢板', 't', 5000, 4800, 12)");
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".Material");
            TheProgram.Answer(() => TheProgram.Click(TheProgram.Field<BaseGrid>(fromWin.ctrlBasePrice.PMaterialCalControl, "m_Grid_Material").UIElement.COMM_EXPORT), FileName(file));

            FormItem win = BasePriceTests.Open("材料导入", 2);
            BaseGrid grid = TheProgram.Field<BaseGrid>(win.ctrlBasePrice.PMaterialCalControl, "m_Grid_Material");
            // In ImportActionOption the answerer sets comboAction to index 2 before pressing 确定.
            // The assignment evaluates to 2, so > 0 lets the chain go on to Press. DialogResult.No
            // is passed to TheProgram.Answer as well.
            TheProgram.Answer(() => TheProgram.Click(grid.UIElement.COMM_IMPORT), f => FileName(file)(f)
                || f is ImportActionOption && (((ImportActionOption)f).comboAction.SelectedIndex = 2) > 0 && Press("ImportActionOption", "确定")(f), DialogResult.No);
            File.Delete(file);
            // Every source row's values, including TreeID, prices and driveSortFee, must reappear
            // in the target under codes starting with CV.
            Assert.Equal(GridPages.Column(fromWin.m_PrjModule, Values + "ORDER BY GljCode"), GridPages.Column(win.m_PrjModule, Values + "WHERE GljCode LIKE 'CV%' ORDER BY GljCode"));
        }

        [Fact]
        public void FeeClassesImportedFromAnotherProjectComeWithTheirItems()
        {
            // The source project is only opened as a module with its settings loaded, so it needs
            // no window.
            PrjModule from = GridPages.Open("项目来源");
            FormItem win = TheProgram.OpenWindow("项目导入");
            PrjModule module = win.m_PrjModule;
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(win, out tree);
            // COMM_IMPORTOTHER opens OtemItemDlg, a list of projects. In that list the row whose
            // DbName column equals the source database is selected and 确定 pressed. Any other form
            // goes to the ImportActionOption answer.
            TheProgram.Answer(() => TheProgram.Click(grid.UIElement.COMM_IMPORTOTHER), f =>
            {
                if (!(f is OtemItemDlg)) return Press("ImportActionOption", "确定")(f);
                C1.Win.C1FlexGrid.C1FlexGrid items = TheProgram.Field<C1.Win.C1FlexGrid.C1FlexGrid>(f, "gridItems");
                items.Row = items.FindRow(from.Connection.Database, items.Rows.Fixed, items.Cols["DbName"].Index, false, true, false);
                return Press("OtemItemDlg", "确定")(f);
            });
            // The source's two classes are added after the target's own two, and the new class 3
            // carries the same items as class 1. The grid shows all four.
            Assert.Equal("建筑工程,安装工程,建筑工程,安装工程", GridPages.Column(module, Classes));
            Assert.Equal(GridPages.Column(module, "SELECT CONCAT(TreeCode, Name) FROM ItemFetchFee WHERE FeeSortID = 1 ORDER BY TreeCode"),
                GridPages.Column(module, "SELECT CONCAT(TreeCode, Name) FROM ItemFetchFee WHERE FeeSortID = 3 ORDER BY TreeCode"));
            Assert.Equal(grid.Rows.Fixed + 4, grid.Rows.Count);
        }

        [Fact]
        public void AClashIsSkippedReplacedOrGivenANewCodeAsTheImportOptionSays()
        {
            PrjModule module = GridPages.Open("导入选项测试");
            // The three commands run on the project's own connection. insert clashes because
            // FeeSortID 1 already exists, so ImportRecord has to fall back to what option selects.
            Func<string, System.Data.SqlClient.SqlCommand> cmd = sql => new System.Data.SqlClient.SqlCommand(sql, module.Connection);
            var insert = cmd("INSERT INTO ItemFetchFeeSort (FeeSortID, FeeSort) VALUES (1, '重复')");
            var replace = cmd("UPDATE ItemFetchFeeSort SET FeeSort = CONCAT(FeeSort, '+') WHERE FeeSortID = 1");
            var newCode = cmd("INSERT INTO ItemFetchFeeSort (FeeSort) VALUES ('新编号')");
            int option = 0;
            // Option 0 skips and option 3 replaces, with no dialog in either case.
            Assert.Equal(ImportAction.Skip, ImportExportFunction.ImportRecord(insert, replace, newCode, ref option));
            option = 3;
            Assert.Equal(ImportAction.Replace, ImportExportFunction.ImportRecord(insert, replace, newCode, ref option));
            // Option 1 asks through ImportErrorAction. With 以后都这样处理 ticked, the chosen answer is
            // written back into option: 跳过 gives 0 and 取新编号 gives 2.
            option = 1;
            int result = 0;
            TheProgram.Answer(() => result = ImportExportFunction.ImportRecord(insert, replace, newCode, ref option), Press("ImportErrorAction", "以后都这样处理", "跳过"));
            Assert.Equal(ImportAction.Skip, result);
            Assert.Equal(0, option);
            option = 1;
            TheProgram.Answer(() => result = ImportExportFunction.ImportRecord(insert, replace, newCode, ref option), Press("ImportErrorAction", "以后都这样处理", "取新编号"));
            Assert.Equal(ImportAction.New, result);
            Assert.Equal(2, option);
            // With option 2 remembered, ImportRecord returns New again without asking, so no
            // answerer is given.
            TheProgram.Answer(() => result = ImportExportFunction.ImportRecord(insert, replace, newCode, ref option), null);
            Assert.Equal(ImportAction.New, result);
            // Result of the whole sequence: the replace ran once, appending + to the first class,
            // and the newCode insert ran twice.
            Assert.Equal("建筑工程+,安装工程,新编号,新编号", GridPages.Column(module, Classes));
        }

        [Fact]
        public void AFileHoldingOtherTypesThanDataIsRefusedBeforeAnythingIsImported()
        {
            FormItem win = TheProgram.OpenWindow("导入拒绝测试");
            PrjModule module = win.m_PrjModule;
            BaseTree tree;
            BaseGrid grid = GridPages.FetchFee(win, out tree);
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".FetchFee");
            using (FileStream s = File.Create(file))
            {
                BinaryWriter w = new BinaryWriter(s);
                // The header follows the export layout of two Int32 values, but the body is a
                // serialized Uri instead of a DataSet.
                w.Write(1); w.Write(module.m_PrjProperty.VerInfo);
                new BinaryFormatter().Serialize(s, new Uri("http://127.0.0.1/"));
            }
            // The import runs through reflection, so the SerializationException arrives wrapped in
            // a TargetInvocationException. The class list stays at its two starting rows.
            TargetInvocationException e = Assert.Throws<TargetInvocationException>(() =>
                TheProgram.Answer(() => TheProgram.Click(grid.UIElement.COMM_IMPORT), f => FileName(file)(f) || Press("ImportActionOption", "确定")(f)));
            File.Delete(file);
            Assert.IsType<SerializationException>(e.InnerException);
            Assert.Equal("建筑工程,安装工程", GridPages.Column(module, Classes));
        }

        /// <summary>
        /// Calls Control's protected OnMouseDown, OnMouseMove or OnMouseUp by name. Every event
        /// carries the left button, so the move counts as a drag.
        /// </summary>
        static void Mouse(Control control, string what, int x, int y)
        {
            typeof(Control).GetMethod(what, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control,
                new object[] { new MouseEventArgs(what == "OnMouseMove" ? MouseButtons.Left : MouseButtons.Left, 1, x, y, 0) });
        }

        /// <summary>Types a file name into the open or save dialog and presses its button.</summary>
        static Func<Form, bool> FileName(string file)
        {
            // Returns false for any form that is not hosting a FileDialog in its private owner
            // field, so the next answerer in an || chain gets the form.
            return f =>
            {
                // The dialog's private fileNameComboBox and openSaveButton are set and clicked, as
                // the user would do.
                FieldInfo owner = f.GetType().GetField("owner", BindingFlags.NonPublic | BindingFlags.Instance);
                if (!(owner != null && owner.GetValue(f) is FileDialog)) return false;
                FileDialog dialog = (FileDialog)owner.GetValue(f);
                TheProgram.Field<ComboBox>(dialog, "fileNameComboBox").Text = file;
                TheProgram.Field<Button>(dialog, "openSaveButton").PerformClick();
                return true;
            };
        }

        /// <summary>Ticks or clicks the controls with these texts on a dialog of this type.</summary>
        static Func<Form, bool> Press(string type, params string[] texts)
        {
            return f =>
            {
                // A form of the named type always counts as answered, even when none of its texts
                // is found. Texts are applied in the order given and only to the form's direct
                // controls. A matching CheckBox is ticked and any other matching control is
                // clicked as a Button, so a tick must be listed before the button that reads it.
                if (f.GetType().Name != type) return false;
                foreach (string text in texts)
                    foreach (Control c in f.Controls)
                        if (c.Text == text)
                        {
                            if (c is CheckBox) ((CheckBox)c).Checked = true; else ((Button)c).PerformClick();
                        }
                return true;
            };
        }
    }
}
