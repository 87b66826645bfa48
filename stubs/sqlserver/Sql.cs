// SQL Server stand-in (not SQL Server): the SQL side. Each database is one SQLite file in the data
// folder; T-SQL that SQLite lacks is translated here, and stored procedures are kept in a table.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandin;

public sealed class SqlError : Exception
{
    public readonly int Number;
    public SqlError(string message, int number = 50000) : base(message) { Number = number; }
}

/// <summary>Column kinds as they go out: i int, l bigint, f float, b bit, s nvarchar, x varbinary.</summary>
public sealed class ResultSet
{
    public readonly List<(string Name, char Kind)> Columns = new();
    public readonly List<object[]> Rows = new();
}

/// <summary>What one statement gave: a result set, a row count, or a change of database.</summary>
public sealed class Outcome
{
    public ResultSet Set;
    public int Count = -1;
    public string NewDatabase, OldDatabase;
}

public sealed class RpcParam
{
    public string Name;
    public bool IsOutput;
    public byte Type;
    public int MaxLength;
    public object Value;
}

public sealed class Session : IDisposable
{
    const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
    readonly string dataDir;
    readonly string hostName;
    SqliteConnection conn;
    SqliteTransaction tx;
    public string Database { get; private set; }
    public readonly string LoginDatabase;

    public Session(string dataDir, string database, string hostName)
    {
        this.dataDir = dataDir;
        this.hostName = hostName;
        LoginDatabase = Database = database;
    }

    public static bool Exists(string dataDir, string database) =>
        database.Equals("master", StringComparison.OrdinalIgnoreCase) || File.Exists(FileOf(dataDir, database));

    static string FileOf(string dataDir, string database)
    {
        // Names with anything besides letters, digits, underscore and hyphen are refused with 911
        // even when bracketed, unlike SQL Server, which accepts such delimited database names.
        if (!Regex.IsMatch(database, @"^[\w\-]+$")) throw new SqlError($"Invalid database name '{database}'.", 911);
        return Path.Combine(dataDir, database.ToLowerInvariant() + ".db");
    }

    SqliteConnection Conn
    {
        get
        {
            if (conn == null)
            {
                conn = new SqliteConnection("Data Source=" + FileOf(dataDir, Database) + ";Default Timeout=30");
                conn.Open();
            }
            return conn;
        }
    }

    public void Use(string database)
    {
        if (tx != null) throw new SqlError("USE is not allowed inside a transaction.", 226);
        if (!Exists(dataDir, database)) throw new SqlError($"Database '{database}' does not exist. Make sure that the name is entered correctly.", 911);
        conn?.Dispose();
        conn = null;
        Database = database;
    }

    public void Begin() { if (tx == null) tx = Conn.BeginTransaction(); }
    public void Commit() { tx?.Commit(); tx?.Dispose(); tx = null; }
    public void Rollback() { tx?.Rollback(); tx?.Dispose(); tx = null; }

    /// <summary>A pooled connection handed out again starts over: no transaction, login database.</summary>
    public void Reset()
    {
        Rollback();
        if (!Database.Equals(LoginDatabase, StringComparison.OrdinalIgnoreCase)) Use(LoginDatabase);
    }

    public void Dispose() { Rollback(); conn?.Dispose(); }

    // ---------------------------------------------------------------- execution

    public List<Outcome> ExecuteBatch(string sql, Dictionary<string, object> vars)
    {
        vars ??= new Dictionary<string, object>();
        var outs = new List<Outcome>();
        string text = StripComments(sql).Trim();
        if (Regex.IsMatch(text, @"^create\s+proc(edure)?\b", I))
        {
            CreateProcedure(text);
            return outs;
        }
        // The batch is cut only at semicolons, so statements that SQL Server would accept one
        // after another without semicolons are handed on together as one statement text.
        foreach (var stmt in Split(sql, ';')) RunStatement(stmt.Trim(), vars, outs);
        return outs;
    }

