using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Business;
using VbLibrary;
using VbLibrary.DataLayer;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog;
using WaterCost.Ixtator.Struct;

[assembly: WaterCost.Tests.EachTest]

namespace WaterCost.Tests
{
    /// <summary>Around every test of the assembly: what the test leaves open is closed, and what went wrong
    /// out of its sight (an exception in an event handler, a window nobody answered) fails it.</summary>
    [AttributeUsage(AttributeTargets.Assembly)]
    public sealed class EachTest : Xunit.Sdk.BeforeAfterTestAttribute
    {
        public override void Before(MethodInfo test) { TheProgram.Begin(); }
        public override void After(MethodInfo test) { TheProgram.End(); }
    }

    /// <summary>
    /// Signs in as the program does, against the SQL Server stand-in that scripts/test.sh starts
    /// (WATERCOST_SQL_SERVER names another one), and makes projects as the licence library would.
    /// </summary>
    public static class TheProgram
    {
        public static readonly string Server = Environment.GetEnvironmentVariable("WATERCOST_SQL_SERVER") ?? "127.0.0.1";
        public const string SqlUser = "sa", SqlPassword = "watercost";
        static bool signedIn;
        /// <summary>A modal window left open this long with nobody answering it is closed, and its test fails.</summary>
        public const int DialogSeconds = 30;
        static readonly List<string> faults = new List<string>();
        static System.Threading.Timer watchdog;
        static Form waiting;
        static DateTime since;

        internal static void Begin()
        {
            if (watchdog == null)
            {
                // Mono ends the application on an exception in an event handler; here it fails the test instead.
                Application.ThreadException += (sender, e) => Fault(e.Exception.ToString());
                watchdog = new System.Threading.Timer(Watch, null, 1000, 1000);
            }
        }

        /// <summary>Closes the windows the test left open (project windows, dialogs, forms), keeping the main
        /// window, and fails the test with what went wrong out of its sight.</summary>
        internal static void End()
        {
            foreach (Form f in new List<Form>(EachForm()))
                if (!(f is FormMain) && (f.Visible || f.IsMdiChild) && !f.IsDisposed) f.Close();
            foreach (FormItem w in windows)
                foreach (FieldInfo f in typeof(PrjModule).GetFields())
                    if (f.GetValue(w.m_PrjModule) is PrjDataAccess && ((PrjDataAccess)f.GetValue(w.m_PrjModule)).TheGrid != null)
                        Quiet(((PrjDataAccess)f.GetValue(w.m_PrjModule)).TheGrid);
            windows.Clear();
            Application.DoEvents();
            string[] left;
            lock (faults) { left = faults.ToArray(); faults.Clear(); }
            if (FormMain.theMainForm.IsDisposed)
            {
                FormMain.theMainForm = (FormMain)Activator.CreateInstance(typeof(FormMain), true);
                left = new List<string>(left) { "the main window was closed" }.ToArray();
            }
            if (left.Length > 0) throw new Xunit.Sdk.XunitException(string.Join(Environment.NewLine, left));
        }

        static readonly List<FormItem> windows = new List<FormItem>();

        /// <summary>A closed project window's grid stops answering the program's idle; one left on its list's top
        /// row would flip 删除/汇总 on every idle, and Mono's timers (the answering above) would starve.</summary>
        static void Quiet(BaseGrid grid)
        {
            Application.Idle -= (EventHandler)Delegate.CreateDelegate(typeof(EventHandler), grid,
                typeof(BaseGrid).GetMethod("Application_Idle", BindingFlags.NonPublic | BindingFlags.Instance));
        }

        static void Fault(string what)
        {
            lock (faults) faults.Add(what);
        }

        static List<Form> EachForm()
        {
            List<Form> forms = new List<Form>();
            for (int i = 0; i < 10; i++)
                try { forms.Clear(); foreach (Form f in Application.OpenForms) forms.Add(f); break; }
                catch (InvalidOperationException) { }   // opened or closed meanwhile
            return forms;
        }

