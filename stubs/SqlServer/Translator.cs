// Stand-in for Microsoft SQL Server (see Program.cs): reads T-SQL into tokens, rewrites the
// T-SQL shapes the booking application sends into SQLite, and gives SQLite the T-SQL
// functions it lacks (datediff, convert/cast, implicit date and int conversion).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

/// <summary>
/// Turns a T-SQL statement into SQLite text. Lexer splits the statement into tokens, and Translator
/// rewrites that token list in a fixed order of passes: function calls, string '+', date
/// comparisons, then the values for insert and update targets. The rewritten text calls functions
/// by name that TSql registers on the connection, and these do the conversions at run time. Schema
/// supplies the column types that decide which of these rewrites apply.
/// </summary>
class Token
{
    public char Kind;    // w word, q [quoted] name, s 'string', n number, v @variable, o operator, r SQLite text
    public string Text;
    public Token(char kind, string text) { Kind = kind; Text = text; }
    public bool Is(string word) => Kind == 'w' && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
    public bool Op(string o) => Kind == 'o' && Text == o;
    public bool Name => Kind == 'w' || Kind == 'q';
    public string Sql => Kind == 's' ? "'" + Text.Replace("'", "''") + "'" : Kind == 'q' ? "\"" + Text.Replace("\"", "\"\"") + "\"" : Text;
}

class SqlError : Exception
{
    // SQLite keeps only the message of an error thrown inside a function; the session takes
    // the number from here.
    [ThreadStatic] public static SqlError Last;
    public int Number;
    public SqlError(int number, string message) : base(message) { Number = number; Last = this; }
}

static class Lexer
{
    static readonly string[] Ops2 = { "<=", ">=", "<>", "!=", "!<", "!>", "||" };

    static bool WordChar(char c) => char.IsLetterOrDigit(c) || c == '_' || c == '#' || c == '$' || c == '@';

    public static List<Token> Lex(string s)
    {
        var t = new List<Token>();
        int i = 0;
        while (i < s.Length)
        {
            char c = s[i];
            char next = i + 1 < s.Length ? s[i + 1] : '\0';
            if (char.IsWhiteSpace(c)) { i++; continue; }
            if (c == '-' && next == '-') { while (i < s.Length && s[i] != '\n') i++; continue; }
            if (c == '/' && next == '*') { int e = s.IndexOf("*/", i + 2, StringComparison.Ordinal); i = e < 0 ? s.Length : e + 2; continue; }
            if ((c == 'N' || c == 'n') && next == '\'') { i++; c = '\''; }
            if (c == '\'' || c == '[' || c == '"')
            {
                char close = c == '[' ? ']' : c;
                var b = new StringBuilder();
                for (i++; ; )
                {
                    if (i >= s.Length) throw new SqlError(105, "Unclosed quotation mark after the character string '" + b + "'.");
                    if (s[i] == close && i + 1 < s.Length && s[i + 1] == close) { b.Append(close); i += 2; }
                    else if (s[i] == close) { i++; break; }
                    else b.Append(s[i++]);
                }
                t.Add(new Token(c == '\'' ? 's' : 'q', b.ToString()));
                continue;
            }
            int j = i + 1;
            if (char.IsDigit(c) || c == '.' && char.IsDigit(next))
            {
                while (j < s.Length && (char.IsDigit(s[j]) || s[j] == '.')) j++;
                t.Add(new Token('n', s.Substring(i, j - i)));
            }
            else if (c == '@' || WordChar(c))
            {
                while (j < s.Length && WordChar(s[j])) j++;
                string w = s.Substring(i, j - i);
                t.Add(c == '@' ? new Token('v', w.ToLowerInvariant()) : new Token('w', w));
            }
            else if (Ops2.Contains(s.Substring(i, Math.Min(2, s.Length - i)))) { j = i + 2; t.Add(new Token('o', s.Substring(i, 2))); }
            else t.Add(new Token('o', c.ToString()));
            i = j;
        }
        return t;
    }
}

// Tables and columns of the open database, for the rewrites that depend on a column's type.
class Schema
{
    public long Version;
    public Dictionary<string, List<string[]>> Tables = new Dictionary<string, List<string[]>>(StringComparer.OrdinalIgnoreCase);
    public HashSet<string> Text = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
    public HashSet<string> Dates = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

