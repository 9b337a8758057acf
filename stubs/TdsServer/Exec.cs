// SQL Server stand-in for this machine: runs parsed T-SQL statements on PostgreSQL and writes the results.
using Npgsql;
using NpgsqlTypes;

namespace TdsServer;

/// <summary>
/// Catalogue description of one PostgreSQL table, built by GetMeta. Cols is keyed by attribute
/// number and holds the column name in the letter case the client sees, the declared T-SQL type
/// text, and the primary-key, identity and not-null flags.
/// </summary>
class TableMeta
{
    public string Name;
    public Dictionary<int, (string col, string decl, bool key, bool ident, bool notNull)> Cols = new();
}

/// <summary>
/// One PostgreSQL result, held wholly in memory; the column lists run in parallel by ordinal.
/// Affected stays -1 until QueryOnce reads RecordsAffected, and HasColumns tells an empty row set
/// apart from a statement that returned none.
/// </summary>
class Result
{
    public List<string> Names = new();
    public List<Type> Types = new();
    public List<uint> TableOids = new();
    public List<int> AttNums = new();
    public List<int?> Scales = new();
    public List<string> PgTypes = new();
    public List<object[]> Rows = new();
    public int Affected = -1;
    public bool HasColumns;
}

partial class Session
{
    /// <summary>
    /// Walks the statement tree: a block runs its body in order, IF and WHILE ask PostgreSQL
    /// through Cond, and each leaf's tokens go to Simple.
    /// </summary>
    void Exec(Stmt s)
    {
        switch (s)
        {
            case BlockStmt b: foreach (var x in b.Body) Exec(x); return;
            case IfStmt i:
                if (Cond(i.Cond)) Exec(i.Then); else if (i.Else != null) Exec(i.Else);
                return;
            case WhileStmt w:
                // The condition is asked again before each pass; after a little over a million
                // passes a TdsError ends the loop, so a condition that never turns false cannot
                // hang the session.
                for (int guard = 0; Cond(w.Cond); guard++)
                {
                    if (guard > 1000000) throw new TdsError("WHILE loop ran too long");
                    Exec(w.Body);
                }
                return;
            case SimpleStmt ss: Simple(ss.T); return;
        }
    }

    /// <summary>
    /// The CASE wrapper makes PostgreSQL return a single 1 or 0, so a NULL condition counts as
    /// false, and so does a result with no row.
    /// </summary>
    bool Cond(List<Tok> cond)
    {
        var r = Query("SELECT CASE WHEN " + Rewrite(cond, out var ps) + " THEN 1 ELSE 0 END", ps);
        return r.Rows.Count > 0 && Convert.ToInt32(r.Rows[0][0]) == 1;
    }

    string Rewrite(List<Tok> t, out List<PVal> ps, Rewriter rw = null)
    {
        var list = new List<PVal>();
        var idx = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        rw ??= new Rewriter();
        rw.VarRef = v =>
        {
            if (!idx.TryGetValue(v, out int n))
            {
                PVal val;
                // @@rowcount is the count Send last recorded, @@error is always 0, and @@trancount
                // is 0 or 1 because at most one transaction is open. Any other name must be in
                // _vars, else error 137.
                if (v.Equals("@@rowcount", StringComparison.OrdinalIgnoreCase)) val = new PVal(NpgsqlDbType.Integer, _rowCount);
                else if (v.Equals("@@error", StringComparison.OrdinalIgnoreCase)) val = new PVal(NpgsqlDbType.Integer, 0);
                else if (v.Equals("@@trancount", StringComparison.OrdinalIgnoreCase)) val = new PVal(NpgsqlDbType.Integer, _tx != null ? 1 : 0);
                else if (!_vars.TryGetValue(v, out val)) throw new TdsError("Must declare the scalar variable \"" + v + "\".", 137);
                // n is the 1-based position in list, so it matches the $n placeholder.
                list.Add(val); n = list.Count; idx[v] = n;
            }
            return "$" + n;
        };
        // Lets the Rewriter learn the column names and PostgreSQL types of a subquery by running
        // it with LIMIT 0 and the parameters gathered so far; if PostgreSQL rejects the subquery
        // the answer is null, not an error.
        rw.TypesOf = q =>
        {
            try { var r = Query("SELECT * FROM (" + q + ") tds_d LIMIT 0", list); return r.Names.Select((n, k) => (n, r.PgTypes[k])).ToList(); }
            catch (PostgresException) { return null; }
        };
        string sql = rw.Statement(t);
        ps = list;
        return sql;
    }

    /// <summary>
    /// System procedures that CallProcedure reports as successful without doing anything.
    /// </summary>
    static readonly HashSet<string> NoOps = new(StringComparer.OrdinalIgnoreCase)
    {
        "sp_addrolemember", "sp_grantdbaccess", "sp_addlogin", "sp_adduser", "sp_defaultdb", "sp_droplogin", "sp_dropuser",
        "sp_change_users_login", "sp_addsrvrolemember", "sp_password", "sp_configure", "sp_droprolemember", "sp_revokedbaccess"
    };

