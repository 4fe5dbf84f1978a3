// Part of the SQL Server stand-in: runs T-SQL batches in SQLite. Only the dialect that the
// project's own SQL uses is rewritten; variables, WHILE and IF blocks are run here.
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

class SqlError(string message) : Exception(message)
{
    public List<Result> Partial = [];
}

class Result
{
    public List<string> Names, Declared;
    public List<object[]> Rows = [];
    public bool Counted;
    public long Count;
    public string BaseTable;
    public HashSet<string> Keys = new(StringComparer.OrdinalIgnoreCase), Identity = new(StringComparer.OrdinalIgnoreCase);
}

/// <summary>The databases: master and one SQLite file for each other, listed in DIR.</summary>
class Catalog
{
    readonly string dir, list;
    readonly List<(string Name, string File)> databases = [];

    public Catalog(string dir)
    {
        this.dir = dir;
        Directory.CreateDirectory(dir);
        list = Path.Combine(dir, "sysdatabases.txt");
        // The list of databases is a tab-separated text file in DIR, one name and file path per
        // line, rather than a table inside master as in SQL Server.
        if (System.IO.File.Exists(list)) databases.AddRange(System.IO.File.ReadAllLines(list).Select(l => l.Split('\t')).Select(p => (p[0], p[1])));
        if (Find("master") == null) Add("master", DefaultFile("master"));
    }

    public string DefaultFile(string name) => Path.Combine(dir, name + ".mdf");

    string Find(string name) { lock (databases) return databases.FirstOrDefault(d => d.Name.Equals(name, StringComparison.OrdinalIgnoreCase)).File; }

    public string File(string name) => Find(name) ?? throw new SqlError($"Database '{name}' does not exist.");

    public List<(string Name, string File)> All() { lock (databases) return [.. databases]; }

    public void Add(string name, string file)
    {
        lock (databases)
        {
            if (Find(name) != null) throw new SqlError($"Database '{name}' already exists.");
            if (!System.IO.File.Exists(file)) System.IO.File.WriteAllBytes(file, []);
            databases.Add((name, file));
            Save();
        }
    }

    public void Remove(string name)
    {
        lock (databases) { databases.RemoveAll(d => d.Name.Equals(name, StringComparison.OrdinalIgnoreCase)); Save(); }
    }

    void Save() => System.IO.File.WriteAllLines(list, databases.Select(d => d.Name + "\t" + d.File));
}

class Engine(Catalog catalog)
{
    const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
    /// <summary>
    /// The sysobjects view here lists only tables (xtype U) and column defaults (xtype D), and
    /// syscolumns and sysconstraints carry only the columns shown, whereas SQL Server's catalog
    /// views cover every object type and many more columns. sysdatabases is a temp table that
    /// RefreshDatabases fills again before any query naming it.
    /// </summary>
    const string SchemaViews = """
        create temp table sysdatabases(name text collate nocase, dbid int, crdate datetime, filename text, version int);
        create temp view sysobjects as
          select m.rowid as id, m.name collate nocase as name, 'U' collate nocase as xtype, 'U' collate nocase as type
          from main.sqlite_master m where m.type = 'table' and m.name not like 'sqlite!_%' escape '!' and m.name not like '!_!_%' escape '!'
          union all select m.rowid * 1000 + p.cid + 1, 'DF__' || m.name || '__' || p.name, 'D', 'D'
          from main.sqlite_master m join pragma_table_info(m.name) p where m.type = 'table' and p.dflt_value is not null;
        create temp view syscolumns as select m.rowid as id, p.name collate nocase as name, p.cid + 1 as colid
          from main.sqlite_master m join pragma_table_info(m.name) p where m.type = 'table';
        create temp view sysconstraints as select m.rowid as id, p.cid + 1 as colid, m.rowid * 1000 + p.cid + 1 as constid
          from main.sqlite_master m join pragma_table_info(m.name) p where m.type = 'table' and p.dflt_value is not null;
        """;

    SqliteConnection db;
    string current;
    bool fmtOnly, browse;
    long rowcount;

