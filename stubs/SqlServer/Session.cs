// Stand-in for SQL Server (TDS) over MariaDB: one client session: login, batches, RPC, transactions.
using System.Collections.Concurrent;
using System.Data.Common;
using System.Net.Sockets;
using System.Text;
using MySqlConnector;

namespace SqlServerStandIn;

/// <summary>An error to report to the client as an ERROR token; it ends the current request.</summary>
sealed class TdsError : Exception
{
    public int Number; public byte Class;
    public TdsError(int number, string msg, byte cls = 16) : base(msg) { Number = number; Class = cls; }
}

sealed class RpcParam { public string Name; public byte Status; public TypeInfo T; public object Value; public bool Output => (Status & 1) != 0; }

sealed partial class Session
{
    readonly TcpClient client; readonly Stream net;
    readonly BlockingCollection<(byte type, byte status, byte[] data)> inbox = new();
    MySqlConnection my;
    string user, password, loginDb = "master", curDb = "master";
    int packetSize = 4096;
    bool noCount, inTx; long txId;
    readonly HashSet<string> temps = new(StringComparer.OrdinalIgnoreCase), locks = new(StringComparer.OrdinalIgnoreCase);
    volatile bool attention; int attnAnswered; volatile MySqlCommand running;
    Wr w;
    bool inProc;                      // statements answer DONEINPROC (RPC, sp_executesql)
    HashSet<string> stringVars = new(StringComparer.OrdinalIgnoreCase);

    public Session(TcpClient c) { client = c; net = c.GetStream(); }

    public void Run()
    {
        new Thread(ReadLoop) { IsBackground = true }.Start();
        try
        {
            foreach (var m in inbox.GetConsumingEnumerable())
            {
                if (m.type == 6)
                {
                    if (attnAnswered > 0) { attnAnswered--; continue; }
                    attention = false; w = NewWr(); w.Done(0xFD, Wr.DoneAttn, 0, 0); w.Flush(true); continue;
                }
                w = NewWr();
                try { Dispatch(m.type, m.status, m.data); }
                catch (IOException) { break; }
                catch (SocketException) { break; }
                catch (Exception e) { Console.Error.WriteLine(e); }
                if (m.type == 0x10 && my == null) break;
            }
        }
        finally
        {
            try { my?.Dispose(); } catch { }
            try { client.Close(); } catch { }
        }
    }
    Wr NewWr() => new(net) { PacketSize = packetSize };

    void ReadLoop()
    {
        try
        {
            var hdr = new byte[8];
            var msg = new MemoryStream();
            byte first = 0;
            while (true)
            {
                net.ReadExactly(hdr);
                int len = hdr[2] << 8 | hdr[3];
                var body = new byte[len - 8]; net.ReadExactly(body);
                if (msg.Length == 0) first = hdr[1];
                msg.Write(body);
                if ((hdr[1] & 1) == 0) continue;
                if (hdr[0] == 6) { attention = true; try { running?.Cancel(); } catch { } }
                inbox.Add((hdr[0], first, msg.ToArray()));
                msg.SetLength(0);
            }
        }
        catch { inbox.CompleteAdding(); }
    }

    void Dispatch(byte type, byte status, byte[] data)
    {
        switch (type)
        {
            case 0x12: PreLogin(); return;
            case 0x10: Login(data); return;
        }
        if (my == null) return;
        if ((status & 0x08) != 0 || (status & 0x10) != 0) ResetConnection((status & 0x10) == 0);
        var r = new Rd(data);
        if (type is 1 or 3 or 0x0E && r.B.Length >= 4) r.P = r.I32();   // ALL_HEADERS
        try
        {
            switch (type)
            {
                case 1:
                    inProc = false; stringVars = new(StringComparer.OrdinalIgnoreCase);
                    Batch(Encoding.Unicode.GetString(data, r.P, data.Length - r.P));
                    Final(0xFD, 0);
                    break;
                case 3: Rpc(r); break;
                case 0x0E: Tm(r); break;
                default: Final(0xFD, 0); break;
            }
        }
        catch (Exception e) { ReportError(e); Final((byte)(type == 3 ? 0xFE : 0xFD), Wr.DoneError); }
        if (attention) { attention = false; attnAnswered++; w.Done(0xFD, Wr.DoneAttn, 0, 0); }
        w.Flush(true);
    }
    void Final(byte token, int status) => w.Done(token, status, 0, 0);

