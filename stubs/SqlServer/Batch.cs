// Stand-in for SQL Server (TDS) over MariaDB: running T-SQL batches statement by statement.
using System.Security.Cryptography;
using System.Text;
using MySqlConnector;

namespace SqlServerStandIn;

sealed partial class Session
{
    void Batch(string text)
    {
        // GO is split here on the server; SQL Server itself rejects GO, which only client tools
        // treat as a batch separator.
        foreach (var chunk in Translator.SplitGo(text))
        {
            foreach (var s in Translator.Split(Translator.Lex(chunk)))
                if (attention || !Run(s)) return;
        }
    }

    /// <summary>Runs one statement; false when it was RETURN.</summary>
    bool Run(Stmt s)
    {
        if (s.Block != null) { foreach (var b in s.Block) if (!Run(b)) return false; return true; }
        if (s.Cond != null)
        {
            var branch = Cond(s.Cond) ? s.Then : s.Else;
            if (branch != null) foreach (var b in branch) if (!Run(b)) return false;
            return true;
        }
        if (s.Raw) { RoutineDdl(s.Toks); return true; }
        var t = s.Toks; var f = t[0];
        string second = t.Count > 1 ? t[1].U : "";
        switch (f.U)
        {
            case "SET":
                if (t.Count > 1 && t[1].K == K.Var) { Sql(Translator.Render(Rewrite(t))); return true; }
                // Other SET options are ignored in this stub, unlike SQL Server, which applies
                // them.
                if (second == "NOCOUNT") noCount = t.Count > 2 && t[2].Is("ON");
                return true;
            case "DECLARE": Declare(t); return true;
            case "USE": UseDb(Translator.Names(t.Skip(1).ToList())[0].Parts?[0] ?? t[1].T, true); return true;
            case "BEGIN": Sql("START TRANSACTION"); inTx = true; return true;
            case "COMMIT": Sql("COMMIT"); inTx = false; return true;
            case "ROLLBACK": Sql("ROLLBACK"); inTx = false; return true;
            // PRINT sends nothing here; SQL Server returns its text as an informational message.
            case "PRINT": return true;
            case "RETURN": return false;
            // Severity, state and format arguments are ignored: RAISERROR always ends the request
            // as error 50000, whereas SQL Server honours the severity, and low ones there only
            // inform.
            case "RAISERROR": throw new TdsError(50000, t.FirstOrDefault(x => x.K == K.Str) is Tok m ? Unquote(m.T) : "error");
            case "BACKUP": Backup(t); return true;
            case "RESTORE": Restore(t); return true;
            case "EXEC": case "EXECUTE": case "CALL": ProcText(t.Skip(1).ToList()); return true;
        }
        if (second == "DATABASE" && f.IsAny("CREATE", "DROP")) { DatabaseDdl(t); return true; }
        if (GlobalTemp(t)) return true;
        // Any statement led by a non-keyword word runs as a procedure call; SQL Server allows a
        // bare procedure name only as a batch's first statement.
        if ((f.K == K.Name || (f.K == K.Word && !Translator.IsKeyword(f.T) && !f.IsAny("TRUNCATE", "GRANT", "REVOKE", "WHILE", "REPLACE", "LOCK", "UNLOCK", "SHOW", "CHECKPOINT"))))
        { ProcText(t); return true; }
        var tt = Rewrite(t);
        string sql = Translator.Render(tt);
        bool assign = tt[0].Is("SELECT") && tt.Count > 2 && tt[2].Is(":=") || (tt[0].Is("SELECT") && tt.Count > 3 && tt[1].Is("DISTINCT") && tt[3].Is(":="));
        Exec(sql, null, assign);
        if (tt[0].Is("CREATE") && tt.Count > 2 && tt[1].T == "TEMPORARY TABLE") temps.Add(tt[2].Parts[^1]);
        if (tt[0].Is("DROP") && tt.Count > 2 && tt[1].T == "TEMPORARY TABLE") temps.Remove(tt[2].Parts[^1]);
        if (tt[0].Is("DROP") && tt.Count > 1 && tt[1].IsAny("PROCEDURE", "PROC", "FUNCTION")) ForgetProcs();
        return true;
    }
    List<Tok> Rewrite(List<Tok> t) => Translator.Rewrite(ObjectIds(t), SysName, stringVars);
    static string Unquote(string s) => s.Length >= 2 && s[0] == '\'' ? s[1..^1].Replace("''", "'").Replace("\\\\", "\\") : s;
    static string Lit(string s) => s == null ? "NULL" : "'" + s.Replace("\\", "\\\\").Replace("'", "''") + "'";

