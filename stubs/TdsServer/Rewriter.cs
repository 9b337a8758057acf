// SQL Server stand-in for this machine: rewrites one T-SQL statement into PostgreSQL.
using System.Text;

namespace TdsServer;

class Rewriter
{
    public Func<string, string> VarRef = v => throw new Exception("Must declare the scalar variable \"" + v + "\".");
    public List<string> After = new();                      // statements to run after the main one (COMMENT ON ...)
    public Dictionary<string, string> Aliases = new();      // lower -> alias as written
    public bool Precedence;                                 // CASE and UNION results take T-SQL's data-type precedence
    public Func<string, List<(string name, string type)>> TypesOf;   // a query's columns as PostgreSQL types them (null: it fails)
    public HashSet<string> Ambiguous = new(StringComparer.OrdinalIgnoreCase);   // UPDATE ... FROM: names PostgreSQL found in the target and its FROM copy

    static readonly HashSet<string> Hints = new(StringComparer.OrdinalIgnoreCase)
    { "NOLOCK", "HOLDLOCK", "TABLOCKX", "TABLOCK", "ROWLOCK", "UPDLOCK", "READPAST", "PAGLOCK", "XLOCK", "READUNCOMMITTED", "READCOMMITTED", "SERIALIZABLE", "REPEATABLEREAD", "NOWAIT", "INDEX" };
    static readonly HashSet<string> NotAlias = new(StringComparer.OrdinalIgnoreCase)
    { "INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS", "JOIN", "ON", "WHERE", "WITH", "GROUP", "ORDER", "HAVING", "UNION", "SET", "AS" };

    // ---------------- statement level ----------------
    public string Statement(List<Tok> t)
    {
        t = StripDbo(t);
        if (t.Count == 0) return "";
        var w0 = t[0];
        if (w0.Is("CREATE") && t.Count > 2 && t[1].Is("TABLE")) return CreateTable(t);
        if (w0.Is("CREATE") && t.Exists(x => x.Is("INDEX"))) return CreateIndex(t);
        if (w0.Is("ALTER") && t.Count > 2 && t[1].Is("TABLE")) return AlterTable(t);
        if (w0.Is("DROP") && t.Count > 2 && t[1].Is("INDEX"))
        {
            // DROP INDEX name ON table | DROP INDEX table.name
            string name = t.Count > 4 && t[3].K == TK.Dot && !t[3 - 1].Is("ON") ? t[4].T : t[2].T;
            // IF EXISTS makes a missing index no error here, whereas SQL Server's DROP INDEX fails
            // when the index does not exist. The table named with ON is not used.
            return "DROP INDEX IF EXISTS " + Ident(name);
        }
        if (w0.Is("UPDATE")) return Update(t);
        if (w0.Is("DELETE")) return Delete(t);
        if (w0.Is("INSERT") && t.Count > 1 && !t[1].Is("INTO")) { t = new List<Tok>(t); t.Insert(1, new Tok(TK.Word, "INTO")); }
        if (w0.Is("INSERT") && Precedence && Insert(t) is string ins) return ins;
        if (w0.Is("WITH") && t.Count > 1 && !t[1].Is("RECURSIVE"))
        {
            // a CTE that names itself in its body needs RECURSIVE; an UPDATE, DELETE or INSERT after it is rewritten as one
            string name = t[1].T;
            bool rec = false;
            for (int i = 2; i < t.Count; i++)
                if (t[i].K == TK.Group && i > 0 && (t[i - 1].Is("AS")) && Mentions(t[i].Kids, name)) rec = true;
            int m = t.FindIndex(x => x.Is("UPDATE") || x.Is("DELETE") || x.Is("INSERT"));
            if (m > 0 && !t.GetRange(0, m).Any(x => x.Is("SELECT")))
                return (rec ? "WITH RECURSIVE " : "with ") + Emit(t.GetRange(1, m - 1)) + " " + Statement(t.GetRange(m, t.Count - m));
            if (rec) return "WITH RECURSIVE " + Emit(t.GetRange(1, t.Count - 1));
        }
        return Emit(t);
    }

    static bool Mentions(List<Tok> ts, string name)
    {
        foreach (var x in ts)
        {
            if (x.IsIdent && x.T.Equals(name, StringComparison.OrdinalIgnoreCase)) return true;
            if (x.K == TK.Group && Mentions(x.Kids, name)) return true;
        }
        return false;
    }

    static List<Tok> StripDbo(List<Tok> t)
    {
        var r = new List<Tok>();
        for (int i = 0; i < t.Count; i++)
        {
            // Every dbo qualifier is dropped, so the bare name resolves through PostgreSQL's
            // search path rather than in SQL Server's dbo schema.
            if (t[i].IsIdent && t[i].T.Equals("dbo", StringComparison.OrdinalIgnoreCase) && i + 1 < t.Count && t[i + 1].K == TK.Dot) { i++; continue; }
            if (t[i].K == TK.Group) { r.Add(Tok.Grp(StripDbo(t[i].Kids))); continue; }
            r.Add(t[i]);
        }
        return r;
    }

    public static string Ident(string name)
    {
        name = name.ToLowerInvariant();
        bool plain = name.Length > 0 && (char.IsLetter(name[0]) || name[0] == '_') && name.All(c => char.IsLetterOrDigit(c) || c == '_');
        return plain && !Reserved.Contains(name) ? name : "\"" + name.Replace("\"", "\"\"") + "\"";
    }

