// Stand-in for Microsoft SQL Server (see Program.cs): runs T-SQL batches against one SQLite
// database: control flow (if/else, begin/end), variables, statements, and their results.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

class Var
{
    public string Type;    // declared T-SQL type, e.g. "int", "nvarchar(50)", "datetime"
    public object Value;   // long, double, string (dates as TSql.Store) or null
    public bool IsText => Schema.Kind(Type) == 's' || Type == null && Value is string;
}

class Node
{
    public char Kind;           // s statement, i if, b block, d declare, v set variable
    public List<Token> Tokens;  // statement, condition, expression or initial value
    public string Name, Type;   // variable
    public List<Node> Body = new List<Node>();   // block; if: then, else; declare: its variables
}

// Splits a batch into statements; T-SQL needs no ';' between them.
class Parser
{
    static readonly HashSet<string> Starts = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
    {
        "select", "insert", "update", "delete", "truncate", "declare", "set", "if", "begin", "end", "else", "use",
        "backup", "create", "drop", "alter", "exec", "execute", "print", "return", "while", "commit", "rollback",
    };
    readonly List<Token> t;
    int pos;

    public Parser(List<Token> t) { this.t = t; }

    Token Peek => pos < t.Count ? t[pos] : new Token('o', "");

    public List<Node> Batch()
    {
        var r = new List<Node>();
        for (Node n; (n = Statement()) != null; ) r.Add(n);
        return r;
    }

    Node Statement()
    {
        while (Peek.Op(";")) pos++;
        if (pos >= t.Count) return null;
        Token x = t[pos];
        if (x.Is("if"))
        {
            pos++;
            var n = new Node { Kind = 'i', Tokens = Collect("") };
            n.Body.Add(Statement() ?? throw new SqlError(102, "Incorrect syntax near the end of the batch."));
            while (Peek.Op(";")) pos++;
            if (Peek.Is("else")) { pos++; n.Body.Add(Statement() ?? throw new SqlError(102, "Incorrect syntax near 'else'.")); }
            return n;
        }
        if (x.Is("begin") && !(pos + 1 < t.Count && (t[pos + 1].Is("tran") || t[pos + 1].Is("transaction"))))
        {
            pos++;
            var n = new Node { Kind = 'b' };
            while (true)
            {
                while (Peek.Op(";")) pos++;
                if (Peek.Is("end")) { pos++; return n; }
                n.Body.Add(Statement() ?? throw new SqlError(102, "Incorrect syntax near 'begin'."));
            }
        }
        if (x.Is("declare"))
        {
            pos++;
            var n = new Node { Kind = 'd' };
            while (true)
            {
                if (Peek.Kind != 'v') throw new SqlError(102, "Incorrect syntax near 'declare'.");
                var v = new Node { Kind = 'v', Name = t[pos++].Text };
                if (Peek.Is("as")) pos++;
                int start = pos++;
                if (Peek.Op("(")) pos = Translator.Close(t, pos) + 1;
                v.Type = string.Concat(t.GetRange(start, pos - start).Select(y => y.Text)).ToLowerInvariant();
                if (Peek.Op("=")) { pos++; v.Tokens = Collect("", true); }
                n.Body.Add(v);
                if (!Peek.Op(",")) return n;
                pos++;
            }
        }
        if (x.Is("set") && pos + 2 < t.Count && t[pos + 1].Kind == 'v' && t[pos + 2].Op("="))
        {
            pos += 3;
            return new Node { Kind = 'v', Name = t[pos - 2].Text, Tokens = Collect("") };
        }
        if (x.Is("end") || x.Is("else")) throw new SqlError(156, "Incorrect syntax near the keyword '" + x.Text + "'.");
        pos++;
        var s = new Node { Kind = 's', Tokens = new List<Token> { x } };
        s.Tokens.AddRange(Collect(x.Text.ToLowerInvariant()));
        return s;
    }

    // tokens up to where the statement that began with the keyword first ends: a ';', or a
    // keyword at the top level that starts another statement
    List<Token> Collect(string first, bool comma = false)
    {
        int start = pos, depth = 0, cases = 0;
        bool set = false, rows = false;
        for (; pos < t.Count; pos++)
        {
            Token x = t[pos];
            if (x.Op("(")) depth++;
            else if (x.Op(")")) depth--;
            if (depth > 0) continue;
            if (x.Op(";") || comma && x.Op(",")) break;
            if (x.Kind != 'w') continue;
            if (x.Is("case")) cases++;
            else if (x.Is("end") && cases > 0) cases--;
            else if (x.Is("values")) rows = true;
            else if (cases == 0 && Starts.Contains(x.Text))
            {
                Token prev = pos > 0 ? t[pos - 1] : x;
                bool compound = prev.Is("union") || prev.Is("all") || prev.Is("except") || prev.Is("intersect");
                if (x.Is("select") && (compound || first == "insert" && !rows)) { rows = true; continue; }
                if (x.Is("set") && first == "update" && !set) { set = true; continue; }
                break;
            }
        }
        return t.GetRange(start, pos - start);
    }
}