    bool Cond(List<Tok> cond)
    {
        var t = new List<Tok> { new(K.Word, "SELECT"), new(K.Word, "CASE"), new(K.Word, "WHEN") };
        t.AddRange(cond); t.AddRange(new[] { new Tok(K.Word, "THEN"), new Tok(K.Num, "1"), new Tok(K.Word, "ELSE"), new Tok(K.Num, "0"), new Tok(K.Word, "END") });
        return Convert.ToInt32(Scalar(Translator.Render(Rewrite(t)))) == 1;
    }

    /// <summary>DECLARE @a type [= value], ... becomes session variables.</summary>
    void Declare(List<Tok> t)
    {
        var sets = new List<string>(); int d = 0; var item = new List<Tok>();
        void Flush()
        {
            if (item.Count == 0 || item[0].K != K.Var) { item.Clear(); return; }
            int eq = item.FindIndex(x => x.Is("="));
            if (item.Count > 1 && item[1].K == K.Word && item[1].U.Contains("CHAR") || item.Count > 1 && item[1].IsAny("TEXT", "NTEXT", "SYSNAME")) stringVars.Add(item[0].T);
            sets.Add(item[0].T + " = " + (eq > 0 ? Translator.Render(Rewrite(item.Skip(eq + 1).ToList())) : "NULL"));
            item.Clear();
        }
        foreach (var k in t.Skip(1))
        {
            if (k.Is("(")) d++; else if (k.Is(")")) d--;
            if (d == 0 && k.Is(",")) Flush(); else item.Add(k);
        }
        Flush();
        // These are MariaDB user variables lasting the whole connection, whereas T-SQL variables
        // end with their batch.
        if (sets.Count > 0) Sql("SET " + string.Join(", ", sets));
    }

