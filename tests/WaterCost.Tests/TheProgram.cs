using System;
using System.Diagnostics;
using System.IO;
using Business;
using VbLibrary;
using VbLibrary.DataLayer;
using WaterCost.Ixtator.Dialog;
using WaterCost.Ixtator.Struct;

namespace WaterCost.Tests
{
    /// <summary>
    /// Signs in as the program does, against the SQL Server stand-in that scripts/test.sh starts
    /// (WATERCOST_SQL_SERVER names another one), and makes projects as the licence library would.
    /// </summary>
    public static class TheProgram
    {
        public static readonly string Server = Environment.GetEnvironmentVariable("WATERCOST_SQL_SERVER") ?? "127.0.0.1";
        public const string SqlUser = "sa", SqlPassword = "watercost";
        static bool signedIn;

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

        static string RepoRoot()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "WaterCost.sln"))) dir = Path.GetDirectoryName(dir);
            return dir;
        }
    }
}