    static readonly HashSet<string> Reserved = new(StringComparer.OrdinalIgnoreCase)
    {
        "all","analyse","analyze","and","any","array","as","asc","asymmetric","both","case","cast","check","collate","column","constraint","create",
        "current_catalog","current_date","current_role","current_time","current_timestamp","current_user","default","deferrable","desc","distinct","do",
        "else","end","except","false","fetch","for","foreign","from","grant","group","having","in","initially","intersect","into","lateral","leading",
        "limit","localtime","localtimestamp","not","null","offset","on","only","or","order","placing","primary","references","returning","select",
        "session_user","some","symmetric","table","then","to","trailing","true","union","unique","user","using","variadic","when","where","window","with",
        "authorization","binary","collation","concurrently","cross","freeze","full","ilike","inner","is","isnull","join","left","like","natural","notnull",
        "outer","overlaps","right","similar","tablesample","verbose"
    };

    // ---------------- types ----------------
    /// <summary>Maps a T-SQL type at t[i] (word plus optional arg group) to (PostgreSQL type, declared T-SQL type).</summary>
    public static (string pg, string decl) MapType(List<Tok> t, ref int i)
    {
        string name = t[i].T.ToLowerInvariant(); i++;
        string args = "";
        if (i < t.Count && t[i].K == TK.Group) { args = string.Join("", t[i].Kids.Select(k => k.T.ToLowerInvariant())); i++; }
        string decl = args.Length > 0 ? name + "(" + args + ")" : name;
        // All character types become citext, so a declared length such as varchar(10) is not
        // enforced, where SQL Server rejects a longer value as truncated. tinyint and bit become
        // smallint, so their ranges go unchecked, and bit keeps a nonzero value as given instead
        // of storing 1. datetime2 and datetimeoffset lose everything below a millisecond and the
        // offset. timestamp and rowversion are plain bytea columns that nothing fills, where SQL
        // Server fills them itself.
        string pg = name switch
        {
            "uniqueidentifier" => "uuid",
            "nvarchar" or "varchar" or "nchar" or "char" or "sysname" or "ntext" or "text" or "xml" or "character" => "citext",
            "int" or "integer" => "integer",
            "bigint" => "bigint",
            "smallint" or "tinyint" or "bit" => "smallint",
            "float" => args.Length > 0 && int.TryParse(args, out var fp) && fp <= 24 ? "real" : "double precision",
            "real" => "real",
            "decimal" or "numeric" => args.Length > 0 ? "numeric(" + args + ")" : "numeric(18,0)",
            "money" => "numeric(19,4)",
            "smallmoney" => "numeric(10,4)",
            "datetime" or "smalldatetime" or "datetime2" or "datetimeoffset" => "timestamp(3)",
            "date" => "date",
            "time" => "time",
            "image" or "varbinary" or "binary" or "timestamp" or "rowversion" => "bytea",
            _ => "text"
        };
        return (pg, decl);
    }

    // ---------------- DDL ----------------
    string CreateTable(List<Tok> t)
    {
        // CREATE TABLE name ( defs ) [ON x] [TEXTIMAGE_ON x]
        int gi = t.FindIndex(x => x.K == TK.Group);
        string table = IdentOf(t.GetRange(2, gi - 2));
        var defs = Split(t[gi].Kids);
        var outDefs = new List<string>();
        foreach (var d in defs)
        {
            if (d.Count == 0) continue;
            if (d[0].Is("CONSTRAINT") || d[0].Is("PRIMARY") || d[0].Is("UNIQUE") || d[0].Is("FOREIGN") || d[0].Is("CHECK"))
                outDefs.Add(Constraint(d));
            else
                outDefs.Add(ColumnDef(table, d));
        }
        return "CREATE TABLE " + table + " (" + string.Join(", ", outDefs) + ")";
    }

    string IdentOf(List<Tok> t) => string.Join(".", t.Where(x => x.IsIdent).Select(x => Ident(x.T)));

    string ColumnDef(string table, List<Tok> d)
    {
        string col = Ident(d[0].T);
        int i = 1;
        string pg = "text", decl = "text";
        if (i < d.Count && d[i].IsIdent && !d[i].Is("AS")) (pg, decl) = MapType(d, ref i);
        var sb = new StringBuilder(col + " " + pg);
        var rest = new List<Tok>();
        for (; i < d.Count; i++)
        {
            var x = d[i];
            // The IDENTITY(seed, increment) arguments are skipped, so the column starts at 1 and
            // steps by 1, as PostgreSQL identity columns do by default. SQL Server uses the
            // declared seed and increment.
            if (x.Is("IDENTITY")) { if (i + 1 < d.Count && d[i + 1].K == TK.Group) i++; rest.Add(Tok.Raw("GENERATED BY DEFAULT AS IDENTITY")); decl += " identity"; continue; }
            if (x.Is("ROWGUIDCOL") || x.Is("SPARSE") || x.Is("CLUSTERED") || x.Is("NONCLUSTERED")) continue;
            // A column COLLATE clause is dropped, so a citext column compares without regard to
            // case whatever the collation. SQL Server follows the collation, for example comparing
            // case-sensitively under a _CS_ collation.
            if (x.Is("COLLATE")) { i++; continue; }
            if (x.Is("NOT") && i + 2 < d.Count && d[i + 1].Is("FOR") && d[i + 2].Is("REPLICATION")) { i += 2; continue; }
            rest.Add(x);
        }
        if (rest.Count > 0) sb.Append(' ').Append(Emit(rest));
        After.Add("COMMENT ON COLUMN " + table + "." + col + " IS '" + (decl + "|" + d[0].T).Replace("'", "''") + "'");
        return sb.ToString();
    }