    void ReportError(Exception e)
    {
        if (e is AggregateException ae) e = ae.InnerException;
        var (num, msg, cls) = e switch
        {
            TdsError t => (t.Number, t.Message, t.Class),
            MySqlException m => MapError(m),
            _ => (50000, e.Message, (byte)16)
        };
        if (attention) return;
        if (e is not TdsError && e is not MySqlException) Console.Error.WriteLine(e);
        w.Message(false, num, cls, msg);
    }
    static (int, string, byte) MapError(MySqlException m)
    {
        string msg = m.Message;
        // MariaDB error numbers not listed here reach the client unchanged, and the message stays
        // MariaDB's own text, so clients can see numbers and wording SQL Server would not send.
        int n = m.Number switch
        {
            1644 => 50000, 1062 => 2627, 1451 or 1452 or 1216 or 1217 => 547, 1146 => 208, 1054 => 207, 1305 => 2812, 1064 => 102,
            1050 => 2714, 1051 => 3701, 1007 => 1801, 1008 => 3701, 1049 => 911, 1213 => 1205, 1205 => 1222, 1048 => 515, 1317 => 3617, 1045 => 18456,
            _ => m.Number
        };
        if (n == 2627) msg = "Violation of PRIMARY KEY constraint. Cannot insert duplicate key. " + msg;
        if (n == 547) msg = "The statement conflicted with a REFERENCE constraint. " + msg;
        if (n == 208) msg = "Invalid object name. " + msg;
        return (n, msg, (byte)16);
    }