        /// <summary>The safety net: a modal window that stays open DialogSeconds is reported and closed, from
        /// the top, so that its test fails instead of hanging.</summary>
        static void Watch(object state)
        {
            Form bottom = null, top = null;
            foreach (Form f in EachForm())
                if (Waiting(f)) { top = f; if (bottom == null) bottom = f; }
            lock (faults)
            {
                if (bottom != waiting) { waiting = bottom; since = DateTime.Now; return; }
                if (bottom == null || DateTime.Now - since < TimeSpan.FromSeconds(DialogSeconds)) return;
                if (faults.Count == 0 || !faults[faults.Count - 1].StartsWith("nobody answered"))
                    faults.Add("nobody answered " + top.GetType().Name + " \"" + (MessageText(top) ?? top.Text) + "\" in " + DialogSeconds + " s");
            }
            try { top.BeginInvoke((MethodInvoker)delegate { top.DialogResult = DialogResult.Cancel; }); }
            catch (InvalidOperationException) { }   // closed meanwhile
        }

        /// <summary>A message box or modal dialog waiting for its answer.</summary>
        static bool Waiting(Form f)
        {
            return f.Visible && !f.IsDisposed && (f.Modal || MessageText(f) != null);
        }

        /// <summary>The text of a message box; null for other windows.</summary>
        public static string MessageText(Form form)
        {
            FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
            return text == null ? null : (string)text.GetValue(form);
        }

        public static LoginConfig Config(string user, string password)
        {
            LoginConfig cfg = new LoginConfig();
            cfg.m_SqlServName = Server;
            cfg.m_SqlServUser = SqlUser;
            cfg.m_SqlServPass = SqlPassword;
            cfg.m_DefaultUser = user;
            cfg.m_DefaultPass = password;
            return cfg;
        }

        /// <summary>Attaches GsFoundation on first use and signs in as admin, as DlgLogin does.</summary>
        public static void SignIn()
        {
            lock (typeof(TheProgram))
            {
                if (signedIn) return;
                if (!DlgLogin.InstallFoundation(Config("admin", "admin")))
                    throw new InvalidOperationException("GsFoundation could not be attached");
                if (FoundationConnstr.Initial(Server, SqlUser, SqlPassword, "GsFoundation") != FoundationConnstr.DbConnetError.Success
                    || !FoundationConnstr.LoginSql("admin", "admin"))
                    throw new InvalidOperationException("admin could not sign in");
                signedIn = true;
            }
        }

        /// <summary>Makes a project database as the licence library's AAA would; returns its name.</summary>
        public static string CreateProject(string name, string user = "admin")
        {
            SignIn();
            string script = Path.Combine(RepoRoot(), "tests", "scripts", "create-project.sh");
            ProcessStartInfo start = new ProcessStartInfo("bash", "\"" + script + "\" \"" + name + "\" \"" + user + "\"");
            start.UseShellExecute = false;
            start.RedirectStandardOutput = true;
            using (Process p = Process.Start(start))
            {
                string db = p.StandardOutput.ReadToEnd().Trim();
                p.WaitForExit();
                if (p.ExitCode != 0) throw new InvalidOperationException("create-project.sh failed");
                return db;
            }
        }

        /// <summary>A new project opened as FormMain.OpenProject opens one, with all rights.</summary>
        public static PrjModule OpenProject(string name)
        {
            string db = CreateProject(name);
            LockItem.LockItemAnalyse(db);
            return new PrjModule(db, (int)CanDoEnum.SAAllDo);
        }

