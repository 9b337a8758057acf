// SQL Server stand-in for this machine: splits a T-SQL batch into statements and IF/WHILE/BEGIN blocks.
namespace TdsServer;

abstract class Stmt { }
class SimpleStmt : Stmt { public List<Tok> T; public override string ToString() => Lexer.Print(T); }
class IfStmt : Stmt { public List<Tok> Cond; public Stmt Then, Else; }
class WhileStmt : Stmt { public List<Tok> Cond; public Stmt Body; }
class BlockStmt : Stmt { public List<Stmt> Body = new(); }

class Parser
{
    readonly List<Tok> _t;
    int _p;
    public Parser(List<Tok> t) { _t = t; }

    public List<Stmt> All()
    {
        var r = new List<Stmt>();
        while (true)
        {
            while (_p < _t.Count && _t[_p].K == TK.Semi) _p++;
            if (_p >= _t.Count) break;
            r.Add(Next());
        }
        return r;
    }

    Tok At(int i) => i < _t.Count ? _t[i] : null;

    Stmt Next()
    {
        while (_p < _t.Count && _t[_p].K == TK.Semi) _p++;
        // An IF, WHILE or ELSE with no statement left after it gets an empty block here, whereas
        // SQL Server reports a syntax error.
        if (_p >= _t.Count) return new BlockStmt();
        var w = _t[_p];
        if (w.Is("IF") || w.Is("WHILE"))
        {
            _p++;
            var cond = new List<Tok>();
            while (_p < _t.Count && !(cond.Count > 0 && StartsStatement(_p, cond))) cond.Add(_t[_p++]);
            var body = Next();
            if (w.Is("WHILE")) return new WhileStmt { Cond = cond, Body = body };
            var s = new IfStmt { Cond = cond, Then = body };
            int q = _p; while (q < _t.Count && _t[q].K == TK.Semi) q++;
            if (At(q) != null && _t[q].Is("ELSE")) { _p = q + 1; s.Else = Next(); }
            return s;
        }
        if (w.Is("BEGIN") && !(At(_p + 1) is Tok n && (n.Is("TRAN") || n.Is("TRANSACTION") || n.Is("DISTRIBUTED"))))
        {
            _p++;
            var b = new BlockStmt();
            while (true)
            {
                while (_p < _t.Count && _t[_p].K == TK.Semi) _p++;
                // A BEGIN block that reaches the end of the batch without an END is closed
                // silently here, whereas SQL Server reports a syntax error.
                if (_p >= _t.Count) break;
                if (_t[_p].Is("END")) { _p++; break; }
                b.Body.Add(Next());
            }
            return b;
        }
        var st = new List<Tok> { w };
        _p++;
        bool proc = w.Is("CREATE") && At(_p) is Tok pk && (pk.Is("PROCEDURE") || pk.Is("PROC"));
        int caseDepth = 0;
        while (_p < _t.Count)
        {
            var x = _t[_p];
            if (proc) { st.Add(x); _p++; continue; }
            if (x.K == TK.Semi) { _p++; break; }
            if (x.Is("CASE")) caseDepth++;
            else if (x.Is("END")) { if (caseDepth == 0) break; caseDepth--; }
            else if (caseDepth == 0 && StartsStatement(_p, st)) break;
            st.Add(x); _p++;
        }
        return new SimpleStmt { T = st };
    }

    /// <summary>Whether the word at i begins a new statement after the tokens in cur.</summary>
    bool StartsStatement(int i, List<Tok> cur)
    {
        var x = _t[i];
        if (x.K != TK.Word) return false;
        var prev = cur.Count > 0 ? cur[^1] : null;
        var first = cur.Count > 0 ? cur[0] : null;
        string w = x.T.ToUpperInvariant();
        switch (w)
        {
            case "IF": case "WHILE": case "DECLARE": case "PRINT": case "RETURN": case "BEGIN": case "USE": case "TRUNCATE":
            case "ELSE": case "END": case "COMMIT": case "ROLLBACK":
                return true;
            case "EXEC": case "EXECUTE":
                return !(first != null && first.Is("INSERT"));
            case "CREATE": case "ALTER":
                return true;
            case "DROP":
                return !(first != null && first.Is("ALTER"));
            case "SELECT":
                if (prev != null && (prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT"))) return false;
                if (first != null && (first.Is("INSERT") || first.Is("WITH")) && !cur.Skip(1).Any(t => t.Is("SELECT") || t.Is("VALUES"))) return false;
                return true;
            case "INSERT":
                return !CteHead(first, cur);
            case "UPDATE": case "DELETE":
                return !(prev != null && (prev.Is("ON") || prev.Is("FOR"))) && !CteHead(first, cur);
            case "SET":
                if (prev != null && (prev.Is("UPDATE") || prev.Is("DELETE"))) return false;
                if (first != null && (first.Is("UPDATE") || first.Is("WITH") && cur.Any(t => t.Is("UPDATE"))) && !cur.Any(t => t.Is("SET"))) return false;
                return true;
            case "WITH":
                return At(i + 1) is Tok n && n.IsIdent && !(first != null && (first.Is("ALTER") || first.Is("CREATE")));
        }
        return false;
    }

    /// <summary>Whether cur is a WITH clause whose statement (SELECT, INSERT, UPDATE, DELETE) has not begun yet.</summary>
    static bool CteHead(Tok first, List<Tok> cur) =>
        first != null && first.Is("WITH") && !cur.Skip(1).Any(t => t.Is("SELECT") || t.Is("INSERT") || t.Is("UPDATE") || t.Is("DELETE"));
}
