// SQL Server stand-in for this machine: one client connection (login, requests, transactions, replies).
using System.Collections.Concurrent;
using System.Text;
using Npgsql;
using NpgsqlTypes;

namespace TdsServer;

/// <summary>
/// Serves one client connection over the TDS protocol and carries out its work on PostgreSQL. Run
/// reads messages in a loop and dispatches pre-login, login, SQL batches, RPC calls,
/// transaction-manager requests and attention. Any exception other than IOException becomes an
/// error message plus a DONE token, while an IOException ends the session. Login accepts the
/// configured user or a matching row in tds_logins. UseDatabase then opens the PostgreSQL database,
/// creating it only when it is master, and runs the embedded setup script once per database per
/// process. Batch and sp_executesql text is parsed and executed statement by statement, with
/// variables reset per request and replies buffered in _out until Flush.
/// </summary>
class PVal
{
    public NpgsqlDbType Type;
    public object Value;
    public string PgType;   // for casts when assigning
    public PVal(NpgsqlDbType t, object v, string pg = null) { Type = t; Value = v ?? DBNull.Value; PgType = pg; }
}

class TdsError : Exception
{
    public int Number;
    public TdsError(string m, int n = 50000) : base(m) { Number = n; }
}

class ReturnSignal : Exception { }

partial class Session
{
    readonly Stream _net;
    readonly TdsReader _in;
    TdsWriter _out = new TdsWriter();
    int _packetSize = 4096;
    string _loginDb = "master", _db = "master";
    NpgsqlConnection _pg;
    NpgsqlTransaction _tx;
    long _txId;
    bool _fmtOnly, _noBrowse;
    bool _inRpc;
    Dictionary<string, PVal> _vars = new(StringComparer.OrdinalIgnoreCase);
    int _rowCount;
    static readonly ConcurrentDictionary<string, bool> Prepared = new();
    static readonly ConcurrentDictionary<string, TableMeta> Meta = new();
    static long _nextTx = 1;

    public Session(Stream s) { _net = s; _in = new TdsReader(s); }

    public void Run()
    {
        while (_in.ReadMessage(out var type, out var status, out var payload))
        {
            if ((status & 0x08) != 0 && type != 0x12 && type != 0x10) ResetConnection();
            try
            {
                switch (type)
                {
                    case 0x12: PreLogin(); break;
                    case 0x10: Login(payload); break;
                    case 0x01: SqlBatch(payload); break;
                    case 0x03: Rpc(payload); break;
                    case 0x0E: TransactionManager(payload); break;
                    case 0x06: _out.Done(0xFD, 0x20, 0, 0); Flush(); break;   // attention ack
                    default: throw new TdsError("unsupported TDS message type " + type);
                }
            }
            catch (IOException) { throw; }
            catch (Exception e)
            {
                _out = new TdsWriter();
                _out.Message(true, (e as TdsError)?.Number ?? 50000, 16, e.Message);
                _out.Done(0xFD, TdsWriter.DoneError, 0, 0);
                Flush();
            }
        }
        _pg?.Dispose();
    }

    void Flush() => _out.Send(_net, 0x04, _packetSize);

    void ResetConnection()
    {
        if (_tx != null) { try { _tx.Rollback(); } catch { } _tx = null; }
        _fmtOnly = _noBrowse = false;
        _vars.Clear();
        if (!_db.Equals(_loginDb, StringComparison.OrdinalIgnoreCase)) { try { UseDatabase(_loginDb, false); } catch { } }
    }