    /// <summary>
    /// Runs one leaf statement. Keyword statements are handled here directly; anything else is
    /// rewritten, sent to PostgreSQL with a retry for two kinds of error, and its result is written
    /// to the client by Send.
    /// </summary>
    void Simple(List<Tok> t)
    {
        if (t.Count == 0) return;
        var w = t[0];
        string w0 = w.K == TK.Word ? w.T.ToUpperInvariant() : "";
        string w1 = t.Count > 1 && t[1].K == TK.Word ? t[1].T.ToUpperInvariant() : "";
        switch (w0)
        {
            case "SET":
                // SET followed by a variable assigns it; any other SET is a session option.
                if (t.Count > 1 && t[1].K == TK.Var) { SetVar(t); return; }
                SetOption(t); return;
            case "DECLARE": Declare(t); return;
            case "PRINT": return;
            // ReturnSignal unwinds to RunNested or CallProcedure, which catch it, ending the
            // current batch or procedure body.
            case "RETURN": throw new ReturnSignal();
            case "USE": UseDatabase(t[1].T, true); return;
            case "GRANT": case "DENY": case "REVOKE": DoneOnly(); return;
            case "BEGIN":
                // A BEGIN while a transaction is open does nothing, so transactions do not nest,
                // and the first COMMIT or ROLLBACK ends the one transaction.
                if (_tx == null) { _tx = _pg.BeginTransaction(); }
                return;
            case "COMMIT": if (_tx != null) { _tx.Commit(); _tx = null; } return;
            case "ROLLBACK": if (_tx != null) { _tx.Rollback(); _tx = null; } return;
            case "EXEC": case "EXECUTE": ExecStmt(t); return;
        }
        // a batch that is only a procedure's name runs the procedure, as EXEC does
        if (t.Count == 1 && w.K is TK.Word or TK.QIdent) { ExecStmt(new List<Tok> { new Tok(TK.Word, "EXEC"), w }); return; }
        // Index two past PASSWORD, skipping the '=': for "CREATE LOGIN x WITH PASSWORD = 'p'" it
        // lands on 'p'. Without PASSWORD, FindIndex gives -1, pw becomes 1, and the pw > 1 test
        // rejects it.
        int pw = t.FindIndex(x => x.Is("PASSWORD")) + 2;
        if (w0 == "CREATE" && w1 == "LOGIN" && pw > 1 && pw < t.Count && t[pw].K == TK.Str) { CreateLogin(t[2].T, t[pw].T); return; }
        // Other principal and schema statements are only acknowledged.
        if ((w0 == "CREATE" || w0 == "ALTER" || w0 == "DROP") && (w1 is "LOGIN" or "USER" or "ROLE" or "SCHEMA")) { DoneOnly(); return; }
        if (w0 == "CREATE" && w1 == "DATABASE") { CreateDatabase(t); return; }
        if (w0 == "DROP" && w1 == "DATABASE")
        {
            // The drop runs on the postgres database because PostgreSQL cannot drop the database a
            // connection is using; WITH (FORCE) ends the other connections to it.
            using var c = Open("postgres");
            new NpgsqlCommand("DROP DATABASE IF EXISTS " + Rewriter.Ident(PgName(t[2].T)) + " WITH (FORCE)", c).ExecuteNonQuery();
            Prepared.TryRemove(PgName(t[2].T), out _);
            DoneOnly(); return;
        }
        if (w0 == "CREATE" && (w1 == "PROCEDURE" || w1 == "PROC")) { CreateProcedure(t); return; }
        if (w0 == "SELECT" && IsAssignSelect(t)) { SelectAssign(t); return; }
        // Under SET FMTONLY ON only SELECTs go on; any other statement is skipped without even a
        // DONE token.
        if (_fmtOnly && w0 != "SELECT") return;

        var rw = new Rewriter();
        string sql = Rewrite(t, out var ps, rw);
        if (sql.Length == 0) { DoneOnly(); return; }
        // SELECT ... INTO still runs in full under FMTONLY; other SELECTs are wrapped in LIMIT 0
        // so only the column descriptions reach the client.
        bool fmt = _fmtOnly && w0 == "SELECT" && !t.Any(x => x.Is("INTO"));
        // TDS DONE current-command values: 0xC1 SELECT, 0xC3 INSERT, 0xC4 DELETE, 0xC5 UPDATE, and
        // 0 for anything else.
        int curCmd = w0 switch { "SELECT" => 0xC1, "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
        Result r;
        try { r = Query(fmt ? "SELECT * FROM (" + sql + ") tds_fmt LIMIT 0" : sql, ps); }
        catch (PostgresException e) when (e.SqlState == "42804" && e.MessageText.EndsWith("cannot be matched") || e.SqlState == "22P02" && e.MessageText.EndsWith(": \"\""))
        {
            // PostgreSQL refused a CASE or UNION over mixed types (or '' as a number): once more with T-SQL's data-type precedence
            rw = new Rewriter { Precedence = true };
            // The tokens are rewritten from scratch, so parameters are numbered anew; this retry
            // runs once, and a second failure is not caught.
            sql = Rewrite(t, out ps, rw);
            r = Query(fmt ? "SELECT * FROM (" + sql + ") tds_fmt LIMIT 0" : sql, ps);
        }
        catch (PostgresException e) when (e.SqlState == "42702" && w0 == "UPDATE")
        {
            // an unqualified column of an UPDATE ... FROM's target (the target and its FROM copy both have it): again, qualified
            for (var err = e; ; )
            {
                // The ambiguous column's name sits between the first pair of double quotes in
                // PostgreSQL's message; adding it to Ambiguous makes the next rewrite qualify it.
                // If the name is already there, qualifying did not help, so the error is rethrown,
                // which also bounds the loop.
                if (!rw.Ambiguous.Add(err.MessageText.Split('"')[1])) throw err;
                sql = Rewrite(t, out ps, rw);
                try { r = Query(sql, ps); break; }
                catch (PostgresException again) when (again.SqlState == "42702") { err = again; }
            }
        }
        // Statements the Rewriter queued to run after the main one; they take no parameters and
        // their results are dropped.
        foreach (var extra in rw.After) Query(extra, new List<PVal>());
        // Cached table descriptions go stale when DDL, SELECT INTO or EXEC may have changed
        // tables; GetMeta rebuilds them on the next use.
        if (w0 is "CREATE" or "ALTER" or "DROP" || t.Any(x => x.Is("INTO")) || w0 == "EXEC") Meta.Clear();
        Send(r, curCmd, rw.Aliases);
    }

    /// <summary>
    /// A DONE with only the more-results flag and no count, for statements that produce nothing
    /// else.
    /// </summary>
    void DoneOnly() => _out.Done(DoneToken, TdsWriter.DoneMore, 0, 0);

    // ---------------- variables ----------------
    void Declare(List<Tok> t)
    {
        // DECLARE @a type [= expr], @b type ...
        int i = 1;
        // MapType moves i past each variable's type; the variable starts with a null value.
        while (i < t.Count)
        {
            if (t[i].K == TK.Comma) { i++; continue; }
            if (t[i].K != TK.Var) throw new TdsError("Incorrect syntax near DECLARE.", 102);
            string name = t[i++].T;
            if (i < t.Count && t[i].Is("AS")) i++;
            if (i < t.Count && t[i].Is("TABLE")) throw new TdsError("table variables are not supported here");
            var (pg, _) = Rewriter.MapType(t, ref i);
            var v = new PVal(Params.DbTypeOf(pg), null, pg);
            _vars[name] = v;
            if (i < t.Count && t[i].K == TK.Op && t[i].T == "=")
            {
                // The initializer runs up to the next comma in this token list; commas inside
                // parentheses belong to a Group token and so do not end it.
                int st = ++i;
                while (i < t.Count && t[i].K != TK.Comma) i++;
                Assign(name, t.GetRange(st, i - st));
            }
        }
    }

    void Assign(string name, List<Tok> expr, string from = null)
    {
        var v = _vars[name];
        string e = Rewrite(expr, out var ps);
        var r = Query("SELECT CAST((" + e + ") AS " + (v.PgType ?? "text") + ")", ps);
        v.Value = r.Rows.Count > 0 ? r.Rows[0][0] : DBNull.Value;
    }

    void SetVar(List<Tok> t)
    {
        string name = t[1].T;
        if (!_vars.ContainsKey(name)) throw new TdsError("Must declare the scalar variable \"" + name + "\".", 137);
        // The expression starts after "SET @a =". For a compound operator lexed as two tokens,
        // such as "SET @a += 1" (SET @a + = 1), the expression becomes "@a + 1".
        var expr = t.GetRange(3, t.Count - 3);
        if (t[2].K == TK.Op && t[2].T != "=" && t.Count > 3 && t[3].T == "=")   // SET @a += x
            expr = new List<Tok> { t[1], t[2] }.Concat(t.Skip(4)).ToList();
        Assign(name, expr);
    }

    static bool IsAssignSelect(List<Tok> t)
    {
        int i = 1;
        // TOP skips two tokens, TOP and its count; only the first select item decides whether this
        // is an assignment.
        if (i < t.Count && t[i].Is("TOP")) i += 2;
        return i + 1 < t.Count && t[i].K == TK.Var && t[i + 1].K == TK.Op && t[i + 1].T == "=";
    }

    void SelectAssign(List<Tok> t)
    {
        // SELECT [TOP n] @a = expr, @b = expr [FROM ...]
        var head = new List<Tok> { t[0] };
        int i = 1;
        if (t[i].Is("TOP")) { head.Add(t[1]); head.Add(t[2]); i = 3; }
        // The select list ends at the first FROM, WHERE, ORDER or GROUP at this level; a FROM
        // inside a subquery is inside a Group token.
        int end = t.FindIndex(i, x => x.Is("FROM") || x.Is("WHERE") || x.Is("ORDER") || x.Is("GROUP"));
        if (end < 0) end = t.Count;
        var items = new List<List<Tok>> { new() };
        for (int k = i; k < end; k++) { if (t[k].K == TK.Comma) items.Add(new List<Tok>()); else items[^1].Add(t[k]); }
        var names = new List<string>();
        var sel = new List<Tok>(head);
        bool agg = false;
        foreach (var it in items)
        {
            string name = it[0].T;
            if (!_vars.ContainsKey(name)) throw new TdsError("Must declare the scalar variable \"" + name + "\".", 137);
            names.Add(name);
            var expr = it.GetRange(2, it.Count - 2);
            // COALESCE(COALESCE(@v + sep, '') + x, @v): the row-by-row string accumulation, as string_agg
            if (expr.Count == 2 && expr[0].Is("COALESCE") && expr[1].K == TK.Group)
            {
                var k = expr[1].Kids;
                if (k.Count >= 5 && k[0].Is("COALESCE") && k[1].K == TK.Group && k[2].T == "+" && k[^1].K == TK.Var && k[^1].T.Equals(name, StringComparison.OrdinalIgnoreCase))
                {
                    var inner = k[1].Kids;   // @v + sep , ''
                    int comma = inner.FindIndex(x => x.K == TK.Comma);
                    var sep = inner.GetRange(2, comma - 2);
                    var x = k.GetRange(3, k.Count - 5);
                    var e = new List<Tok> { new Tok(TK.Word, "string_agg"), Tok.Grp(new List<Tok> { new Tok(TK.Word, "CAST"), Tok.Grp(x.Concat(new[] { new Tok(TK.Word, "AS"), new Tok(TK.Word, "nvarchar"), Tok.Grp(new List<Tok> { new Tok(TK.Word, "max") }) }).ToList()) }.Concat(new[] { new Tok(TK.Comma, ",") }).Concat(sep).ToList()) };
                    expr = e; agg = true;
                }
            }
            if (sel.Count > head.Count) sel.Add(new Tok(TK.Comma, ","));
            sel.AddRange(expr);
        }
        sel.AddRange(t.Skip(end));
        string sql = Rewrite(sel, out var ps);
        var r = Query(sql, ps);
        if (r.Rows.Count == 0) return;
        var last = r.Rows[^1];
        for (int n = 0; n < names.Count; n++)
        {
            var v = _vars[names[n]];
            // A NULL from string_agg, as for no matching rows, leaves the variable as it was.
            if (agg && (last[n] is DBNull)) continue;
            v.Value = last[n];
            if (v.PgType != null && last[n] is not DBNull)
            {
                // The value goes through its string form into the declared type, so for example a
                // bigint count lands in an int variable as an int.
                var c = Query("SELECT CAST($1 AS " + v.PgType + ")", new List<PVal> { new PVal(NpgsqlDbType.Unknown, TdsColumn.AsString(last[n])) });
                v.Value = c.Rows[0][0];
            }
        }
    }

    void SetOption(List<Tok> t)
    {
        string opt = t.Count > 1 ? t[1].T.ToUpperInvariant() : "";
        // on is true only when the last token is ON; unknown options are ignored.
        bool on = t.Count > 0 && t[^1].Is("ON");
        switch (opt)
        {
            case "FMTONLY": _fmtOnly = on; return;
            case "NO_BROWSETABLE": _noBrowse = on; return;
            case "IDENTITY_INSERT":
                // Turning IDENTITY_INSERT OFF moves each identity column's sequence to max + 1, or
                // to 1 for an empty table, with is_called false, so the next generated id follows
                // the rows inserted with explicit ids. Turning it ON does nothing, and PostgreSQL
                // errors here are ignored.
                if (!on && t.Count > 2)
                {
                    string tbl = Rewriter.Ident(t[2].T);
                    try
                    {
                        Query("DO $$DECLARE r record; BEGIN FOR r IN SELECT a.attname FROM pg_attribute a WHERE a.attrelid = '" + tbl.Replace("'", "''") + "'::regclass AND a.attidentity <> '' LOOP " +
                              "EXECUTE format('SELECT setval(pg_get_serial_sequence(%L, %L), coalesce((SELECT max(%I) FROM %s), 0) + 1, false)', '" + tbl.Replace("'", "''") + "', r.attname, r.attname, '" + tbl.Replace("'", "''") + "'); END LOOP; END$$", new List<PVal>());
                    }
                    catch (PostgresException) { }
                }
                return;
            case "DATEFORMAT":
                {
                    // Only the field order of DateStyle changes; anything other than dmy or ymd
                    // gives MDY.
                    string f = t.Count > 2 ? t[2].T.ToLowerInvariant() : "mdy";
                    Query("SET DateStyle = 'ISO, " + (f == "dmy" ? "DMY" : f == "ymd" ? "YMD" : "MDY") + "'", new List<PVal>());
                    return;
                }
        }
    }

    // ---------------- databases and procedures ----------------
    void CreateDatabase(List<Tok> t)
    {
        // The FOR test also catches FOR ATTACH_REBUILD_LOG; error 1813 is returned.
        if (t.Any(x => x.Is("ATTACH") || x.Is("FOR"))) throw new TdsError("CREATE DATABASE ... FOR ATTACH (database files) is not supported by this stand-in.", 1813);
        string pgDb = PgName(t[2].T);
        EnsureDatabase(pgDb, true);
        using var c = Open(pgDb);
        PrepareDatabase(c, pgDb);
        DoneOnly();
    }

    // a SQL login, kept as SQL Server keeps it in master: in tds_logins of the postgres database (Session.IsLogin)
    void CreateLogin(string name, string password)
    {
        using var c = Open("postgres");
        // The name is stored lowercased; ON CONFLICT DO NOTHING makes a duplicate insert affect 0
        // rows, which becomes error 15025.
        using var cmd = new NpgsqlCommand("INSERT INTO tds_logins VALUES (lower($1), $2) ON CONFLICT DO NOTHING", c);
        cmd.Parameters.Add(new NpgsqlParameter { Value = name });
        cmd.Parameters.Add(new NpgsqlParameter { Value = password });
        if (cmd.ExecuteNonQuery() == 0) throw new TdsError("The server principal '" + name + "' already exists.", 15025);
        DoneOnly();
    }

    /// <summary>
    /// The procedure is keyed by the last part of a dotted name, lowercased, so dbo.GetUser is
    /// stored as getuser. The parameter tokens up to the first AS and the body after it are printed
    /// back to text; CallProcedure lexes them again on every call.
    /// </summary>
    void CreateProcedure(List<Tok> t)
    {
        int i = 2;
        string name = t[i].T;
        while (i + 2 < t.Count && t[i + 1].K == TK.Dot) { i += 2; name = t[i].T; }
        i++;
        int asIdx = t.FindIndex(i, x => x.Is("AS"));
        var prm = t.GetRange(i, asIdx - i);
        if (prm.Count == 1 && prm[0].K == TK.Group) prm = prm[0].Kids;
        string body = Lexer.Print(t.Skip(asIdx + 1));
        Query("INSERT INTO sys.tds_procs (name, params, body) VALUES ($1, $2, $3)",
            new List<PVal> { new(NpgsqlDbType.Text, name.ToLowerInvariant()), new(NpgsqlDbType.Text, Lexer.Print(prm)), new(NpgsqlDbType.Text, body) });
        DoneOnly();
    }

    void ExecStmt(List<Tok> t)
    {
        // EXEC of a parenthesized expression evaluates it to text and runs that text as a batch
        // through RunNested; a NULL result runs an empty batch.
        if (t.Count > 1 && t[1].K == TK.Group)
        {
            // EXEC (@sql) / EXEC ('...')
            string sql = Rewrite(t[1].Kids, out var ps);
            var r = Query("SELECT CAST((" + sql + ") AS text)", ps);
            var saved = _vars;
            RunNested(r.Rows[0][0] as string ?? "");
            return;
        }
        int i = 1;
        string retVar = null;
        if (t[i].K == TK.Var && t.Count > i + 1 && t[i + 1].T == "=") { retVar = t[i].T; i += 2; }
        string name = t[i].T;
        while (i + 2 < t.Count && t[i + 1].K == TK.Dot) { i += 2; name = t[i].T; }
        i++;
        var args = new List<(string, PVal)>();
        var cur = new List<Tok>();
        // Each argument is evaluated by PostgreSQL before the call; "@p = expr" names its
        // parameter, and OUTPUT or OUT markers are removed first. A string result is passed as
        // Unknown so PostgreSQL infers its type where it is used; other values are typed by
        // ValueOf.
        void Flush1()
        {
            if (cur.Count == 0) return;
            string pname = null;
            if (cur.Count > 2 && cur[0].K == TK.Var && cur[1].T == "=") { pname = cur[0].T; cur = cur.Skip(2).ToList(); }
            cur = cur.Where(x => !x.Is("OUTPUT") && !x.Is("OUT")).ToList();
            string e = Rewrite(cur, out var ps);
            var r = Query("SELECT " + e, ps);
            object v = r.Rows[0][0];
            args.Add((pname, v is string s ? new PVal(NpgsqlDbType.Unknown, s) : ValueOf(v)));
            cur = new List<Tok>();
        }
        for (; i < t.Count; i++) { if (t[i].K == TK.Comma) Flush1(); else cur.Add(t[i]); }
        Flush1();
        // A missing procedure has already been reported by CallProcedure; ReturnSignal then ends
        // the calling body.
        if (!CallProcedure(name, args)) throw new ReturnSignal();
    }

    /// <summary>
    /// A bool becomes a smallint 1 or 0; DBNull and all types not listed are passed as Unknown, as
    /// null or a string.
    /// </summary>
    static PVal ValueOf(object v) => v switch
    {
        int => new PVal(NpgsqlDbType.Integer, v),
        long => new PVal(NpgsqlDbType.Bigint, v),
        short => new PVal(NpgsqlDbType.Smallint, v),
        decimal => new PVal(NpgsqlDbType.Numeric, v),
        double => new PVal(NpgsqlDbType.Double, v),
        DateTime => new PVal(NpgsqlDbType.Timestamp, v),
        Guid => new PVal(NpgsqlDbType.Uuid, v),
        byte[] => new PVal(NpgsqlDbType.Bytea, v),
        bool b => new PVal(NpgsqlDbType.Smallint, (short)(b ? 1 : 0)),
        _ => new PVal(NpgsqlDbType.Unknown, v is DBNull ? null : TdsColumn.AsString(v))
    };

    /// <summary>
    /// The batch runs with a fresh, empty variable set, so it cannot see the caller's variables;
    /// these come back in the finally block, even on error, and a RETURN inside ends only this
    /// batch.
    /// </summary>
    void RunNested(string sql)
    {
        var stmts = new Parser(Lexer.Tree(Lexer.Lex(sql))).All();
        var saved = _vars;
        _vars = new(StringComparer.OrdinalIgnoreCase);
        try { foreach (var s in stmts) Exec(s); }
        catch (ReturnSignal) { }
        finally { _vars = saved; }
    }

    /// <summary>Runs a stored procedure (system no-ops, sp_rename, or one saved by CREATE PROCEDURE).</summary>
    bool CallProcedure(string name, List<(string name, PVal val)> args)
    {
        // A "dbo." prefix and surrounding brackets are removed before the lookups, which use the
        // lowercased name.
        if (name.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase)) name = name.Substring(4);
        name = name.Trim('[', ']');
        if (NoOps.Contains(name)) { return true; }
        if (name.Equals("sp_rename", StringComparison.OrdinalIgnoreCase))
        {
            string from = args[0].val.Value as string, to = args[1].val.Value as string;
            string kind = args.Count > 2 ? (args[2].val.Value as string ?? "") : "";
            // "dbo.Orders.Total" becomes [Orders, Total]: with 'COLUMN' the first part is the
            // table and the second the column; otherwise the last part is the table to rename.
            var parts = from.Replace("[", "").Replace("]", "").Split('.').Where(x => !x.Equals("dbo", StringComparison.OrdinalIgnoreCase)).ToArray();
            if (kind.Equals("COLUMN", StringComparison.OrdinalIgnoreCase))
                Query("ALTER TABLE " + Rewriter.Ident(parts[0]) + " RENAME COLUMN " + Rewriter.Ident(parts[1]) + " TO " + Rewriter.Ident(to), new List<PVal>());
            else
                Query("ALTER TABLE " + Rewriter.Ident(parts[^1]) + " RENAME TO " + Rewriter.Ident(to), new List<PVal>());
            Meta.Clear();
            return true;
        }
        var r = Query("SELECT params, body FROM sys.tds_procs WHERE name = $1", new List<PVal> { new(NpgsqlDbType.Text, name.ToLowerInvariant()) });
        if (r.Rows.Count == 0)
        {
            _out.Message(true, 2812, 16, "Could not find stored procedure '" + name + "'.");
            return false;
        }
        var prm = Lexer.Tree(Lexer.Lex((string)r.Rows[0][0]));
        var saved = _vars;
        var vars = new Dictionary<string, PVal>(StringComparer.OrdinalIgnoreCase);
        int pos = 0;
        var declared = new List<string>();
        for (int i = 0; i < prm.Count; i++)
        {
            // Each variable token starts a parameter whose type MapType reads; a default after '='
            // is kept raw, a string literal as its text and NULL as DBNull. A parameter with no
            // default keeps a null value.
            if (prm[i].K != TK.Var) continue;
            string pn = prm[i].T; int j = i + 1;
            if (j < prm.Count && prm[j].Is("AS")) j++;
            var (pg, _) = Rewriter.MapType(prm, ref j);
            var v = new PVal(Params.DbTypeOf(pg), null, pg);
            if (j + 1 < prm.Count && prm[j].T == "=") v.Value = prm[j + 1].K == TK.Str ? prm[j + 1].T : prm[j + 1].Is("NULL") ? DBNull.Value : prm[j + 1].T;
            vars[pn] = v; declared.Add(pn);
        }
        foreach (var (an, av) in args)
        {
            // A named argument binds by name; otherwise it takes the declared parameter at its
            // position among all arguments. An unknown name or surplus argument is dropped, and a
            // NULL argument keeps the declared type.
            string target = an != null && an.Length > 0 ? an : pos < declared.Count ? declared[pos] : null;
            pos++;
            if (target == null || !vars.TryGetValue(target, out var slot)) continue;
            slot.Value = av.Value;
            if (av.Value is not DBNull) slot.Type = av.Type;
        }
        // The body sees only its parameters; the caller's variables return in the finally block.
        _vars = vars;
        try
        {
            var stmts = new Parser(Lexer.Tree(Lexer.Lex((string)r.Rows[0][1]))).All();
            foreach (var s in stmts) Exec(s);
        }
        catch (ReturnSignal) { }
        finally { _vars = saved; }
        return true;
    }

