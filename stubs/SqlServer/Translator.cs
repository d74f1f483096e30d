// Stand-in for SQL Server (TDS) over MariaDB: rule-based rewriting of T-SQL text into MariaDB SQL.
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

enum K { Word, Name, Str, Num, Var, Op, Semi }

sealed class Tok
{
    public K K; public string T; public bool Sp = true;
    public List<string> Parts; public List<bool> Quoted;   // for K.Name
    public Tok(K k, string t, bool sp = true) { K = k; T = t; Sp = sp; }
    public string U => T.ToUpperInvariant();
    public bool Is(string w) => (K == K.Word || K == K.Op) && string.Equals(T, w, StringComparison.OrdinalIgnoreCase);
    public bool IsAny(params string[] ws) => ws.Any(Is);
    public override string ToString() => T;
}

/// <summary>A statement of a T-SQL batch: plain tokens, or IF with its branches, or a BEGIN...END block.</summary>
sealed class Stmt
{
    public List<Tok> Toks = new();
    public List<Tok> Cond; public List<Stmt> Then, Else, Block;
    public bool Raw;   // routine DDL, sent through with names only normalised
    public Tok First => Toks.Count > 0 ? Toks[0] : null;
}

static class Translator
{
    // ---------------- lexer ----------------
    public static List<Tok> Lex(string s)
    {
        var r = new List<Tok>(); int i = 0, n = s.Length; bool sp = false;
        while (i < n)
        {
            char c = s[i];
            if (char.IsWhiteSpace(c)) { sp = true; i++; continue; }
            if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; sp = true; continue; }
            // A block comment ends at the first closing marker, whereas SQL Server lets block
            // comments nest and needs one closing marker for each opening one.
            if (c == '/' && i + 1 < n && s[i + 1] == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? n : e + 2; sp = true; continue; }
            int st = i;
            if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; c = '\''; st = i; }
            if (c == '\'')
            {
                i++;
                while (i < n) { if (s[i] == '\'') { if (i + 1 < n && s[i + 1] == '\'') i += 2; else break; } else i++; }
                i++; r.Add(new Tok(K.Str, s.Substring(st, Math.Min(i, n) - st).Replace("\\", "\\\\"), sp));
            }
            else if (c == '[' || c == '"' || c == '`')
            {
                // Double-quoted text is always read as an identifier, as SQL Server does with
                // QUOTED_IDENTIFIER ON; with that setting OFF, SQL Server reads it as a string
                // literal instead.
                char close = c == '[' ? ']' : c; var sb = new StringBuilder(); i++;
                while (i < n) { if (s[i] == close) { if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; } else break; } else sb.Append(s[i++]); }
                i++;
                r.Add(new Tok(K.Name, sb.ToString(), sp) { Parts = new() { sb.ToString() }, Quoted = new() { true } });
            }
            else if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X')) { i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++; }
                else
                {
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+')) { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                }
                r.Add(new Tok(K.Num, s.Substring(st, i - st), sp));
            }
            else if (char.IsLetter(c) || c == '_' || c == '#' || c == '@' || c > 127)
            {
                i++;
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '@' || s[i] == '$' || (s[i] > 127 && !char.IsWhiteSpace(s[i])))) i++;
                var w = s.Substring(st, i - st);
                r.Add(new Tok(c == '@' ? K.Var : K.Word, w, sp));
            }
            else if (c == ';') { i++; r.Add(new Tok(K.Semi, ";", sp)); }
            else
            {
                string two = i + 1 < n ? s.Substring(i, 2) : "";
                if (two is "<=" or ">=" or "<>" or "!=" or "*=" or "=*" or "||" or ":=" or "!<" or "!>") { i += 2; r.Add(new Tok(K.Op, two, sp)); }
                else { i++; r.Add(new Tok(K.Op, c.ToString(), sp)); }
            }
            sp = false;
        }
        return r;
    }

    /// <summary>Splits text into batches at lines holding only GO.</summary>
    public static List<string> SplitGo(string text) =>
        Regex.Split(text, @"^\s*GO\s*;?\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase).Where(x => x.Trim().Length > 0).ToList();

    // ---------------- statement splitting ----------------
    static readonly HashSet<string> Starts = new(StringComparer.OrdinalIgnoreCase)
    { "SELECT", "INSERT", "UPDATE", "DELETE", "EXEC", "EXECUTE", "CREATE", "DROP", "ALTER", "TRUNCATE", "DECLARE", "SET", "IF", "USE",
      "BACKUP", "RESTORE", "PRINT", "COMMIT", "ROLLBACK", "RETURN", "GRANT", "BEGIN", "ELSE", "END", "WHILE", "CALL", "RAISERROR" };
    static readonly Regex RoutineDdl = new(@"^(CREATE|ALTER)\s+(OR\s+REPLACE\s+)?(DEFINER\s*=\s*\S+\s+)?(PROC|PROCEDURE|FUNCTION|TRIGGER|VIEW)\b", RegexOptions.IgnoreCase);

    public static List<Stmt> Split(List<Tok> toks)
    {
        int i = 0; return ParseList(toks, ref i, false);
    }
    static List<Stmt> ParseList(List<Tok> t, ref int i, bool untilEnd)
    {
        var list = new List<Stmt>();
        while (i < t.Count)
        {
            if (t[i].K == K.Semi) { i++; continue; }
            if (untilEnd && t[i].Is("END")) { i++; break; }
            list.Add(ParseOne(t, ref i));
        }
        return list;
    }
    static Stmt ParseOne(List<Tok> t, ref int i)
    {
        var first = t[i];
        if (first.Is("IF"))
        {
            var s = new Stmt { Cond = new() }; i++;
            int depth = 0;
            while (i < t.Count && !(depth == 0 && s.Cond.Count > 0 && IsStart(t[i], s.Cond, t, i))) { depth += Delta(t[i]); s.Cond.Add(t[i++]); }
            s.Then = Body(t, ref i);
            while (i < t.Count && t[i].K == K.Semi) i++;
            if (i < t.Count && t[i].Is("ELSE")) { i++; s.Else = Body(t, ref i); }
            return s;
        }
        if (first.Is("BEGIN") && !(i + 1 < t.Count && t[i + 1].IsAny("TRAN", "TRANSACTION")))
        {
            i++; return new Stmt { Block = ParseList(t, ref i, true) };
        }
        var st = new Stmt();
        if (first.K == K.Word && (first.Is("CREATE") || first.Is("ALTER")) && RoutineDdl.IsMatch(Render(t.GetRange(i, Math.Min(8, t.Count - i)))))
        {
            st.Raw = true; st.Toks.AddRange(t.Skip(i)); i = t.Count; return st;
        }
        st.Toks.Add(t[i]); int d = Delta(t[i]); i++;
        while (i < t.Count)
        {
            var k = t[i];
            if (k.K == K.Semi && d == 0) { i++; break; }
            if (d == 0 && IsStart(k, st.Toks, t, i)) break;
            d += Delta(k); st.Toks.Add(k); i++;
        }
        return st;
    }
    static List<Stmt> Body(List<Tok> t, ref int i) => i < t.Count ? new List<Stmt> { ParseOne(t, ref i) } : new List<Stmt>();
    static int Delta(Tok k) => k.K == K.Op && k.T == "(" ? 1 : k.K == K.Op && k.T == ")" ? -1 : k.Is("CASE") ? 1 : k.Is("END") ? -1 : 0;
    static bool IsStart(Tok k, List<Tok> cur, List<Tok> all, int idx)
    {
        if (k.K != K.Word || !Starts.Contains(k.T) || cur.Count == 0) return false;
        var prev = cur[^1]; var f = cur[0];
        switch (k.U)
        {
            case "SELECT":
                if (prev.IsAny("UNION", "ALL", "EXCEPT", "INTERSECT", "(", "AS")) return false;
                if (f.Is("INSERT") && !cur.Any(x => x.IsAny("VALUES", "SELECT"))) return false;
                return true;
            case "SET": return !(f.Is("UPDATE") && !cur.Any(x => x.Is("SET"))) && !prev.IsAny("ON", "CASCADE");
            case "INSERT": case "UPDATE": case "DELETE": return !prev.IsAny("ON", "FOR", "AFTER", "OF", ",");
            case "DROP": case "CREATE": return !f.Is("ALTER");
            case "EXEC": case "EXECUTE": return !f.Is("INSERT") || cur.Any(x => x.Is("VALUES") || x.Is("SELECT"));
            case "BEGIN": return !prev.IsAny("THEN", "ELSE");
            default: return true;
        }
    }

    // ---------------- names ----------------
    /// <summary>Joins a.b.c chains into Name tokens, dropping dbo and empty parts.</summary>
    public static List<Tok> Names(List<Tok> t)
    {
        var r = new List<Tok>();
        for (int i = 0; i < t.Count; i++)
        {
            var k = t[i];
            bool ident = k.K == K.Name || (k.K == K.Word && !IsKeyword(k.T));
            bool sys = k.K == K.Word && k.U is "SYSOBJECTS" or "SYSDATABASES" or "SYSFILES" or "SYSALTFILES";
            if (!ident || !(i + 1 < t.Count && t[i + 1].Is(".")) && k.K != K.Name && !k.T.StartsWith("#") && !sys) { r.Add(k); continue; }
            var parts = new List<string>(); var q = new List<bool>(); bool sp = k.Sp;
            parts.Add(k.K == K.Name ? k.Parts[0] : k.T); q.Add(k.K == K.Name);
            while (i + 1 < t.Count && t[i + 1].Is("."))
            {
                i++;
                if (i + 1 < t.Count && (t[i + 1].K == K.Name || t[i + 1].K == K.Word || t[i + 1].Is("*")))
                {
                    var nx = t[++i]; parts.Add(nx.K == K.Name ? nx.Parts[0] : nx.T); q.Add(nx.K == K.Name);
                }
                else { parts.Add(""); q.Add(false); }
            }
            for (int p = parts.Count - 2; p >= 0; p--)
                if (parts[p] == "" || parts[p].Equals("dbo", StringComparison.OrdinalIgnoreCase) || (p == 0 && parts.Count > 1 && parts[p].Equals("tempdb", StringComparison.OrdinalIgnoreCase)))
                { parts.RemoveAt(p); q.RemoveAt(p); }
            r.Add(MakeName(parts, q, sp));
        }
        return r;
    }
    public static Tok MakeName(List<string> parts, List<bool> q, bool sp = true)
    {
        var tok = new Tok(K.Name, "", sp) { Parts = parts, Quoted = q };
        tok.T = string.Join(".", parts.Select((p, j) => p == "*" ? "*" : (q[j] || p.StartsWith("#") || !Regex.IsMatch(p, @"^[A-Za-z_][A-Za-z0-9_$]*$") ? "`" + p.Replace("`", "``") + "`" : p)));
        return tok;
    }
    static readonly HashSet<string> Keywords = new(StringComparer.OrdinalIgnoreCase)
    { "SELECT","FROM","WHERE","AND","OR","NOT","ON","SET","WHEN","THEN","ELSE","END","AS","IN","LIKE","BETWEEN","IS","ORDER","GROUP","BY","HAVING",
      "UNION","ALL","VALUES","INTO","JOIN","INNER","OUTER","CROSS","LEFT","RIGHT","FULL","DISTINCT","TOP","LIMIT","UPDATE","DELETE","INSERT","EXEC","EXECUTE",
      "CALL","IF","RETURN","ASC","DESC","WITH","EXISTS","CASE","NULL","TABLE","CREATE","DROP","ALTER","DECLARE","BEGIN","USE","OUTPUT","OUT","DEFAULT","PERCENT" };
    public static bool IsKeyword(string w) => Keywords.Contains(w);

    // ---------------- rendering ----------------
    public static string Render(IEnumerable<Tok> t)
    {
        var sb = new StringBuilder(); Tok prev = null;
        foreach (var k in t)
        {
            if (prev != null && (k.Sp || NeedsSpace(prev, k))) sb.Append(' ');
            sb.Append(k.T); prev = k;
        }
        return sb.ToString();
    }
    static bool NeedsSpace(Tok a, Tok b) => (a.K is K.Word or K.Name or K.Num or K.Var or K.Str) && (b.K is K.Word or K.Name or K.Num or K.Var or K.Str);

    // ---------------- rewriting ----------------
    static Tok W(string s) => new(K.Word, s);
    static Tok O(string s, bool sp = false) => new(K.Op, s, sp);
    static bool Open(Tok k) => k.K == K.Op && k.T == "(";
    static bool Close(Tok k) => k.K == K.Op && k.T == ")";
    /// <summary>Index of the parenthesis closing the one at open.</summary>
    public static int Match(List<Tok> t, int open)
    {
        int d = 0;
        for (int i = open; i < t.Count; i++) { if (Open(t[i])) d++; else if (Close(t[i]) && --d == 0) return i; }
        return t.Count - 1;
    }
    static bool Call(List<Tok> t, int i, string name) => t[i].Is(name) && i + 1 < t.Count && Open(t[i + 1]);
    static List<int> Commas(List<Tok> t, int open, int close)
    {
        var r = new List<int>(); int d = 0;
        for (int i = open + 1; i < close; i++) { if (Open(t[i]) || t[i].Is("CASE")) d++; else if (Close(t[i]) || t[i].Is("END")) d--; else if (d == 0 && t[i].Is(",")) r.Add(i); }
        return r;
    }

    /// <summary>Rewrites one plain statement. sysName maps system table names to derived tables;
    /// stringVars names the variables that hold strings (for + concatenation).</summary>
    public static List<Tok> Rewrite(List<Tok> toks, Func<Tok, string> sysName, ISet<string> stringVars)
    {
        var t = Names(toks);
        for (int i = 0; i < t.Count; i++)
        {
            var k = t[i];
            if (k.K == K.Name && sysName != null)
            {
                var rep = sysName(k);
                if (rep != null)
                {
                    bool alias = i + 1 < t.Count && (t[i + 1].Is("AS") || (t[i + 1].K is K.Word or K.Name && !IsKeyword(t[i + 1].T)));
                    t[i] = new Tok(K.Word, rep + (alias ? "" : " AS " + k.Parts[^1]), k.Sp);
                }
            }
        }
        IntDiv(t);
        for (int i = 0; i < t.Count; i++)
        {
            if (Call(t, i, "ISNULL")) t[i] = W("IFNULL");
            else if (Call(t, i, "NEWID")) t[i] = W("UUID");
            else if (Call(t, i, "LEN"))
            {
                int c = Match(t, i + 1); t.Insert(c, O(")"));
                t[i] = W("CHAR_LENGTH"); t.Insert(i + 2, W("RTRIM")); t.Insert(i + 3, O("("));
            }
            else if (Call(t, i, "CONVERT"))
            {
                int c = Match(t, i + 1); var cm = Commas(t, i + 1, c);
                if (cm.Count == 0) continue;
                var type = t.GetRange(i + 2, cm[0] - i - 2);
                // Only the type and the expression are kept, so a third style argument is dropped,
                // while SQL Server uses that style to choose the date or number format of the
                // result.
                int exEnd = cm.Count > 1 ? cm[1] : c;
                var ex = t.GetRange(cm[0] + 1, exEnd - cm[0] - 1);
                var repl = new List<Tok> { W("CAST"), O("(") }; repl.AddRange(ex); repl.Add(W("AS")); repl.AddRange(type); repl.Add(O(")"));
                t.RemoveRange(i, c - i + 1); t.InsertRange(i, repl);
            }
        }
        for (int i = 0; i < t.Count; i++)
            if (Call(t, i, "CAST"))
            {
                int c = Match(t, i + 1), d = 0, asAt = -1;
                for (int j = i + 2; j < c; j++) { if (Open(t[j])) d++; else if (Close(t[j])) d--; else if (d == 0 && t[j].Is("AS")) asAt = j; }
                if (asAt < 0) continue;
                if (c == asAt + 2 && t[asAt + 1].Is("BIT")) { t[i] = W("tds.tobit"); t.RemoveRange(asAt, 2); continue; }
                var mapped = CastType(t.GetRange(asAt + 1, c - asAt - 1));
                t.RemoveRange(asAt + 1, c - asAt - 1); t.InsertRange(asAt + 1, mapped);
            }
        Top(t);
        SelectLists(t);
        Concat(t, 0, t.Count, stringVars);
        return StatementRules(t);
    }

    static bool IsTemp(Tok k) => k.K == K.Name && k.Parts[^1].StartsWith("#");
    static int Find(List<Tok> t, int from, int to, params string[] words)
    {
        int d = 0;
        for (int i = from; i < to; i++)
        {
            if (Open(t[i]) || t[i].Is("CASE")) d++; else if (Close(t[i]) || t[i].Is("END")) d--;
            else if (d == 0 && t[i].IsAny(words)) return i;
        }
        return -1;
    }
    static List<List<Tok>> SplitCommas(List<Tok> t)
    {
        var r = new List<List<Tok>> { new() }; int d = 0;
        foreach (var k in t)
        {
            if (Open(k) || k.Is("CASE")) d++; else if (Close(k) || k.Is("END")) d--;
            if (d == 0 && k.Is(",")) r.Add(new()); else r[^1].Add(k);
        }
        return r;
    }
    static List<Tok> JoinCommas(IEnumerable<List<Tok>> items)
    {
        var r = new List<Tok>();
        foreach (var it in items) { if (r.Count > 0) r.Add(O(",")); r.AddRange(it); }
        return r;
    }

    /// <summary>Statement-level rules: DELETE without FROM, UPDATE ... FROM, SELECT INTO, #temp DDL, *= joins.</summary>
    static List<Tok> StatementRules(List<Tok> t)
    {
        if (t.Count < 2) return t;
        var f = t[0];
        if (f.Is("DELETE") && !t[1].Is("FROM") && !(t.Count > 2 && t[2].Is("FROM"))) t.Insert(1, W("FROM"));
        if (f.Is("UPDATE"))
        {
            int s = Find(t, 1, t.Count, "SET"), fr = s < 0 ? -1 : Find(t, s + 1, t.Count, "FROM");
            if (fr > 0)
            {
                int wh = Find(t, fr + 1, t.Count, "WHERE"); if (wh < 0) wh = t.Count;
                var target = t[1]; var from = t.GetRange(fr + 1, wh - fr - 1);
                string tn = target.K == K.Name ? target.Parts[^1] : target.T;
                bool inFrom = from.Any(x => (x.K == K.Name && x.Parts[^1].Equals(tn, StringComparison.OrdinalIgnoreCase)) || x.T.Equals(tn, StringComparison.OrdinalIgnoreCase));
                var items = SplitCommas(t.GetRange(s + 1, fr - s - 1));
                foreach (var it in items)
                    if (it.Count > 1 && it[1].Is("=") && (it[0].K == K.Name && it[0].Parts.Count == 1 || it[0].K == K.Word && !IsKeyword(it[0].T)))
                        it[0] = MakeName(new() { tn, it[0].Parts?[0] ?? it[0].T }, new() { false, it[0].Quoted?[0] ?? false }, it[0].Sp);
                var r = new List<Tok> { f };
                if (!inFrom) { r.Add(target); r.Add(O(",")); }
                r.AddRange(from); r.Add(W("SET")); r.AddRange(JoinCommas(items)); r.AddRange(t.Skip(wh));
                t = r;
            }
        }
        if (f.Is("SELECT"))
        {
            int fr = Find(t, 1, t.Count, "FROM"), into = Find(t, 1, fr < 0 ? t.Count : fr, "INTO");
            if (into > 0 && into + 1 < t.Count && t[into + 1].K == K.Name)
            {
                var name = t[into + 1]; t.RemoveRange(into, 2);
                t.InsertRange(0, new[] { W("CREATE"), W(IsTemp(name) ? "TEMPORARY TABLE" : "TABLE"), name, W("AS") });
            }
            // SQL Server makes a UNION distinct by sorting on the ORDER BY columns and then on the other columns of the
            // select list, so rows equal on the ORDER BY come out in the order of those columns.
            int un = Find(t, 1, t.Count, "UNION"), ob = un < 0 ? -1 : Find(t, un, t.Count, "ORDER");
            if (into < 0 && ob > 0 && !t[un + 1].Is("ALL") && fr > 0 && fr < un)
            {
                int end = Find(t, ob, t.Count, "LIMIT"); if (end < 0) end = t.Count;
                int n = SplitCommas(t.GetRange(1, fr - 1)).Count;
                for (int c = 1; c <= n; c++) { t.Insert(end++, O(",")); t.Insert(end++, new Tok(K.Num, c.ToString())); }
            }
        }
        if (f.Is("CREATE") && t[1].Is("TABLE") && t.Count > 2 && IsTemp(t[2])) t[1] = W("TEMPORARY TABLE");
        if (f.Is("DROP") && t[1].Is("TABLE") && t.Count > 2 && IsTemp(t[2])) t[1] = W("TEMPORARY TABLE");
        if (t.Any(x => x.Is("*=") || x.Is("=*"))) t = OldJoins(t);
        return t;
    }

    /// <summary>FROM a, b WHERE a.x *= b.y becomes FROM (a) LEFT JOIN b ON a.x = b.y.</summary>
    static List<Tok> OldJoins(List<Tok> t)
    {
        int fr = Find(t, 0, t.Count, "FROM"), wh = fr < 0 ? -1 : Find(t, fr + 1, t.Count, "WHERE");
        if (wh < 0) return t;
        int end = Find(t, wh + 1, t.Count, "GROUP", "ORDER", "HAVING", "UNION"); if (end < 0) end = t.Count;
        var where = t.GetRange(wh + 1, end - wh - 1).Cast<Tok>().ToList();
        var from = SplitCommas(t.GetRange(fr + 1, wh - fr - 1));
        var joins = new List<(List<Tok> item, List<Tok> on)>();
        for (int k = 1; k + 1 < where.Count; k++)
        {
            if (!(where[k].Is("*=") || where[k].Is("=*"))) continue;
            var opt = where[k].T == "*=" ? where[k + 1] : where[k - 1];
            string q = opt.K == K.Name && opt.Parts.Count > 1 ? opt.Parts[^2] : null;
            var item = from.FirstOrDefault(it => it.Count > 0 && (it[^1].K == K.Name && it[^1].Parts[^1].Equals(q, StringComparison.OrdinalIgnoreCase) || it[^1].T.Equals(q, StringComparison.OrdinalIgnoreCase)));
            if (item == null) continue;
            var cond = new List<Tok> { where[k - 1], O("=", true), where[k + 1] };
            var j = joins.FirstOrDefault(x => x.item == item);
            if (j.item == null) { joins.Add((item, cond)); from.Remove(item); } else { j.on.Add(W("AND")); j.on.AddRange(cond); }
            int a = k - 1, b = k + 1;
            if (b + 1 < where.Count && where[b + 1].Is("AND")) b++; else if (a > 0 && where[a - 1].Is("AND")) a--;
            where.RemoveRange(a, b - a + 1); k = a;
        }
        var r = t.Take(fr + 1).ToList();
        r.Add(O("(", true)); r.AddRange(JoinCommas(from)); r.Add(O(")"));
        foreach (var (item, on) in joins) { r.Add(W("LEFT JOIN")); r.AddRange(item); r.Add(W("ON")); r.AddRange(on); }
        if (where.Count > 0) { r.Add(W("WHERE")); r.AddRange(where); }
        r.AddRange(t.Skip(end));
        return r;
    }

    static List<Tok> CastType(List<Tok> ty)
    {
        string n = ty.Count > 0 ? ty[0].U : "";
        var args = ty.Where(x => x.K == K.Num).Select(x => x.T).ToList();
        // FLOAT and REAL both become DOUBLE, though SQL Server's real is a four-byte float;
        // SMALLDATETIME becomes plain DATETIME, without the rounding to the minute that SQL Server
        // applies to smalldatetime.
        string s = n switch
        {
            "VARCHAR" or "NVARCHAR" or "CHAR" or "NCHAR" or "TEXT" or "NTEXT" or "SYSNAME" => args.Count > 0 ? $"CHAR({args[0]})" : "CHAR",
            "INT" or "INTEGER" or "SMALLINT" or "TINYINT" or "BIGINT" => "SIGNED",
            "DECIMAL" or "NUMERIC" => args.Count >= 2 ? $"DECIMAL({args[0]},{args[1]})" : args.Count == 1 ? $"DECIMAL({args[0]},0)" : "DECIMAL(18,0)",
            "MONEY" or "SMALLMONEY" => "DECIMAL(19,4)",
            "FLOAT" or "REAL" => "DOUBLE",
            "DATETIME" or "SMALLDATETIME" or "DATETIME2" => "DATETIME",
            "DATE" => "DATE",
            "BIT" => "BIT",
            "VARBINARY" or "BINARY" or "IMAGE" => "BINARY",
            _ => null
        };
        return s == null ? ty : new List<Tok> { new(K.Word, s, true) };
    }

    /// <summary>LEN(x)/n and integer/integer become DIV (T-SQL integer division).</summary>
    static void IntDiv(List<Tok> t)
    {
        for (int i = 1; i + 1 < t.Count; i++)
        {
            // Integer division is chosen only when the divisor is an integer literal and the
            // dividend is an integer literal or a LEN or COUNT call; SQL Server truncates any int
            // by int division, for example of two integer columns, which stays true division here.
            if (!t[i].Is("/") || t[i + 1].K != K.Num || t[i + 1].T.Contains('.')) continue;
            bool intLeft = t[i - 1].K == K.Num && !t[i - 1].T.Contains('.');
            if (Close(t[i - 1]))
            {
                int d = 0;
                for (int j = i - 1; j >= 0; j--) { if (Close(t[j])) d++; else if (Open(t[j]) && --d == 0) { intLeft = j > 0 && t[j - 1].IsAny("LEN", "COUNT"); break; } }
            }
            if (intLeft) t[i] = new Tok(K.Word, "DIV", true);
        }
    }

    /// <summary>SELECT TOP n ... becomes SELECT ... LIMIT n.</summary>
    static void Top(List<Tok> t)
    {
        for (int i = 1; i < t.Count - 1; i++)
        {
            if (!t[i].Is("TOP") || !t[i - 1].IsAny("SELECT", "DISTINCT")) continue;
            int ni = i + 1; string n;
            if (Open(t[ni])) { n = t[ni + 1].T; t.RemoveRange(i, 4); } else { n = t[ni].T; t.RemoveRange(i, 2); }
            // TOP n PERCENT is turned into LIMIT n, so it yields n rows rather than n percent of
            // the rows as in SQL Server.
            if (i < t.Count && t[i].Is("PERCENT")) t.RemoveAt(i);
            int d = 0, end = t.Count;
            for (int j = i; j < t.Count; j++)
            {
                if (Open(t[j])) d++;
                else if (Close(t[j])) { if (d == 0) { end = j; break; } d--; }
                else if (d == 0 && t[j].IsAny("UNION", "EXCEPT", "INTERSECT")) { end = j; break; }
            }
            t.Insert(end, W("LIMIT")); t.Insert(end + 1, new Tok(K.Num, n));
        }
    }

    /// <summary>In select lists: alias = expr becomes expr AS alias; @v = expr becomes @v := expr.</summary>
    static void SelectLists(List<Tok> t)
    {
        for (int s = 0; s < t.Count; s++)
        {
            if (!t[s].Is("SELECT")) continue;
            int d = 0, itemStart = s + 1;
            if (itemStart < t.Count && t[itemStart].Is("DISTINCT")) itemStart++;
            for (int j = itemStart; j <= t.Count; j++)
            {
                bool end = j == t.Count || (d == 0 && (t[j].IsAny("FROM", "INTO", "WHERE", "UNION", "ORDER", "GROUP", "LIMIT") || Close(t[j]) || t[j].K == K.Semi));
                if (j < t.Count && !end) { if (Open(t[j]) || t[j].Is("CASE")) d++; else if (Close(t[j]) || t[j].Is("END")) d--; }
                if (end || (d == 0 && t[j].Is(",")))
                {
                    if (j - itemStart >= 3 && t[itemStart + 1].Is("="))
                    {
                        var a = t[itemStart];
                        if (a.K == K.Var) t[itemStart + 1] = O(":=", true);
                        else if (a.K is K.Word or K.Name)
                        {
                            t.Insert(j, W("AS")); t.Insert(j + 1, a);
                            t.RemoveRange(itemStart, 2); j += 0;
                        }
                    }
                    if (end) break;
                    itemStart = j + 1;
                }
            }
        }
    }

    static readonly HashSet<string> StrFuncs = new(StringComparer.OrdinalIgnoreCase)
    { "LEFT", "RIGHT", "SUBSTRING", "LTRIM", "RTRIM", "UPPER", "LOWER", "REPLACE", "CONCAT", "SPACE", "REPEAT", "CHAR", "NCHAR", "TRIM" };
    static readonly HashSet<string> Bounds = new(StringComparer.OrdinalIgnoreCase)
    { "SELECT","FROM","WHERE","AND","OR","NOT","ON","SET","WHEN","THEN","ELSE","AS","IN","LIKE","BETWEEN","IS","ORDER","GROUP","BY","HAVING","UNION",
      "ALL","VALUES","INTO","JOIN","INNER","OUTER","CROSS","DISTINCT","LIMIT","UPDATE","DELETE","INSERT","CALL","IF","RETURN","ASC","DESC","EXISTS","DIV" };
    static bool IsBound(List<Tok> t, int i)
    {
        var k = t[i];
        if (k.K == K.Semi) return true;
        if (k.K == K.Op) return k.T is "," or "=" or "<" or ">" or "<=" or ">=" or "<>" or "!=" or "*=" or "=*" or ":=" or "!<" or "!>";
        return k.K == K.Word && Bounds.Contains(k.T) && !(i + 1 < t.Count && Open(t[i + 1]) && k.IsAny("LEFT", "RIGHT", "IF", "INSERT", "REPLACE"));
    }
    /// <summary>String + chains (a literal or string function among the operands) become CONCAT(...).</summary>
    static void Concat(List<Tok> t, int from, int to, ISet<string> stringVars)
    {
        // inner regions first
        for (int i = from; i < to; i++)
        {
            if (Open(t[i])) { int c = Match(t, i); int before = t.Count; Concat(t, i + 1, c, stringVars); to += t.Count - before; i = Match(t, i); }
            else if (t[i].Is("CASE"))
            {
                int d = 0, e = i;
                for (int j = i; j < to; j++) { if (t[j].Is("CASE")) d++; else if (t[j].Is("END") && --d == 0) { e = j; break; } }
                int before = t.Count; Concat(t, i + 1, e, stringVars); int delta = t.Count - before; to += delta; i = e + delta;
            }
        }
        int runStart = from;
        for (int i = from; i <= to; i++)
        {
            if (i < to && Open(t[i])) { i = Match(t, i); continue; }
            if (i < to && t[i].Is("CASE")) { int d = 0; for (int j = i; j < to; j++) { if (t[j].Is("CASE")) d++; else if (t[j].Is("END") && --d == 0) { i = j; break; } } continue; }
            if (i == to || IsBound(t, i))
            {
                int added = ConcatRun(t, runStart, i, stringVars);
                i += added; to += added; runStart = i + 1;
            }
        }
    }
    static int ConcatRun(List<Tok> t, int a, int b, ISet<string> stringVars)
    {
        var plus = new List<int>();
        for (int i = a; i < b; i++)
        {
            if (Open(t[i])) { i = Match(t, i); continue; }
            if (t[i].Is("CASE")) { int d = 0; for (int j = i; j < b; j++) { if (t[j].Is("CASE")) d++; else if (t[j].Is("END") && --d == 0) { i = j; break; } } continue; }
            if (t[i].Is("+") && i > a) plus.Add(i);
        }
        if (plus.Count == 0) return 0;
        var bounds = new List<int> { a - 1 }; bounds.AddRange(plus); bounds.Add(b);
        bool str = false;
        for (int p = 0; p + 1 < bounds.Count && !str; p++)
        {
            int s = bounds[p] + 1, e = bounds[p + 1];
            if (e - s < 1) continue;
            var f = t[s];
            if (f.K == K.Str && e - s == 1) str = true;
            else if (f.K == K.Word && StrFuncs.Contains(f.T) && s + 1 < e && Open(t[s + 1]) && Match(t, s + 1) == e - 1) str = true;
            else if (f.Is("CAST") && s + 1 < e && Open(t[s + 1]) && Match(t, s + 1) == e - 1 && t[e - 2].U.StartsWith("CHAR")) str = true;
            else if (f.K == K.Var && e - s == 1 && stringVars != null && stringVars.Contains(f.T)) str = true;
            else if (f.Is("CASE") && t.GetRange(s, e - s).Any(x => x.K == K.Str)) str = true;
        }
        // When no operand is a literal, a string function, a CHAR cast, a known string variable or
        // a CASE holding a literal, + stays arithmetic; SQL Server concatenates any two string
        // operands, such as two varchar columns, which MariaDB adds as numbers.
        if (!str) return 0;
        foreach (var p in plus) t[p] = O(",");
        t.Insert(b, O(")")); t.Insert(a, O("(")); t.Insert(a, new Tok(K.Word, "CONCAT", t[a + 1].Sp));
        return 3;
    }
}