    public static Schema Load(SqliteConnection con, long version)
    {
        var s = new Schema { Version = version };
        using (var c = con.CreateCommand())
        {
            c.CommandText = "select m.name, p.name, p.type, p.pk from sqlite_master m join pragma_table_info(m.name) p where m.type = 'table' and m.name not like 'sqlite%' order by m.name, p.cid";
            using (var r = c.ExecuteReader())
                while (r.Read())
                {
                    string table = r.GetString(0), col = r.GetString(1), type = r.GetString(2);
                    if (!s.Tables.ContainsKey(table)) s.Tables[table] = new List<string[]>();
                    // name, declared type, "pk" for the identity column
                    s.Tables[table].Add(new[] { col, type, r.GetInt32(3) == 1 && type == "integer" ? "pk" : "" });
                    if (Kind(type) == 's') s.Text.Add(col);
                    if (Kind(type) == 'd') s.Dates.Add(col);
                }
        }
        return s;
    }

    // i int, l bigint, b bit, d datetime, f float, m decimal, s string, '?' unknown
    public static char Kind(string type)
    {
        type = (type ?? "").ToLowerInvariant();
        if (type.Contains("bigint")) return 'l';
        if (type.Contains("int")) return 'i';
        if (type.StartsWith("bit")) return 'b';
        if (type.Contains("date") || type.Contains("time")) return 'd';
        if (type.Contains("char") || type.Contains("text")) return 's';
        if (type.Contains("float") || type.Contains("real")) return 'f';
        if (type.Contains("dec") || type.Contains("num") || type.Contains("money")) return 'm';
        return '?';
    }

    public char ColumnKind(string table, string col)
    {
        List<string[]> cols;
        if (!Tables.TryGetValue(table, out cols)) return '?';
        var c = cols.Find(x => string.Equals(x[0], col, StringComparison.OrdinalIgnoreCase));
        return c == null ? '?' : Kind(c[1]);
    }
}

// Rewrites one T-SQL statement into SQLite.
class Translator
{
    const string Now = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')";
    static readonly string[] Compare = { "=", "<>", "!=", "<", ">", "<=", ">=", "!<", "!>" };
    static readonly string[] TextFunctions = { "replace", "ltrim", "rtrim", "upper", "lower", "substring", "left", "right" };
    readonly Schema schema;
    readonly Func<string, bool> varIsText;
    public bool UsesIdentity;

    public Translator(Schema schema, Func<string, bool> varIsText) { this.schema = schema; this.varIsText = varIsText; }

    public string Sql(List<Token> t) => Join(Rewrite(t));

    public static string Join(IEnumerable<Token> t) => string.Join(" ", t.Select(x => x.Sql));

    public List<Token> Rewrite(List<Token> t)
    {
        t = Functions(t);
        Concat(t);
        t = Dates(t);
        if (t.Count > 2 && (t[0].Is("insert") || t[0].Is("update"))) t = Targets(t);
        return t;
    }

    static Token W(string s) => new Token('w', s);
    static Token O(string s) => new Token('o', s);

    // index of the ')' that closes the '(' at open
    public static int Close(List<Token> t, int open)
    {
        int depth = 0;
        for (int i = open; i < t.Count; i++)
        {
            if (t[i].Op("(")) depth++;
            else if (t[i].Op(")") && --depth == 0) return i;
        }
        throw new SqlError(102, "Incorrect syntax near '('.");
    }

    // [start, end) ranges of the comma-separated items between from and to, at the top level
    public static List<int[]> Split(List<Token> t, int from, int to)
    {
        var r = new List<int[]>();
        int depth = 0, start = from;
        for (int i = from; i < to; i++)
        {
            if (t[i].Op("(")) depth++;
            else if (t[i].Op(")")) depth--;
            else if (depth == 0 && t[i].Op(",")) { r.Add(new[] { start, i }); start = i + 1; }
        }
        if (to > start) r.Add(new[] { start, to });
        return r;
    }

    static string Text(List<Token> t, int from, int to) => string.Concat(t.Skip(from).Take(to - from).Select(x => x.Text)).ToLowerInvariant();