    // ---------------- PostgreSQL execution ----------------
    Result Query(string sql, List<PVal> ps)
    {
        if (Program.Log) Console.WriteLine("  pg: " + sql);
        // Inside a transaction each statement gets a savepoint, because a failed statement leaves
        // a PostgreSQL transaction unusable until it is rolled back; rolling back to the savepoint
        // keeps the earlier work.
        bool sp = _tx != null;
        if (sp) new NpgsqlCommand("SAVEPOINT tds_sp", _pg, _tx).ExecuteNonQuery();
        try
        {
            var r = QueryOnce(sql, ps);
            if (sp) new NpgsqlCommand("RELEASE SAVEPOINT tds_sp", _pg, _tx).ExecuteNonQuery();
            return r;
        }
        catch (PostgresException e) when (e.SqlState == "42P18" || e.SqlState == "42P08")
        {
            // a string parameter whose type PostgreSQL could not infer: send it as text
            if (sp) new NpgsqlCommand("ROLLBACK TO SAVEPOINT tds_sp", _pg, _tx).ExecuteNonQuery();
            // Parameters whose type PostgreSQL could not determine are sent again as text, once.
            var ps2 = ps.Select(p => p.Type == NpgsqlDbType.Unknown ? new PVal(NpgsqlDbType.Text, p.Value) : p).ToList();
            return QueryOnce(sql, ps2);
        }
        catch
        {
            // A failure of the rollback itself is swallowed so that the original error is the one
            // rethrown.
            if (sp) { try { new NpgsqlCommand("ROLLBACK TO SAVEPOINT tds_sp", _pg, _tx).ExecuteNonQuery(); } catch { } }
            throw;
        }
    }