    string Constraint(List<Tok> d)
    {
        var r = new List<Tok>();
        for (int i = 0; i < d.Count; i++)
        {
            var x = d[i];
            if (x.Is("CLUSTERED") || x.Is("NONCLUSTERED")) continue;
            if (x.Is("WITH") && i + 1 < d.Count && d[i + 1].K == TK.Group) { i++; continue; }
            if (x.Is("ON") && i + 1 < d.Count && !d[i + 1].Is("DELETE") && !d[i + 1].Is("UPDATE")) { i++; continue; }
            if (x.Is("NOT") && i + 2 < d.Count && d[i + 1].Is("FOR")) { i += 2; continue; }
            if (x.K == TK.Group && r.Count > 0 && (r[^1].Is("KEY") || r[^1].Is("UNIQUE")))
            { r.Add(Tok.Grp(x.Kids.Where(k => !k.Is("ASC") && !k.Is("DESC")).ToList())); continue; }
            r.Add(x);
        }
        return Emit(r);
    }

    static List<List<Tok>> Split(List<Tok> t)
    {
        var r = new List<List<Tok>> { new List<Tok>() };
        foreach (var x in t) { if (x.K == TK.Comma) r.Add(new List<Tok>()); else r[^1].Add(x); }
        return r;
    }

    string CreateIndex(List<Tok> t)
    {
        var r = new List<Tok>();
        for (int i = 0; i < t.Count; i++)
        {
            var x = t[i];
            if (x.Is("CLUSTERED") || x.Is("NONCLUSTERED")) continue;
            if (x.Is("WITH") && i + 1 < t.Count && t[i + 1].K == TK.Group) { i++; continue; }
            if (x.Is("INCLUDE") && i + 1 < t.Count && t[i + 1].K == TK.Group) { i++; continue; }
            if (x.Is("ON") && r.Exists(y => y.K == TK.Group)) { i++; continue; }
            if (x.K == TK.Group) { r.Add(Tok.Grp(x.Kids.Where(k => !k.Is("ASC")).ToList())); continue; }
            r.Add(x);
        }
        return Emit(r);
    }

    string AlterTable(List<Tok> t)
    {
        int i = 2;
        var nameToks = new List<Tok>();
        while (i < t.Count && (t[i].IsIdent || t[i].K == TK.Dot) && !t[i].Is("ADD") && !t[i].Is("DROP") && !t[i].Is("ALTER") && !t[i].Is("WITH") && !t[i].Is("CHECK") && !t[i].Is("NOCHECK"))
            nameToks.Add(t[i++]);
        string table = IdentOf(nameToks);
        if (i < t.Count && t[i].Is("WITH")) i += 2;              // WITH CHECK / WITH NOCHECK
        // CHECK CONSTRAINT and NOCHECK CONSTRAINT statements do nothing here, whereas SQL Server
        // turns checking of the named constraints on or off.
        if (i < t.Count && (t[i].Is("CHECK") || t[i].Is("NOCHECK"))) return "";
        if (i >= t.Count) return "";
        var rest = t.GetRange(i + 1, t.Count - i - 1);
        if (t[i].Is("ADD"))
        {
            var parts = new List<string>();
            foreach (var d in Split(rest))
            {
                if (d.Count == 0) continue;
                if (d[0].Is("CONSTRAINT") && d.Count > 2 && d[2].Is("DEFAULT"))
                {
                    // CONSTRAINT [DF_x] DEFAULT (v) FOR [col]
                    int f = d.FindIndex(x => x.Is("FOR"));
                    parts.Add("ALTER COLUMN " + Ident(d[f + 1].T) + " SET DEFAULT " + Emit(d.GetRange(3, f - 3)));
                }
                else if (d[0].Is("CONSTRAINT") || d[0].Is("PRIMARY") || d[0].Is("UNIQUE") || d[0].Is("FOREIGN") || d[0].Is("CHECK"))
                    parts.Add("ADD " + Constraint(d));
                else
                    parts.Add("ADD COLUMN " + ColumnDef(table, d));
            }
            return "ALTER TABLE " + table + " " + string.Join(", ", parts);
        }
        if (t[i].Is("ALTER") && rest.Count > 1 && rest[0].Is("COLUMN"))
        {
            int j = 2;
            string col = Ident(rest[1].T);
            var (pg, decl) = MapType(rest, ref j);
            bool notNull = rest.Skip(j).Any(x => x.Is("NOT"));
            After.Add("COMMENT ON COLUMN " + table + "." + col + " IS '" + decl + "'");
            return "ALTER TABLE " + table + " ALTER COLUMN " + col + " TYPE " + pg + " USING " + col + "::" + pg + ", ALTER COLUMN " + col + (notNull ? " SET NOT NULL" : " DROP NOT NULL");
        }
        if (t[i].Is("DROP"))
        {
            var d = rest.Where(x => !x.Is("COLUMN") && !x.Is("CONSTRAINT")).ToList();
            bool constraint = rest.Count > 0 && rest[0].Is("CONSTRAINT");
            // IF EXISTS makes a missing constraint no error here, whereas SQL Server's DROP
            // CONSTRAINT fails when the constraint does not exist.
            return "ALTER TABLE " + table + " " + string.Join(", ", Split(d).Where(x => x.Count > 0).Select(x => (constraint ? "DROP CONSTRAINT IF EXISTS " : "DROP COLUMN ") + Ident(x[0].T)));
        }
        return "ALTER TABLE " + table + " " + Emit(t.GetRange(i, t.Count - i));
    }