    void RunStatement(string s, Dictionary<string, object> vars, List<Outcome> outs)
    {
        if (s.Length == 0) return;
        Match m;
        if ((m = Regex.Match(s, @"^use\s+\[?([\w\-]+)\]?$", I)).Success)
        {
            var old = Database;
            Use(m.Groups[1].Value);
            outs.Add(new Outcome { NewDatabase = Database, OldDatabase = old });
            return;
        }
        if ((m = Regex.Match(s, @"^create\s+database\s+\[?([\w\-]+)\]?$", I)).Success)
        {
            using (var c = new SqliteConnection("Data Source=" + FileOf(dataDir, m.Groups[1].Value))) c.Open();
            return;
        }
        if ((m = Regex.Match(s, @"^set\s+(@\w+)\s*=\s*(.*)$", I)).Success)
        {
            vars[m.Groups[1].Value.ToLowerInvariant()] = Scalar("select " + m.Groups[2].Value, vars);
            return;
        }
        // DECLARE is skipped entirely, so an initializer such as DECLARE @n int = 5 sets nothing,
        // and SET session options have no effect, unlike SQL Server.
        if (Regex.IsMatch(s, @"^(set\s+\w+|declare\s)", I)) return;   // session options and declarations
        if (Regex.IsMatch(s, @"^create\s+table\b", I))
        {
            // Only an int IDENTITY column that is also the primary key is rewritten, and its seed
            // and increment are dropped: SQLite numbers from 1 upward by 1 whatever IDENTITY(100,
            // 10) asks for.
            s = Regex.Replace(s, @"\bint\s+identity\s*\(\s*\d+\s*,\s*\d+\s*\)\s*(not\s+null\s+)?primary\s+key", "INTEGER PRIMARY KEY AUTOINCREMENT", I);
            // SQLite's NOCASE folds only ASCII letters, so accented letters still compare with
            // case, unlike a case-insensitive SQL Server collation.
            s = Regex.Replace(s, @"\b(n?varchar|n?char|n?text)\b(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE", I);
        }
        using var cmd = Command(s, vars);
        using var reader = cmd.ExecuteReader();
        if (reader.FieldCount == 0)
        {
            outs.Add(new Outcome { Count = reader.RecordsAffected });
            return;
        }
        outs.Add(new Outcome { Set = Read(reader) });
    }

    SqliteCommand Command(string tsql, Dictionary<string, object> vars)
    {
        var cmd = Conn.CreateCommand();
        cmd.Transaction = tx;
        cmd.CommandText = Translate(tsql);
        foreach (var kv in vars) cmd.Parameters.AddWithValue(kv.Key, kv.Value ?? DBNull.Value);
        return cmd;
    }

    object Scalar(string tsql, Dictionary<string, object> vars)
    {
        using var cmd = Command(tsql, vars);
        var v = cmd.ExecuteScalar();
        return v is DBNull ? null : v;
    }

    static ResultSet Read(SqliteDataReader reader)
    {
        var set = new ResultSet();
        int n = reader.FieldCount;
        var decl = new string[n];
        for (int i = 0; i < n; i++)
        {
            try { decl[i] = (reader.GetDataTypeName(i) ?? "").ToLowerInvariant(); } catch (Exception) { decl[i] = ""; }
        }
        while (reader.Read())
        {
            var row = new object[n];
            for (int i = 0; i < n; i++) row[i] = reader.IsDBNull(i) ? null : reader.GetValue(i);
            set.Rows.Add(row);
        }
        for (int i = 0; i < n; i++)
        {
            string d = decl[i];
            bool anyStr = false, anyReal = false, anyLong = false, anyBlob = false, big = false;
            foreach (var r in set.Rows)
            {
                switch (r[i])
                {
                    case string: anyStr = true; break;
                    case double: anyReal = true; break;
                    case long l: anyLong = true; big |= l < int.MinValue || l > int.MaxValue; break;
                    case byte[]: anyBlob = true; break;
                }
            }
            bool realDecl = Regex.IsMatch(d, "float|real|money|decimal|numeric|doub");
            char kind = anyBlob ? 'x'
                : anyStr ? 's'
                : anyReal || (realDecl && anyLong) ? 'f'
                : d == "bit" ? 'b'
                : anyLong ? (big ? 'l' : 'i')
                : realDecl ? 'f'
                : d.Contains("int") ? 'i' : 's';
            string name = reader.GetName(i);
            set.Columns.Add((name.Contains('(') ? "" : name, kind));
        }
        return set;
    }

    // ---------------------------------------------------------------- stored procedures

    void EnsureProcTable()
    {
        using var cmd = Conn.CreateCommand();
        cmd.Transaction = tx;
        cmd.CommandText = "CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)";
        cmd.ExecuteNonQuery();
    }