    // with(nolock), top N, cast, convert, datediff, getdate, isnull, scope_identity
    List<Token> Functions(List<Token> s)
    {
        var t = new List<Token>();
        for (int i = 0; i < s.Count; i++)
        {
            Token x = s[i];
            bool call = i + 1 < s.Count && s[i + 1].Op("(");
            string w = x.Kind == 'w' ? x.Text.ToLowerInvariant() : "";
            if (w == "with" && call && i + 2 < s.Count && s[i + 2].Is("nolock")) { i = Close(s, i + 1); continue; }
            if (w == "top" && i > 0 && (s[i - 1].Is("select") || s[i - 1].Is("distinct")))
            {
                // select top N ... becomes select ... limit N, at the end of this select
                int k = s[i + 1].Op("(") ? i + 4 : i + 2;
                string n = s[k - 1].Op(")") ? s[k - 2].Text : s[k - 1].Text;
                int end = k, depth = 0;
                for (; end < s.Count; end++)
                {
                    if (s[end].Op("(")) depth++;
                    else if (s[end].Op(")") && depth-- == 0) break;
                }
                t.AddRange(Functions(s.GetRange(k, end - k)));
                t.Add(W("limit"));
                t.Add(new Token('n', n));
                i = end - 1;
                continue;
            }
            if (w == "cast" && call)
            {
                int close = Close(s, i + 1), depth = 0, at = -1;
                for (int j = i + 2; j < close; j++)
                {
                    if (s[j].Op("(")) depth++;
                    else if (s[j].Op(")")) depth--;
                    else if (depth == 0 && s[j].Is("as")) at = j;
                }
                if (at < 0) throw new SqlError(102, "Incorrect syntax near 'cast'.");
                t.AddRange(new[] { W("tsql_convert"), O("("), new Token('s', Text(s, at + 1, close)), O(",") });
                t.AddRange(Functions(s.GetRange(i + 2, at - i - 2)));
                t.Add(O(")"));
                i = close;
                continue;
            }
            if (w == "convert" && call)
            {
                int comma = Split(s, i + 2, Close(s, i + 1))[0][1];
                t.AddRange(new[] { W("tsql_convert"), O("("), new Token('s', Text(s, i + 2, comma)) });
                i = comma - 1;
                continue;
            }
            if (w == "datediff" && call)
            {
                t.AddRange(new[] { W("tsql_datediff"), O("("), new Token('s', s[i + 2].Text.ToLowerInvariant()) });
                i += 2;
                continue;
            }
            if (w == "getdate" && call) { t.Add(new Token('r', Now)); i += 2; continue; }
            if (w == "isnull" && call) { t.Add(W("ifnull")); continue; }
            if (w == "scope_identity" && call || x.Kind == 'v' && x.Text == "@@identity")
            {
                UsesIdentity = true;
                t.Add(new Token('r', "last_insert_rowid()"));
                if (call) i += 2;
                continue;
            }
            t.Add(x);
        }
        return t;
    }

    // '+' joins strings when one of its operands is a string, as in T-SQL; SQLite's '+' only adds.
    void Concat(List<Token> t)
    {
        for (int i = 0; i < t.Count; i++)
        {
            if (t[i].Op("(") && i > 0 && t[i - 1].Name) continue;   // a function's arguments, not a term
            var plus = new List<int>();
            bool text = Chain(t, i, plus);
            // Any text operand turns every '+' in the chain into '||', so '1' + 2 gives '12' here,
            // while SQL Server converts the string to int by type precedence and gives 3.
            if (text) foreach (int p in plus) t[p] = O("||");
        }
    }

    bool Chain(List<Token> t, int j, List<int> plus)
    {
        bool text = false;
        while (true)
        {
            int e = Primary(t, j, ref text);
            while (e >= 0 && e < t.Count && (t[e].Op("*") || t[e].Op("/") || t[e].Op("%"))) e = Primary(t, e + 1, ref text);
            if (e < 0 || e >= t.Count || !(t[e].Op("+") || t[e].Op("-") || t[e].Op("||"))) return text;
            if (t[e].Op("+")) plus?.Add(e);
            if (t[e].Op("||")) text = true;
            j = e + 1;
        }
    }

    // index after the operand at j (-1 if none starts there); text is set if it is a string
    int Primary(List<Token> t, int j, ref bool text)
    {
        if (j >= t.Count) return -1;
        Token x = t[j];
        if (x.Op("(")) { if (Chain(t, j + 1, null)) text = true; return Close(t, j) + 1; }
        if (x.Kind == 's' || x.Kind == 'v' && varIsText(x.Text)) { text = true; return j + 1; }
        if (x.Kind == 'v' || x.Kind == 'n' || x.Kind == 'r') return j + 1;
        if (!x.Name) return -1;
        if (x.Is("case"))
        {
            for (int k = j + 1, depth = 1; k < t.Count; k++)
            {
                if (t[k].Is("case")) depth++;
                else if (t[k].Is("end") && --depth == 0) return k + 1;
            }
            return -1;
        }
        if (j + 1 < t.Count && t[j + 1].Op("("))
        {
            string f = x.Text.ToLowerInvariant();
            if (f == "tsql_convert" && (t[j + 2].Text.Contains("char") || t[j + 2].Text.Contains("text"))
                || f == "ifnull" && Chain(t, j + 2, null) || TextFunctions.Contains(f)) text = true;
            return Close(t, j + 1) + 1;
        }
        int n = j;
        while (n + 2 < t.Count && t[n + 1].Op(".") && t[n + 2].Name) n += 2;
        if (schema.Text.Contains(t[n].Text)) text = true;
        return n + 1;
    }