class Session : IDisposable
{
    static readonly (string, int, string)[] Errors =
    {
        (@"no such table: (?:\w+\.)?(\S+?)'?\.?$", 208, "Invalid object name '{0}'."),
        (@"no such column: (\S+?)'?\.?$", 207, "Invalid column name '{0}'."),
        (@"near ""(.*?)"": syntax error", 102, "Incorrect syntax near '{0}'."),
        (@"(incomplete input)", 102, "Incorrect syntax near the end of the batch."),
        (@"NOT NULL constraint failed: \w+\.(\w+)", 515, "Cannot insert the value NULL into column '{0}'; column does not allow nulls."),
        (@"UNIQUE constraint failed: (\w+)", 2627, "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object '{0}'."),
        (@"table (\S+) already exists", 2714, "There is already an object named '{0}' in the database."),
        (@"following parameters: (\S+?)'?\.?$", 137, "Must declare the scalar variable \"{0}\"."),
    };
    readonly string folder, loginDb;
    public string Db;
    SqliteConnection con;
    Schema schema;
    Dictionary<string, Var> vars = new Dictionary<string, Var>();
    Tds w;
    bool inTran;
    long tranId;

    public Session(string folder, string db)
    {
        this.folder = folder;
        loginDb = db == "" ? "master" : db;
        Open(loginDb);
    }