    void CreateProcedure(string text)
    {
        var m = Regex.Match(text, @"^create\s+proc(?:edure)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*(.*?)\s+as\s+(.*)$", I);
        if (!m.Success) throw new SqlError("Incorrect syntax near 'PROCEDURE'.", 102);
        string body = m.Groups[3].Value.Trim();
        var be = Regex.Match(body, @"^begin\b(.*)\bend;?$", I);
        if (be.Success) body = be.Groups[1].Value;
        var pars = m.Groups[2].Value.Trim();
        if (pars.StartsWith("(") && pars.EndsWith(")")) pars = pars[1..^1];
        EnsureProcTable();
        using var cmd = Conn.CreateCommand();
        cmd.Transaction = tx;
        cmd.CommandText = "INSERT OR REPLACE INTO __procs (name, params, body) VALUES (@n, @p, @b)";
        cmd.Parameters.AddWithValue("@n", m.Groups[1].Value);
        cmd.Parameters.AddWithValue("@p", pars);
        cmd.Parameters.AddWithValue("@b", body);
        cmd.ExecuteNonQuery();
    }

    public List<Outcome> ExecuteProcedure(string name, List<RpcParam> ps)
    {
        name = Regex.Replace(name, @"^(\[?dbo\]?\.)", "", RegexOptions.IgnoreCase).Trim('[', ']');
        EnsureProcTable();
        string pars, body;
        using (var cmd = Conn.CreateCommand())
        {
            cmd.Transaction = tx;
            cmd.CommandText = "SELECT params, body FROM __procs WHERE name = @n";
            cmd.Parameters.AddWithValue("@n", name);
            using var r = cmd.ExecuteReader();
            if (!r.Read()) throw new SqlError($"Could not find stored procedure '{name}'.", 2812);
            pars = r.GetString(0);
            body = r.GetString(1);
        }
        var vars = new Dictionary<string, object>();
        var given = ps.Where(p => !string.IsNullOrEmpty(p.Name)).ToDictionary(p => p.Name.ToLowerInvariant());
        int position = 0;
        foreach (var decl in Split(pars, ','))
        {
            var d = Regex.Match(decl.Trim(), @"^(@\w+)\s+.*?(?:=\s*(\S+?))?(\s+out(put)?)?$", I);
            if (!d.Success) continue;
            string pname = d.Groups[1].Value.ToLowerInvariant();
            RpcParam p = given.GetValueOrDefault(pname) ?? (position < ps.Count && string.IsNullOrEmpty(ps[position].Name) ? ps[position] : null);
            position++;
            if (p != null) vars[pname] = p.Value;
            else if (d.Groups[2].Success) vars[pname] = d.Groups[2].Value.Equals("null", StringComparison.OrdinalIgnoreCase) ? null : d.Groups[2].Value.Trim('\'');
            else throw new SqlError($"Procedure or function '{name}' expects parameter '{d.Groups[1].Value}', which was not supplied.", 201);
        }
        foreach (var p in given.Keys.Where(k => !vars.ContainsKey(k)))
            throw new SqlError($"{p} is not a parameter for procedure {name}.", 8145);
        var outs = ExecuteBatch(body, vars);
        foreach (var p in ps.Where(p => p.IsOutput && p.Name != null))
            p.Value = vars.GetValueOrDefault(p.Name.ToLowerInvariant());
        return outs;
    }

    // ---------------------------------------------------------------- T-SQL to SQLite

    enum K { Space, Str, Word, Bracket, Num, Punct }