    // A string or variable compared with a datetime column is read as a date, as SQL Server does.
    List<Token> Dates(List<Token> t)
    {
        var wrap = new HashSet<int>();
        for (int i = 1; i + 1 < t.Count; i++)
        {
            if (t[i].Kind != 'o' || !Compare.Contains(t[i].Text)) continue;
            int r = i + 1;
            while (r + 2 < t.Count && t[r].Name && t[r + 1].Op(".")) r += 2;
            bool leftDate = t[i - 1].Name && schema.Dates.Contains(t[i - 1].Text);
            bool rightDate = t[r].Name && schema.Dates.Contains(t[r].Text) && !(r + 1 < t.Count && t[r + 1].Op("("));
            if (leftDate && (t[i + 1].Kind == 's' || t[i + 1].Kind == 'v')) wrap.Add(i + 1);
            if (rightDate && (t[i - 1].Kind == 's' || t[i - 1].Kind == 'v')) wrap.Add(i - 1);
        }
        if (wrap.Count == 0) return t;
        var res = new List<Token>();
        for (int i = 0; i < t.Count; i++)
            if (wrap.Contains(i)) res.AddRange(new[] { W("tsql_dt"), O("("), t[i], O(")") });
            else res.Add(t[i]);
        return res;
    }

    // Values written to int and datetime columns get SQL Server's implicit conversion ('' is 0).
    List<Token> Targets(List<Token> t)
    {
        int i = t[1].Is("into") ? 2 : 1;
        while (i + 2 < t.Count && t[i + 1].Op(".")) i += 2;
        string table = t[i].Text;
        List<string[]> cols;
        if (!schema.Tables.TryGetValue(table, out cols)) return t;
        i++;
        var res = t.GetRange(0, i);
        if (t[0].Is("insert"))
        {
            var names = cols.Where(c => c[2] != "pk").Select(c => c[0]).ToList();
            if (i < t.Count && t[i].Op("("))
            {
                int c = Close(t, i);
                names = t.GetRange(i + 1, c - i - 1).Where(x => x.Name).Select(x => x.Text).ToList();
                res.AddRange(t.GetRange(i, c - i + 1));
                i = c + 1;
            }
            if (i >= t.Count || !t[i].Is("values")) return t;
            res.Add(t[i++]);
            while (i < t.Count && t[i].Op("("))
            {
                int c = Close(t, i);
                res.Add(t[i]);
                var args = Split(t, i + 1, c);
                for (int a = 0; a < args.Count; a++)
                {
                    if (a > 0) res.Add(O(","));
                    Convert(res, t.GetRange(args[a][0], args[a][1] - args[a][0]), a < names.Count ? schema.ColumnKind(table, names[a]) : '?');
                }
                res.Add(t[c]);
                i = c + 1;
                if (i < t.Count && t[i].Op(",")) res.Add(t[i++]);
            }
        }
        else
        {
            if (!t[i].Is("set")) return t;
            res.Add(t[i++]);
            while (i < t.Count)
            {
                int eq = i;
                while (eq < t.Count && !t[eq].Op("=")) eq++;
                if (eq >= t.Count) return t;
                res.AddRange(t.GetRange(i, eq - i + 1));
                int e = eq + 1, depth = 0;
                for (; e < t.Count; e++)
                {
                    if (t[e].Op("(")) depth++;
                    else if (t[e].Op(")")) depth--;
                    else if (depth == 0 && (t[e].Op(",") || t[e].Is("where") || t[e].Is("from"))) break;
                }
                Convert(res, t.GetRange(eq + 1, e - eq - 1), schema.ColumnKind(table, t[eq - 1].Text));
                i = e;
                if (e < t.Count && t[e].Op(",")) res.Add(t[i++]);
                else break;
            }
        }
        res.AddRange(t.GetRange(i, t.Count - i));
        return res;
    }