    public void Use(string name)
    {
        var file = catalog.File(name);
        if (db != null && name.Equals(current, StringComparison.OrdinalIgnoreCase)) return;
        db?.Dispose();
        db = new SqliteConnection($"Data Source={file};Pooling=False");
        db.Open();
        // getdate returns the local time as text in the form yyyy-MM-dd HH:mm:ss.fff, whereas SQL
        // Server returns a datetime value.
        db.CreateFunction("getdate", () => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"));
        Execute(SchemaViews);
        current = name;
    }

    void Execute(string sql)
    {
        using var command = db.CreateCommand();
        command.CommandText = sql;
        command.ExecuteNonQuery();
    }

    public void Transaction(string statement)
    {
        // A failing ROLLBACK, such as one with no transaction open, is silently ignored here,
        // whereas SQL Server reports an error for a ROLLBACK with no matching BEGIN TRANSACTION.
        try { Execute(statement); }
        catch (SqliteException) when (statement == "ROLLBACK") { }
        catch (SqliteException e) { throw new SqlError(e.Message); }
    }

    // SQLite checks DDL such as DROP COLUMN against the schema this connection last read, which another
    // session may have changed since; a read of sqlite_master brings it up to date first.
    public List<Result> Run(string batch, Dictionary<string, object> vars) => Guarded(results =>
    {
        Execute("select 1 from sqlite_master limit 0");
        Run(Parse(Split(batch)), vars, results);
    });

    public List<Result> Call(string name, Dictionary<string, object> args) => Guarded(results =>
    {
        var found = Query("select parameters, body from __procedures where name = @name", new() { ["@name"] = Unquote(name) });
        if (found.Rows.Count == 0) throw new SqlError($"Could not find stored procedure '{name}'.");
        var vars = new Dictionary<string, object>();
        Declare((string)found.Rows[0][0], vars);
        foreach (var arg in args) vars[arg.Key] = arg.Value;
        Run(Parse(Split((string)found.Rows[0][1])), vars, results);
    });

    static List<Result> Guarded(Action<List<Result>> run)
    {
        var results = new List<Result>();
        try { run(results); }
        catch (SqliteException e) { throw new SqlError(e.Message) { Partial = results }; }
        catch (SqlError e) { e.Partial = results; throw; }
        return results;
    }

    // ---- splitting a batch into statements, and statements into WHILE / IF blocks ----

    static int SkipQuoted(string s, int i)
    {
        var close = s[i] == '[' ? ']' : s[i];
        for (var j = i + 1; j < s.Length; j++)
        {
            if (s[j] != close) continue;
            if (j + 1 < s.Length && s[j + 1] == close) { j++; continue; }
            return j + 1;
        }
        return s.Length;
    }

    static readonly Regex Starter = new(@"\G\s*(select|insert|update|delete|create|drop|alter|exec|execute|use|declare|set|backup|restore|while|if|begin|end)\b", I);

    static readonly Regex SetOption = new(@"\G\s+set\s+(fmtonly|no_browsetable)\b", I);

    static List<string> Split(string sql)
    {
        if (Regex.IsMatch(sql, @"^\s*create\s+proc", I)) return [sql];
        var pieces = new List<string>();
        var piece = new StringBuilder();
        void Flush()
        {
            var text = piece.ToString().Trim();
            var use = Regex.Match(text, @"^use\s+(\[[^\]]+\]|\S+)\s+(.+)$", I);
            if (use.Success) { pieces.Add("use " + use.Groups[1].Value); pieces.Add(use.Groups[2].Value); }
            else if (text != "") pieces.Add(text);
            piece.Clear();
        }
        var depth = 0;
        for (var i = 0; i < sql.Length; i++)
        {
            var c = sql[i];
            if (c is '\'' or '[' or '"') { var j = SkipQuoted(sql, i); piece.Append(sql, i, j - i); i = j - 1; continue; }
            if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-') { while (i + 1 < sql.Length && sql[i + 1] != '\n') i++; continue; }
            if (c == '(') depth++;
            if (c == ')') depth--;
            if (depth == 0 && c == ';') { Flush(); continue; }
            if (depth == 0 && char.IsWhiteSpace(c) && SetOption.IsMatch(sql, i)) { Flush(); continue; }
            if (depth == 0 && c == '\n')
            {
                var next = Starter.Match(sql, i + 1);
                var setAfterUpdate = next.Success && next.Groups[1].Value.Equals("set", StringComparison.OrdinalIgnoreCase)
                    && Regex.IsMatch(piece.ToString(), @"^\s*update\b", I);
                if (next.Success && !setAfterUpdate) { Flush(); continue; }
            }
            piece.Append(c);
        }
        Flush();
        return pieces;
    }

    record Block(bool Loop, string Condition, List<object> Body);

    static List<object> Parse(List<string> pieces)
    {
        var at = 0;
        return Parse(pieces, ref at, false);
    }

    /// <summary>
    /// Only WHILE and IF are recognized as blocks, and there is no ELSE branch or BREAK as T-SQL
    /// has. An END closes the innermost open block, and a stray END at the top level is skipped.
    /// </summary>
    static List<object> Parse(List<string> pieces, ref int at, bool untilEnd)
    {
        var list = new List<object>();
        while (at < pieces.Count)
        {
            var text = pieces[at++];
            if (Regex.IsMatch(text, @"^end\b", I)) { if (untilEnd) return list; continue; }
            var head = Regex.Match(text, @"^(while|if)\b(.*)$", I);
            if (!head.Success) { list.Add(text); continue; }
            var rest = head.Groups[2].Value;
            var begin = TopLevelWord(rest, "begin");
            string condition;
            if (begin >= 0) { condition = rest[..begin]; rest = rest[(begin + 5)..].Trim(); }
            else
            {
                var group = Regex.Match(rest, @"^\s*(not\s+)?(exists\s*)?\(", I);
                var end = group.Length - 1;
                var depth = 0;
                do { if (rest[end] == '(') depth++; if (rest[end] == ')') depth--; end++; } while (depth > 0);
                condition = rest[..end]; rest = rest[end..].Trim();
                if (rest == "" && at < pieces.Count) rest = pieces[at++];
                if (Regex.IsMatch(rest, @"^begin\b", I)) rest = rest[5..].Trim();
                else { list.Add(new Block(head.Groups[1].Value.Equals("while", StringComparison.OrdinalIgnoreCase), condition, [rest])); continue; }
            }
            if (rest != "") pieces.Insert(at, rest);
            list.Add(new Block(head.Groups[1].Value.Equals("while", StringComparison.OrdinalIgnoreCase), condition, Parse(pieces, ref at, true)));
        }
        return list;
    }

    static int TopLevelWord(string s, string word)
    {
        var depth = 0;
        for (var i = 0; i < s.Length; i++)
        {
            if (s[i] is '\'' or '[' or '"') { i = SkipQuoted(s, i) - 1; continue; }
            if (s[i] == '(') depth++;
            if (s[i] == ')') depth--;
            if (depth == 0 && (i == 0 || !char.IsLetterOrDigit(s[i - 1])) && string.Compare(s, i, word, 0, word.Length, true) == 0
                && (i + word.Length == s.Length || !char.IsLetterOrDigit(s[i + word.Length]))) return i;
        }
        return -1;
    }

    static List<string> TopLevelCommas(string s)
    {
        var parts = new List<string>();
        int depth = 0, start = 0;
        for (var i = 0; i < s.Length; i++)
        {
            if (s[i] is '\'' or '[' or '"') { i = SkipQuoted(s, i) - 1; continue; }
            if (s[i] == '(') depth++;
            if (s[i] == ')') depth--;
            if (depth == 0 && s[i] == ',') { parts.Add(s[start..i]); start = i + 1; }
        }
        parts.Add(s[start..]);
        return parts;
    }

    // ---- running statements ----

    void Run(List<object> nodes, Dictionary<string, object> vars, List<Result> results)
    {
        foreach (var node in nodes)
        {
            if (node is Block block)
            {
                if (block.Loop) { while (True(block.Condition, vars)) Run(block.Body, vars, results); }
                else if (True(block.Condition, vars)) Run(block.Body, vars, results);
            }
            else Statement((string)node, vars, results);
        }
    }

    bool True(string condition, Dictionary<string, object> vars) =>
        Convert.ToInt64(Query($"select case when {condition} then 1 else 0 end", vars).Rows[0][0]) == 1;

    object Scalar(string expression, Dictionary<string, object> vars) => Query("select " + expression, vars).Rows[0][0];

    static string Unquote(string name) => Regex.Replace(name.Trim(), @"^N?'(.*)'$|^\[(.*)\]$", "$1$2", I);

    void Declare(string list, Dictionary<string, object> vars)
    {
        foreach (var part in TopLevelCommas(list).Where(p => p.Trim() != ""))
        {
            var m = Regex.Match(part.Trim(), @"^(@\w+)\s+\w+(?:\s*\([^)]*\))?\s*(?:=\s*(.*))?$", I);
            vars[m.Groups[1].Value.ToLowerInvariant()] = m.Groups[2].Success ? Scalar(m.Groups[2].Value, vars) : null;
        }
    }

    void Statement(string text, Dictionary<string, object> vars, List<Result> results)
    {
        var words = Regex.Match(text, @"^(\w+)(?:\s+(\w+))?", I);
        var first = words.Groups[1].Value.ToLowerInvariant();
        var second = words.Groups[2].Value.ToLowerInvariant();
        Match m;
        switch (first)
        {
            case "use": Use(Unquote(text[3..])); rowcount = 0; return;
            case "begin": return;
            case "declare": Declare(text[7..], vars); return;
            case "set":
                if ((m = Regex.Match(text, @"^set\s+(@\w+)\s*=\s*(.*)$", I)).Success) { vars[m.Groups[1].Value.ToLowerInvariant()] = Scalar(m.Groups[2].Value, vars); rowcount = 1; }
                else if ((m = Regex.Match(text, @"^set\s+(fmtonly|no_browsetable)\s+(on|off)", I)).Success)
                {
                    var on = m.Groups[2].Value.Equals("on", StringComparison.OrdinalIgnoreCase);
                    if (m.Groups[1].Value.Equals("fmtonly", StringComparison.OrdinalIgnoreCase)) fmtOnly = on; else browse = on;
                }
                return;
            case "select" when (m = Regex.Match(text, @"^select\s+(top\s*\(?\s*\d+\s*\)?\s+)?(@\w+\s*=.*)$", I)).Success:
                Assign(m.Groups[1].Value, m.Groups[2].Value, vars);
                return;
            case "exec" or "execute":
                m = Regex.Match(text, @"^exec(?:ute)?\s+(\S+)\s*(.*)$", I);
                if (Unquote(m.Groups[1].Value).Equals("sp_detach_db", StringComparison.OrdinalIgnoreCase)) { Detach(Unquote(m.Groups[2].Value)); return; }
                var args = new Dictionary<string, object>();
                foreach (var arg in TopLevelCommas(m.Groups[2].Value).Select(a => Regex.Match(a.Trim(), @"^(@\w+)\s*=\s*(.*)$", I)).Where(a => a.Success))
                    args[arg.Groups[1].Value.ToLowerInvariant()] = Scalar(arg.Groups[2].Value, vars);
                results.AddRange(Call(m.Groups[1].Value, args));
                return;
            case "create" when second == "database": CreateDatabase(text); return;
            case "create" when second is "procedure" or "proc":
                m = Regex.Match(text, @"^create\s+proc(?:edure)?\s+(\S+)\s+(.*?)\bas\s+(.*)$", I);
                Execute("create table if not exists __procedures(name text primary key collate nocase, parameters text, body text)");
                Query("insert into __procedures values(@name, @parameters, @body)", new() { ["@name"] = Unquote(m.Groups[1].Value), ["@parameters"] = m.Groups[2].Value, ["@body"] = m.Groups[3].Value });
                results.Add(new Result());
                return;
            case "drop" when second == "database": DropDatabase(Unquote(text[13..])); results.Add(new Result()); return;
            // ALTER DATABASE is accepted and does nothing. The next case answers ALTER TABLE ...
            // DROP CONSTRAINT with an empty result without dropping anything. SQL Server would
            // apply both.
            case "alter" when second == "database": return;
            case "alter" when Regex.IsMatch(text, @"^alter\s+table\s+\S+\s+drop\s+constraint\b", I): results.Add(new Result()); return;
            case "alter" when (m = Regex.Match(text, @"^alter\s+table\s+(\S+)\s+add\s+(.*getdate.*)$", I)).Success:
                AddColumnWithDefault(Unquote(m.Groups[1].Value), Rewrite(m.Groups[2].Value)); results.Add(new Result()); return;
            case "backup": Backup(text); results.Add(new Result()); return;
            case "restore": Restore(text); results.Add(new Result()); return;
        }
        // With FMTONLY on, statements other than SELECT are skipped, but a SELECT still runs and
        // only its rows are cleared afterwards. SQL Server instead returns the metadata without
        // processing any rows.
        if (fmtOnly && first != "select") return;
        var r = Query(text, vars);
        if (r.Names != null)
        {
            if (fmtOnly) r.Rows.Clear();
            if (browse) KeyInfo(text, r);
            r.Count = r.Rows.Count;
        }
        r.Counted = r.Names != null || first is "insert" or "update" or "delete";
        rowcount = r.Count;
        results.Add(r);
    }

    /// <summary>select [top n] @a = x, @b = y from ...: the last row's values go to the variables.</summary>
    void Assign(string top, string rest, Dictionary<string, object> vars)
    {
        var from = TopLevelWord(rest, "from");
        var targets = new List<string>();
        var expressions = new List<string>();
        foreach (var part in TopLevelCommas(from < 0 ? rest : rest[..from]))
        {
            var m = Regex.Match(part.Trim(), @"^(@\w+)\s*=\s*(.*)$", I);
            targets.Add(m.Groups[1].Value.ToLowerInvariant());
            expressions.Add(m.Groups[2].Value);
        }
        var r = Query("select " + top + string.Join(", ", expressions) + " " + (from < 0 ? "" : rest[from..]), vars);
        if (r.Rows.Count > 0) for (var i = 0; i < targets.Count; i++) vars[targets[i]] = r.Rows[^1][i];
        rowcount = r.Rows.Count;
    }

    Result Query(string text, Dictionary<string, object> vars)
    {
        var sql = Rewrite(text);
        if (sql.Contains("sysdatabases", StringComparison.OrdinalIgnoreCase)) RefreshDatabases();
        using var command = db.CreateCommand();
        command.CommandText = sql;
        foreach (Match m in Regex.Matches(sql, @"(?<![@\w])@\w+"))
        {
            if (!command.Parameters.Contains(m.Value)) command.Parameters.AddWithValue(m.Value, vars.GetValueOrDefault(m.Value) ?? DBNull.Value);
        }
        var result = new Result();
        using var reader = command.ExecuteReader();
        if (reader.FieldCount == 0) { result.Count = reader.RecordsAffected; return result; }
        result.Names = Enumerable.Range(0, reader.FieldCount).Select(reader.GetName).ToList();
        result.Declared = Enumerable.Range(0, reader.FieldCount).Select(i => { try { return reader.GetDataTypeName(i); } catch (Exception) { return ""; } }).ToList();
        while (reader.Read())
        {
            var row = new object[reader.FieldCount];
            reader.GetValues(row);
            result.Rows.Add(row.Select(v => v is DBNull ? null : v).ToArray());
        }
        return result;
    }

    static readonly Regex TopPattern = new(@"\Gselect\s+top\s*\(?\s*(\d+)\s*\)?\s+", I);

    /// <summary>T-SQL spellings to SQLite's: TOP n becomes LIMIT n at the end of its own select.</summary>
    string Rewrite(string text)
    {
        text = Regex.Replace(text, @"object_id\s*\(\s*N?'([^']*)'\s*\)", "(select rowid from sqlite_master where type = 'table' and name = '$1' collate nocase)", I);
        var sql = new StringBuilder();
        var pending = new Stack<(int Depth, string Limit)>();
        var depth = 0;
        var plain = new StringBuilder();
        void Close(int d)
        {
            if (pending.Count == 0 || pending.Peek().Depth < d) return;
            FlushPlain();
            while (pending.Count > 0 && pending.Peek().Depth >= d) sql.Append(" LIMIT " + pending.Pop().Limit);
        }
        void FlushPlain()
        {
            var s = plain.ToString();
            s = Regex.Replace(s, @"\b(\w+|\[\w+\])\.dbo\.", "", I);
            s = Regex.Replace(s, @"\bdbo\.", "", I);
            s = Regex.Replace(s, @"\(\s*max\s*\)", "", I);
            s = Regex.Replace(s, @"\bint\s+identity\s*\(\s*\d+\s*,\s*\d+\s*\)\s+primary\s+key", "INTEGER PRIMARY KEY AUTOINCREMENT", I);
            s = Regex.Replace(s, @"default\s+getdate\s*\(\s*\)", "DEFAULT CURRENT_TIMESTAMP", I);
            s = Regex.Replace(s, @"@@rowcount", rowcount.ToString(), I);
            s = Regex.Replace(s, @"(?<![@\w])@\w+", v => v.Value.ToLowerInvariant());
            s = Regex.Replace(s, @"(?<!\w)N$", "");
            sql.Append(s);
            plain.Clear();
        }
        for (var i = 0; i < text.Length; i++)
        {
            var c = text[i];
            if (c is '\'' or '[' or '"') { FlushPlain(); var j = SkipQuoted(text, i); sql.Append(text, i, j - i); i = j - 1; continue; }
            if (c == ')') { Close(depth); depth--; }
            if (c == '(') depth++;
            var top = (i == 0 || !char.IsLetterOrDigit(text[i - 1])) ? TopPattern.Match(text, i) : Match.Empty;
            if (top.Success) { plain.Append("select "); pending.Push((depth, top.Groups[1].Value)); i += top.Length - 1; continue; }
            plain.Append(c);
        }
        FlushPlain();
        Close(0);
        return sql.ToString();
    }

    /// <summary>Base table and key columns of a one-table select, as browse mode gives them.</summary>
    void KeyInfo(string text, Result r)
    {
        var m = Regex.Match(text, @"^\s*select\s+.*?\s+from\s+(\[[^\]]+\]|[\w.]+)\s*((where|order)\b.*)?$", I);
        // Base table and key columns are reported only for a select from a single table with no
        // JOIN, whereas SQL Server's browse mode can also describe selects over several tables.
        if (!m.Success || Regex.IsMatch(text, @"\bjoin\b", I)) return;
        r.BaseTable = Unquote(Regex.Replace(m.Groups[1].Value, @"^.*\.", ""));
        var create = Query("select sql from sqlite_master where type = 'table' and name = @t", new() { ["@t"] = r.BaseTable });
        var autoincrement = create.Rows.Count > 0 && ((string)create.Rows[0][0]).Contains("AUTOINCREMENT", StringComparison.OrdinalIgnoreCase);
        foreach (var column in Query("select name from pragma_table_info(@t) where pk > 0", new() { ["@t"] = r.BaseTable }).Rows)
        {
            r.Keys.Add((string)column[0]);
            if (autoincrement) r.Identity.Add((string)column[0]);
        }
    }

    /// <summary>SQLite adds no column with a non-constant default, so the table is built again.</summary>
    void AddColumnWithDefault(string table, string column)
    {
        var create = (string)Query("select sql from sqlite_master where type = 'table' and name = @t", new() { ["@t"] = table }).Rows[0][0];
        var columns = string.Join(", ", Query("select '[' || name || ']' from pragma_table_info(@t)", new() { ["@t"] = table }).Rows.Select(r => r[0]));
        var old = table + "__old";
        Execute($"alter table [{table}] rename to [{old}]");
        Execute(create[..create.LastIndexOf(')')] + ", " + column + ")");
        Execute($"insert into [{table}]({columns}) select {columns} from [{old}]; drop table [{old}]");
    }

    // ---- databases ----

    void RefreshDatabases()
    {
        Execute("delete from temp.sysdatabases");
        using var insert = db.CreateCommand();
        insert.CommandText = "insert into temp.sysdatabases values(@n, @id, @c, @f, 1)";
        var id = 0;
        foreach (var (name, file) in catalog.All())
        {
            insert.Parameters.Clear();
            insert.Parameters.AddWithValue("@n", name);
            insert.Parameters.AddWithValue("@id", ++id);
            insert.Parameters.AddWithValue("@c", File.Exists(file) ? File.GetCreationTime(file).ToString("yyyy-MM-dd HH:mm:ss") : DBNull.Value);
            insert.Parameters.AddWithValue("@f", file);
            insert.ExecuteNonQuery();
        }
    }

    void CreateDatabase(string text)
    {
        var m = Regex.Match(text, @"^create\s+database\s+(\[[^\]]+\]|\w+)(?:\s+on\s*\(\s*filename\s*=\s*N?'([^']*)'\s*\)\s*for\s+attach)?\s*$", I);
        var name = Unquote(m.Groups[1].Value);
        if (m.Groups[2].Success)
        {
            if (!File.Exists(m.Groups[2].Value)) throw new SqlError($"Unable to open the physical file \"{m.Groups[2].Value}\".");
            catalog.Add(name, m.Groups[2].Value);
            return;
        }
        if (File.Exists(catalog.DefaultFile(name))) throw new SqlError($"Cannot create file '{catalog.DefaultFile(name)}' because it already exists.");
        catalog.Add(name, catalog.DefaultFile(name));
    }

    void LeaveIfCurrent(string name)
    {
        if (name.Equals(current, StringComparison.OrdinalIgnoreCase)) Use("master");
    }

    void DropDatabase(string name)
    {
        var file = catalog.File(name);
        LeaveIfCurrent(name);
        catalog.Remove(name);
        File.Delete(file);
    }

    void Detach(string name)
    {
        catalog.File(name);
        LeaveIfCurrent(name);
        catalog.Remove(name);
    }

    void Backup(string text)
    {
        // The backup written is a SQLite database copied with SQLite's online backup rather than
        // SQL Server's backup format, so only Restore here can read it back.
        var m = Regex.Match(text, @"^backup\s+database\s+(\S+)\s+to\s+disk\s*=\s*N?'([^']*)'", I);
        File.Delete(m.Groups[2].Value);
        using var source = new SqliteConnection($"Data Source={catalog.File(Unquote(m.Groups[1].Value))};Pooling=False");
        using var target = new SqliteConnection($"Data Source={m.Groups[2].Value};Pooling=False");
        source.Open();
        source.BackupDatabase(target);
    }

    void Restore(string text)
    {
        // Only the target path after WITH MOVE is used. The logical file name before TO is not
        // checked against anything, unlike SQL Server, which matches it against the files in the
        // backup.
        var m = Regex.Match(text, @"^restore\s+database\s+(\S+)\s+from\s+disk\s*=\s*N?'([^']*)'(?:\s+with\s+move\s+'[^']*'\s+to\s+'([^']*)')?", I);
        var name = Unquote(m.Groups[1].Value);
        if (!File.Exists(m.Groups[2].Value)) throw new SqlError($"Cannot open backup device '{m.Groups[2].Value}'.");
        if (catalog.All().Any(d => d.Name.Equals(name, StringComparison.OrdinalIgnoreCase))) throw new SqlError($"Database '{name}' already exists.");
        var file = m.Groups[3].Success ? m.Groups[3].Value : catalog.DefaultFile(name);
        File.Copy(m.Groups[2].Value, file, true);
        catalog.Add(name, file);
    }
}
