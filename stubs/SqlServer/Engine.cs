// Stands in for SQL Server: runs translated T-SQL on the SQLite file and types result columns as SQL Server would.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.Data.Sqlite;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    // K: 'i' int (Size bytes), 'b' bit, 'f' float (Size bytes), 'd' decimal(P,S), 't' datetime, 'D' date,
    // 'g' uniqueidentifier, 'x' varbinary, 's' nvarchar (Size chars, -1 = max)
    class SqlType
    {
        public char K; public int Size; public byte P, S;

        public static SqlType Parse(string decl)
        {
            var d = decl.ToLowerInvariant().Trim(); int p = d.IndexOf('(');
            string name = (p < 0 ? d : d.Substring(0, p)).Trim();
            var a = p < 0 ? new string[0] : d.Substring(p + 1, d.IndexOf(')') - p - 1).Split(',').Select(x => x.Trim()).ToArray();
            int Arg(int i, int def) => a.Length > i && int.TryParse(a[i], out var v) ? v : def;
            switch (name)
            {
                case "int": case "integer": return new SqlType { K = 'i', Size = 4 };
                case "bigint": return new SqlType { K = 'i', Size = 8 };
                case "smallint": return new SqlType { K = 'i', Size = 2 };
                case "tinyint": return new SqlType { K = 'i', Size = 1 };
                case "bit": return new SqlType { K = 'b', Size = 1 };
                case "decimal": case "numeric": return new SqlType { K = 'd', P = (byte)Arg(0, 18), S = (byte)Arg(1, 0) };
                case "money": return new SqlType { K = 'd', P = 19, S = 4 };
                case "smallmoney": return new SqlType { K = 'd', P = 10, S = 4 };
                case "float": return new SqlType { K = 'f', Size = 8 };
                case "real": return new SqlType { K = 'f', Size = 4 };
                // datetime2, smalldatetime and datetimeoffset all become datetime here, which
                // drops the finer precision and the offset that SQL Server keeps.
                case "datetime": case "datetime2": case "smalldatetime": case "datetimeoffset": return new SqlType { K = 't' };
                case "date": return new SqlType { K = 'D' };
                case "uniqueidentifier": return new SqlType { K = 'g' };
                case "varbinary": case "binary": case "image":
                    // A missing length gives max here, while SQL Server gives 1 in a declaration
                    // and 30 in CAST or CONVERT.
                    return new SqlType { K = 'x', Size = Arg(0, -1) > 8000 ? -1 : Arg(0, -1) };
                default:
                    // varchar, char and any unknown type name become nvarchar here. A missing
                    // length gives 4000, while SQL Server gives 1 in a declaration and 30 in CAST
                    // or CONVERT.
                    int n = name.Contains("text") || name == "xml" ? -1 : Arg(0, 4000);
                    return new SqlType { K = 's', Size = n > 4000 ? -1 : n };
            }
        }
    }

    class Column { public string Name; public SqlType Type; }
    class StmtResult { public List<Column> Cols; public List<object[]> Rows; public long Count = -1; public byte CurCmd; }

    class Engine : IDisposable
    {
        public static string ConnectionString;
        static readonly ConcurrentDictionary<string, Dictionary<string, string>> TableTypes = new ConcurrentDictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
        public readonly SqliteConnection Db;
        public Engine()
        {
            Db = new SqliteConnection(ConnectionString); Db.Open();
            Register();
        }

        public void Dispose() => Db.Dispose();
        public bool InTx => SQLitePCL.raw.sqlite3_get_autocommit(Db.Handle) == 0;
        public void Begin() { if (!InTx) Exec("BEGIN IMMEDIATE"); }
        public void Commit() { if (InTx) Exec("COMMIT"); }
        public void Rollback() { if (InTx) Exec("ROLLBACK"); }

        public void Exec(string sql) { using (var c = Db.CreateCommand()) { c.CommandText = sql; c.ExecuteNonQuery(); } }

        // Runs a T-SQL batch statement by statement; each statement's outcome goes to onResult.
        public void Run(string tsql, IDictionary<string, object> prms, Action<StmtResult> onResult)
        {
            foreach (var toks in Translator.Split(Translator.Lex(tsql)))
            {
                var st = Translator.Translate(toks);
                switch (st.Kind)
                {
                    case "IGNORE": continue;
                    case "TX_BEGIN": Begin(); continue;
                    case "TX_COMMIT": Commit(); continue;
                    case "TX_ROLLBACK": Rollback(); continue;
                }
                onResult(RunOne(st, prms));
            }
        }

        StmtResult RunOne(Statement st, IDictionary<string, object> prms)
        {
            using (var cmd = Db.CreateCommand())
            {
                cmd.CommandText = Translator.Text(st.T);
                foreach (var p in st.T.Where(x => x.K == 'p').Select(x => x.S).Distinct(StringComparer.OrdinalIgnoreCase))
                {
                    if (prms == null || !prms.TryGetValue(p, out var v)) throw new Exception("Must declare the scalar variable \"" + p + "\".");
                    cmd.Parameters.AddWithValue(p, v ?? DBNull.Value);
                }
                var res = new StmtResult { CurCmd = st.Kind switch { "SELECT" => 0xC1, "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 } };
                using (var rd = cmd.ExecuteReader())
                {
                    if (rd.FieldCount > 0)
                    {
                        var origin = Origins(rd);
                        res.Rows = new List<object[]>();
                        while (rd.Read())
                        {
                            var row = new object[rd.FieldCount];
                            for (int i = 0; i < row.Length; i++) row[i] = rd.IsDBNull(i) ? null : rd.GetValue(i);
                            res.Rows.Add(row);
                        }
                        res.Cols = Columns(rd, origin, res.Rows, st);
                        res.Count = res.Rows.Count; res.CurCmd = 0xC1;
                    }
                    else if (res.CurCmd != 0) res.Count = Math.Max(0, rd.RecordsAffected);
                }
                if (st.Kind == "DDL") TableTypes.Clear();
                return res;
            }
        }

        static (string, string)[] Origins(SqliteDataReader rd)
        {
            var o = new (string, string)[rd.FieldCount];
            var tbl = rd.GetSchemaTable();
            foreach (System.Data.DataRow r in tbl.Rows)
                o[(int)r["ColumnOrdinal"]] = (r["BaseTableName"] as string, r["BaseColumnName"] as string);
            return o;
        }

        List<Column> Columns(SqliteDataReader rd, (string tbl, string col)[] origin, List<object[]> rows, Statement st)
        {
            Dictionary<string, string> hints = null; var cols = new List<Column>();
            for (int i = 0; i < rd.FieldCount; i++)
            {
                string name = rd.GetName(i), decl = null;
                if (!string.IsNullOrEmpty(origin[i].tbl)) decl = DeclType(origin[i].tbl, origin[i].col);
                if (decl == null) { hints ??= Translator.Hints(st.T, ColumnType); hints.TryGetValue(name, out decl); }
                var type = decl != null ? SqlType.Parse(decl) : Infer(rows, i);
                if (type.K == 's' && rows.Any(r => r[i] is string s && s.Length > 4000)) type.Size = -1;
                // A computed column's alias also loses its name here if it holds one of these
                // characters or starts with a digit, such as [a-b]. SQL Server keeps such aliases.
                if (string.IsNullOrEmpty(origin[i].tbl) && (name.IndexOfAny("()'\".*+-/|".ToCharArray()) >= 0 || (name.Length > 0 && char.IsDigit(name[0])))) name = "";
                cols.Add(new Column { Name = name, Type = type });
            }
            return cols;
        }

        static SqlType Infer(List<object[]> rows, int i)
        {
            var vals = rows.Select(r => r[i]).Where(v => v != null).ToList();
            if (vals.Count == 0 || vals.Any(v => v is string)) return new SqlType { K = 's', Size = 4000 };
            if (vals.Any(v => v is byte[])) return new SqlType { K = 'x', Size = -1 };
            if (vals.Any(v => v is double)) return new SqlType { K = 'f', Size = 8 };
            return new SqlType { K = 'i', Size = vals.All(v => (long)v >= int.MinValue && (long)v <= int.MaxValue) ? 4 : 8 };
        }

        // Declared (T-SQL) type of table.column, from the CREATE TABLE kept in the SQLite file.
        public string DeclType(string table, string col)
        {
            var map = TableTypes.GetOrAdd(table, t =>
            {
                var m = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                using (var c = Db.CreateCommand())
                {
                    c.CommandText = "SELECT name, type FROM pragma_table_info($t)"; c.Parameters.AddWithValue("$t", t);
                    using (var r = c.ExecuteReader()) while (r.Read()) m[r.GetString(0)] = r.GetString(1);
                }
                using (var c = Db.CreateCommand())
                {
                    c.CommandText = "SELECT sql FROM sqlite_master WHERE type = 'table' AND name = $t COLLATE NOCASE"; c.Parameters.AddWithValue("$t", t);
                    foreach (Match x in Regex.Matches(c.ExecuteScalar() as string ?? "", @"[\[""]?(\w+)[\]""]? INTEGER PRIMARY KEY AUTOINCREMENT /\*(\w+)\*/"))
                        m[x.Groups[1].Value] = x.Groups[2].Value;
                }
                return m;
            });
            return map.TryGetValue(col, out var d) && d != "" ? d : null;
        }

        // Declared type of a column name in any table (for SUM/MIN/MAX of a column seen through an alias).
        string ColumnType(string col)
        {
            using (var c = Db.CreateCommand())
            {
                c.CommandText = "SELECT p.type FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table' AND p.name = $c COLLATE NOCASE";
                c.Parameters.AddWithValue("$c", col);
                return c.ExecuteScalar() as string;
            }
        }

        static object N(object v) => v is DBNull ? null : v;

        void Register()
        {
            Db.CreateFunction("tconvert", (string t, object v) => Conv.To(t, N(v), null), true);
            Db.CreateFunction("tconvert", (string t, object v, object s) => Conv.To(t, N(v), N(s)), true);
            // TrimEnd also drops tabs and line breaks, while SQL Server's LEN ignores only
            // trailing spaces.
            Db.CreateFunction("len", (object v) => N(v) == null ? null : (object)(long)Conv.Str(v).TrimEnd().Length, true);
            Db.CreateFunction("charindex", (string a, string b) => a == null || b == null ? null : (object)(long)(b.IndexOf(a, StringComparison.OrdinalIgnoreCase) + 1), true);
            Db.CreateFunction("tleft", (string s, object n) => s?.Substring(0, Math.Min(s.Length, Convert.ToInt32(n))), true);
            Db.CreateFunction("tright", (string s, object n) => s?.Substring(Math.Max(0, s.Length - Convert.ToInt32(n))), true);
            Db.CreateFunction("upper", (string s) => s?.ToUpperInvariant(), true);
            Db.CreateFunction("lower", (string s) => s?.ToLowerInvariant(), true);
            Db.CreateFunction("newid", () => Guid.NewGuid().ToString().ToUpperInvariant(), false);
            Db.CreateFunction("serverproperty", (string p) => p?.ToLowerInvariant() switch
            {
                "engineedition" => 3L, "productversion" => "11.0.3128.0", _ => (object)null
            }, true);
            Db.CreateFunction("year", (object v) => N(v) == null ? null : (object)(long)Conv.Date(v, null).Year, true);
            Db.CreateFunction("month", (object v) => N(v) == null ? null : (object)(long)Conv.Date(v, null).Month, true);
            Db.CreateFunction("day", (object v) => N(v) == null ? null : (object)(long)Conv.Date(v, null).Day, true);
            Db.CreateFunction("datepart", (string p, object v) => N(v) == null ? null : (object)Conv.Part(p, Conv.Date(v, null)), true);
            Db.CreateFunction("dateadd", (string p, object n, object v) => N(v) == null || N(n) == null ? null : Conv.Fmt(Conv.Add(p, Convert.ToInt32(n), Conv.Date(v, null))), true);
            Db.CreateFunction("datediff", (string p, object a, object b) => N(a) == null || N(b) == null ? null : (object)Conv.Diff(p, Conv.Date(a, null), Conv.Date(b, null)), true);
        }
    }

    // Value conversions done the SQL Server way (CAST/CONVERT, dates kept as ISO text).
    static class Conv
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        static readonly Dictionary<long, string> Styles = new Dictionary<long, string> {
            [120] = "yyyy-MM-dd HH:mm:ss", [20] = "yyyy-MM-dd HH:mm:ss", [121] = "yyyy-MM-dd HH:mm:ss.fff", [21] = "yyyy-MM-dd HH:mm:ss.fff",
            [23] = "yyyy-MM-dd", [126] = "yyyy-MM-ddTHH:mm:ss.fff", [112] = "yyyyMMdd", [101] = "MM/dd/yyyy", [102] = "yyyy.MM.dd",
            [103] = "dd/MM/yyyy", [104] = "dd.MM.yyyy", [105] = "dd-MM-yyyy", [108] = "HH:mm:ss" };

        public static string Fmt(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
        public static string Str(object v) => v is double d ? d.ToString("R", Inv) : v is byte[] b ? BitConverter.ToString(b).Replace("-", "") : Convert.ToString(v, Inv);

        public static DateTime Date(object v, object style)
        {
            if (v is DateTime dt) return dt;
            if (v is long || v is double) return new DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v));
            var s = v.ToString().Trim();
            if (style != null && Styles.TryGetValue(Convert.ToInt64(style), out var f) && DateTime.TryParseExact(s, f, Inv, DateTimeStyles.None, out var r)) return r;
            return DateTime.Parse(s, Inv, DateTimeStyles.AllowWhiteSpaces);
        }

        public static object To(string type, object v, object style)
        {
            if (v == null) return null;
            var t = SqlType.Parse(type);
            switch (t.K)
            {
                // Here '1.5' gives 1, and no value is checked against the size of the target type.
                // SQL Server raises a conversion error for the first case and an overflow error
                // for the second.
                case 'i': return v is string s ? (long)decimal.Parse(s.Trim(), NumberStyles.Float, Inv) : Convert.ToInt64(v is double d ? Math.Truncate(d) : v);
                case 'b': return v is string b ? (b.Trim() == "1" || b.Trim().Equals("true", StringComparison.OrdinalIgnoreCase) ? 1L : 0L) : Convert.ToDouble(v) != 0 ? 1L : 0L;
                // The value is computed through double, so decimals lose digits beyond about 15
                // significant ones and the precision is not checked. SQL Server converts exactly
                // and raises overflow.
                case 'd': return Math.Round(v is string ds ? double.Parse(ds.Trim(), NumberStyles.Float, Inv) : Convert.ToDouble(v), t.S, MidpointRounding.AwayFromZero);
                case 'f': return v is string fs ? double.Parse(fs.Trim(), NumberStyles.Float, Inv) : Convert.ToDouble(v);
                case 't': return Fmt(Date(v, style));
                case 'D': return Date(v, style).ToString("yyyy-MM-dd", Inv);
                case 'g': return Guid.Parse(v.ToString()).ToString().ToUpperInvariant();
                case 'x': return v is byte[] ? v : System.Text.Encoding.Unicode.GetBytes(Str(v));
            }
            string r = Str(v);
            if (style != null && v is string && r.Length >= 10 && char.IsDigit(r[0]) && r[4] == '-' && Styles.TryGetValue(Convert.ToInt64(style), out var f))
                r = Date(r, null).ToString(f, Inv);
            return t.Size > 0 && r.Length > t.Size ? r.Substring(0, t.Size) : r;
        }

        static string Unit(string p) => p.ToLowerInvariant() switch
        {
            "yy" or "yyyy" => "year", "mm" or "m" => "month", "dd" or "d" or "dy" or "y" or "dayofyear" => "day",
            "hh" => "hour", "mi" or "n" => "minute", "ss" or "s" => "second", var x => x
        };

        /// <summary>
        /// Units not listed, such as week or quarter, fall to day of month here, and dy and
        /// dayofyear map there too. SQL Server gives day of year for dy and raises an error for
        /// unknown parts.
        /// </summary>
        public static long Part(string p, DateTime d) => Unit(p) switch
        {
            "year" => d.Year, "month" => d.Month, "hour" => d.Hour, "minute" => d.Minute, "second" => d.Second, _ => d.Day
        };

        public static DateTime Add(string p, int n, DateTime d) => Unit(p) switch
        {
            "year" => d.AddYears(n), "month" => d.AddMonths(n), "hour" => d.AddHours(n), "minute" => d.AddMinutes(n), "second" => d.AddSeconds(n), _ => d.AddDays(n)
        };

        /// <summary>
        /// Minutes and seconds count whole elapsed units here: 10:00:59 to 10:01:00 gives 0
        /// minutes. SQL Server counts the minute boundary crossed and gives 1.
        /// </summary>
        public static long Diff(string p, DateTime a, DateTime b) => Unit(p) switch
        {
            "year" => b.Year - a.Year, "month" => b.Year * 12 + b.Month - a.Year * 12 - a.Month,
            "hour" => (long)(b.Date.AddHours(b.Hour) - a.Date.AddHours(a.Hour)).TotalHours,
            "minute" => (long)Math.Floor((b - a).TotalMinutes), "second" => (long)Math.Floor((b - a).TotalSeconds), _ => (long)(b.Date - a.Date).TotalDays
        };
    }
}