    // ---------------- handshake ----------------
    void PreLogin()
    {
        var w = _out;
        // options: VERSION(0) ENCRYPTION(1) INSTOPT(2) THREADID(3) MARS(4), terminator
        int hdr = 5 * 5 + 1, off = hdr;
        var opts = new (byte tok, byte[] data)[] {
            (0, new byte[] { 11, 0, 0, 0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, new byte[0]), (4, new byte[] { 0 }) };
        foreach (var (tok, data) in opts) { w.B(tok); w.B((byte)(off >> 8)); w.B((byte)off); w.B((byte)(data.Length >> 8)); w.B((byte)data.Length); off += data.Length; }
        w.B(0xFF);
        foreach (var (_, data) in opts) w.Bytes(data);
        Flush();
    }

    void Login(byte[] p)
    {
        int pkt = BitConverter.ToInt32(p, 8);
        string Str(int pos) { int o = BitConverter.ToUInt16(p, pos), l = BitConverter.ToUInt16(p, pos + 2); return Encoding.Unicode.GetString(p, o, l * 2); }
        string db = Str(68), user = Str(40);
        if (string.IsNullOrEmpty(db)) db = "master";
        // LOGIN7's password: each byte was nibble-swapped, then XORed with 0xA5
        var pw = Encoding.Unicode.GetString(p.Skip(BitConverter.ToUInt16(p, 44)).Take(BitConverter.ToUInt16(p, 46) * 2).Select(b => (byte)((b ^ 0xA5) >> 4 | (b ^ 0xA5) << 4)).ToArray());
        try
        {
            if (!(user.Equals(Program.User, StringComparison.OrdinalIgnoreCase) && pw == Program.Password) && !IsLogin(user, pw))
                throw new TdsError("Login failed for user '" + user + "'.", 18456);
            UseDatabase(db, false);
        }
        catch (Exception e)
        {
            if (e is TdsError { Number: 18456 }) _out.Message(true, 18456, 14, e.Message);
            else _out.Message(true, 4060, 11, "Cannot open database \"" + db + "\" requested by the login. The login failed. " + e.Message);
            _out.Done(0xFD, TdsWriter.DoneError, 0, 0);
            Flush();
            return;
        }
        _loginDb = db;
        if (pkt >= 512 && pkt <= 32767) _packetSize = pkt;
        _out.EnvChange(1, db, "master");
        _out.EnvChangeBin(7, TdsWriter.Collation, new byte[0]);
        _out.EnvChange(4, _packetSize.ToString(), "4096");
        _out.LoginAck();
        _out.Done(0xFD, 0, 0, 0);
        Flush();
    }

    // the logins CREATE LOGIN ... WITH PASSWORD made (Program.Main: tds_logins in the postgres database):
    // the name compared ignoring case, the password as given
    static bool IsLogin(string user, string pw)
    {
        using var c = Open("postgres");
        using var cmd = new NpgsqlCommand("SELECT 1 FROM tds_logins WHERE name = lower($1) AND password = $2", c);
        cmd.Parameters.Add(new NpgsqlParameter { Value = user });
        cmd.Parameters.Add(new NpgsqlParameter { Value = pw });
        return cmd.ExecuteScalar() != null;
    }

    // ---------------- PostgreSQL side ----------------
    public static string PgName(string db)
    {
        db = db.Trim().Trim('[', ']', '"').ToLowerInvariant();
        return db.Length > 63 ? db.Substring(0, 63) : db;
    }

    public static NpgsqlConnection Open(string pgDb)
    {
        var cs = new NpgsqlConnectionStringBuilder(Program.PgBase) { Database = pgDb, Options = "-c DateStyle=ISO,MDY -c client_min_messages=warning" };
        var c = new NpgsqlConnection(cs.ConnectionString);
        c.Open();
        return c;
    }

    static void EnsureDatabase(string pgDb, bool create)
    {
        using var c = Open("postgres");
        using var cmd = new NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = $1", c);
        cmd.Parameters.Add(new NpgsqlParameter { Value = pgDb });
        bool exists = cmd.ExecuteScalar() != null;
        if (!exists)
        {
            if (!create && pgDb != "master") throw new TdsError("Database '" + pgDb + "' does not exist.", 911);
            using var cc = new NpgsqlCommand("CREATE DATABASE " + Rewriter.Ident(pgDb) + " TEMPLATE template0 ENCODING 'UTF8'", c);
            cc.ExecuteNonQuery();
        }
        else if (create) throw new TdsError("Database '" + pgDb + "' already exists. Choose a different database name.", 1801);
    }

    static string _setup;
    static void PrepareDatabase(NpgsqlConnection c, string pgDb)
    {
        if (Prepared.ContainsKey(pgDb)) return;
        lock (Prepared)
        {
            if (Prepared.ContainsKey(pgDb)) return;
            if (_setup == null)
            {
                using var s = typeof(Session).Assembly.GetManifestResourceStream("TdsServer.Setup.sql");
                _setup = new StreamReader(s).ReadToEnd();
            }
            using var cmd = new NpgsqlCommand(_setup, c);
            cmd.ExecuteNonQuery();
            c.ReloadTypes();
            Prepared[pgDb] = true;
        }
    }

    void UseDatabase(string db, bool sendEnv)
    {
        string pgDb = PgName(db);
        EnsureDatabase(pgDb, false);
        var c = Open(pgDb);
        PrepareDatabase(c, pgDb);
        if (_tx != null) { try { _tx.Rollback(); } catch { } _tx = null; }
        _pg?.Dispose();
        _pg = c;
        string old = _db;
        _db = db;
        if (sendEnv) _out.EnvChange(1, db, old);
    }

    // ---------------- requests ----------------
    static int SkipHeaders(byte[] p) => p.Length >= 4 ? BitConverter.ToInt32(p, 0) : 0;

    void SqlBatch(byte[] p)
    {
        int off = SkipHeaders(p);
        string sql = Encoding.Unicode.GetString(p, off, p.Length - off);
        _inRpc = false;
        _vars = new(StringComparer.OrdinalIgnoreCase);
        bool ok = RunBatch(sql);
        _out.Done(0xFD, ok ? 0 : TdsWriter.DoneError, 0, 0);
        Flush();
    }

    /// <summary>Runs a batch; errors are reported as ERROR tokens and stop the batch.</summary>
    bool RunBatch(string sql)
    {
        if (Program.Log) Console.WriteLine("[" + _db + "] " + sql);
        try
        {
            var stmts = new Parser(Lexer.Tree(Lexer.Lex(sql))).All();
            foreach (var s in stmts) Exec(s);
            return true;
        }
        catch (ReturnSignal) { return true; }
        catch (PostgresException e)
        {
            if (Program.Log) Console.WriteLine("  PG error: " + e.MessageText);
            _out.Message(true, PgNumber(e.SqlState), 16, e.MessageText);
            return false;
        }
        catch (TdsError e)
        {
            if (Program.Log) Console.WriteLine("  error: " + e.Message);
            _out.Message(true, e.Number, 16, e.Message);
            return false;
        }
        catch (Exception e) when (e is not IOException)
        {
            if (Program.Log) Console.WriteLine("  error: " + e);
            _out.Message(true, 50000, 16, e.Message);
            return false;
        }
    }

    static int PgNumber(string state) => state switch
    {
        "23505" => 2627, "42P01" => 208, "42703" => 207, "42601" => 102, "23502" => 515, "23503" => 547,
        "42P07" => 2714, "22P02" => 245, "22007" => 241, "22008" => 242, "42883" => 402, _ => 50000
    };

    byte DoneToken => _inRpc ? (byte)0xFF : (byte)0xFD;

    void Rpc(byte[] p)
    {
        int o = SkipHeaders(p);
        int nameLen = BitConverter.ToUInt16(p, o); o += 2;
        string proc; int procId = 0;
        if (nameLen == 0xFFFF) { procId = BitConverter.ToUInt16(p, o); o += 2; proc = null; }
        else { proc = Encoding.Unicode.GetString(p, o, nameLen * 2); o += nameLen * 2; }
        o += 2; // option flags
        var prms = new List<(string name, PVal val, bool output)>();
        while (o < p.Length && p[o] != 0xFF && p[o] != 0x80 && p[o] != 0xFE)
        {
            int nl = p[o++];
            string name = Encoding.Unicode.GetString(p, o, nl * 2); o += nl * 2;
            byte status = p[o++];
            var v = Params.Read(p, ref o);
            prms.Add((name, v, (status & 1) != 0));
        }
        _inRpc = true;
        _vars = new(StringComparer.OrdinalIgnoreCase);
        bool ok;
        if (procId == 10 || (proc != null && proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)))
        {
            string sql = prms.Count > 0 ? prms[0].val.Value as string ?? "" : "";
            string decl = prms.Count > 1 ? prms[1].val.Value as string ?? "" : "";
            var declTypes = Params.ParseDecl(decl);
            for (int i = 2; i < prms.Count; i++)
            {
                var (name, v, _) = prms[i];
                if (declTypes.TryGetValue(name, out var pgt) && v.Type == NpgsqlDbType.Unknown) v.PgType = null;
                _vars[name] = v;
            }
            // SET options made inside sp_executesql last only until it returns, as on SQL Server
            // (the client's key-information request for a parameterised select ends with FMTONLY ON)
            bool fmtOnly = _fmtOnly, noBrowse = _noBrowse;
            ok = RunBatch(sql);
            _fmtOnly = fmtOnly; _noBrowse = noBrowse;
        }
        else
        {
            ok = CallProcedure(proc ?? ("#" + procId), prms.Select(x => (x.name, x.val)).ToList());
        }
        // The return status sent is always zero, whatever the procedure did, unlike SQL Server,
        // which sends the procedure's RETURN value.
        _out.B(0x79); _out.I32(0);
        _out.Done(0xFE, ok ? 0 : TdsWriter.DoneError, 0, 0);
        _inRpc = false;
        Flush();
    }