    // ---------------- UPDATE / DELETE with FROM ----------------
    string Update(List<Tok> t)
    {
        int s = t.FindIndex(x => x.Is("SET"));
        if (s < 0) return Emit(t);
        int f = IndexAt(t, "FROM", s), w = IndexAt(t, "WHERE", s);
        if (f >= 0 && w >= 0 && w < f) f = -1;
        string target = t[1].T;
        if (Ambiguous.Count > 0 && f >= 0 && FindTarget(t.GetRange(f + 1, (w >= 0 ? w : t.Count) - f - 1), target).refName is string rn)
        {
            // T-SQL takes an unqualified name of the target's table as that table's column: it is qualified with its FROM name
            var nt = t.GetRange(0, s + 1);
            nt.AddRange(Qualify(t.GetRange(s + 1, f - s - 1), rn));
            nt.AddRange(t.GetRange(f, (w >= 0 ? w + 1 : t.Count) - f));
            if (w >= 0) nt.AddRange(Qualify(t.GetRange(w + 1, t.Count - w - 1), rn));
            var names = Ambiguous;
            Ambiguous = new(StringComparer.OrdinalIgnoreCase);
            try { return Update(nt); } finally { Ambiguous = names; }
        }
        var setToks = t.GetRange(s + 1, (f >= 0 ? f : w >= 0 ? w : t.Count) - s - 1);
        var sets = Split(setToks).Select(a =>
        {
            int eq = a.FindIndex(x => x.K == TK.Op && x.T == "=");
            if (eq <= 0) return Emit(a);
            var lhs = a.GetRange(0, eq);
            string col = Ident(lhs.Last(x => x.IsIdent).T);
            return col + " = " + Emit(a.GetRange(eq + 1, a.Count - eq - 1));
        });
        string setSql = string.Join(", ", sets);
        string where = w >= 0 ? Emit(t.GetRange(w + 1, t.Count - w - 1)) : null;
        if (f < 0)
            return "UPDATE " + Emit(t.GetRange(1, s - 1)) + " SET " + setSql + (where != null ? " WHERE " + where : "");
        var from = t.GetRange(f + 1, (w >= 0 ? w : t.Count) - f - 1);
        var (real, refName) = FindTarget(from, target);
        if (real == null)
            return "UPDATE " + Emit(t.GetRange(1, s - 1)) + " SET " + setSql + " FROM " + Emit(from) + (where != null ? " WHERE " + where : "");
        var flat = FlattenInner(from, target);
        if (flat != null)
        {
            var (head, rest, conds) = flat.Value;
            if (where != null) conds.Add("(" + where + ")");
            return "UPDATE " + head + " SET " + setSql + (rest.Length > 0 ? " FROM " + rest : "") + (conds.Count > 0 ? " WHERE " + string.Join(" AND ", conds) : "");
        }
        return "UPDATE " + Ident(real) + " AS tds_u SET " + setSql + " FROM " + Emit(from) + " WHERE " + (where != null ? "(" + where + ") AND " : "") + "tds_u.ctid = " + Ident(refName) + ".ctid";
    }

    List<Tok> Qualify(List<Tok> t, string refName)
    {
        var r = new List<Tok>();
        for (int i = 0; i < t.Count; i++)
        {
            var x = t[i];
            if (x.K == TK.Group && !(x.Kids.Count > 0 && x.Kids[0].Is("SELECT"))) { r.Add(Tok.Grp(Qualify(x.Kids, refName))); continue; }
            if (x.IsIdent && Ambiguous.Contains(x.T) && (i == 0 || t[i - 1].K != TK.Dot) && (i + 1 >= t.Count || t[i + 1].K != TK.Dot && t[i + 1].K != TK.Group))
                r.AddRange(new[] { new Tok(TK.Word, refName), new Tok(TK.Dot, ".") });
            r.Add(x);
        }
        return r;
    }

    string Delete(List<Tok> t)
    {
        int i = 1;
        if (i < t.Count && t[i].Is("FROM")) i++;
        string target = t[i].T;
        int f = IndexAt(t, "FROM", i + 1), w = IndexAt(t, "WHERE", i + 1);
        if (f >= 0 && w >= 0 && w < f) f = -1;
        string where = w >= 0 ? Emit(t.GetRange(w + 1, t.Count - w - 1)) : null;
        if (f < 0)
            return "DELETE FROM " + Emit(t.GetRange(i, (w >= 0 ? w : t.Count) - i)) + (where != null ? " WHERE " + where : "");
        var from = t.GetRange(f + 1, (w >= 0 ? w : t.Count) - f - 1);
        var (real, refName) = FindTarget(from, target);
        if (real == null) real = refName = target;
        var flat = FlattenInner(from, target);
        if (flat != null)
        {
            var (head, rest, conds) = flat.Value;
            if (where != null) conds.Add("(" + where + ")");
            return "DELETE FROM " + head + (rest.Length > 0 ? " USING " + rest : "") + (conds.Count > 0 ? " WHERE " + string.Join(" AND ", conds) : "");
        }
        return "DELETE FROM " + Ident(real) + " AS tds_u USING " + Emit(from) + " WHERE " + (where != null ? "(" + where + ") AND " : "") + "tds_u.ctid = " + Ident(refName) + ".ctid";
    }

