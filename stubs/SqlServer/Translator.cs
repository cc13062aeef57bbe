// Stands in for SQL Server: turns the T-SQL that the program and EF6 send into SQLite SQL.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    // k: 'i' identifier, 's' string, 'n' number, 'b' 0x binary, 'p' @param, 'v' @@variable, 'o' operator
    class Tok
    {
        public char K; public string S; public bool Q;
        public Tok(char k, string s, bool q = false) { K = k; S = s; Q = q; }
        public bool Is(string kw) => K == 'i' && !Q && string.Equals(S, kw, StringComparison.OrdinalIgnoreCase);
        public bool Op(string o) => K == 'o' && S == o;
        public override string ToString() => K switch
        {
            's' => "'" + S.Replace("'", "''") + "'",
            'b' => "X'" + S + "'",
            'i' when Q => "\"" + S.Replace("\"", "\"\"") + "\"",
            _ => S
        };
    }

    class Statement { public List<Tok> T; public string Kind; }

    static class Translator
    {
        static readonly string[] Starters = { "SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "BEGIN", "COMMIT",
            "ROLLBACK", "CREATE", "DROP", "ALTER", "USE", "IF", "EXEC", "EXECUTE", "SAVE", "TRUNCATE", "PRINT" };

        public static List<Tok> Lex(string s)
        {
            var r = new List<Tok>(); int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i], d = i + 1 < n ? s[i + 1] : '\0';
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && d == '-') { while (i < n && s[i] != '\n') i++; continue; }
                if (c == '/' && d == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? n : e + 2; continue; }
                if ((c == 'N' || c == 'n') && d == '\'') { i++; c = '\''; }
                if (c == '\'' || c == '[' || c == '"')
                {
                    char close = c == '[' ? ']' : c; var sb = new StringBuilder(); i++;
                    while (i < n)
                    {
                        if (s[i] == close) { if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; continue; } i++; break; }
                        sb.Append(s[i++]);
                    }
                    r.Add(c == '\'' ? new Tok('s', sb.ToString()) : new Tok('i', sb.ToString(), true)); continue;
                }
                int st = i;
                if (c == '@')
                {
                    i++; if (i < n && s[i] == '@') i++;
                    while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$')) i++;
                    string w = s.Substring(st, i - st); r.Add(new Tok(w.StartsWith("@@") ? 'v' : 'p', w)); continue;
                }
                if (c == '0' && (d == 'x' || d == 'X'))
                {
                    i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++;
                    r.Add(new Tok('b', s.Substring(st + 2, i - st - 2))); continue;
                }
                if (char.IsDigit(c) || (c == '.' && char.IsDigit(d)))
                {
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+'))
                    { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                    r.Add(new Tok('n', s.Substring(st, i - st))); continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '#')
                {
                    while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$')) i++;
                    r.Add(new Tok('i', s.Substring(st, i - st))); continue;
                }
                string two = s.Substring(i, Math.Min(2, n - i));
                if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "||") { r.Add(new Tok('o', two)); i += 2; continue; }
                r.Add(new Tok('o', c.ToString())); i++;
            }
            return r;
        }

        // Splits a batch into statements: on ';' and on a statement keyword at paren depth 0.
        public static List<List<Tok>> Split(List<Tok> toks)
        {
            var res = new List<List<Tok>>(); var cur = new List<Tok>(); int depth = 0;
            foreach (var t in toks)
            {
                if (t.Op("(")) depth++; else if (t.Op(")")) depth--;
                if (depth == 0 && t.Op(";")) { if (cur.Count > 0) res.Add(cur); cur = new List<Tok>(); continue; }
                if (depth == 0 && cur.Count > 0 && t.K == 'i' && !t.Q && Starters.Contains(t.S.ToUpperInvariant()) && !Continues(cur, t))
                { res.Add(cur); cur = new List<Tok>(); }
                cur.Add(t);
            }
            if (cur.Count > 0) res.Add(cur);
            return res;
        }

        static bool Continues(List<Tok> cur, Tok t)
        {
            var prev = cur[cur.Count - 1]; var first = cur[0];
            if ((prev.Is("ON") && (t.Is("DELETE") || t.Is("UPDATE"))) || prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT") || prev.Op("(")) return true;
            if (t.Is("SELECT") && first.Is("INSERT")) return !cur.Any(x => x.Is("VALUES") || x.Is("SELECT"));
            if (t.Is("SELECT") && first.Is("CREATE")) return true;
            if (t.Is("SET") && first.Is("UPDATE")) return !cur.Skip(1).Any(x => x.Is("SET"));
            if ((t.Is("TRAN") || t.Is("TRANSACTION")) && (first.Is("BEGIN") || first.Is("COMMIT") || first.Is("ROLLBACK"))) return true;
            return false;
        }

        static int Match(List<Tok> t, int open)
        {
            int d = 0;
            for (int i = open; i < t.Count; i++) { if (t[i].Op("(")) d++; else if (t[i].Op(")") && --d == 0) return i; }
            return t.Count - 1;
        }

        static string TypeText(List<Tok> t, int from, int to) =>
            string.Concat(t.Skip(from).Take(to - from).Select(x => x.S)).ToLowerInvariant();

        // Rewrites one statement; Kind tells the engine what it is (SELECT, INSERT, ..., TX_BEGIN, IGNORE, DDL).
        public static Statement Translate(List<Tok> src)
        {
            var t = StripPrefixes(src);
            var st = new Statement { T = t, Kind = t[0].K == 'i' ? t[0].S.ToUpperInvariant() : "" };
            switch (st.Kind)
            {
                // SET, USE and PRINT statements are dropped without effect, so session options,
                // database switches and messages do nothing here, unlike SQL Server, which applies
                // them.
                case "SET": case "USE": case "PRINT": st.Kind = "IGNORE"; return st;
                case "BEGIN": st.Kind = t.Count > 1 && (t[1].Is("TRAN") || t[1].Is("TRANSACTION")) ? "TX_BEGIN" : "BEGIN"; return st;
                case "COMMIT": st.Kind = "TX_COMMIT"; return st;
                case "ROLLBACK": st.Kind = "TX_ROLLBACK"; return st;
                case "CREATE":
                    st.Kind = "DDL";
                    if (t.Count > 1 && t[1].Is("TABLE")) { st.T = CreateTable(t); return st; }
                    if (t.Any(x => x.Is("INDEX")))
                    {
                        t.RemoveAll(x => x.Is("CLUSTERED") || x.Is("NONCLUSTERED"));
                        int end = Match(t, t.FindIndex(x => x.Op("(")));
                        // Everything after the indexed column list is cut off, including INCLUDE
                        // columns, a WHERE filter and WITH options. A filtered index therefore
                        // covers all rows here, unlike SQL Server.
                        t.RemoveRange(end + 1, t.Count - end - 1);
                    }
                    break;
                case "DROP": st.Kind = "DDL"; break;
                case "ALTER":
                    // Any ALTER naming CONSTRAINT, CHECK or NOCHECK is ignored whole, so
                    // constraints are neither added nor enabled or disabled, unlike SQL Server.
                    if (t.Any(x => x.Is("CONSTRAINT") || x.Is("CHECK") || x.Is("NOCHECK"))) { st.Kind = "IGNORE"; return st; }
                    int add = t.FindIndex(x => x.Is("ADD"));
                    if (add > 0 && add + 1 < t.Count && !t[add + 1].Is("COLUMN")) t.Insert(add + 1, new Tok('i', "COLUMN"));
                    st.Kind = "DDL"; break;
                case "INSERT": if (t.Count > 1 && !t[1].Is("INTO")) t.Insert(1, new Tok('i', "INTO")); break;
                case "DELETE": if (t.Count > 1 && !t[1].Is("FROM")) t.Insert(1, new Tok('i', "FROM")); break;
            }
            Rewrite(t);
            return st;
        }

        // [db].[dbo].[t], [db]..[t] and dbo.t lose their database and schema parts.
        static List<Tok> StripPrefixes(List<Tok> t)
        {
            var r = new List<Tok>();
            for (int i = 0; i < t.Count; i++)
            {
                bool prefix = t[i].K == 'i' && i + 2 < t.Count && t[i + 1].Op(".");
                if (prefix && t[i + 2].Op(".")) { i += 2; continue; }
                if (prefix && t[i].S.Equals("dbo", StringComparison.OrdinalIgnoreCase))
                {
                    if (r.Count >= 2 && r[r.Count - 1].Op(".") && r[r.Count - 2].K == 'i') r.RemoveRange(r.Count - 2, 2);
                    i++; continue;
                }
                r.Add(t[i]);
            }
            return r;
        }

        static void Rewrite(List<Tok> t)
        {
            for (int i = 0; i < t.Count; i++)
            {
                var x = t[i]; bool call = i + 1 < t.Count && t[i + 1].Op("(");
                if (x.K == 'v')
                {
                    string v = x.S.ToUpperInvariant();
                    // @@ROWCOUNT and @@IDENTITY map to SQLite's changes() and last_insert_rowid().
                    // @@VERSION gives a fixed string instead of the server's real version. Every
                    // other @@ variable, such as @@TRANCOUNT, reads as NULL here, unlike SQL
                    // Server, which returns its current value.
                    t[i] = v == "@@ROWCOUNT" ? new Tok('i', "changes()") : v == "@@IDENTITY" ? new Tok('i', "last_insert_rowid()")
                        : v == "@@VERSION" ? new Tok('s', "Microsoft SQL Server 2012 (11.0.3128) stand-in on SQLite")
                        : new Tok('i', "NULL");
                    continue;
                }
                if (x.K == 'o' && x.S == "+" && ((i > 0 && t[i - 1].K == 's') || (i + 1 < t.Count && t[i + 1].K == 's'))) { t[i] = new Tok('o', "||"); continue; }
                if (x.K != 'i' || x.Q) continue;
                string u = x.S.ToUpperInvariant();
                if (call)
                {
                    switch (u)
                    {
                        case "ISNULL": t[i] = new Tok('i', "ifnull"); continue;
                        case "COUNT_BIG": t[i] = new Tok('i', "count"); continue;
                        case "LEFT": t[i] = new Tok('i', "tleft"); continue;
                        case "RIGHT": t[i] = new Tok('i', "tright"); continue;
                        case "SCOPE_IDENTITY": t[i] = new Tok('i', "last_insert_rowid"); continue;
                        case "GETDATE": case "SYSDATETIME": case "GETUTCDATE": case "SYSUTCDATETIME":
                            t.RemoveRange(i, Match(t, i + 1) - i + 1);
                            t.InsertRange(i, new[] { new Tok('i', "tconvert"), new Tok('o', "("), new Tok('s', "datetime"), new Tok('o', ","),
                                new Tok('i', "strftime('%Y-%m-%d %H:%M:%f','now'" + (u.Contains("UTC") ? ")" : ",'localtime')")), new Tok('o', ")") }); continue;
                        case "DATEADD": case "DATEDIFF": case "DATEPART": case "DATENAME":
                            if (i + 2 < t.Count && t[i + 2].K == 'i') t[i + 2] = new Tok('s', t[i + 2].S.ToLowerInvariant()); continue;
                        case "CAST": case "CONVERT": Cast(t, i, u == "CAST"); continue;
                    }
                }
                if (u == "TOP" && i > 0 && (t[i - 1].Is("SELECT") || t[i - 1].Is("DISTINCT") || t[i - 1].Is("ALL"))) { Top(t, i); i--; continue; }
                if (u == "OFFSET" && i + 2 < t.Count && (t[i + 2].Is("ROWS") || t[i + 2].Is("ROW"))) { Offset(t, i); continue; }
            }
        }

        // CAST(e AS type) / CONVERT(type, e [, style]) -> tconvert('type', e [, style])
        static void Cast(List<Tok> t, int i, bool isCast)
        {
            int close = Match(t, i + 1); List<Tok> expr; string type; List<Tok> style = null;
            if (isCast)
            {
                int d = 0, asAt = -1;
                for (int k = i + 2; k < close; k++) { if (t[k].Op("(")) d++; else if (t[k].Op(")")) d--; else if (d == 0 && t[k].Is("AS")) asAt = k; }
                expr = t.GetRange(i + 2, asAt - i - 2); type = TypeText(t, asAt + 1, close);
            }
            else
            {
                var args = new List<List<Tok>> { new List<Tok>() }; int d = 0;
                for (int k = i + 2; k < close; k++)
                {
                    if (t[k].Op("(")) d++; else if (t[k].Op(")")) d--;
                    if (d == 0 && t[k].Op(",")) { args.Add(new List<Tok>()); continue; }
                    args[args.Count - 1].Add(t[k]);
                }
                type = string.Concat(args[0].Select(x => x.S)).ToLowerInvariant(); expr = args[1]; if (args.Count > 2) style = args[2];
            }
            var r = new List<Tok> { new Tok('i', "tconvert"), new Tok('o', "("), new Tok('s', type), new Tok('o', ",") };
            r.AddRange(expr);
            if (style != null) { r.Add(new Tok('o', ",")); r.AddRange(style); }
            r.Add(new Tok('o', ")"));
            t.RemoveRange(i, close - i + 1); t.InsertRange(i, r);
        }

        // SELECT TOP (n) ... -> SELECT ... LIMIT n at the end of that SELECT
        static void Top(List<Tok> t, int i)
        {
            int end = i + 2; List<Tok> n;
            if (t[i + 1].Op("(")) { end = Match(t, i + 1) + 1; n = t.GetRange(i + 2, end - i - 3); } else n = new List<Tok> { t[i + 1] };
            // PERCENT and WITH TIES are simply dropped. TOP (10) PERCENT becomes LIMIT (10),
            // giving at most 10 rows rather than ten percent of them, and rows tied with the last
            // one are not added, unlike SQL Server.
            if (end < t.Count && t[end].Is("PERCENT")) end++;
            if (end + 1 < t.Count && t[end].Is("WITH") && t[end + 1].Is("TIES")) end += 2;
            t.RemoveRange(i, end - i);
            int d = 0, k = i;
            for (; k < t.Count; k++)
            {
                if (t[k].Op("(")) d++;
                else if (t[k].Op(")") && --d < 0) break;
                else if (d == 0 && (t[k].Is("UNION") || t[k].Is("EXCEPT") || t[k].Is("INTERSECT"))) break;
            }
            var lim = new List<Tok> { new Tok('i', "LIMIT"), new Tok('o', "(") }; lim.AddRange(n); lim.Add(new Tok('o', ")"));
            t.InsertRange(k, lim);
        }

        // OFFSET x ROWS [FETCH NEXT y ROWS ONLY] -> LIMIT y OFFSET x
        static void Offset(List<Tok> t, int i)
        {
            var x = t[i + 1]; int end = i + 3; Tok y = new Tok('n', "-1");
            if (end + 4 < t.Count && t[end].Is("FETCH")) { y = t[end + 2]; end += 5; }
            t.RemoveRange(i, end - i);
            t.InsertRange(i, new[] { new Tok('i', "LIMIT"), y, new Tok('i', "OFFSET"), x });
        }

        // CREATE TABLE in T-SQL -> SQLite; declared types are kept as T-SQL names so results can carry them.
        static List<Tok> CreateTable(List<Tok> t)
        {
            int open = t.FindIndex(x => x.Op("(")), close = Match(t, open);
            var items = new List<List<Tok>> { new List<Tok>() }; int d = 0;
            for (int k = open + 1; k < close; k++)
            {
                if (t[k].Op("(")) d++; else if (t[k].Op(")")) d--;
                if (d == 0 && t[k].Op(",")) { items.Add(new List<Tok>()); continue; }
                items[items.Count - 1].Add(t[k]);
            }
            bool identity = items.Any(c => c.Any(x => x.Is("IDENTITY")));
            var outp = t.GetRange(0, open + 1);
            bool firstItem = true;
            foreach (var it in items.Where(c => c.Count > 0))
            {
                var c = new List<Tok>(it);
                c.RemoveAll(x => x.Is("CLUSTERED") || x.Is("NONCLUSTERED") || x.Is("ROWGUIDCOL") || x.Is("SPARSE"));
                for (int k = 0; k < c.Count; k++)
                    if ((c[k].Is("WITH") || c[k].Is("ON")) && k + 1 < c.Count && (c[k + 1].Op("(") || c[k + 1].S.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase)))
                    { c.RemoveRange(k, c[k + 1].Op("(") ? Match(c, k + 1) - k + 1 : 2); k--; }
                bool constraint = c[0].Is("CONSTRAINT") || c[0].Is("PRIMARY") || c[0].Is("UNIQUE") || c[0].Is("FOREIGN") || c[0].Is("CHECK") || c[0].Is("INDEX");
                if (constraint)
                {
                    if (c[0].Is("INDEX") || (identity && c.Any(x => x.Is("PRIMARY"))) || c.Any(x => x.Is("FOREIGN"))) continue;
                }
                else
                {
                    int te = 2; if (c.Count > 2 && c[2].Op("(")) te = Match(c, 2) + 1;
                    string type = TypeText(c, 1, te).Replace("(max)", "(2147483647)");
                    var rest = c.Skip(te).ToList();
                    int idn = rest.FindIndex(x => x.Is("IDENTITY"));
                    if (idn >= 0)
                    {
                        rest.RemoveRange(idn, idn + 1 < rest.Count && rest[idn + 1].Op("(") ? Match(rest, idn + 1) - idn + 1 : 1);
                        int pk = rest.FindIndex(x => x.Is("PRIMARY")); if (pk >= 0) rest.RemoveRange(pk, 2);
                        // SQLite's rowid alias must be declared INTEGER: a comment keeps the T-SQL type for DeclType.
                        type = "INTEGER PRIMARY KEY AUTOINCREMENT /*" + type + "*/";
                    }
                    // A declared COLLATE clause is removed, and every char or text column gets
                    // NOCASE. A case-sensitive collation declared in T-SQL is therefore not
                    // honoured, unlike SQL Server.
                    int col = rest.FindIndex(x => x.Is("COLLATE")); if (col >= 0) rest.RemoveRange(col, 2);
                    if (type.Contains("char") || type.Contains("text")) type += " COLLATE NOCASE";
                    Rewrite(rest);
                    c = new List<Tok> { c[0], new Tok('i', type) }; c.AddRange(rest);
                }
                if (!firstItem) outp.Add(new Tok('o', ","));
                outp.AddRange(c); firstItem = false;
            }
            outp.Add(new Tok('o', ")"));
            return outp;
        }

        // Types of result columns that SQLite cannot trace to a table: alias -> T-SQL type,
        // from CAST/CONVERT, COUNT, ROW_NUMBER, CASE ... THEN cast(..), SUM/MIN/MAX(column) and aliases of aliases.
        public static Dictionary<string, string> Hints(List<Tok> t, Func<string, string> columnType)
        {
            var h = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            for (int pass = 0; pass < 4; pass++)
                for (int i = 1; i + 1 < t.Count; i++)
                    if (t[i].Is("AS") && t[i + 1].K == 'i' && !h.ContainsKey(t[i + 1].S))
                    {
                        string ty = TypeOfEnd(t, i - 1, h, columnType);
                        if (ty != null) h[t[i + 1].S] = ty;
                    }
            return h;
        }

        static string TypeOfEnd(List<Tok> t, int e, Dictionary<string, string> h, Func<string, string> columnType)
        {
            if (e < 0) return null;
            if (t[e].K == 'i' && !t[e].Is("END"))
                return h.TryGetValue(t[e].S, out var a) ? a : null;
            if (t[e].Is("END"))
            {
                int d = 0;
                for (int k = e - 1; k >= 0; k--)
                {
                    if (t[k].Is("END")) d++;
                    else if (t[k].Is("CASE")) { if (d-- == 0) break; }
                    else if (d == 0 && t[k].Is("THEN") && k + 1 < t.Count && t[k + 1].Is("tconvert")) return t[k + 3].S;
                }
                return null;
            }
            if (!t[e].Op(")")) return null;
            int dd = 0, open = e;
            for (; open >= 0; open--) { if (t[open].Op(")")) dd++; else if (t[open].Op("(") && --dd == 0) break; }
            if (open <= 0) return null;
            var f = t[open - 1];
            if (f.Is("OVER")) return open >= 4 ? FuncType(t, open - 4, h, columnType) : null;
            if (f.K == 'i' && !f.Q) return FuncType(t, open - 1, h, columnType);
            return TypeOfEnd(t, e - 1, h, columnType); // ( expr )
        }

        static string FuncType(List<Tok> t, int f, Dictionary<string, string> h, Func<string, string> columnType)
        {
            string u = t[f].S.ToUpperInvariant();
            if (u == "TCONVERT") return t[f + 2].S;
            if (u == "COUNT") return "int";
            if (u == "DATEADD") return "datetime";
            if (u == "ROW_NUMBER" || u == "RANK" || u == "DENSE_RANK") return "bigint";
            if ((u == "SUM" || u == "MIN" || u == "MAX" || u == "AVG") && t[f + 1].Op("("))
            {
                int close = Match(t, f + 1), last = close - 1;
                if (t[last].K != 'i') return null;
                var a = h.TryGetValue(t[last].S, out var ha) ? ha : columnType(t[last].S);
                return u == "AVG" && a != null && (a.StartsWith("dec") || a.StartsWith("num") || a.Contains("money")) ? "decimal(38,6)" : a;
            }
            return null;
        }

        public static string Text(List<Tok> t) => string.Join(" ", t.Select(x => x.ToString()));
    }
}