    void TransactionManager(byte[] p)
    {
        int o = SkipHeaders(p);
        int req = BitConverter.ToUInt16(p, o);
        switch (req)
        {
            case 5: // begin
                {
                    byte iso = p[o + 2];
                    _tx?.Rollback();
                    var level = iso switch { 1 => System.Data.IsolationLevel.ReadUncommitted, 3 => System.Data.IsolationLevel.RepeatableRead, 4 => System.Data.IsolationLevel.Serializable, 5 => System.Data.IsolationLevel.Snapshot, _ => System.Data.IsolationLevel.ReadCommitted };
                    _tx = _pg.BeginTransaction(level);
                    _txId = Interlocked.Increment(ref _nextTx);
                    _out.EnvChangeBin(8, BitConverter.GetBytes(_txId), new byte[0]);
                    break;
                }
            case 7: // commit
            case 8: // rollback
                {
                    if (_tx != null)
                    {
                        if (req == 7) _tx.Commit(); else _tx.Rollback();
                        _tx = null;
                    }
                    _out.EnvChangeBin((byte)(req == 7 ? 9 : 10), new byte[0], BitConverter.GetBytes(_txId));
                    break;
                }
            // A save request is acknowledged without creating a savepoint, unlike SQL Server,
            // which saves a point the transaction can later be rolled back to.
            case 9: // save
                break;
            default: throw new TdsError("unsupported transaction request " + req);
        }
        _out.Done(0xFD, 0, 0, 0);
        Flush();
    }
}
