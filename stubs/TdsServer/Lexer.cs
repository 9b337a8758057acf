// SQL Server stand-in for this machine: T-SQL tokenizer and paren tree.
using System.Text;

namespace TdsServer;

enum TK { Word, QIdent, Str, Num, Var, Op, Comma, Semi, Dot, LP, RP, Group, Raw }

class Tok
{
    public TK K;
    public string T;            // original text (Word/Num/Op), name for QIdent, content for Str, @name for Var
    public bool Unicode;
    public List<Tok> Kids;      // for Group: the tokens between the parens
    public Tok(TK k, string t) { K = k; T = t; }
    public bool Is(string w) => (K == TK.Word) && string.Equals(T, w, StringComparison.OrdinalIgnoreCase);
    public bool IsIdent => K == TK.Word || K == TK.QIdent;
    public string Lower => T.ToLowerInvariant();
    public override string ToString() => K == TK.Group ? "(" + string.Join(" ", Kids) + ")" : T;
    public static Tok Raw(string s) => new Tok(TK.Raw, s);
    public static Tok Grp(List<Tok> kids) => new Tok(TK.Group, "()") { Kids = kids };
}

static class Lexer
{
    public static List<Tok> Lex(string s)
    {
        var r = new List<Tok>();
        int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            if (char.IsWhiteSpace(c)) { i++; continue; }
            if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < n && s[i + 1] == '*')
            {
                int e = s.IndexOf("*/", i + 2); i = e < 0 ? n : e + 2; continue;
            }
            if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\''))
            {
                bool uni = c != '\''; if (uni) i++;
                var sb = new StringBuilder(); i++;
                while (i < n)
                {
                    // A string with no closing quote runs to the end of the text here, whereas SQL
                    // Server reports an unclosed quotation mark.
                    if (s[i] == '\'') { if (i + 1 < n && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } i++; break; }
                    sb.Append(s[i++]);
                }
                r.Add(new Tok(TK.Str, sb.ToString()) { Unicode = uni }); continue;
            }
            // A double-quoted name is always an identifier here, whereas SQL Server reads it as a
            // string literal when QUOTED_IDENTIFIER is OFF.
            if (c == '[' || c == '"')
            {
                char close = c == '[' ? ']' : '"';
                var sb = new StringBuilder(); i++;
                while (i < n)
                {
                    if (s[i] == close) { if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; continue; } i++; break; }
                    sb.Append(s[i++]);
                }
                r.Add(new Tok(TK.QIdent, sb.ToString())); continue;
            }
            if (c == '@')
            {
                int st = i; i++;
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                r.Add(new Tok(TK.Var, s.Substring(st, i - st))); continue;
            }
            if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                int st = i;
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++;
                    r.Add(new Tok(TK.Raw, "'\\x" + s.Substring(st + 2, i - st - 2) + "'::bytea")); continue;
                }
                while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+'))
                { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                r.Add(new Tok(TK.Num, s.Substring(st, i - st))); continue;
            }
            if (char.IsLetter(c) || c == '_' || c == '#')
            {
                int st = i;
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$')) i++;
                r.Add(new Tok(TK.Word, s.Substring(st, i - st))); continue;
            }
            switch (c)
            {
                case ',': r.Add(new Tok(TK.Comma, ",")); i++; continue;
                case ';': r.Add(new Tok(TK.Semi, ";")); i++; continue;
                case '.': r.Add(new Tok(TK.Dot, ".")); i++; continue;
                case '(': r.Add(new Tok(TK.LP, "(")); i++; continue;
                case ')': r.Add(new Tok(TK.RP, ")")); i++; continue;
            }
            string two = i + 1 < n ? s.Substring(i, 2) : "";
            if (two is "<=" or ">=" or "<>" or "!=" or "!<" or "!>" or "::" or "||")
            {
                r.Add(new Tok(TK.Op, two == "!<" ? ">=" : two == "!>" ? "<=" : two)); i += 2; continue;
            }
            r.Add(new Tok(TK.Op, c.ToString())); i++;
        }
        return r;
    }

    /// <summary>Nests the tokens between matching parens into Group tokens.</summary>
    public static List<Tok> Tree(List<Tok> toks)
    {
        int i = 0;
        return TreeAt(toks, ref i, false);
    }

    static List<Tok> TreeAt(List<Tok> toks, ref int i, bool inner)
    {
        var r = new List<Tok>();
        while (i < toks.Count)
        {
            var t = toks[i++];
            // A ) with no matching ( is dropped, and an unclosed ( takes the rest of the tokens
            // into its group. SQL Server reports a syntax error for both.
            if (t.K == TK.LP) { r.Add(Tok.Grp(TreeAt(toks, ref i, true))); continue; }
            if (t.K == TK.RP) { if (inner) return r; continue; }
            r.Add(t);
        }
        return r;
    }

    /// <summary>Prints tokens back to text (T-SQL spelling, used for stored procedure bodies and EXEC strings).</summary>
    public static string Print(IEnumerable<Tok> toks)
    {
        var sb = new StringBuilder();
        foreach (var t in toks)
        {
            if (sb.Length > 0) sb.Append(' ');
            switch (t.K)
            {
                case TK.Group: sb.Append('(').Append(Print(t.Kids)).Append(')'); break;
                case TK.Str: sb.Append(t.Unicode ? "N'" : "'").Append(t.T.Replace("'", "''")).Append('\''); break;
                case TK.QIdent: sb.Append('[').Append(t.T.Replace("]", "]]")).Append(']'); break;
                default: sb.Append(t.T); break;
            }
        }
        return sb.ToString();
    }
}