    static void Convert(List<Token> res, List<Token> value, char kind)
    {
        string f = kind == 'i' || kind == 'l' || kind == 'b' ? "tsql_int" : kind == 'd' ? "tsql_dt" : null;
        if (f != null) res.AddRange(new[] { W(f), O("(") });
        res.AddRange(value);
        if (f != null) res.Add(O(")"));
    }

    // CREATE TABLE with T-SQL column types: identity becomes SQLite's autoincrement key, text
    // columns compare without case as under SQL Server's default collation, (max) is dropped.
    public string CreateTable(List<Token> t)
    {
        int i = 2;
        while (i + 2 < t.Count && t[i + 1].Op(".")) i += 2;
        string name = t[i].Sql;
        int close = Close(t, i + 1);
        var defs = new List<string>();
        foreach (var range in Split(t, i + 2, close))
        {
            var d = Functions(t.GetRange(range[0], range[1] - range[0]));
            d.RemoveAll(x => x.Is("clustered") || x.Is("nonclustered"));
            // The identity seed and increment are dropped, so identity(100,5) still numbers rows
            // from 1 by 1, unlike SQL Server.
            if (d.Any(x => x.Is("identity"))) { defs.Add(d[0].Sql + " integer PRIMARY KEY AUTOINCREMENT"); continue; }
            if (d[0].Is("constraint") || d[0].Is("primary") || d[0].Is("unique")) { defs.Add(Join(d)); continue; }
            string type = d[1].Text;
            int k = 2;
            if (k < d.Count && d[k].Op("("))
            {
                int c = Close(d, k);
                if (!d[k + 1].Is("max")) type += Text(d, k, c + 1);
                k = c + 1;
            }
            // SQLite's NOCASE folds only ASCII letters, so accented or other non-ASCII letters
            // still compare with case here, unlike SQL Server's case-insensitive default
            // collation.
            if (Schema.Kind(type) == 's') type += " COLLATE NOCASE";
            defs.Add(d[0].Sql + " " + type + " " + Join(d.Skip(k)));
        }
        return "CREATE TABLE " + name + " (" + string.Join(", ", defs) + ")";
    }
}

// T-SQL functions and conversions, registered on every SQLite connection.
static class TSql
{
    static readonly Regex Ymd = new Regex(@"^(\d{4})[-/.](\d{1,2})[-/.](\d{1,2})(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:\.(\d{1,7}))?)?)?$");
    public static readonly Regex Stored = new Regex(@"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d\d\d$");
    static readonly Dictionary<int, string> Styles = new Dictionary<int, string>
    {
        { 23, "yyyy-MM-dd" }, { 108, "HH:mm:ss" }, { 120, "yyyy-MM-dd HH:mm:ss" }, { 121, "yyyy-MM-dd HH:mm:ss.fff" },
    };

    public static void Register(SqliteConnection c)
    {
        c.CreateFunction("tsql_dt", (object v) => Dt(v));
        c.CreateFunction("tsql_int", (object v) => Int(v));
        c.CreateFunction("tsql_convert", (string type, object v) => Convert(type, v, null));
        c.CreateFunction("tsql_convert", (string type, object v, object style) => Convert(type, v, style));
        c.CreateFunction("tsql_datediff", (string part, object a, object b) => DateDiff(part, a, b));
    }

    static bool Null(object v) => v == null || v is DBNull;

    // Dates are stored as text in one sortable form, yyyy-MM-dd HH:mm:ss.fff.
    public static string Store(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);

    // the forms DateTime.ToString() gives under zh-CN (2026/12/15 9:05:00) and ISO-like ones
    public static DateTime? Date(object v)
    {
        if (Null(v)) return null;
        // Only year-first forms with separators match, so an unseparated '20261215', which SQL
        // Server reads as a date, fails here with error 241.
        Match m = Ymd.Match(v.ToString().Trim());
        if (!m.Success) throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
        int G(int n) => m.Groups[n].Success ? int.Parse(m.Groups[n].Value) : 0;
        try
        {
            string ms = (m.Groups[7].Value + "000").Substring(0, 3);
            // The milliseconds are kept exactly as written, while SQL Server's datetime rounds
            // them to steps of .000, .003 or .007 seconds.
            return new DateTime(G(1), G(2), G(3)).AddHours(G(4)).AddMinutes(G(5)).AddSeconds(G(6)).AddMilliseconds(int.Parse(ms));
        }
        catch (ArgumentOutOfRangeException)
        {
            throw new SqlError(242, "The conversion of a varchar data type to a datetime data type resulted in an out-of-range value.");
        }
    }