    // ---------------- prelogin and login ----------------
    void PreLogin()
    {
        byte[] ver = { 10, 50, 6, 64, 0, 0 };
        var opts = new (byte tok, byte[] data)[] { (0, ver), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, Array.Empty<byte>()), (4, new byte[] { 0 }) };
        int off = opts.Length * 5 + 1;
        var w2 = NewWr();
        foreach (var (tok, d) in opts) { w2.U8(tok); w2.U8(off >> 8); w2.U8(off); w2.U8(d.Length >> 8); w2.U8(d.Length); off += d.Length; }
        w2.U8(0xFF);
        foreach (var (_, d) in opts) w2.Bytes(d);
        w2.Flush(true);
    }

    void Login(byte[] d)
    {
        var r = new Rd(d);
        int ps = BitConverter.ToInt32(d, 8);
        string Field(int at, bool pw = false)
        {
            int off = BitConverter.ToUInt16(d, at), len = BitConverter.ToUInt16(d, at + 2);
            var b = d.AsSpan(off, len * 2).ToArray();
            if (pw) for (int i = 0; i < b.Length; i++) { int x = b[i] ^ 0xA5; b[i] = (byte)((x << 4 | x >> 4) & 0xFF); }
            return Encoding.Unicode.GetString(b);
        }
        user = Field(40); password = Field(44, true);
        var db = Field(68);
        packetSize = ps <= 0 ? 4096 : Math.Clamp(ps, 512, 32767);
        if (db.Length > 0) loginDb = db;
        try
        {
            my = Open(MyDbName(loginDb));
        }
        catch (MySqlException e)
        {
            my = null;
            var w2 = NewWr();
            if (e.Number == 1049) w2.Message(false, 4060, 11, $"Cannot open database \"{loginDb}\" requested by the login. The login failed.");
            else w2.Message(false, 18456, 14, $"Login failed for user '{user}'.");
            w2.Done(0xFD, Wr.DoneError, 0, 0); w2.Flush(true);
            return;
        }
        curDb = loginDb;
        w = NewWr();
        w.EnvChange(1, curDb, "master");
        w.Message(true, 5701, 0, $"Changed database context to '{curDb}'.");
        // Chinese_PRC_CI_AS first, then the collation without a code page: Mono's client takes a
        // collation change whose code page is 0 as its default encoding (UTF-8), see DefaultCollation.
        w.EnvChangeBytes(7, new byte[] { 0x04, 0x08, 0xD0, 0x00, 0x00 }, Array.Empty<byte>());
        w.EnvChangeBytes(7, TypeInfo.DefaultCollation, Array.Empty<byte>());
        w.EnvChange(2, "us_english", "");
        w.EnvChange(4, packetSize.ToString(), "4096");
        w.LoginAck();
        w.Done(0xFD, 0, 0, 0);
        w.Flush(true);
    }
    static string MyDbName(string db) => db is null || db.Length == 0 || db.Equals("master", StringComparison.OrdinalIgnoreCase) || db.Equals("tempdb", StringComparison.OrdinalIgnoreCase) ? null : db.ToLowerInvariant();

    MySqlConnection Open(string db, string mode = "MSSQL")
    {
        var cs = new MySqlConnectionStringBuilder(Settings.MariaServer)
        {
            UserID = user, Password = password, Database = db ?? "", Pooling = false, AllowUserVariables = true, ConvertZeroDateTime = true,
            GuidFormat = MySqlGuidFormat.None, IgnoreCommandTransaction = true, DefaultCommandTimeout = 0, CharacterSet = "utf8mb4",
            SslMode = MySqlSslMode.None, AllowPublicKeyRetrieval = true, ConnectionTimeout = 15
        };
        var c = new MySqlConnection(cs.ConnectionString);
        c.Open();
        using (var cmd = new MySqlCommand($"SET SESSION sql_mode = '{mode}', SESSION group_concat_max_len = 1048576", c)) cmd.ExecuteNonQuery();
        return c;
    }

    void ResetConnection(bool rollback)
    {
        if (inTx && rollback) { Sql("ROLLBACK"); inTx = false; }
        foreach (var t in temps) Sql($"DROP TEMPORARY TABLE IF EXISTS `{t.Replace("`", "``")}`");
        temps.Clear(); noCount = false;
        if (!curDb.Equals(loginDb, StringComparison.OrdinalIgnoreCase)) UseDb(loginDb, false);
        w.EnvChangeBytes(18, Array.Empty<byte>(), Array.Empty<byte>());
    }

    // ---------------- transactions ----------------
    void Tm(Rd r)
    {
        int req = r.U16();
        switch (req)
        {
            case 5:
                int iso = r.U8();
                string lvl = iso switch { 1 => "READ UNCOMMITTED", 2 => "READ COMMITTED", 3 => "REPEATABLE READ", 4 or 5 => "SERIALIZABLE", _ => null };
                if (lvl != null) Sql("SET TRANSACTION ISOLATION LEVEL " + lvl);
                Sql("START TRANSACTION"); inTx = true; txId++;
                w.EnvChangeBytes(8, BitConverter.GetBytes(txId), Array.Empty<byte>());
                break;
            case 7: case 8:
                Sql(req == 7 ? "COMMIT" : "ROLLBACK"); inTx = false;
                w.EnvChangeBytes((byte)(req == 7 ? 9 : 10), Array.Empty<byte>(), BitConverter.GetBytes(txId));
                break;
            case 0: w.Done(0xFD, 0, 0, 0); return;
        }
        w.Done(0xFD, 0, 0, 0);
    }

    // ---------------- executing MariaDB SQL ----------------
    int Sql(string sql, params MySqlParameter[] ps)
    {
        using var cmd = new MySqlCommand(sql, my); cmd.Parameters.AddRange(ps);
        return cmd.ExecuteNonQuery();
    }
    object Scalar(string sql, params MySqlParameter[] ps)
    {
        using var cmd = new MySqlCommand(sql, my); cmd.Parameters.AddRange(ps);
        return cmd.ExecuteScalar();
    }
    List<object[]> Rows(string sql, params MySqlParameter[] ps)
    {
        using var cmd = new MySqlCommand(sql, my); cmd.Parameters.AddRange(ps);
        using var rd = cmd.ExecuteReader();
        var list = new List<object[]>();
        while (rd.Read()) { var v = new object[rd.FieldCount]; rd.GetValues(v); list.Add(v); }
        return list;
    }
    static MySqlParameter P(string name, object v) => new(name, v ?? DBNull.Value);

    /// <summary>Runs MariaDB SQL, forwards its result sets and ends each statement with a DONE token.</summary>
    void Exec(string sql, IEnumerable<MySqlParameter> ps = null, bool discard = false)
    {
        using var cmd = new MySqlCommand(sql, my);
        if (ps != null) foreach (var p in ps) cmd.Parameters.Add(p);
        running = cmd;
        try
        {
            bool any = false;
            using (var rd = cmd.ExecuteReader())
            {
                do
                {
                    if (rd.FieldCount == 0) continue;
                    if (discard) { while (rd.Read()) { } continue; }
                    any = true; SendResult(rd);
                } while (rd.NextResult());
                int n = rd.RecordsAffected;
                if (!any && !discard) w.Done(DoneTok, Wr.DoneMore | (n >= 0 && !noCount ? Wr.DoneCount : 0), 0xC5, Math.Max(n, 0));
            }
        }
        catch (MySqlException e) when (attention && e.Number == 1317) { throw new TdsError(3617, "cancelled"); }
        finally { running = null; }
    }
    byte DoneTok => inProc ? (byte)0xFF : (byte)0xFD;

    void SendResult(MySqlDataReader rd)
    {
        var schema = rd.GetColumnSchema();
        var cols = schema.Select(c => new Col(c.ColumnName, MapType((MySqlDbColumn)c))).ToList();
        SendRows(cols, RowsOf(rd, cols.Count));
    }
    static IEnumerable<object[]> RowsOf(MySqlDataReader rd, int n)
    {
        while (rd.Read())
        {
            var v = new object[n];
            for (int i = 0; i < n; i++)
            {
                try { v[i] = rd.GetValue(i); }
                catch (Exception) { v[i] = rd.IsDBNull(i) ? DBNull.Value : rd.GetString(i); }
            }
            yield return v;
        }
    }
    void SendRows(List<Col> cols, IEnumerable<object[]> rows)
    {
        w.ColMetadata(cols);
        long count = 0;
        foreach (var v in rows)
        {
            if (attention) break;
            w.Row(cols, v); count++; w.FlushIfBig();
        }
        w.Done(DoneTok, Wr.DoneMore | Wr.DoneCount, 0xC1, count);
    }

    static TypeInfo MapType(MySqlDbColumn c)
    {
        int size = c.ColumnSize ?? 0;
        bool expr = string.IsNullOrEmpty(c.BaseTableName);
        return c.ProviderType switch
        {
            MySqlDbType.Bool => new TypeInfo { Type = TypeInfo.BitN, MaxLen = 1 },
            MySqlDbType.Bit => size == 1 ? new TypeInfo { Type = TypeInfo.BitN, MaxLen = 1 } : TypeInfo.Int(8),
            MySqlDbType.Byte or MySqlDbType.UByte => TypeInfo.Int(1),
            MySqlDbType.Int16 => TypeInfo.Int(2),
            MySqlDbType.UInt16 or MySqlDbType.Int24 or MySqlDbType.UInt24 or MySqlDbType.Int32 or MySqlDbType.Year => TypeInfo.Int(4),
            MySqlDbType.UInt32 => TypeInfo.Int(8),
            MySqlDbType.Int64 => expr ? TypeInfo.Int(4) : TypeInfo.Int(8),
            MySqlDbType.UInt64 => TypeInfo.Dec(20, 0),
            MySqlDbType.Float => new TypeInfo { Type = TypeInfo.FltN, MaxLen = 4 },
            MySqlDbType.Double => new TypeInfo { Type = TypeInfo.FltN, MaxLen = 8 },
            MySqlDbType.Decimal or MySqlDbType.NewDecimal => TypeInfo.Dec(c.NumericPrecision ?? 18, c.NumericScale ?? 0),
            MySqlDbType.DateTime or MySqlDbType.Timestamp or MySqlDbType.Date or MySqlDbType.Newdate or MySqlDbType.Time => new TypeInfo { Type = TypeInfo.DateTimeN, MaxLen = 8 },
            MySqlDbType.TinyText or MySqlDbType.Text or MySqlDbType.MediumText or MySqlDbType.LongText or MySqlDbType.JSON => TypeInfo.NStr(-1),
            MySqlDbType.Binary or MySqlDbType.VarBinary when size > 0 && size <= 8000 => new TypeInfo { Type = TypeInfo.VarBin, MaxLen = size },
            MySqlDbType.Binary or MySqlDbType.VarBinary or MySqlDbType.TinyBlob or MySqlDbType.Blob or MySqlDbType.MediumBlob or MySqlDbType.LongBlob or MySqlDbType.Geometry
                => new TypeInfo { Type = TypeInfo.VarBin, MaxLen = 0xFFFF },
            MySqlDbType.Null => TypeInfo.Int(4),
            _ => TypeInfo.NStr(size),
        };
    }

    // ---------------- RPC ----------------
    void Rpc(Rd r)
    {
        while (r.More)
        {
            int nl = r.U16(); string name = null; int procId = 0;
            if (nl == 0xFFFF) procId = r.U16(); else name = r.Uni(nl);
            r.U16();
            var ps = new List<RpcParam>();
            while (r.More && r.B[r.P] != 0x80 && r.B[r.P] != 0xFF)
            {
                var p = new RpcParam { Name = r.BVarChar(), Status = r.U8() };
                p.T = TypeInfo.Read(r); p.Value = p.T.ReadValue(r); ps.Add(p);
            }
            inProc = true;
            var parts = name == null ? new List<string> { "sp_executesql" } : ProcParts(name);
            string proc = parts[^1].ToLowerInvariant();
            string db = parts.Count > 1 ? parts[0] : null;
            // Every numbered procedure id, not only sp_executesql's, runs as sp_executesql in this
            // stub; SQL Server gives each id its own system procedure.
            if (procId == 10 || proc == "sp_executesql") ExecuteSql(ps);
            else if (proc.StartsWith("sp_procedure_params")) ProcParams(db, ps);
            else CallRpc(db, parts[^1], ps);
            bool more = r.More;
            w.Done(0xFE, more ? Wr.DoneMore : 0, 0, 0);
            if (more) r.U8();
        }
    }
    static List<string> ProcParts(string name)
    {
        var t = Translator.Names(Translator.Lex(name));
        var parts = t.Count > 0 && t[0].K == K.Name ? new List<string>(t[0].Parts) : new List<string> { name };
        parts.RemoveAll(p => p.Equals("sys", StringComparison.OrdinalIgnoreCase) && parts.Count > 1);
        return parts;
    }

    /// <summary>sp_executesql: parameters become session variables, output ones are read back afterwards.</summary>
    void ExecuteSql(List<RpcParam> ps)
    {
        if (ps.Count == 0) return;
        string text = Convert.ToString(ps[0].Value);
        // The @params declaration is skipped here, so parameters are not typed or checked against
        // it as SQL Server does.
        var vars = ps.Skip(1).Where(p => p.Name.Length > 0 && !p.Name.Equals("@params", StringComparison.OrdinalIgnoreCase)).ToList();
        if (vars.Count > 0)
        {
            var mps = vars.Select((p, i) => P("@__p" + i, p.Value)).ToArray();
            Sql("SET " + string.Join(", ", vars.Select((p, i) => $"{VarName(p.Name)} = @__p{i}")), mps);
        }
        stringVars = new(vars.Where(p => p.T.IsString).Select(p => VarName(p.Name)), StringComparer.OrdinalIgnoreCase);
        Batch(text);
        // The return status is always 0 in this stub, whatever the batch returned.
        w.ReturnStatus(0);
        SendOutputs(vars.Where(p => p.Output).ToList(), p => VarName(p.Name));
    }
    static string VarName(string n) => n.StartsWith("@") ? n : "@" + n;
    void SendOutputs(List<RpcParam> outs, Func<RpcParam, string> var)
    {
        if (outs.Count == 0) return;
        var vals = Rows("SELECT " + string.Join(", ", outs.Select(var)))[0];
        for (int i = 0; i < outs.Count; i++) w.ReturnValue(0, outs[i].Name.StartsWith("@") || outs[i].Name.Length == 0 ? outs[i].Name : "@" + outs[i].Name, outs[i].T, vals[i] is DBNull ? null : vals[i]);
    }

    sealed class ProcParam { public string Name, Mode, DataType, Dtd; public long CharLen; public int Prec, Scale; }
    static readonly ConcurrentDictionary<string, List<ProcParam>> procCache = new();
    public static void ForgetProcs() => procCache.Clear();

    /// <summary>Parameters of a MariaDB procedure in declared order (names without the p_ prefix); null when it does not exist.</summary>
    List<ProcParam> ProcMeta(string db, string name)
    {
        db = db?.ToLowerInvariant() ?? Convert.ToString(Scalar("SELECT DATABASE()"));
        string key = db + "." + name.ToLowerInvariant();
        if (procCache.TryGetValue(key, out var c)) return c;
        var rows = Rows(@"SELECT r.ROUTINE_NAME, p.PARAMETER_NAME, p.PARAMETER_MODE, p.DATA_TYPE, p.DTD_IDENTIFIER, p.CHARACTER_MAXIMUM_LENGTH, p.NUMERIC_PRECISION, p.NUMERIC_SCALE
            FROM information_schema.ROUTINES r LEFT JOIN information_schema.PARAMETERS p
              ON p.SPECIFIC_SCHEMA = r.ROUTINE_SCHEMA AND p.SPECIFIC_NAME = r.ROUTINE_NAME AND p.ROUTINE_TYPE = 'PROCEDURE' AND p.ORDINAL_POSITION > 0
            WHERE r.ROUTINE_SCHEMA = @db AND r.ROUTINE_NAME = @n AND r.ROUTINE_TYPE = 'PROCEDURE' ORDER BY p.ORDINAL_POSITION", P("@db", db), P("@n", name));
        if (rows.Count == 0) return null;
        var list = rows.Where(x => x[1] is not DBNull).Select(x => new ProcParam
        {
            Name = x[1].ToString().StartsWith("p_", StringComparison.OrdinalIgnoreCase) ? x[1].ToString()[2..] : x[1].ToString(),
            Mode = x[2].ToString(), DataType = x[3].ToString().ToLowerInvariant(), Dtd = x[4].ToString().ToLowerInvariant(),
            CharLen = x[5] is DBNull ? 0 : Convert.ToInt64(x[5]), Prec = x[6] is DBNull ? 0 : Convert.ToInt32(x[6]), Scale = x[7] is DBNull ? 0 : Convert.ToInt32(x[7])
        }).ToList();
        procCache[key] = list;
        return list;
    }
    static string Q(string id) => "`" + id.Replace("`", "``") + "`";
    string ProcRef(string db, string name) => (db != null ? Q(db.ToLowerInvariant()) + "." : "") + Q(name);

    void CallRpc(string db, string name, List<RpcParam> ps)
    {
        var meta = ProcMeta(db, name) ?? throw new TdsError(2812, $"Could not find stored procedure '{name}'.");
        var args = new List<string>(); var mps = new List<MySqlParameter>(); var sets = new List<string>();
        var outs = new List<(RpcParam p, string var)>();
        var positional = ps.Where(p => p.Name.Length == 0).ToList();
        for (int j = 0; j < meta.Count; j++)
        {
            var m = meta[j];
            var p = ps.FirstOrDefault(x => x.Name.TrimStart('@').TrimEnd().Equals(m.Name, StringComparison.OrdinalIgnoreCase)) ?? (j < positional.Count ? positional[j] : null);
            mps.Add(P("@__p" + j, p?.Value));
            if (m.Mode == "IN") args.Add("@__p" + j);
            else
            {
                sets.Add($"@__o{j} = @__p{j}"); args.Add("@__o" + j);
                if (p != null && p.Output) outs.Add((p, "@__o" + j));
            }
        }
        if (sets.Count > 0) Sql("SET " + string.Join(", ", sets), mps.Select(x => x.Clone()).ToArray());
        Exec($"CALL {ProcRef(db, name)}({string.Join(", ", args)})", mps);
        // The return status is always 0 here, unlike SQL Server, which sends the value the
        // procedure returned.
        w.ReturnStatus(0);
        SendOutputs(outs.Select(o => o.p).ToList(), p => outs.First(o => o.p == p).var);
    }

    /// <summary>Answers sp_procedure_params_100_managed / _managed / _rowset for SqlCommandBuilder.DeriveParameters.</summary>
    void ProcParams(string db, List<RpcParam> ps)
    {
        string name = Convert.ToString(ps.FirstOrDefault(p => p.Name.Equals("@procedure_name", StringComparison.OrdinalIgnoreCase))?.Value ?? "");
        var meta = ProcMeta(db ?? MyDbName(curDb), name);
        TypeInfo S16 = TypeInfo.Int(2), I32 = TypeInfo.Int(4), NS = TypeInfo.NStr(128);
        var cols = new List<Col> {
            new("PARAMETER_NAME", NS), new("ORDINAL_POSITION", S16), new("PARAMETER_TYPE", S16), new("DATA_TYPE", S16), new("MANAGED_DATA_TYPE", S16),
            new("CHARACTER_MAXIMUM_LENGTH", I32), new("NUMERIC_PRECISION", S16), new("NUMERIC_SCALE", S16), new("TYPE_CATALOG_NAME", NS),
            new("TYPE_SCHEMA_NAME", NS), new("TYPE_NAME", NS), new("UDT_CATALOG", NS), new("UDT_SCHEMA", NS), new("UDT_NAME", NS),
            new("XML_SCHEMACOLLECTION_CATALOGNAME", NS), new("XML_SCHEMACOLLECTION_SCHEMANAME", NS), new("XML_SCHEMACOLLECTION_NAME", NS), new("SS_DATETIME_PRECISION", S16) };
        var rows = new List<object[]>();
        if (meta != null)
        {
            rows.Add(Row("@RETURN_VALUE", 0, 4, 3, 8, null, 10, 0, "int"));
            for (int i = 0; i < meta.Count; i++)
            {
                var m = meta[i];
                var (sqlType, ole, tn, len, prec, scale) = m.DataType switch
                {
                    "int" or "mediumint" => (8, 3, "int", 0L, 10, 0),
                    "bigint" => (0, 20, "bigint", 0L, 19, 0),
                    "smallint" => (16, 2, "smallint", 0L, 5, 0),
                    "tinyint" => (20, 17, "tinyint", 0L, 3, 0),
                    "bit" => (2, 11, "bit", 0L, 0, 0),
                    "decimal" => (5, 131, "decimal", 0L, m.Prec, m.Scale),
                    "double" => (6, 5, "float", 0L, 15, 0),
                    "float" => (13, 4, "real", 0L, 7, 0),
                    "char" => (3, 129, "char", m.CharLen, 0, 0),
                    "varchar" => m.CharLen > 8000 ? (22, 200, "varchar", 0L, 0, 0) : (22, 200, "varchar", m.CharLen, 0, 0),
                    "tinytext" or "text" or "mediumtext" or "longtext" => (18, 201, "text", 0L, 0, 0),
                    "datetime" or "timestamp" or "date" => (4, 135, "datetime", 0L, 23, 3),
                    "binary" or "varbinary" => (21, 204, "varbinary", m.CharLen > 8000 ? 0L : m.CharLen, 0, 0),
                    _ when m.DataType.Contains("blob") => (7, 205, "image", 0L, 0, 0),
                    _ => (22, 200, "varchar", 0L, 0, 0)
                };
                rows.Add(Row("@" + m.Name, i + 1, m.Mode == "IN" ? 1 : 2, ole, sqlType, len, prec, scale, tn));
            }
        }
        SendRows(cols, rows);
        w.ReturnStatus(0);
        object[] Row(string n, int ord, int dir, int ole, int mt, long? len, int prec, int scale, string tn) =>
            new object[] { n, ord, dir, ole, mt, len.HasValue ? (object)(int)Math.Min(len.Value, int.MaxValue) : DBNull.Value, prec, scale, null, null, tn, null, null, null, null, null, null, null };
    }
}