    Result QueryOnce(string sql, List<PVal> ps)
    {
        using var cmd = new NpgsqlCommand(sql, _pg, _tx);
        // Zero turns off Npgsql's command timeout.
        cmd.CommandTimeout = 0;
        foreach (var p in ps)
        {
            var v = p.Value;
            // The Kind is cleared so a DateTime is sent as a plain timestamp whatever its Kind.
            if (v is DateTime dt && dt.Kind != DateTimeKind.Unspecified) v = DateTime.SpecifyKind(dt, DateTimeKind.Unspecified);
            if (p.Type == NpgsqlDbType.Unknown && v is not DBNull) v = TdsColumn.AsString(v);
            if (p.Type == NpgsqlDbType.Text && v is not DBNull && v is not string) v = TdsColumn.AsString(v);
            cmd.Parameters.Add(new NpgsqlParameter { NpgsqlDbType = p.Type, Value = v });
        }
        var r = new Result();
        using var rd = cmd.ExecuteReader();
        if (rd.FieldCount > 0)
        {
            r.HasColumns = true;
            var schema = rd.GetColumnSchema();
            for (int i = 0; i < rd.FieldCount; i++)
            {
                r.Names.Add(rd.GetName(i));
                Type ft;
                // A column type Npgsql cannot map is reported as string, and its values are read
                // as text below.
                try { ft = rd.GetFieldType(i); } catch { ft = typeof(string); }
                r.Types.Add(ft);
                r.TableOids.Add(schema[i].TableOID);
                r.AttNums.Add(schema[i].ColumnAttributeNumber ?? 0);
                r.Scales.Add(schema[i].NumericScale);
                r.PgTypes.Add(rd.GetDataTypeName(i));
            }
            while (rd.Read())
            {
                var row = new object[rd.FieldCount];
                for (int i = 0; i < row.Length; i++)
                {
                    try { row[i] = rd.GetValue(i); }
                    catch (Exception) { row[i] = rd.IsDBNull(i) ? DBNull.Value : rd.GetFieldValue<string>(i); }
                    // Dates become DateTime at midnight so they take the DateTime path in SetKind.
                    if (row[i] is DateOnly d) row[i] = d.ToDateTime(TimeOnly.MinValue);
                }
                r.Rows.Add(row);
            }
        }
        // RecordsAffected is read after Close, when the reader has consumed every result.
        rd.Close();
        r.Affected = rd.RecordsAffected;
        return r;
    }