        /// <summary>A new project opened from the main window as FormMain.OpenProject does; its project window.</summary>
        public static FormItem OpenWindow(string name)
        {
            string db = CreateProject(name);
            FormMain main = FormMain.theMainForm;
            if (!main.Visible) main.Show();
            typeof(FormMain).GetMethod("OpenProject", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(main, new object[] { db, (int)CanDoEnum.SAAllDo });
            foreach (Form f in main.MdiChildren)
                if (((FormItem)f).DbName == db) { Application.DoEvents(); windows.Add((FormItem)f); return (FormItem)f; }
            throw new InvalidOperationException("no project window for " + db);
        }

        /// <summary>A private member of a form or page, as the designer named it.</summary>
        public static T Field<T>(object owner, string name)
        {
            for (Type t = owner.GetType(); t != null; t = t.BaseType)
            {
                FieldInfo f = t.GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
                if (f != null) return (T)f.GetValue(owner);
            }
            throw new MissingFieldException(owner.GetType().Name, name);
        }

        /// <summary>Clicks a command as its menu item or tool bar button would.</summary>
        public static void Click(C1.Win.C1Command.C1Command command)
        {
            typeof(C1.Win.C1Command.C1Command).GetMethod("Invoke", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(command, null);
        }

        /// <summary>How often the main window's tip (BaseForm.TheMainStatusBar) is shown while <paramref name="act"/> runs.</summary>
        public static int TipsShown(Action act)
        {
            Control tip = BaseForm.TheMainStatusBar;
            int shown = 0;
            EventHandler count = delegate { if (tip.Visible) shown++; };
            tip.VisibleChanged += count;
            try { act(); }
            finally { tip.VisibleChanged -= count; }
            return shown;
        }

        /// <summary>Types text into a grid cell as the user would: the grid's editor opens, takes the text and closes.</summary>
        public static void Edit(C1.Win.C1FlexGrid.C1FlexGridBase grid, int row, int col, string text)
        {
            grid.Row = row; grid.Col = col;
            Type t = typeof(C1.Win.C1FlexGrid.C1FlexGridBase);
            if (!(bool)t.GetMethod("StartEditing", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { row, col, null, false }))
                throw new InvalidOperationException("cell " + row + "," + col + " cannot be edited");
            Control editor = (Control)t.GetField("editor", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(grid);
            if (editor != null) editor.Text = text;
            grid.FinishEditing();
        }

        /// <summary>Runs what a click runs; each dialog or message box it opens is answered with
        /// <paramref name="answer"/>. Returns the texts of the message boxes.</summary>
        public static List<string> Answer(DialogResult answer, Action click)
        {
            return Answer(click, null, answer, answer);
        }

        /// <summary>Runs what a click runs; each window or message box it opens is handed once, in the tick that
        /// finds it, to <paramref name="user"/>, who works it as the user would. Returns the texts of the message boxes.</summary>
        public static List<string> Answer(Action<Form> user, Action click)
        {
            List<string> texts = new List<string>();
            List<Form> seen = new List<Form>();
            Answer(click, f =>
            {
                if (seen.Contains(f)) return true;
                seen.Add(f);
                if (MessageText(f) != null) texts.Add(MessageText(f));
                user(f);
                return true;
            }, DialogResult.OK, DialogResult.Cancel, false, true);
            return texts;
        }

        /// <summary>Runs what a click runs while a user answers the modal windows it opens: a message box is read
        /// and answered with <paramref name="messages"/>; another window is handed to <paramref name="user"/>
        /// after the tick that finds it when <paramref name="later"/> (so that ticks go on, and find what it
        /// opens, while the user works it), else in that tick; again while it stays open; one the user does
        /// not take is answered with <paramref name="dialogs"/>; <paramref name="boxes"/> hands the message boxes to the
        /// user too. Returns the texts of the message boxes.</summary>
        public static List<string> Answer(Action click, Func<Form, bool> user, DialogResult messages = DialogResult.OK,
            DialogResult dialogs = DialogResult.Cancel, bool later = true, bool boxes = false)
        {
            List<string> texts = new List<string>();
            // answered: until they close; a form shown again keeps its last DialogResult under Mono
            List<Form> busy = new List<Form>(), answered = new List<Form>();
            Timer timer = new Timer();
            timer.Interval = 50;
            timer.Tick += delegate
            {
                Form top = null;
                foreach (Form f in EachForm())
                    if (Waiting(f) && (f.DialogResult == DialogResult.None || !answered.Contains(f) || MessageText(f) != null)) top = f;
                if (top == null || busy.Contains(top)) return;
                answered.Add(top);
                // Mono's MessageBox leaves its form undisposed, and a form's finalizer lays out its owner, whose
                // fonts may be finalized first: a GDI+ error that ends the test process, even at its exit.
                GC.SuppressFinalize(top);
                FormClosedEventHandler closed = null;
                closed = delegate { answered.Remove(top); top.FormClosed -= closed; };
                top.FormClosed += closed;
                string text = MessageText(top);
                if (text != null && !boxes) { texts.Add(text); top.DialogResult = messages; return; }
                if (user == null) { top.DialogResult = dialogs; return; }
                busy.Add(top);
                MethodInvoker work = delegate
                {
                    try { if (!user(top) && top.Visible && !top.IsDisposed) top.DialogResult = dialogs; }
                    catch (Exception e) { Fault(e.ToString()); top.DialogResult = DialogResult.Cancel; }
                    finally { busy.Remove(top); }
                };
                if (later) top.BeginInvoke(work); else work();
            };
            timer.Start();
            try { click(); }
            finally { timer.Stop(); timer.Dispose(); }
            return texts;
        }

        /// <summary>The control of type T on a form, searched through its children.</summary>
        public static T Find<T>(Control parent, Func<T, bool> match) where T : Control
        {
            foreach (Control c in parent.Controls)
            {
                T found = c as T;
                if (found != null && match(found)) return found;
                found = Find(c, match);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>Clicks the tool bar button that shows <paramref name="text"/>.</summary>
        public static void Press(ToolStrip bar, string text)
        {
            foreach (ToolStripItem item in bar.Items)
                if (item.Text == text) { item.PerformClick(); Application.DoEvents(); return; }
            throw new ArgumentException("no button " + text);
        }

        /// <summary>Clicks a grid cell with the mouse; <paramref name="button"/> clicks its cell button at the right edge.</summary>
        public static void Click(C1.Win.C1FlexGrid.C1FlexGrid grid, int row, int col, bool button)
        {
            System.Drawing.Rectangle rc = grid.GetCellRect(row, col, true);
            MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, button ? rc.Right - 8 : rc.Left + 4, rc.Top + rc.Height / 2, 0);
            foreach (string name in new[] { "OnMouseDown", "OnMouseUp" })
                typeof(Control).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { e });
            Application.DoEvents();
        }

        /// <summary>Selects cells of a report as the user does from the keyboard: the first cell, then Shift and arrows.</summary>
        public static void Select(AxCELL50Lib.AxCell cell, int col1, int row1, int col2, int row2)
        {
            cell.GoTo((char)('A' + col1 - 1) + row1.ToString(), cell.GetCurSheet());
            int c1 = 0, r1 = 0, c2 = 0, r2 = 0;
            for (cell.GetSelectRange(ref c1, ref r1, ref c2, ref r2); c2 < col2; cell.GetSelectRange(ref c1, ref r1, ref c2, ref r2))
                Key(cell, Keys.Shift | Keys.Right);
            for (; r2 < row2; cell.GetSelectRange(ref c1, ref r1, ref c2, ref r2))
                Key(cell, Keys.Shift | Keys.Down);
        }

        /// <summary>A key pressed on a control.</summary>
        public static void Key(Control control, Keys key)
        {
            typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { new KeyEventArgs(key) });
        }

        static string RepoRoot()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "WaterCost.sln"))) dir = Path.GetDirectoryName(dir);
            return dir;
        }
    }
}
