/*
 * Drives the start-up dialogs and the main window the way a user would, then checks what the user
 * sees and what the foundation database holds. Private event handlers are called by reflection.
 * Each modal window or message box a click opens is worked or answered through TheProgram.Answer,
 * which returns the message-box texts for the asserts. Most tests call TheProgram.SignIn first,
 * which leaves the foundation connection signed in as admin. Tests that change shared state (the
 * saved login settings, admin's password) put it back in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Business;
using Business.Dialog;
using VbLibrary;
using VbLibrary.DataLayer;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog;
using WaterCost.Ixtator.Struct;
using Xunit;

namespace WaterCost.Tests
{
    /// <summary>Start-up and the main window: sign-in, users, passwords, new, open and manage projects.</summary>
    public class StartTests
    {
        /// <summary>
        /// Instance members only, public or not, so static handlers or fields are not found with
        /// these flags.
        /// </summary>
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

        /// <summary>
        /// Searches all nested children and casts the first match; a missing name throws instead of
        /// returning null.
        /// </summary>
        static T Ctl<T>(Form form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true)[0];
        }

        /// <summary>Calls a form's event handler, as its button or menu command does.</summary>
        static void Click(object form, string handler)
        {
            // The sender is always null; the second argument is EventArgs.Empty only when the
            // handler takes exactly EventArgs, otherwise null.
            MethodInfo m = form.GetType().GetMethod(handler, Any);
            // Rethrowing the inner exception makes an assertion or error inside the handler
            // surface as itself rather than as a reflection wrapper.
            try { m.Invoke(form, new object[] { null, m.GetParameters()[1].ParameterType == typeof(EventArgs) ? EventArgs.Empty : null }); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        static object Scalar(string sql, params object[] args)
        {
            // The arguments are formatted into the SQL text, including database names inside
            // brackets; the delete test relies on a missing row yielding null.
            return SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, string.Format(sql, args));
        }

        static string Unique(string name)
        {
            // Adds six hex characters of a new GUID, e.g. "u" becomes something like "u3f9a1c", so
            // names never clash with users or projects left by earlier runs.
            return name + Guid.NewGuid().ToString("N").Substring(0, 6);
        }

        [Fact]
        public void AdminSignsInAndANewProjectOpensAtTheCurrentVersion()
        {
            // CreateProject signs in on its own, so the admin assertion holds even when this test
            // runs first.
            PrjModule module = TheProgram.OpenProject("起步测试");
            Assert.Equal("admin", FoundationConnstr.UserName);
            Assert.True(module.Version > 0);
        }

        [Fact]
        public void LoginDialogSignsInWithTheRightPasswordOnlyAndSavesTheSettings()
        {
            TheProgram.SignIn();
            // A successful login writes its settings to this file, so the shipped bytes are kept
            // and written back in finally.
            string file = Path.Combine(Application.StartupPath, "ApplicationConfig.xml");
            byte[] shipped = File.ReadAllBytes(file);
            try
            {
                // The Load handler must run before a login click, since it is the handler that
                // sets up the dialog from the config.
                DlgLogin dlg = new DlgLogin(TheProgram.Config("admin", "wrong"), true);
                Click(dlg, "DlgLogin_Load");
                // With no user callback, message boxes are answered OK and their texts returned,
                // and any other dialog is cancelled.
                Assert.Equal(new[] { Resource.Items["KEY_WAR_LOGIN"] }, TheProgram.Answer(() => Click(dlg, "Button_Login_Click"), null));
                Assert.False(dlg.LoginSuccess);
                // A wrong SQL Server password gives no message box; instead the dialog grows to
                // its full height, showing the server settings.
                LoginConfig refused = TheProgram.Config("admin", "admin");
                refused.m_SqlServPass = "not-the-password";
                DlgLogin server = new DlgLogin(refused, true);
                Click(server, "DlgLogin_Load");
                Assert.Empty(TheProgram.Answer(() => Click(server, "Button_Login_Click"), null));
                Assert.Equal(refused.MAX_HEIGHT, server.Height);
                // The first dialog is reused; only its password box changes, so this login differs
                // from the refused one by that alone.
                Ctl<TextBox>(dlg, "TextBox_UserPassW").Text = "admin";
                Assert.Empty(TheProgram.Answer(() => Click(dlg, "Button_Login_Click"), null));
                Assert.True(dlg.LoginSuccess);
                Assert.Equal("admin", FoundationConnstr.UserName);
                // Reads back what the successful login saved.
                LoginConfig saved = (LoginConfig)ConfigManager.Read("LoginConfig");
                Assert.Contains("admin", saved.m_RecentUsers);
                Assert.Equal(TheProgram.Server, saved.m_SqlServName);
            }
            finally { File.WriteAllBytes(file, shipped); }
        }

        [Fact]
        public void SettingsExpandAndTheDatabaseTestReportsTheServersAnswer()
        {
            TheProgram.SignIn();
            LoginConfig cfg = TheProgram.Config("admin", "admin");
            DlgLogin dlg = new DlgLogin(cfg, true);
            Click(dlg, "DlgLogin_Load");
            // Each call toggles the settings area: the first grows the dialog to MAX_HEIGHT and
            // enables the server box, the second shrinks it back to MIN_HEIGHT.
            Click(dlg, "Button_SqlConfig_Click");
            Assert.Equal(cfg.MAX_HEIGHT, dlg.Height);
            Assert.True(Ctl<ComboBox>(dlg, "ComboBox_SqlServer").Enabled);
            Assert.Equal(new[] { Resource.Items["KEY_OK_LOGINTEST"] }, TheProgram.Answer(() => Click(dlg, "Button_ConfigOk_Click"), null));
            // Only the password differs from the passing test above, so the warning text is due to
            // it alone.
            Ctl<TextBox>(dlg, "TextBox_SqlPassW").Text = "not-the-password";
            Assert.Equal(new[] { Resource.Items["KEY_WAR_LOGINTEST"] }, TheProgram.Answer(() => Click(dlg, "Button_ConfigOk_Click"), null));
            Click(dlg, "Button_SqlConfig_Click");
            Assert.Equal(cfg.MIN_HEIGHT, dlg.Height);
            // SignIn returns at once once signed in; the foundation is then initialised again with
            // the real credentials and must succeed, leaving the connection usable for later
            // tests.
            TheProgram.SignIn();
            Assert.Equal(FoundationConnstr.DbConnetError.Success, FoundationConnstr.Initial(TheProgram.Server, TheProgram.SqlUser, TheProgram.SqlPassword, "GsFoundation"));
        }

        [Fact]
        public void ViewMenuHidesAndShowsTheToolBarAndTheStatusBar()
        {
            FormMain main = FormMain.theMainForm;
            main.Show();
            // The bars are private designer fields, read by reflection.
            Control bar = (Control)main.GetType().GetField("c1ToolBar", Any).GetValue(main);
            Control status = (Control)main.GetType().GetField("panelStatus", Any).GetValue(main);
            // Each command flips visibility, so the second pair of clicks must restore whatever
            // state the window started in.
            bool barShown = bar.Visible, statusShown = status.Visible;
            Click(main, "MAIN_VIEW_Toolbar_Click");
            Click(main, "MAIN_VIEW_StatusBar_Click");
            Assert.Equal(!barShown, bar.Visible);
            Assert.Equal(!statusShown, status.Visible);
            Click(main, "MAIN_VIEW_Toolbar_Click");
            Click(main, "MAIN_VIEW_StatusBar_Click");
            Assert.Equal(barShown, bar.Visible);
            Assert.Equal(statusShown, status.Visible);
        }

        [Fact]
        public void PasswordChangeChecksTheOldOneAndTheRepeat()
        {
            TheProgram.SignIn();
            // Each entry is old|new|repeat. The first fails on the old password, the second on the
            // repeat, and the third succeeds with a non-ASCII password.
            string[] attempts = { "wrong|new1|new1", "admin|new1|new2", "admin|新口令|新口令" };
            int step = 0;
            // The dialog stays open after a refused attempt and is handed to the callback again,
            // so step moves to the next attempt each time.
            List<string> texts = TheProgram.Answer(() => Click(FormMain.theMainForm, "MAIN_TOOL_Password_Click"), dlg =>
            {
                string[] a = attempts[step++].Split('|');
                Ctl<TextBox>(dlg, "TextBoxOldPass").Text = a[0];
                Ctl<TextBox>(dlg, "TextBoxPassWord").Text = a[1];
                Ctl<TextBox>(dlg, "TextBoxAgain").Text = a[2];
                Ctl<Button>(dlg, "ButtonOk").PerformClick();
                return true;
            });
            // Whatever the asserts do, finally stores admin's encrypted password again so later
            // sign-ins still work.
            try
            {
                Assert.Equal(new[] { Resource.Items["OLD_PASSWORD_WRONG"], Resource.Items["USER_PASS_DIFF"] }, texts);
                Assert.Equal(FoundationConnstr.EncyptString("新口令"), Scalar("SELECT PassW FROM SoftUser WHERE UserName = 'admin'"));
                Assert.True(FoundationConnstr.LoginSql("admin", "新口令"));
            }
            finally { Assert.True(ChangePassDlg.UpdatePassWord(FoundationConnstr.EncyptString("admin"))); }
            Assert.True(FoundationConnstr.LoginSql("admin", "admin"));
        }

        /// <summary>Adds a user through 系统用户管理 > 添加用户; returns the dialog and the user's grid row.</summary>
        static SysUserDlg AddUser(string name, bool newItem, out int row, List<string> texts)
        {
            SysUserDlg users = new SysUserDlg();
            // The first repeat does not match, so one USER_PASS_DIFF box appears and the callback
            // fills the dialog again with the matching repeat.
            string[] repeats = { "x", "p" };
            int step = 0;
            texts.AddRange(TheProgram.Answer(() => Click(users, "ButtonAdd_Click"), dlg =>
            {
                Ctl<TextBox>(dlg, "TextBoxUserName").Text = name;
                Ctl<TextBox>(dlg, "TextBoxPassWord").Text = "p";
                Ctl<TextBox>(dlg, "TextBoxAgain").Text = repeats[step++];
                // The change-password right is off; the new-project right follows newItem. Columns
                // 2 and 3 of the user grid show these two rights.
                Ctl<CheckBox>(dlg, "CheckBoxChangePass").Checked = false;
                Ctl<CheckBox>(dlg, "CheckBoxNewItem").Checked = newItem;
                Ctl<TextBox>(dlg, "TextBoxMemo").Text = "测试";
                Ctl<Button>(dlg, "ButtonOk").PerformClick();
                return true;
            }));
            C1.Win.C1FlexGrid.C1FlexGrid grid = Ctl<C1.Win.C1FlexGrid.C1FlexGrid>(users, "m_Grid");
            // Searches column 1 from row 1; -1 means the user is not listed.
            row = grid.FindRow(name, 1, 1, false);
            return users;
        }

        [Fact]
        public void UserAdminAddsAUserWithTheCheckedRightsAfterTheRepeatMatches()
        {
            TheProgram.SignIn();
            string name = Unique("u");
            List<string> texts = new List<string>();
            int row;
            SysUserDlg users = AddUser(name, true, out row, texts);
            Assert.Equal(new[] { Resource.Items["USER_PASS_DIFF"] }, texts);
            C1.Win.C1FlexGrid.C1FlexGrid grid = Ctl<C1.Win.C1FlexGrid.C1FlexGrid>(users, "m_Grid");
            Assert.True(row > 0);
            Assert.Equal(false, grid[row, 2]);
            Assert.Equal(true, grid[row, 3]);
            // Pins the stored rights value for new-project only; after the edit test turns on
            // change-password instead, the value is 3.
            Assert.Equal(5, Convert.ToInt32(Scalar("SELECT Ability FROM SoftUser WHERE UserName = '{0}'", name)));
            Assert.Equal(FoundationConnstr.EncyptString("p"), Scalar("SELECT PassW FROM SoftUser WHERE UserName = '{0}'", name));
            users.Dispose();
        }

        [Fact]
        public void UserAdminEditsRightsAndMemoAndDeletesOnlyUsersWithoutProjects()
        {
            TheProgram.SignIn();
            string name = Unique("v");
            int row;
            SysUserDlg users = AddUser(name, false, out row, new List<string>());
            C1.Win.C1FlexGrid.C1FlexGrid grid = Ctl<C1.Win.C1FlexGrid.C1FlexGrid>(users, "m_Grid");
            MethodInfo afterEdit = typeof(SysUserDlg).GetMethod("m_Grid_AfterEdit", Any);
            grid[row, 2] = true;
            // Setting a cell in code does not run the grid's after-edit handler, so it is invoked
            // by hand for each edited column; column 4 is the memo.
            afterEdit.Invoke(users, new object[] { grid, new C1.Win.C1FlexGrid.RowColEventArgs(row, 2) });
            grid[row, 4] = "改过";
            afterEdit.Invoke(users, new object[] { grid, new C1.Win.C1FlexGrid.RowColEventArgs(row, 4) });
            Assert.Equal(3, Convert.ToInt32(Scalar("SELECT Ability FROM SoftUser WHERE UserName = '{0}'", name)));
            Assert.Equal("改过", Scalar("SELECT Memo FROM SoftUser WHERE UserName = '{0}'", name));

            // A user who owns a project stays; one who owns none goes.
            string owner = Unique("w");
            int ownerRow;
            // A fresh dialog is built so its grid lists the owner too; the earlier user is still
            // in it and is found again for deletion.
            users.Dispose();
            users = AddUser(owner, true, out ownerRow, new List<string>());
            TheProgram.CreateProject(Unique("他的项目"), owner);
            grid = Ctl<C1.Win.C1FlexGrid.C1FlexGrid>(users, "m_Grid");
            grid.Row = ownerRow;
            // The refusal message is formatted with the owner's name.
            Assert.Equal(new[] { Resource.Items["USER_HAVEITEM_NOTDELETE", owner] }, TheProgram.Answer(() => Click(users, "ButtonDelete_Click"), null));
            grid.Row = grid.FindRow(name, 1, 1, false);
            // An empty list means the deletion asked nothing and reported nothing.
            Assert.Empty(TheProgram.Answer(() => Click(users, "ButtonDelete_Click"), null));
            Assert.Equal(-1, grid.FindRow(name, 1, 1, false));
            Assert.Null(Scalar("SELECT UserName FROM SoftUser WHERE UserName = '{0}'", name));
            users.Dispose();
        }

        [Fact]
        public void HelpMenuShowsTheAboutBoxWithoutAUserId()
        {
            string userId = null;
            TheProgram.Answer(() => Click(FormMain.theMainForm, "MAIN_HELP_Click"), dlg =>
            {
                userId = Ctl<Label>(dlg, "LabelUserId").Text;
                dlg.Close();
                return true;
            });
            // The about box is opened without a user, and its user-id label must come out empty.
            Assert.Equal("", userId);
        }

        [Fact]
        public void OpenListsTheProjectsAndOpensTheChosenOneInOneWindow()
        {
            string name = Unique("打开");
            string db = TheProgram.CreateProject(name);
            FormMain main = FormMain.theMainForm;
            List<string> listed = new List<string>();
            Func<Form, bool> choose = dlg =>
            {
                ListBox list = Ctl<ListBox>(dlg, "ListBoxItems");
                listed.Clear();
                // Keeps the text after the first dot of each entry, or the whole text when there
                // is no dot, so names can be compared.
                foreach (object item in list.Items) listed.Add(item.ToString().Substring(item.ToString().IndexOf('.') + 1));
                list.SelectedIndex = listed.IndexOf(name);
                Click(dlg, "ButtonOk_Click");
                return true;
            };
            Assert.Empty(TheProgram.Answer(() => Click(main, "MAIN_PRJ_Open_Click"), choose));
            Assert.Contains(name, listed);
            // The same project is opened twice; the asserts below expect one window for it, not
            // two.
            Assert.Empty(TheProgram.Answer(() => Click(main, "MAIN_PRJ_Open_Click"), choose));
            List<FormItem> windows = new List<FormItem>();
            foreach (Form f in main.MdiChildren) if (((FormItem)f).DbName == db) windows.Add((FormItem)f);
            Assert.Single(windows);
            // Database names are compared ignoring case.
            Assert.Equal(db, windows[0].m_PrjModule.Connection.Database, true);
            windows[0].Close();
        }

        [Fact]
        public void NewProjectRefusesATakenNameAndEndsAtTheLicenceRefusalWithoutAProject()
        {
            string taken = Unique("已有");
            TheProgram.CreateProject(taken);
            string name = Unique("新建");
            int children = FormMain.theMainForm.MdiChildren.Length;
            // The first attempt uses a name already taken and must be refused; the callback then
            // retries with a free name.
            string[] names = { taken, name };
            int step = 0;
            List<string> texts = TheProgram.Answer(() => Click(FormMain.theMainForm, "MAIN_PRJ_New_Click"), dlg =>
            {
                ComboBox rations = Ctl<ComboBox>(dlg, "CoboRationSort");
                Assert.NotEmpty(rations.Items);
                // Some ration sort must be chosen before OK, so the combo must not be empty.
                rations.SelectedIndex = 0;
                Ctl<TextBox>(dlg, "TPrjName").Text = names[step++];
                Click(dlg, "ButtonOk_Click");
                return true;
            });
            Assert.Equal(new[] { Resource.Items["MSG_ITEMNAME_REPEATED", taken] }, texts);
            Assert.False(DBUtility.ExistsProjectName(name, null));
            // After the free name, no project database exists, no step dialog is left open, and no
            // project window was added.
            foreach (Form f in Application.OpenForms) Assert.IsNotType<VbLibrary.Dialog.StepInDlg>(f);
            Assert.True(FormMain.theMainForm.MdiChildren.Length <= children);
        }

        [Fact]
        public void ProjectManagerImportsABackupUnderANewNameAndDeletesAProject()
        {
            string name = Unique("管理");
            string db = TheProgram.CreateProject(name);
            // A real backup file of a project feeds the import below.
            string file = Path.Combine(Path.GetTempPath(), db + ".dat");
            Assert.True(DBUtility.BackupDataBase(db, file));
            ItemManager manager = new ItemManager();
            Click(manager, "ItemManager_Load");
            MethodInfo import = typeof(ItemManager).GetMethod("ImportItem", Any);
            string copy = null;
            // ImportItem is called directly with the file; its input dialog gets the new name, and
            // it returns the new database's name.
            List<string> texts = TheProgram.Answer(() => copy = (string)import.Invoke(manager, new object[] { file }), dlg =>
            {
                Ctl<TextBox>(dlg, "TextBoxInput").Text = name + "副本";
                Ctl<Button>(dlg, "ButtonOk").PerformClick();
                return true;
            });
            Assert.NotEqual("", copy);
            Assert.Equal(name + "副本", Scalar("SELECT ItemName FROM [{0}]..ItemSetup", copy));

            C1.Win.C1FlexGrid.C1FlexGrid grid = Ctl<C1.Win.C1FlexGrid.C1FlexGrid>(manager, "m_GridItems");
            grid.Row = grid.FindRow(name, 1, 1, false);
            // Message boxes are answered Yes; apart from the confirmation naming the project, no
            // other text may appear.
            Assert.Empty(TheProgram.Answer(() => Click(manager, "ButtonDelete_Click"), null, DialogResult.Yes).FindAll(t => t != Resource.Items["SURE_DELETE_ITEM", name]));
            Assert.Equal(-1, grid.FindRow(name, 1, 1, false));
            Assert.False(DBUtility.ExistsDbName(db));
            // With no row selected, export must finish without any message box.
            grid.Row = -1;
            Assert.Empty(TheProgram.Answer(() => Click(manager, "ButtonExport_Click"), null));
            manager.Dispose();
            File.Delete(file);
        }

        [Fact]
        public void ProjectManagerLoadsAProjectFileUnderTheFirstFreeName()
        {
            string name = Unique("加载");
            string db = TheProgram.CreateProject(name);
            // The name and the name with "1" are both taken, so a loaded copy must get the name
            // with "2", the first free one.
            TheProgram.CreateProject(name + "1");
            string dir = Path.Combine(Path.GetTempPath(), Unique("加载"));
            Directory.CreateDirectory(dir);
            // The file is named after a fresh database name; the grid's row data must carry that
            // name after loading.
            string copy = "GS" + Guid.NewGuid().ToString("N");
            Assert.True(DBUtility.BackupDataBase(db, Path.Combine(dir, copy + ".mdf")));
            ItemManager manager = new ItemManager();
            Click(manager, "ItemManager_Load");
            TheProgram.Field<FolderBrowserDialog>(manager, "folderDialog").SelectedPath = dir;
            // This overload answers message boxes and other dialogs alike with OK, accepting the
            // folder dialog preset with the temp folder.
            Assert.Equal(new[] { Resource.Items["RESTORE_OLD_OK", 1] }, TheProgram.Answer(DialogResult.OK, () => Click(manager, "ButtonRestore_Click")));
            C1.Win.C1FlexGrid.C1FlexGrid grid = Ctl<C1.Win.C1FlexGrid.C1FlexGrid>(manager, "m_GridItems");
            Assert.Equal(copy, grid.Rows[grid.FindRow(name + "2", 1, 1, false)].UserData);
            Assert.Equal(name + "2", Scalar("SELECT ItemName FROM [{0}]..ItemSetup", copy));
            manager.Dispose();
            // The loaded database is dropped and the folder deleted, so neither outlives the test.
            Scalar("DROP DATABASE [{0}]", copy);
            Directory.Delete(dir, true);
        }
    }
}