    /// <summary>
    /// Column facts are cached in Meta per database and table OID until a statement clears the
    /// cache. The identity flag covers identity columns and serial-style nextval defaults.
    /// </summary>
    TableMeta GetMeta(uint oid)
    {
        string key = _db.ToLowerInvariant() + "/" + oid;
        if (Meta.TryGetValue(key, out var m)) return m;
        m = new TableMeta();
        var r = QueryOnce(@"SELECT c.relname::text, a.attnum::int, a.attname::text, col_description(c.oid, a.attnum),
                (a.attidentity <> '' OR coalesce(pg_get_expr(d.adbin, d.adrelid), '') LIKE 'nextval%')::int,
                coalesce((SELECT a.attnum = ANY(i.indkey) FROM pg_index i WHERE i.indrelid = c.oid AND i.indisprimary), false)::int, a.attnotnull::int
            FROM pg_class c JOIN pg_attribute a ON a.attrelid = c.oid AND a.attnum > 0
            LEFT JOIN pg_attrdef d ON d.adrelid = c.oid AND d.adnum = a.attnum
            WHERE c.oid = $1", new List<PVal> { new(NpgsqlDbType.Oid, oid) });
        foreach (var row in r.Rows)
        {
            m.Name = (string)row[0];
            string cmt = row[3] as string ?? "";
            int bar = cmt.IndexOf('|');
            // A column comment "nvarchar(50)|UserName" on attribute username gives decl
            // "nvarchar(50)" and name "UserName"; the name part is used only when it matches the
            // attribute ignoring case, and a comment with no '|' is all decl.
            string colName = bar >= 0 && cmt.Substring(bar + 1).Equals((string)row[2], StringComparison.OrdinalIgnoreCase) ? cmt.Substring(bar + 1) : (string)row[2];
            m.Cols[(int)row[1]] = (colName, bar >= 0 ? cmt.Substring(0, bar) : cmt, Convert.ToInt32(row[5]) == 1, Convert.ToInt32(row[4]) == 1, Convert.ToInt32(row[6]) == 1);
        }
        Meta[key] = m;
        return m;
    }

    void Send(Result r, int curCmd, Dictionary<string, string> aliases)
    {
        // With no row set, the statement's affected count, or 0 if there is none, becomes
        // @@rowcount, and DONE carries the count only when it is known.
        if (!r.HasColumns)
        {
            _rowCount = Math.Max(r.Affected, 0);
            if (r.Affected >= 0) _out.Done(DoneToken, TdsWriter.DoneMore | TdsWriter.DoneCount, curCmd, r.Affected);
            else _out.Done(DoneToken, TdsWriter.DoneMore, curCmd, 0);
            return;
        }
        var cols = new List<TdsColumn>();
        var tables = new List<string>();
        for (int i = 0; i < r.Names.Count; i++)
        {
            string name = r.Names[i];
            if (aliases.TryGetValue(name, out var orig)) name = orig;
            // "?column?" is PostgreSQL's name for an unnamed expression; SQL Server sends such
            // columns with no name.
            if (name == "?column?") name = "";
            var c = new TdsColumn { Name = name };
            string decl = null;
            // A nonzero table OID means the column comes straight from a table column, so its
            // catalogue facts apply.
            if (r.TableOids[i] != 0)
            {
                var m = GetMeta(r.TableOids[i]);
                if (m.Cols.TryGetValue(r.AttNums[i], out var ci))
                {
                    decl = ci.decl; c.Key = ci.key; c.Identity = ci.ident; c.BaseColumn = ci.col;
                    if (c.Name.Equals(ci.col, StringComparison.OrdinalIgnoreCase)) c.Name = ci.col;
                    // A NOT NULL column is still reported nullable when a NULL shows up in the
                    // rows, as after an outer join.
                    c.Nullable = !ci.notNull || r.Rows.Any(row => row[i] is DBNull);
                    c.TableName = m.Name;
                    int ti = tables.IndexOf(m.Name);
                    if (ti < 0) { tables.Add(m.Name); ti = tables.Count - 1; }
                    c.TableIndex = ti + 1;
                }
            }
            SetKind(c, r, i, decl);
            cols.Add(c);
        }
        // 0x81 is the TDS COLMETADATA token; under NO_BROWSETABLE the TABNAME (0xA4) and COLINFO
        // (0xA5) tokens follow, then one ROW (0xD1) per row and a DONE.
        _out.B(0x81); _out.U16(cols.Count);
        foreach (var c in cols) c.WriteMeta(_out);
        if (_noBrowse)
        {
            var tw = new TdsWriter();
            foreach (var tn in tables) { tw.B(1); tw.USVarChar(tn); }
            _out.B(0xA4); _out.U16((int)tw.Buf.Length); _out.Bytes(tw.Buf.ToArray());
            var cw = new TdsWriter();
            for (int i = 0; i < cols.Count; i++)
            {
                var c = cols[i];
                byte status = 0;
                // COLINFO status bits: 0x04 for an expression with no base table, 0x08 for a key
                // column, 0x20 when the base name differs from the column name, which is then sent
                // after it.
                if (c.TableIndex == 0) status |= 0x04;
                if (c.Key) status |= 0x08;
                bool diff = c.BaseColumn != null && c.BaseColumn != c.Name;
                if (diff) status |= 0x20;
                cw.B((byte)(i + 1)); cw.B((byte)c.TableIndex); cw.B(status);
                if (diff) cw.BVarChar(c.BaseColumn);
            }
            _out.B(0xA5); _out.U16((int)cw.Buf.Length); _out.Bytes(cw.Buf.ToArray());
        }
        foreach (var row in r.Rows)
        {
            _out.B(0xD1);
            for (int i = 0; i < cols.Count; i++) cols[i].WriteValue(_out, row[i]);
        }
        _rowCount = r.Rows.Count;
        // A row set from a statement of unknown kind is reported as a SELECT.
        _out.Done(DoneToken, TdsWriter.DoneMore | TdsWriter.DoneCount, curCmd == 0 ? 0xC1 : curCmd, r.Rows.Count);
    }

    /// <summary>
    /// Types PostgreSQL cannot tell apart, such as bit, tinyint, money, text and image, are chosen
    /// from the declared T-SQL type in the column comment; all others follow the CLR field type.
    /// </summary>
    static void SetKind(TdsColumn c, Result r, int i, string decl)
    {
        var ft = r.Types[i];
        string d = (decl ?? "").ToLowerInvariant();
        string dbase = d.Split('(', ' ')[0];
        if (dbase == "bit") { c.Kind = TdsKind.Bit; return; }
        if (dbase == "tinyint") { c.Kind = TdsKind.Int1; return; }
        if (dbase is "money" or "smallmoney") { c.Kind = TdsKind.Money; return; }
        if (dbase is "ntext" or "text" or "xml") { c.Kind = TdsKind.NText; return; }
        if (dbase == "image") { c.Kind = TdsKind.Image; return; }
        if (ft == typeof(int)) c.Kind = TdsKind.Int4;
        else if (ft == typeof(long)) c.Kind = TdsKind.Int8;
        else if (ft == typeof(short)) c.Kind = TdsKind.Int2;
        else if (ft == typeof(byte) || ft == typeof(sbyte)) c.Kind = TdsKind.Int1;
        else if (ft == typeof(bool) || ft == typeof(System.Collections.BitArray)) c.Kind = TdsKind.Bit;
        else if (ft == typeof(double)) c.Kind = TdsKind.Flt8;
        else if (ft == typeof(float)) c.Kind = TdsKind.Flt4;
        else if (ft == typeof(decimal))
        {
            c.Kind = TdsKind.Numeric;
            int scale = r.Scales[i] ?? -1;
            // Declared "numeric(10,2)" gives precision 10 and scale 2. Otherwise the PostgreSQL
            // scale is used, or, when unknown, the largest scale among the values; the result is
            // capped at 37.
            if (dbase is "decimal" or "numeric" && d.Contains(','))
            {
                var parts = d.Substring(d.IndexOf('(') + 1).TrimEnd(')').Split(',');
                if (byte.TryParse(parts[0], out var pr)) c.Precision = pr;
                if (int.TryParse(parts[1], out var sc)) scale = sc;
            }
            if (scale < 0) { scale = 0; foreach (var row in r.Rows) if (row[i] is decimal m) scale = Math.Max(scale, m.Scale); }
            c.Scale = (byte)Math.Min(scale, 37);
        }
        else if (ft == typeof(DateTime) || ft == typeof(DateOnly) || ft == typeof(DateTimeOffset)) c.Kind = TdsKind.DateTime;
        else if (ft == typeof(Guid)) c.Kind = TdsKind.Guid;
        else if (ft == typeof(byte[])) c.Kind = TdsKind.VarBinaryMax;
        else
        {
            c.Kind = TdsKind.NVarCharMax;
            // A char-type column stays NVarCharMax unless its declared length is at most 4000 and
            // every value fits, so nvarchar(50) with values up to 12 characters gives NVarChar of
            // size 50.
            if (dbase is "nvarchar" or "varchar" or "nchar" or "char" && d.Contains('(') && int.TryParse(d.Substring(d.IndexOf('(') + 1).TrimEnd(')'), out int n) && n <= 4000)
            {
                bool fits = r.Rows.All(row => row[i] is DBNull || TdsColumn.AsString(row[i]).Length <= n);
                if (fits) { c.Kind = TdsKind.NVarChar; c.Size = n; }
            }
            // Non-string values in these columns are turned into strings in place, so they are
            // written as text.
            for (int k = 0; k < r.Rows.Count; k++)
                if (r.Rows[k][i] is not DBNull and not string) r.Rows[k][i] = TdsColumn.AsString(r.Rows[k][i]);
        }
    }
}
