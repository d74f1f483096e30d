// Stand-in for SQL Server (TDS) over MariaDB: system names, database files, attach, backup and restore.
using System.Globalization;
using System.Text;
using MySqlConnector;

namespace SqlServerStandIn;

sealed partial class Session
{
    static readonly string[] SystemDbs = { "mysql", "information_schema", "performance_schema", "sys", "tds" };
    static string ToLocal(string path) => path.Replace('\\', '/');

    bool DbExists(string db) => Convert.ToInt32(Scalar("SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = @d", P("@d", db.ToLowerInvariant()))) > 0;
    List<string> Databases() => Rows("SELECT SCHEMA_NAME FROM information_schema.SCHEMATA ORDER BY SCHEMA_NAME").Select(r => r[0].ToString()).Where(n => !SystemDbs.Contains(n)).ToList();

    /// <summary>The database's file: the one it was attached or restored from, else one in the stand-in's data folder.</summary>
    string FileOf(string db)
    {
        var f = Scalar("SELECT filename FROM tds.files WHERE db = @d", P("@d", db.ToLowerInvariant()));
        return f is string s ? s : Path.Combine(Settings.FilesDir, db.ToLowerInvariant() + ".mdf");
    }
    void Register(string db, string file) =>
        Sql("REPLACE INTO tds.files (db, filename) VALUES (@d, @f)", P("@d", db.ToLowerInvariant()), P("@f", file));

    /// <summary>master..sysdatabases, [db]..sysobjects, [db]..sysfiles, master..sysaltfiles as derived tables.</summary>
    string SysName(Tok name)
    {
        string last = name.Parts[^1].ToLowerInvariant();
        string db = name.Parts.Count > 1 ? name.Parts[0].ToLowerInvariant() : MyDbName(curDb);
        switch (last)
        {
            case "sysdatabases":
                // sysdatabases here lists only user databases, numbered from 5 in name order; SQL
                // Server also lists master, tempdb, model and msdb, with dbid 1 to 4.
                var rows = Databases().Select((d, i) => $"SELECT {Lit(d)} AS name, {Lit(FileOf(d))} AS filename, {i + 5} AS dbid").ToList();
                return "(" + (rows.Count > 0 ? string.Join(" UNION ALL ", rows) : "SELECT CAST(NULL AS CHAR) AS name, CAST(NULL AS CHAR) AS filename, 0 AS dbid FROM DUAL WHERE 1 = 0") + ")";
            case "sysaltfiles":
                return "(SELECT TABLE_SCHEMA AS name, CAST(SUM(DATA_LENGTH + INDEX_LENGTH) / 8192 AS SIGNED) + 1 AS size, 1 AS fileid FROM information_schema.TABLES GROUP BY TABLE_SCHEMA)";
            case "sysfiles":
            case "sysobjects":
                if (db == null || !DbExists(db)) throw new TdsError(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
                // Every object here gets id 0 and uid 1, while SQL Server gives each object its
                // own id.
                if (last == "sysobjects")
                    return $@"(SELECT TABLE_NAME AS name, IF(TABLE_TYPE = 'VIEW', 'V', 'U') AS xtype, IF(TABLE_TYPE = 'VIEW', 'V', 'U') AS type, 0 AS id, 1 AS uid FROM information_schema.TABLES WHERE TABLE_SCHEMA = {Lit(db)}
                        UNION ALL SELECT ROUTINE_NAME, IF(ROUTINE_TYPE = 'PROCEDURE', 'P', 'FN'), IF(ROUTINE_TYPE = 'PROCEDURE', 'P', 'FN'), 0, 1 FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = {Lit(db)}
                        UNION ALL SELECT TRIGGER_NAME, 'TR', 'TR', 0, 1 FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA = {Lit(db)})";
                string file = FileOf(db);
                if (!File.Exists(ToLocal(file))) Dump(db, file);
                string ldf = Path.ChangeExtension(file, ".ldf");
                // Each database gets exactly two rows with a fixed size of 128, while SQL Server's
                // sysfiles gives each file's real size in 8 KB pages.
                return $"(SELECT 1 AS fileid, {Lit(file)} AS filename, {Lit(db + "_Data")} AS name, 128 AS size UNION ALL SELECT 2, {Lit(ldf)}, {Lit(db + "_Log")}, 128)";
        }
        return null;
    }