    static List<(K Kind, string Text)> Lex(string s)
    {
        var toks = new List<(K, string)>();
        int i = 0;
        while (i < s.Length)
        {
            char c = s[i];
            int start = i;
            if (char.IsWhiteSpace(c)) { while (i < s.Length && char.IsWhiteSpace(s[i])) i++; toks.Add((K.Space, s[start..i])); }
            else if (c == '-' && i + 1 < s.Length && s[i + 1] == '-') { while (i < s.Length && s[i] != '\n') i++; toks.Add((K.Space, " ")); }
            else if (c == '/' && i + 1 < s.Length && s[i + 1] == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? s.Length : e + 2; toks.Add((K.Space, " ")); }
            else if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < s.Length && s[i + 1] == '\''))
            {
                if (c != '\'') { i++; start = i; }
                i++;
                while (i < s.Length) { if (s[i] == '\'') { if (i + 1 < s.Length && s[i + 1] == '\'') i += 2; else { i++; break; } } else i++; }
                toks.Add((K.Str, s[start..i]));
            }
            else if (c == '[' || c == '"')
            {
                char close = c == '[' ? ']' : '"';
                i++;
                while (i < s.Length) { if (s[i] == close) { if (i + 1 < s.Length && s[i + 1] == close) i += 2; else { i++; break; } } else i++; }
                toks.Add((K.Bracket, s[start..i]));
            }
            else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
            {
                while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                toks.Add((K.Word, s[start..i]));
            }
            else if (char.IsDigit(c) || (c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1])))
            {
                while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                toks.Add((K.Num, s[start..i]));
            }
            else
            {
                i++;
                if (i < s.Length && "<>!".Contains(c) && "=<>".Contains(s[i])) i++;
                toks.Add((K.Punct, s[start..i]));
            }
        }
        return toks;
    }

    static readonly Dictionary<string, string> Functions = new(StringComparer.OrdinalIgnoreCase)
    {
        ["isnull"] = "ifnull", ["substring"] = "substr", ["len"] = "length", ["scope_identity"] = "last_insert_rowid",
    };

    /// <summary>
    /// Rewrites what SQLite does not take: dbo. prefixes, a name's leading dot, ISNULL and other
    /// renamed functions, TOP n (as LIMIT n at the end of its own SELECT), HOST_NAME(), @@IDENTITY,
    /// and variable names, which T-SQL compares without case.
    /// </summary>
    public string Translate(string sql)
    {
        var t = Lex(sql);
        var sb = new StringBuilder();
        var limits = new Dictionary<int, string>();
        int depth = 0;
        (K Kind, string Text) prev = (K.Space, "");
        int Next(int j) { j++; while (j < t.Count && t[j].Kind == K.Space) j++; return j; }
        for (int i = 0; i < t.Count; i++)
        {
            var (kind, text) = t[i];
            string low = text.ToLowerInvariant();
            string emit = text;
            int n = Next(i);
            string nextText = n < t.Count ? t[n].Text : "";
            if ((kind == K.Word && low == "dbo" || kind == K.Bracket && low == "[dbo]") && nextText == ".")
            {
                i = n;
                continue;
            }
            if (kind == K.Punct && text == "." && prev.Kind != K.Word && prev.Kind != K.Bracket && prev.Text != ")"
                && i + 1 < t.Count && (t[i + 1].Kind == K.Word || t[i + 1].Kind == K.Bracket))
                continue;
            if (kind == K.Word)
            {
                // @@IDENTITY and SCOPE_IDENTITY() both become last_insert_rowid(), so the
                // difference SQL Server keeps between them, for example across triggers, is lost.
                if (low == "@@identity") emit = "last_insert_rowid()";
                else if (low.StartsWith('@')) emit = low;
                else if (nextText == "(" && Functions.TryGetValue(low, out var f)) emit = f;
                else if (nextText == "(" && low == "host_name")
                {
                    emit = "'" + hostName.Replace("'", "''") + "'";
                    i = Next(n);   // skip "(" and ")"
                }
                else if (low == "top" && (prev.Text.Equals("select", StringComparison.OrdinalIgnoreCase) || prev.Text.Equals("distinct", StringComparison.OrdinalIgnoreCase)))
                {
                    int j = n;
                    bool paren = nextText == "(";
                    if (paren) j = Next(j);
                    limits[depth] = t[j].Text;
                    i = paren ? Next(j) : j;
                    continue;
                }
            }
            if (kind == K.Punct && text == "(") depth++;
            if (kind == K.Punct && text == ")")
            {
                if (limits.Remove(depth, out var lim)) sb.Append(" LIMIT ").Append(lim).Append(' ');
                depth--;
            }
            sb.Append(emit);
            if (kind != K.Space) prev = (kind, text);
        }
        if (limits.Remove(0, out var last)) sb.Append(" LIMIT ").Append(last);
        return sb.ToString();
    }

    static string StripComments(string s) => string.Concat(Lex(s).Select(x => x.Text));

    /// <summary>Splits on a separator that stands outside strings, brackets and parentheses.</summary>
    public static List<string> Split(string s, char sep)
    {
        var parts = new List<string>();
        var sb = new StringBuilder();
        int depth = 0;
        foreach (var (kind, text) in Lex(s))
        {
            if (kind == K.Punct && text == "(") depth++;
            if (kind == K.Punct && text == ")") depth--;
            if (kind == K.Punct && text == sep.ToString() && depth == 0) { parts.Add(sb.ToString()); sb.Clear(); }
            else sb.Append(text);
        }
        parts.Add(sb.ToString());
        return parts;
    }
}