    // Each database is <folder>/<name>.db, made on first use.
    void Open(string db)
    {
        if (db != Path.GetFileName(db) || db.StartsWith(".")) throw new SqlError(911, "Database '" + db + "' does not exist. Make sure that the name is entered correctly.");
        var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = Path.Combine(folder, db.ToLowerInvariant() + ".db"), Pooling = false }.ToString());
        c.Open();
        TSql.Register(c);
        foreach (string sql in new[] { "PRAGMA journal_mode=WAL",
            "CREATE TEMP VIEW sysobjects AS SELECT name, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS type FROM main.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%'" })
            using (var k = c.CreateCommand()) { k.CommandText = sql; k.ExecuteNonQuery(); }
        con?.Dispose();
        con = c;
        Db = db;
        schema = null;
        inTran = false;
    }

    public void Dispose() => con?.Dispose();

    // The pool hands the connection on: an open transaction ends, the login's database is back.
    public void Reset()
    {
        if (inTran) Exec("ROLLBACK");
        inTran = false;
        if (Db != loginDb) Open(loginDb);
    }

    public byte[] Batch(string sql, Dictionary<string, Var> parameters)
    {
        w = new Tds();
        vars = parameters ?? new Dictionary<string, Var>();
        bool failed = false;
        try
        {
            long version = (long)Scalar("PRAGMA schema_version");
            if (schema == null || schema.Version != version) schema = Schema.Load(con, version);
            foreach (Node n in new Parser(Lexer.Lex(sql)).Batch()) Run(n);
        }
        catch (Exception e) when (e is SqlError || e is SqliteException)
        {
            SqlError s = e as SqlError ?? SqlError.Last ?? Map(e.Message);
            Console.Error.WriteLine("error " + s.Number + ": " + s.Message + "\n  in: " + sql.Trim());
            w.Error(s.Number, s.Message);
            failed = true;
        }
        return w.Finish(failed);
    }

    // TRANSMGR: 5 begin, 7 commit, 8 rollback
    public byte[] Transaction(int request)
    {
        w = new Tds();
        try
        {
            if (request == 5) Exec("BEGIN IMMEDIATE");
            else if (inTran) Exec(request == 7 ? "COMMIT" : "ROLLBACK");
        }
        catch (SqliteException e)
        {
            // Any SQLite failure to begin, commit or roll back is reported as error 1205 with
            // SQLite's own message; SQL Server reports a number and message that fit the cause.
            w.Error(1205, e.Message);
            return w.Finish(true);
        }
        inTran = request == 5;
        w.EnvTran(request == 5 ? 8 : request == 7 ? 9 : 10, request == 5 ? ++tranId : tranId);
        return w.Finish(false);
    }

    static SqlError Map(string message)
    {
        foreach (var (pattern, number, text) in Errors)
        {
            Match m = Regex.Match(message, pattern);
            if (m.Success) return new SqlError(number, string.Format(text, m.Groups[1].Value));
        }
        // A SQLite message that matches none of the patterns comes back as error 50000 with the
        // SQLite text, where SQL Server would raise its own numbered error.
        return new SqlError(50000, message);
    }

    Translator Tr() => new Translator(schema, name => vars.TryGetValue(name, out Var v) && v.IsText);

    SqliteCommand Command(string sql)
    {
        var c = con.CreateCommand();
        c.CommandText = sql;
        foreach (var v in vars) c.Parameters.AddWithValue(v.Key, v.Value.Value ?? DBNull.Value);
        return c;
    }

    object Scalar(string sql)
    {
        using (var c = Command(sql))
        {
            object v = c.ExecuteScalar();
            return v is DBNull ? null : v;
        }
    }

    int Exec(string sql)
    {
        using (var c = Command(sql)) return c.ExecuteNonQuery();
    }

    void Run(Node n)
    {
        SqlError.Last = null;
        switch (n.Kind)
        {
            case 'i':
                Node branch = (long)Scalar("select case when " + Tr().Sql(n.Tokens) + " then 1 else 0 end") == 1 ? n.Body[0] : n.Body.ElementAtOrDefault(1);
                if (branch != null) Run(branch);
                break;
            case 'b':
                foreach (Node c in n.Body) Run(c);
                break;
            case 'd':
                foreach (Node v in n.Body)
                {
                    vars[v.Name] = new Var { Type = v.Type };
                    if (v.Tokens != null) Assign(v.Name, Scalar("select " + Tr().Sql(v.Tokens)));
                }
                break;
            case 'v':
                Assign(n.Name, Scalar("select " + Tr().Sql(n.Tokens)));
                break;
            default:
                Statement(n.Tokens);
                break;
        }
    }

    void Assign(string name, object value)
    {
        if (!vars.TryGetValue(name, out Var v)) throw new SqlError(137, "Must declare the scalar variable \"" + name + "\".");
        v.Value = v.Type == null ? value : TSql.Convert(v.Type, value, null);
    }

    void Statement(List<Token> t)
    {
        string first = t[0].Text.ToLowerInvariant();
        switch (first)
        {
            case "select":
                if (t.Count > 2 && t[1].Kind == 'v' && t[2].Op("=")) SelectAssign(t);
                else Query(t);
                return;
            case "insert":
            case "update":
            case "delete":
                int count = Exec(Tr().Sql(t));
                w.Done(0x10, first == "insert" ? 0xC3 : first == "delete" ? 0xC4 : 0xC5, count);
                return;
            case "truncate":
                // also restarts the table's identity, as in SQL Server
                Exec("DELETE FROM " + t[t.Count - 1].Sql);
                vars["@table"] = new Var { Value = t[t.Count - 1].Text };
                if (Scalar("select count(*) from sqlite_master where name = 'sqlite_sequence'") is long n && n > 0)
                    Exec("DELETE FROM sqlite_sequence WHERE name = @table");
                return;
            case "create":
            case "drop":
            case "alter":
                Exec(first == "create" && t[1].Is("table") ? Tr().CreateTable(t) : Tr().Sql(t));
                schema = Schema.Load(con, (long)Scalar("PRAGMA schema_version"));
                return;
            case "use":
                string old = Db;
                // A database that does not exist is created by Open instead of raising error 911
                // as SQL Server does.
                if (!t[1].Text.Equals(Db, StringComparison.OrdinalIgnoreCase)) Open(t[1].Text);
                w.EnvDatabase(Db, old);
                return;
            case "backup":
                // backup database <name> to disk='<file>': a copy of the SQLite file
                int disk = t.FindIndex(x => x.Is("disk"));
                vars["@disk"] = new Var { Value = t[disk + 2].Text };
                // The copy is a SQLite database file written by VACUUM INTO, not the backup format
                // SQL Server writes, and any WITH options after the file name are ignored.
                Exec("VACUUM INTO @disk");
                return;
            case "set":   // SET NOCOUNT, DATEFORMAT, ...: the stand-in keeps one fixed setting
                return;
            case "exec":
            case "execute":
                // Every EXEC fails with 2812 here, including system and user procedures that SQL
                // Server would run.
                throw new SqlError(2812, "Could not find stored procedure '" + (t.Count > 1 ? t[1].Text : "") + "'.");
        }
        // while, print, return, commit, rollback and begin tran also end here with error 102,
        // though SQL Server runs them; only the cases above are carried out.
        throw new SqlError(102, "Incorrect syntax near '" + t[0].Text + "'.");
    }

    // select @a = expr, @b = expr [from ...]: the variables take the last row's values
    void SelectAssign(List<Token> t)
    {
        var names = new List<string>();
        var q = new List<Token> { t[0] };
        for (int i = 1; ; )
        {
            names.Add(t[i].Text);
            int e = i + 2, depth = 0;
            for (; e < t.Count; e++)
            {
                if (t[e].Op("(")) depth++;
                else if (t[e].Op(")")) depth--;
                else if (depth == 0 && (t[e].Op(",") || t[e].Is("from"))) break;
            }
            q.AddRange(t.GetRange(i + 2, e - i - 2));
            if (e + 2 < t.Count && t[e].Op(",") && t[e + 1].Kind == 'v' && t[e + 2].Op("=")) { q.Add(t[e]); i = e + 1; continue; }
            q.AddRange(t.GetRange(e, t.Count - e));
            break;
        }
        var rows = new List<object[]>();
        using (var c = Command(Tr().Sql(q)))
        using (var r = c.ExecuteReader())
            while (r.Read())
            {
                var row = new object[names.Count];
                r.GetValues(row);
                rows.Add(row);
            }
        if (rows.Count > 0)
            for (int i = 0; i < names.Count; i++) Assign(names[i], rows[rows.Count - 1][i] is DBNull ? null : rows[rows.Count - 1][i]);
    }

    void Query(List<Token> t)
    {
        Translator tr = Tr();
        string sql = tr.Sql(t);
        var rows = new List<object[]>();
        Column[] cols;
        using (var c = Command(sql))
        using (var r = c.ExecuteReader())
        {
            var types = new string[r.FieldCount];
            while (r.Read())
            {
                if (rows.Count == 0) for (int i = 0; i < types.Length; i++) types[i] = r.GetDataTypeName(i);
                var row = new object[types.Length];
                r.GetValues(row);
                rows.Add(row);
            }
            cols = new Column[types.Length];
            for (int i = 0; i < cols.Length; i++) cols[i] = MakeColumn(Spelling(t, r.GetName(i)), types[i] ?? Declared(r, i), rows, i, tr.UsesIdentity);
        }
        w.Result(cols, rows);
        w.Done(0x10, 0xC1, rows.Count);
    }

    // SQLite names a plain column as the table declares it; SQL Server as the select list writes it.
    static string Spelling(List<Token> t, string name)
    {
        for (int i = 1, depth = 0; i < t.Count && !(depth == 0 && t[i].Is("from")); i++)
        {
            if (t[i].Op("(")) depth++;
            else if (t[i].Op(")")) depth--;
            else if (t[i].Name && t[i].Text.Equals(name, StringComparison.OrdinalIgnoreCase) && !(i + 1 < t.Count && t[i + 1].Op("("))) return t[i].Text;
        }
        // an expression without a name has none in SQL Server; SQLite names it by its text
        return Regex.IsMatch(name, @"^[\p{L}_][\p{L}\p{N}_]*$") ? name : "";
    }

    static string Declared(SqliteDataReader r, int i)
    {
        try { return r.GetDataTypeName(i); } catch (InvalidOperationException) { return null; }
    }

    // A table column keeps its declared type; an expression takes the type of its values.
    static Column MakeColumn(string name, string type, List<object[]> rows, int i, bool identity)
    {
        // without a declared type, Microsoft.Data.Sqlite names the storage class in capitals
        char k = type == null || type == "INTEGER" || type == "REAL" || type == "TEXT" || type == "BLOB" ? '?' : Schema.Kind(type);
        var values = rows.Select(r => r[i]).Where(v => !(v is DBNull)).ToList();
        int scale = 0;
        if (k == '?')
        {
            if (values.Count == 0) k = 'i';
            else if (values.Any(v => v is string)) k = values.All(v => v is string s && TSql.Stored.IsMatch(s)) ? 'd' : 's';
            else if (values.Any(v => v is double)) { k = 'm'; scale = 6; }   // as x/60.0: numeric(38,6)
            else if (identity) k = 'm';                                       // scope_identity(): numeric(38,0)
            else k = values.All(v => (long)v >= int.MinValue && (long)v <= int.MaxValue) ? 'i' : 'l';
        }
        bool max = values.Any(v => v is string s && s.Length > 4000);
        return new Column { Name = name, Kind = k, Scale = scale, Max = max };
    }
}