    void DatabaseDdl(List<Tok> t)
    {
        var names = Translator.Names(t.Skip(2).ToList()).Where(x => x.K is K.Name or K.Word && !Translator.IsKeyword(x.T)).Select(x => x.K == K.Name ? x.Parts[^1] : x.T).ToList();
        if (t[0].Is("CREATE"))
        {
            var db = names[0];
            if (DbExists(db)) throw new TdsError(1801, $"Database '{db}' already exists. Choose a different database name.");
            // The database is created under a lowercased name, while SQL Server keeps the name's
            // case.
            Sql("CREATE DATABASE " + Q(db.ToLowerInvariant()));
        }
        else
            foreach (var db in names.TakeWhile(n => !n.Equals("IF", StringComparison.OrdinalIgnoreCase)))
            {
                if (!DbExists(db)) throw new TdsError(3701, $"Cannot drop the database '{db}', because it does not exist or you do not have permission.");
                string file = FileOf(db);
                Sql("DROP DATABASE " + Q(db.ToLowerInvariant()));
                Sql("DELETE FROM tds.files WHERE db = @d", P("@d", db.ToLowerInvariant()));
                if (Path.GetDirectoryName(Path.GetFullPath(ToLocal(file))) == Path.GetFullPath(Settings.FilesDir)) { File.Delete(ToLocal(file)); File.Delete(Path.ChangeExtension(ToLocal(file), ".ldf")); }
            }
        w.Done(DoneTok, Wr.DoneMore, 0, 0);
    }

    void Attach(string db, string file)
    {
        if (DbExists(db)) throw new TdsError(1801, $"Database '{db}' already exists. Choose a different database name.");
        if (!File.Exists(ToLocal(file))) throw new TdsError(5120, $"Unable to open the physical file \"{file}\". Operating system error 2: \"2(The system cannot find the file specified.)\".");
        Load(db, file);
        Register(db, file);
        w.Done(DoneTok, Wr.DoneMore, 0, 0);
    }

    static string DiskFile(List<Tok> t)
    {
        int i = t.FindIndex(x => x.Is("DISK"));
        return i >= 0 ? Unquote(t.Skip(i).First(x => x.K == K.Str).T) : throw new TdsError(102, "Incorrect syntax: DISK expected.");
    }
    static string DbNameAt(List<Tok> t, int i) { var n = Translator.Names(t.Skip(i).Take(1).ToList())[0]; return n.K == K.Name ? n.Parts[0] : n.T; }