    /// <summary>FROM target [alias] {INNER JOIN x ON c | , x}... as (target [AS alias], "x, y", [c...]); null when another join kind is used.</summary>
    (string head, string rest, List<string> conds)? FlattenInner(List<Tok> from, string target)
    {
        var items = new List<List<Tok>> { new() };
        var conds = new List<string>();
        List<Tok> cond = null;
        for (int i = 0; i < from.Count; i++)
        {
            var x = from[i];
            if (x.Is("LEFT") || x.Is("RIGHT") || x.Is("FULL") || x.Is("CROSS") || x.Is("OUTER") || x.Is("APPLY")) return null;
            if (x.Is("INNER")) continue;
            if (x.Is("JOIN") || x.K == TK.Comma) { if (cond != null) conds.Add("(" + Emit(cond) + ")"); cond = null; items.Add(new List<Tok>()); continue; }
            if (x.Is("ON") && cond == null) { cond = new List<Tok>(); continue; }
            if (cond != null) cond.Add(x); else items[^1].Add(x);
        }
        if (cond != null) conds.Add("(" + Emit(cond) + ")");
        var first = items[0].Where(x => !x.Is("AS") && !x.Is("WITH") && x.K != TK.Group).ToList();
        if (first.Count == 0 || !first[0].IsIdent) return null;
        bool isTarget = first[0].T.Equals(target, StringComparison.OrdinalIgnoreCase) || (first.Count > 1 && first[1].T.Equals(target, StringComparison.OrdinalIgnoreCase));
        if (!isTarget) return null;
        string head = Ident(first[0].T) + (first.Count > 1 ? " AS " + Ident(first[1].T) : "");
        return (head, string.Join(", ", items.Skip(1).Select(Emit)), conds);
    }

    static int IndexAt(List<Tok> t, string word, int start)
    {
        for (int i = start; i < t.Count; i++) if (t[i].Is(word)) return i;
        return -1;
    }

    static (string real, string refName) FindTarget(List<Tok> from, string target)
    {
        bool itemStart = true;
        for (int i = 0; i < from.Count; i++)
        {
            var x = from[i];
            if (x.K == TK.Comma || x.Is("JOIN")) { itemStart = true; continue; }
            if (!itemStart) continue;
            itemStart = false;
            if (!x.IsIdent) continue;
            string name = x.T; int j = i + 1;
            if (j < from.Count && from[j].Is("AS")) j++;
            string alias = null;
            if (j < from.Count && from[j].IsIdent && !NotAlias.Contains(from[j].T)) alias = from[j].T;
            if (name.Equals(target, StringComparison.OrdinalIgnoreCase) || (alias != null && alias.Equals(target, StringComparison.OrdinalIgnoreCase)))
                return (name, alias ?? name);
        }
        return (null, null);
    }