    public static object Dt(object v) => Null(v) ? null : Store(Date(v).Value);

    public static object Int(object v)
    {
        // The value is not checked against the 32-bit int range, so '3000000000' converts here
        // where SQL Server fails. A bit target keeps the number as it is, so 5 stays 5 where SQL
        // Server gives 1. A 'true' or 'false' string fails here with error 245, while SQL Server
        // converts it to bit.
        if (Null(v) || v is long) return v;
        if (v is double) return (long)(double)v;
        string s = v.ToString().Trim();
        long n;
        if (s == "") return 0L;
        if (long.TryParse(s, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out n)) return n;
        throw new SqlError(245, "Conversion failed when converting the nvarchar value '" + s + "' to data type int.");
    }

    // convert(type, value[, style]) and cast(value as type)
    public static object Convert(string type, object v, object style)
    {
        if (Null(v)) return null;
        char kind = Schema.Kind(type);
        if (kind == 'i' || kind == 'l' || kind == 'b') return Int(v);
        // A date result keeps a midnight time, as in 2026-12-15 00:00:00.000, while SQL Server's
        // date type has no time part.
        if (kind == 'd') return type.StartsWith("date") && !type.StartsWith("datetime") ? Store(Date(v).Value.Date) : Dt(v);
        if (kind == 'f' || kind == 'm')
        {
            double d;
            if (v is long || v is double) return System.Convert.ToDouble(v);
            // The scale of decimal(p,s) is not applied: cast(1.2345 as decimal(10,2)) gives 1.2345
            // here, while SQL Server gives 1.23.
            if (double.TryParse(v.ToString().Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
            throw new SqlError(8114, "Error converting data type nvarchar to numeric.");
        }
        if (kind != 's') return v;
        string s;
        if (v is string && Stored.IsMatch((string)v))
        {
            DateTime d = Date(v).Value;
            int st = Null(style) ? 0 : (int)System.Convert.ToInt64(style);
            string f;
            // Only styles 23, 108, 120 and 121 are known. Any other style, such as 101 or 103,
            // falls back to the style 0 form, while SQL Server formats by that style.
            s = Styles.TryGetValue(st, out f) ? d.ToString(f, CultureInfo.InvariantCulture)
                : string.Format(CultureInfo.InvariantCulture, "{0:MMM} {1,2} {0:yyyy} {2,2}:{0:mm}{3}", d, d.Day, d.Hour % 12 == 0 ? 12 : d.Hour % 12, d.Hour < 12 ? "AM" : "PM");
        }
        else s = System.Convert.ToString(v, CultureInfo.InvariantCulture);
        Match len = Regex.Match(type, @"\((\d+)\)");
        int n = len.Success ? int.Parse(len.Groups[1].Value) : type.Contains("(") ? int.MaxValue : 30;
        if (s.Length > n) s = s.Substring(0, n);
        if (type.StartsWith("char") || type.StartsWith("nchar")) s = s.PadRight(n);
        return s;
    }

    // datediff counts the boundaries of the unit crossed between a and b
    public static object DateDiff(string part, object a, object b)
    {
        DateTime? x = Date(a), y = Date(b);
        if (x == null || y == null) return null;
        DateTime p = x.Value, q = y.Value;
        switch (part)
        {
            case "year": case "yy": case "yyyy": return (long)(q.Year - p.Year);
            case "month": case "mm": case "m": return (long)((q.Year - p.Year) * 12 + q.Month - p.Month);
            case "day": case "dd": case "d": case "dayofyear": case "dy": case "y": return Units(p, q, TimeSpan.TicksPerDay);
            case "hour": case "hh": return Units(p, q, TimeSpan.TicksPerHour);
            case "minute": case "mi": case "n": return Units(p, q, TimeSpan.TicksPerMinute);
            case "second": case "ss": case "s": return Units(p, q, TimeSpan.TicksPerSecond);
        }
        // week, quarter, weekday and the parts below a second fail here with error 155, while SQL
        // Server's datediff accepts them.
        throw new SqlError(155, "'" + part + "' is not a recognized datediff option.");
    }

    static long Units(DateTime p, DateTime q, long unit) => q.Ticks / unit - p.Ticks / unit;
}