    /// <summary>BACKUP DATABASE [db] TO DISK = N'file' [WITH ...]: writes the database's script.</summary>
    void Backup(List<Tok> t)
    {
        var db = DbNameAt(t, 2);
        if (!DbExists(db)) throw new TdsError(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
        // This writes a text script, not a SQL Server backup set.
        Dump(db, DiskFile(t));
        w.Message(true, 4035, 0, $"Processed database '{db}'.");
        w.Done(DoneTok, Wr.DoneMore, 0, 0);
    }

    /// <summary>RESTORE FILELISTONLY FROM DISK = 'f' and RESTORE DATABASE [db] FROM DISK = 'f' WITH [REPLACE,] MOVE 'l' TO 'p', ...</summary>
    void Restore(List<Tok> t)
    {
        string file = DiskFile(t);
        if (!File.Exists(ToLocal(file))) throw new TdsError(3201, $"Cannot open backup device '{file}'. Operating system error 2(The system cannot find the file specified.).");
        if (t[1].Is("FILELISTONLY"))
        {
            string b = Path.GetFileNameWithoutExtension(ToLocal(file));
            var cols = new List<Col> { new("LogicalName", TypeInfo.NStr(128)), new("PhysicalName", TypeInfo.NStr(260)), new("Type", TypeInfo.NStr(1)),
                new("FileGroupName", TypeInfo.NStr(128)), new("Size", TypeInfo.Dec(20, 0)), new("MaxSize", TypeInfo.Dec(20, 0)) };
            // The names come from the backup file's own name, and Size and MaxSize are 0; SQL
            // Server reads all of these from the backup set.
            SendRows(cols, new[] { new object[] { b + "_Data", b + ".mdf", "D", "PRIMARY", 0m, 0m }, new object[] { b + "_Log", b + ".ldf", "L", null, 0m, 0m } });
            return;
        }
        var db = DbNameAt(t, 2);
        int with = t.FindIndex(x => x.Is("WITH"));
        var opts = with < 0 ? new List<Tok>() : t.Skip(with + 1).ToList();
        var moves = new List<string>();
        for (int i = 0; i < opts.Count; i++) if (opts[i].Is("TO") && i + 1 < opts.Count && opts[i + 1].K == K.Str) moves.Add(Unquote(opts[i + 1].T));
        if (DbExists(db))
        {
            if (!opts.Any(x => x.Is("REPLACE"))) throw new TdsError(3154, $"The backup set holds a backup of a database other than the existing '{db}' database.");
            Sql("DROP DATABASE " + Q(db.ToLowerInvariant()));
        }
        Load(db, file);
        string mdf = moves.FirstOrDefault(m => m.EndsWith(".mdf", StringComparison.OrdinalIgnoreCase)) ?? moves.FirstOrDefault() ?? FileOf(db);
        if (Path.GetFullPath(ToLocal(mdf)) != Path.GetFullPath(ToLocal(file))) { Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(ToLocal(mdf)))); File.Copy(ToLocal(file), ToLocal(mdf), true); }
        // Every MOVE target other than the data file is created as an empty file, while SQL Server
        // restores those files' contents.
        foreach (var m in moves.Where(m => m != mdf)) if (!File.Exists(ToLocal(m))) File.WriteAllBytes(ToLocal(m), Array.Empty<byte>());
        Register(db, mdf);
        w.Done(DoneTok, Wr.DoneMore, 0, 0);
    }

    /// <summary>Creates the database and runs the file's GO-separated script in it.</summary>
    void Load(string db, string file)
    {
        var text = File.ReadAllText(ToLocal(file));
        Sql("CREATE DATABASE " + Q(db.ToLowerInvariant()));
        try
        {
            using var c = Open(db.ToLowerInvariant());
            foreach (var chunk in Translator.SplitGo(text))
            {
                if (chunk.Split('\n').All(l => l.Trim().Length == 0 || l.TrimStart().StartsWith("--"))) continue;
                using var cmd = new MySqlCommand(chunk, c);
                cmd.ExecuteNonQuery();
            }
            ForgetProcs();
        }
        catch (MySqlException e)
        {
            Sql("DROP DATABASE " + Q(db.ToLowerInvariant()));
            throw new TdsError(5172, $"The header for file '{file}' is not a valid database file header. {e.Message}");
        }
    }

    /// <summary>Writes the database as a MariaDB script: tables, data, views, functions, procedures, triggers, GO-separated.</summary>
    void Dump(string db, string file)
    {
        db = db.ToLowerInvariant();
        using var c = Open(db, "");
        List<object[]> Q2(string sql) { using var cmd = new MySqlCommand(sql, c); using var rd = cmd.ExecuteReader(); var l = new List<object[]>(); while (rd.Read()) { var v = new object[rd.FieldCount]; rd.GetValues(v); l.Add(v); } return l; }
        var sb = new StringBuilder($"-- Stand-in database file (MariaDB script, GO-separated) of {db}\n");
        void Add(string s) => sb.Append(s.TrimEnd()).Append("\nGO\n");
        string Strip(string s) => System.Text.RegularExpressions.Regex.Replace(s, @"\s*DEFINER\s*=\s*`[^`]*`@`[^`]*`", "");
        var tables = Q2($"SELECT TABLE_NAME, TABLE_TYPE FROM information_schema.TABLES WHERE TABLE_SCHEMA = {Lit(db)} ORDER BY TABLE_NAME");
        foreach (var tb in tables.Where(x => x[1].ToString() != "VIEW"))
        {
            string n = "`" + tb[0] + "`";
            Add(Q2("SHOW CREATE TABLE " + n)[0][1].ToString());
            // Named from information_schema so that invisible columns are kept too.
            var names = Q2($"SELECT COLUMN_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = {Lit(db)} AND TABLE_NAME = {Lit(tb[0].ToString())} ORDER BY ORDINAL_POSITION");
            using var cmd = new MySqlCommand("SELECT " + string.Join(", ", names.Select(x => "`" + x[0] + "`")) + " FROM " + n, c);
            using var rd = cmd.ExecuteReader();
            var cols = string.Join(", ", Enumerable.Range(0, rd.FieldCount).Select(i => "`" + rd.GetName(i) + "`"));
            var vals = new List<string>();
            while (rd.Read())
            {
                vals.Add("(" + string.Join(", ", Enumerable.Range(0, rd.FieldCount).Select(i => SqlLiteral(rd.IsDBNull(i) ? null : rd.GetValue(i)))) + ")");
                if (vals.Count == 200) { Add($"INSERT INTO {n} ({cols}) VALUES\n" + string.Join(",\n", vals)); vals.Clear(); }
            }
            if (vals.Count > 0) Add($"INSERT INTO {n} ({cols}) VALUES\n" + string.Join(",\n", vals));
        }
        // Functions before the views that call them, procedures after.
        var routines = Q2($"SELECT ROUTINE_NAME, ROUTINE_TYPE FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = {Lit(db)} ORDER BY ROUTINE_TYPE, ROUTINE_NAME");
        foreach (var r in routines.Where(x => x[1].ToString() == "FUNCTION")) Add(Strip(Q2($"SHOW CREATE FUNCTION `{r[0]}`")[0][2].ToString()));
        foreach (var v in tables.Where(x => x[1].ToString() == "VIEW")) Add(Strip(Q2($"SHOW CREATE VIEW `{v[0]}`")[0][1].ToString()));
        foreach (var r in routines.Where(x => x[1].ToString() != "FUNCTION")) Add(Strip(Q2($"SHOW CREATE {r[1]} `{r[0]}`")[0][2].ToString()));
        foreach (var r in Q2($"SELECT TRIGGER_NAME FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA = {Lit(db)} ORDER BY TRIGGER_NAME"))
            Add(Strip(Q2($"SHOW CREATE TRIGGER `{r[0]}`")[0][2].ToString()));
        var path = ToLocal(file);
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
        File.WriteAllText(path, sb.ToString());
        var ldf = Path.ChangeExtension(path, ".ldf");
        if (!File.Exists(ldf)) File.WriteAllBytes(ldf, Array.Empty<byte>());
    }
    static string SqlLiteral(object v) => v switch
    {
        null or DBNull => "NULL",
        byte[] b => b.Length == 0 ? "''" : "0x" + Convert.ToHexString(b),
        string s when s.Contains('\n') || s.Contains('\r') => "CONVERT(0x" + Convert.ToHexString(Encoding.UTF8.GetBytes(s)) + " USING utf8mb4)",
        string s => Lit(s),
        DateTime d => "'" + d.ToString("yyyy-MM-dd HH:mm:ss.ffffff", CultureInfo.InvariantCulture) + "'",
        TimeSpan ts => "'" + ts.ToString() + "'",
        bool b => b ? "1" : "0",
        IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
        _ => Lit(v.ToString())
    };
}