    // ---------------- expressions ----------------
    public string Emit(List<Tok> t)
    {
        if (Precedence && Union(t) is string u) return u;
        var o = new List<string>();
        string pendingLimit = null;
        bool selectList = false;
        for (int i = 0; i < t.Count; i++)
        {
            var x = t[i];
            var next = i + 1 < t.Count ? t[i + 1] : null;
            switch (x.K)
            {
                case TK.Word:
                    {
                        string lw = x.Lower;
                        if (lw == "case" && Precedence) { o.Add(Case(t, ref i)); continue; }
                        if (lw == "select")
                        {
                            o.Add("select"); selectList = true;
                            if (next != null && (next.Is("DISTINCT") || next.Is("ALL"))) { o.Add(next.Lower); i++; next = i + 1 < t.Count ? t[i + 1] : null; }
                            if (next != null && next.Is("TOP") && i + 2 < t.Count)
                            {
                                var n = t[i + 2];
                                pendingLimit = n.K == TK.Group ? Emit(n.Kids) : n.K == TK.Var ? VarRef(n.T) : n.T;
                                i += 2;
                                // TOP n PERCENT is taken as n rows here, whereas SQL Server
                                // returns that percentage of the rows.
                                if (i + 1 < t.Count && t[i + 1].Is("PERCENT")) i++;
                            }
                            continue;
                        }
                        if (lw is "from" or "where" or "into" or "group" or "order" or "having") selectList = false;
                        if (lw is "union" or "except" or "intersect")
                        {
                            if (pendingLimit != null) { o.Add("limit " + pendingLimit); pendingLimit = null; }
                            o.Add(lw); continue;
                        }
                        // Table hints such as NOLOCK are dropped, so they do not change locking or
                        // isolation as they do in SQL Server.
                        if (lw == "with" && next != null && next.K == TK.Group && next.Kids.Count > 0 && Hints.Contains(next.Kids[0].T)) { i++; continue; }
                        if (lw == "as" && next != null && (next.K == TK.Str || next.IsIdent))
                        {
                            if (selectList || next.K == TK.Str) Aliases[next.T.ToLowerInvariant()] = next.T;
                            o.Add("as"); o.Add(Ident(next.T)); i++; continue;
                        }
                        if (next != null && next.K == TK.Group)
                        {
                            var fn = Func(lw, next.Kids, t, ref i);
                            if (fn != null) { o.Add(fn); continue; }
                        }
                        o.Add(lw == "dbo" ? "public" : Reserved.Contains(lw) || !IsPlain(lw) ? lw : lw);
                        continue;
                    }
                case TK.QIdent: o.Add("\"" + x.T.ToLowerInvariant().Replace("\"", "\"\"") + "\""); continue;
                case TK.Str:
                    {
                        var prev = i > 0 ? t[i - 1] : null;
                        bool aliasPos = selectList && prev != null && !(i > 1 && t[i - 2].Is("TOP")) && (next == null || next.K == TK.Comma || next.Is("FROM") || next.Is("INTO"))
                            && (prev.K == TK.QIdent || prev.K == TK.Group || prev.K == TK.Num || (prev.K == TK.Word && (prev.Is("END") || !Reserved.Contains(prev.T) && !prev.Is("SELECT") && !prev.Is("DISTINCT") && !prev.Is("THEN") && !prev.Is("ELSE") && !prev.Is("WHEN"))));
                        if (aliasPos) { Aliases[x.T.ToLowerInvariant()] = x.T; o.Add(Ident(x.T)); continue; }
                        // '' compared with another type converts to it (0 for a number) as T-SQL's data-type precedence does
                        if (Precedence && x.T == "" && prev is { K: TK.Op, T: "=" or "<>" or "!=" or "<" or ">" or "<=" or ">=" } && o.Count > 1 && !Untyped(t.GetRange(i - 2, 1)))
                        { o.Add("tsql_c(''::citext, case when false then " + o[^2] + " end)"); continue; }
                        o.Add("'" + x.T.Replace("'", "''") + "'"); continue;
                    }
                case TK.Var:
                    {
                        string lv = x.T.ToLowerInvariant();
                        // @@IDENTITY becomes lastval(), the last value taken from any sequence in
                        // the session. That includes sequences that are not identity columns, and
                        // lastval() raises an error before any value has been taken, where SQL
                        // Server returns NULL.
                        if (lv == "@@identity") { o.Add("lastval()"); continue; }
                        if (lv == "@@rowcount" || lv == "@@error" || lv == "@@trancount") { o.Add(VarRef(lv)); continue; }
                        o.Add(VarRef(x.T)); continue;
                    }
                case TK.Group: o.Add("(" + Emit(x.Kids) + ")"); continue;
                case TK.Dot:
                    if (o.Count > 0 && next != null) { o[^1] += "." + (next.K == TK.QIdent ? "\"" + next.T.ToLowerInvariant() + "\"" : next.K == TK.Word ? next.Lower : next.T); i++; continue; }
                    o.Add("."); continue;
                case TK.Semi: continue;
                default: o.Add(x.T); continue;
            }
        }
        if (pendingLimit != null) o.Add("limit " + pendingLimit);
        return string.Join(" ", o);
    }

    /// <summary>CASE [x] WHEN c THEN r ... [ELSE r] END at t[i] with each result converted to the type of highest
    /// precedence among them (tsql_t, tsql_c in Setup.sql); i ends on the END.</summary>
    string Case(List<Tok> t, ref int i)
    {
        var parts = new List<(string kw, List<Tok> toks)>();
        string kw = "case";
        var cur = new List<Tok>();
        int depth = 0, j = i + 1;
        for (; j < t.Count; j++)
        {
            var x = t[j];
            if (x.Is("CASE")) depth++;
            else if (x.Is("END")) { if (depth == 0) break; depth--; }
            else if (depth == 0 && (x.Is("WHEN") || x.Is("THEN") || x.Is("ELSE"))) { parts.Add((kw, cur)); kw = x.Lower; cur = new List<Tok>(); continue; }
            cur.Add(x);
        }
        parts.Add((kw, cur));
        i = j;
        bool Result(string k) => k is "then" or "else";
        bool Plain(List<Tok> r) => r.Count == 1 && (r[0].Is("NULL") || r[0].K == TK.Str);
        var text = parts.Select(p => Emit(p.toks)).ToList();
        var typed = parts.Select((p, k) => (p, k)).Where(x => Result(x.p.kw) && !Plain(x.p.toks)).Select(x => "case when false then " + text[x.k] + " end").ToList();
        bool mixed = parts.Any(p => Result(p.kw) && p.toks.Count == 1 && p.toks[0].K == TK.Str) ? typed.Count > 0
            : typed.Count > 1 && parts.Any(p => Result(p.kw) && !(Plain(p.toks) || p.toks.Count == 1 && p.toks[0].K == TK.Num));
        string probe = typed.Count == 0 ? null : typed.Skip(1).Aggregate(typed[0], (a, b) => "tsql_t(" + a + ", " + b + ")");
        var o = new StringBuilder();
        for (int k = 0; k < parts.Count; k++)
        {
            var (w, r) = parts[k];
            string e = text[k];
            if (mixed && Result(w) && !(r.Count == 1 && r[0].Is("NULL"))) e = "tsql_c(" + (r.Count == 1 && r[0].K == TK.Str ? e + "::citext" : e) + ", " + probe + ")";
            o.Append(w).Append(' ').Append(e).Append(' ');
        }
        return o.Append("end").ToString();
    }