    /// <summary>OBJECT_ID('name') becomes 1 or NULL.</summary>
    List<Tok> ObjectIds(List<Tok> t)
    {
        for (int i = 0; i + 3 < t.Count; i++)
        {
            if (!t[i].Is("OBJECT_ID") || !t[i + 1].Is("(") || t[i + 2].K != K.Str) continue;
            var parts = ProcParts(Unquote(t[i + 2].T));
            bool exists = parts[^1].StartsWith("#") ? temps.Contains(parts[^1]) : ObjectExists(parts.Count > 1 ? parts[0] : null, parts[^1]);
            int c = Translator.Match(t, i + 1);
            // OBJECT_ID gives 1 for an existing object here, not its id as in SQL Server.
            t = new List<Tok>(t); t.RemoveRange(i, c - i + 1); t.Insert(i, new Tok(K.Word, exists ? "1" : "NULL"));
        }
        return t;
    }
    bool ObjectExists(string db, string name)
    {
        var d = P("@db", db?.ToLowerInvariant() ?? MyDbName(curDb) ?? ""); var n = P("@n", name);
        return Convert.ToInt32(Scalar(@"SELECT COUNT(*) FROM (SELECT TABLE_NAME n FROM information_schema.TABLES WHERE TABLE_SCHEMA = @db
            UNION ALL SELECT ROUTINE_NAME FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = @db
            UNION ALL SELECT TRIGGER_NAME FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA = @db) x WHERE n = @n", d, n)) > 0;
    }

    void UseDb(string db, bool report)
    {
        var my2 = MyDbName(db);
        if (my2 != null)
        {
            if (!DbExists(my2)) throw new TdsError(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
            Sql("USE " + Q(my2));
        }
        var old = curDb; curDb = db;
        if (report) { w.EnvChange(1, db, old); w.Message(true, 5701, 0, $"Changed database context to '{db}'."); }
    }

    /// <summary>CREATE/ALTER PROCEDURE, FUNCTION, TRIGGER, VIEW: names normalised, ALTER as DROP and CREATE.</summary>
    void RoutineDdl(List<Tok> toks)
    {
        var t = Translator.Names(toks);
        if (t[0].Is("ALTER"))
        {
            var kind = t.First(x => x.IsAny("PROC", "PROCEDURE", "FUNCTION", "TRIGGER", "VIEW"));
            int ki = t.IndexOf(kind);
            // ALTER of a missing object thus creates it, where SQL Server reports an error.
            Sql($"DROP {(kind.Is("PROC") ? "PROCEDURE" : kind.U)} IF EXISTS {t[ki + 1].T}");
            t[0] = new Tok(K.Word, "CREATE");
        }
        int pi = t.FindIndex(x => x.Is("PROC")); if (pi >= 0 && pi < 3) t[pi] = new Tok(K.Word, "PROCEDURE");
        ForgetProcs();
        Exec(Translator.Render(t));
    }

    /// <summary>SELECT ... INTO ##x and DROP TABLE ##x: a lock held by this session (GET_LOCK).</summary>
    bool GlobalTemp(List<Tok> t)
    {
        Tok name = null; bool create = false;
        if (t[0].Is("SELECT")) { int i = t.FindIndex(x => x.Is("INTO")); if (i > 0 && i + 1 < t.Count) { name = t[i + 1]; create = true; } }
        else if (t[0].Is("DROP") && t.Count > 2 && t[1].Is("TABLE")) name = t[2];
        string n = name == null ? null : name.K == K.Name ? name.Parts[0] : name.T;
        if (n == null || !n.StartsWith("##")) return false;
        string key = n.Length <= 60 ? n : "##" + Convert.ToHexString(MD5.HashData(Encoding.UTF8.GetBytes(n.ToLowerInvariant())));
        // No table is created in this stub, only a lock, unlike SQL Server's global temporary
        // table.
        if (create)
        {
            if (locks.Contains(n) || Convert.ToInt32(Scalar("SELECT GET_LOCK(@n, 0)", P("@n", key.ToLowerInvariant()))) != 1)
                throw new TdsError(2714, $"There is already an object named '{n}' in the database.");
            locks.Add(n);
            w.Done(DoneTok, Wr.DoneMore | (noCount ? 0 : Wr.DoneCount), 0xC3, 1);
        }
        else
        {
            if (!locks.Remove(n)) throw new TdsError(3701, $"Cannot drop the table '{n}', because it does not exist or you do not have permission.");
            Scalar("SELECT RELEASE_LOCK(@n)", P("@n", key.ToLowerInvariant()));
            w.Done(DoneTok, Wr.DoneMore, 0xC6, 0);
        }
        return true;
    }

    /// <summary>EXEC proc args / a bare procedure call: becomes CALL with arguments in declared order.</summary>
    void ProcText(List<Tok> rest)
    {
        var t = Translator.Names(rest);
        if (t.Count == 0) return;
        var nameTok = t[0];
        var parts = nameTok.K == K.Name ? nameTok.Parts : new List<string> { nameTok.T };
        string name = parts[^1], db = parts.Count > 1 ? parts[0] : null;
        var args = new List<(string name, List<Tok> val)>(); var cur = new List<Tok>(); int d = 0;
        foreach (var k in t.Skip(1).Append(new Tok(K.Op, ",")))
        {
            if (k.Is("(")) d++; else if (k.Is(")")) d--;
            if (d == 0 && k.Is(","))
            {
                if (cur.Count > 0 && cur[^1].IsAny("OUTPUT", "OUT")) cur.RemoveAt(cur.Count - 1);
                if (cur.Count > 2 && cur[0].K == K.Var && cur[1].Is("=")) args.Add((cur[0].T, cur.Skip(2).ToList()));
                else if (cur.Count > 0) args.Add((null, cur));
                cur = new List<Tok>();
            }
            else cur.Add(k);
        }
        switch (name.ToLowerInvariant())
        {
            case "sp_attach_db": case "sp_attach_single_file_db":
                string Arg(int pos, params string[] names) =>
                    Unquote(Translator.Render((args.FirstOrDefault(a => a.name != null && names.Any(n => n.Equals(a.name, StringComparison.OrdinalIgnoreCase))).val) ?? (pos < args.Count ? args[pos].val : new List<Tok>())));
                Attach(Arg(0, "@dbname"), Arg(1, "@filename1", "@physname"));
                return;
        }
        var meta = ProcMeta(db, name) ?? throw new TdsError(2812, $"Could not find stored procedure '{name}'.");
        var vals = new List<string>(); var sets = new List<string>();
        var positional = args.Where(a => a.name == null).ToList();
        for (int j = 0; j < meta.Count; j++)
        {
            var a = args.FirstOrDefault(x => x.name != null && x.name.TrimStart('@').Equals(meta[j].Name, StringComparison.OrdinalIgnoreCase));
            var val = a.val ?? (j < positional.Count ? positional[j].val : null);
            string v = val == null || (val.Count == 1 && val[0].Is("DEFAULT")) ? "NULL" : Translator.Render(Rewrite(val));
            if (meta[j].Mode != "IN" && !(val?.Count == 1 && val[0].K == K.Var)) { sets.Add($"@__o{j} = {v}"); v = "@__o" + j; }
            vals.Add(v);
        }
        if (sets.Count > 0) Sql("SET " + string.Join(", ", sets));
        Exec($"CALL {ProcRef(db, name)}({string.Join(", ", vals)})");
    }
}