    /// <summary>[prefix] SELECT ... UNION SELECT ... [ORDER BY ...] with each arm's character columns converted to the
    /// other arms' type where they meet a column of another type; null when t holds no set operation.</summary>
    string Union(List<Tok> t)
    {
        int s = t.FindIndex(x => x.Is("SELECT"));
        if (s < 0 || TypesOf == null || !t.Skip(s).Any(x => x.Is("UNION") || x.Is("EXCEPT") || x.Is("INTERSECT"))) return null;
        var arms = new List<List<Tok>> { new() };
        var seps = new List<string>();
        for (int k = s; k < t.Count; k++)
        {
            var x = t[k];
            if (x.Is("UNION") || x.Is("EXCEPT") || x.Is("INTERSECT"))
            {
                seps.Add(x.Lower + (k + 1 < t.Count && (t[k + 1].Is("ALL") || t[k + 1].Is("DISTINCT")) ? " " + t[++k].Lower : ""));
                arms.Add(new List<Tok>());
                continue;
            }
            arms[^1].Add(x);
        }
        var last = arms[^1];
        int ob = last.FindIndex(x => x.Is("ORDER"));
        var tail = ob >= 0 ? last.GetRange(ob, last.Count - ob) : new List<Tok>();
        if (ob >= 0) last.RemoveRange(ob, last.Count - ob);
        var sql = arms.Select(Emit).ToList();
        var cols = sql.Select(TypesOf).ToList();
        if (cols.All(c => c != null && c.Count == cols[0].Count))
        {
            for (int a = 0; a < sql.Count; a++)
            {
                var items = new List<string>();
                bool wrap = false;
                for (int k = 0; k < cols[a].Count; k++)
                {
                    var others = cols.Select(c => c[k].type).Where(ty => !Chars(ty)).Distinct().ToList();
                    bool conv = Chars(cols[a][k].type) && others.Count == 1;
                    wrap |= conv;
                    items.Add((conv ? "tsql_c(tds_a.c" + k + ", null::" + others[0] + ")" : "tds_a.c" + k) + " as \"" + cols[a][k].name.Replace("\"", "\"\"") + "\"");
                }
                if (wrap) sql[a] = "select " + string.Join(", ", items) + " from (" + sql[a] + ") as tds_a(" + string.Join(", ", cols[a].Select((c, k) => "c" + k)) + ")";
            }
        }
        var o = new StringBuilder(s > 0 ? Emit(t.GetRange(0, s)) + " " : "");
        for (int a = 0; a < sql.Count; a++) o.Append(a > 0 ? " " + seps[a - 1] + " " : "").Append(sql[a]);
        return o.Append(tail.Count > 0 ? " " + Emit(tail) : "").ToString();
    }

    static bool Chars(string ty) => ty is "text" or "unknown" || ty.EndsWith("citext") || ty.StartsWith("character");

    /// <summary>INSERT INTO table [(columns)] VALUES (...) | SELECT ...: each '' put into a column of another type converted to
    /// it (0 for a number) as SQL Server converts it; null when no value is such a ''.</summary>
    string Insert(List<Tok> t)
    {
        int k = 2;
        while (k < t.Count && t[k].K != TK.Group && !t[k].Is("VALUES") && !t[k].Is("SELECT")) k++;
        if (k >= t.Count || TypesOf == null) return null;
        var cols = t[k].K == TK.Group ? t[k++].Kids : null;
        var types = TypesOf("select " + (cols == null ? "*" : Emit(cols)) + " from " + Emit(t.GetRange(2, cols == null ? k - 2 : k - 3)));
        if (types == null || k >= t.Count) return null;
        bool hit = false;
        List<Tok> Values(List<Tok> v)
        {
            var r = new List<Tok>(v);
            for (int j = 0, n = 0; j < r.Count; j++)
            {
                if (r[j].K == TK.Comma) { n++; continue; }
                bool alone = (j == 0 || r[j - 1].K == TK.Comma) && (j + 1 == r.Count || r[j + 1].K == TK.Comma);
                if (alone && r[j].K == TK.Str && r[j].T == "" && n < types.Count && !Chars(types[n].type))
                { r[j] = Tok.Raw("tsql_c(''::citext, null::" + types[n].type + ")"); hit = true; }
            }
            return r;
        }
        var o = new List<Tok>(t.GetRange(0, k + 1));
        if (t[k].Is("VALUES"))
            o.AddRange(t.Skip(k + 1).Select(x => x.K == TK.Group ? Tok.Grp(Values(x.Kids)) : x));
        else
        {
            int from = t.FindIndex(k, x => x.Is("FROM"));
            if (from < 0) from = t.Count;
            o.AddRange(Values(t.GetRange(k + 1, from - k - 1)));
            o.AddRange(t.Skip(from));
        }
        return hit ? Emit(o) : null;
    }

    /// <summary>NULL or a variable alone: an argument whose type PostgreSQL takes from its surroundings.</summary>
    static bool Untyped(List<Tok> a) => a.Count == 1 && (a[0].Is("NULL") || a[0].K == TK.Var);

    static bool IsPlain(string s) => s.All(c => char.IsLetterOrDigit(c) || c == '_');

    static string DatePart(Tok p) => "'" + p.T.ToLowerInvariant().Replace("'", "") + "'";

    string DateArg(List<Tok> a) => a.Count == 1 && a[0].K == TK.Num && a[0].T == "0" ? "'1900-01-01'::timestamp" : a.Count == 1 && a[0].K == TK.Str ? "tsql_todatetime(" + Emit(a) + ", 0)" : Emit(a);

    /// <summary>T-SQL functions whose syntax or meaning PostgreSQL lacks; null = emit as written.</summary>
    string Func(string name, List<Tok> kids, List<Tok> t, ref int i)
    {
        var args = Split(kids);
        switch (name)
        {
            case "isnull":
                i++;
                if (args.Count == 2 && args[1].Count == 1 && args[1][0].K == TK.Str && args[1][0].T == "")
                    return "coalesce(" + Emit(args[0]) + ", tsql_blank(" + Emit(args[0]) + "))";
                if (Precedence && args.Count == 2 && !Untyped(args[0]) && !Untyped(args[1]))   // the first argument's type (tsql_as in Setup.sql)
                    return "coalesce(" + Emit(args[0]) + ", tsql_as(" + Emit(args[1]) + (args[1].Count == 1 && args[1][0].K == TK.Str ? "::citext" : "") + ", case when false then " + Emit(args[0]) + " end))";
                // Here the result type follows PostgreSQL's coalesce rules over both arguments.
                // SQL Server's ISNULL returns the type of its first argument, for example cutting
                // a longer replacement to the first argument's length.
                return "coalesce(" + Emit(kids) + ")";
            case "replace": i++; return "tsql_replace(" + Emit(kids) + ")";
            case "getdate": case "getutcdate": case "sysdatetime": i++; return name == "getutcdate" ? "(getdate() at time zone 'UTC')" : "getdate()";
            // SCOPE_IDENTITY also becomes lastval(), so a value taken outside the current scope,
            // such as by a trigger, counts too. SQL Server's SCOPE_IDENTITY keeps to the current
            // scope.
            case "scope_identity": i++; return "lastval()";
            case "newid": i++; return "gen_random_uuid()";
            case "dateadd": i++; return "tsql_dateadd(" + DatePart(args[0][0]) + ", " + Emit(args[1]) + ", " + DateArg(args[2]) + ")";
            case "datediff": i++; return "tsql_datediff(" + DatePart(args[0][0]) + ", " + DateArg(args[1]) + ", " + DateArg(args[2]) + ")";
            case "datepart": i++; return "tsql_datepart(" + DatePart(args[0][0]) + ", " + DateArg(args[1]) + ")";
            case "datename": i++; return "tsql_datename(" + DatePart(args[0][0]) + ", " + DateArg(args[1]) + ")";
            case "count":
                {
                    i++;
                    string s = "count(" + Emit(kids) + ")";
                    if (i + 2 < t.Count && t[i + 1].Is("OVER") && t[i + 2].K == TK.Group) { s += " over (" + Emit(t[i + 2].Kids) + ")"; i += 2; }
                    return "(" + s + ")::int";
                }
            case "convert":
                {
                    i++;
                    int j = 0;
                    var typeToks = args[0];
                    string style = args.Count > 2 ? Emit(args[2]) : "0";
                    return Conv(typeToks, ref j, Emit(args[1]), style);
                }
            case "cast":
                {
                    i++;
                    int a = kids.FindLastIndex(k => k.Is("AS"));
                    int j = a + 1;
                    return Conv(kids, ref j, Emit(kids.GetRange(0, a)), "0");
                }
        }
        return null;
    }

    string Conv(List<Tok> typeToks, ref int j, string expr, string style)
    {
        string tname = typeToks[j].T.ToLowerInvariant();
        string targ = j + 1 < typeToks.Count && typeToks[j + 1].K == TK.Group ? string.Join("", typeToks[j + 1].Kids.Select(k => k.T.ToLowerInvariant())) : null;
        var (pg, _) = MapType(typeToks, ref j);
        switch (tname)
        {
            case "varchar": case "nvarchar": case "char": case "nchar": case "text": case "ntext": case "sysname":
                {
                    string s = "tsql_tochar(" + expr + ", " + style + ")";
                    if (targ == null && tname is "varchar" or "nvarchar" or "char" or "nchar") targ = "30";
                    // The text is cut to the declared length for every source type here. SQL
                    // Server does that for strings, but CONVERT(char(2), 123) gives * there
                    // because the integer does not fit.
                    if (targ != null && targ != "max") s = "left(" + s + ", " + targ + ")";
                    return "(" + s + ")::citext";
                }
            case "datetime": case "smalldatetime": case "datetime2":
                return "tsql_todatetime(" + expr + ", " + style + ")";
            case "date":
                return "tsql_todatetime(" + expr + ", " + style + ")::date";
            case "bit":
                // Converting to bit gives a PostgreSQL boolean here rather than the 0 or 1 that
                // SQL Server returns.
                return "((" + expr + ")::int <> 0)";
            case "int": case "integer": case "bigint": case "smallint": case "tinyint":
                return "tsql_toint(" + expr + ")::" + pg;
        }
        return "CAST(" + expr + " AS " + pg + ")";
    }
}
