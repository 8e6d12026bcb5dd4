using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

sealed class Column
{
    public string Name, Type;   // Type: int bigint smallint tinyint bit float real money decimal datetime date
    public int Precision, Scale; //       datetime2 nvarchar varchar varbinary uniqueidentifier
    public bool Max;            // nvarchar/varchar/varbinary sent as (max), i.e. PLP
}

sealed class ResultSet
{
    public List<Column> Columns = new();
    public List<object[]> Rows = new();
}

sealed record RowsAffected(long Count);
sealed record ErrorReply(int Number, string Message);

sealed class Entry
{
    public string Match, Folded, Params;
    public int Line, DelayMs;
    public string Remember; // a parameter name (remember: @name) whose value this entry stores
    public List<object> Items = new(); // ResultSet, RowsAffected or ErrorReply, answered in order
}

sealed class DataFile
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly string[] DateFormats =
    {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
        "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
    };
    readonly string path;
    readonly Log log;
    readonly object gate = new();
    DateTime loadedStamp = DateTime.MinValue;
    List<Entry> entries = new();
    readonly Dictionary<string, string> memory = new(StringComparer.OrdinalIgnoreCase);

    // remember: keeps a parameter's value for the rest of the run; a row value {@name} is that value,
    // and a row naming a value not yet kept is left out.
    public void Keep(Entry entry, IEnumerable<(string name, object value)> parameters)
    {
        if (entry?.Remember == null) return;
        foreach (var p in parameters)
            if (string.Equals(p.name, entry.Remember, StringComparison.OrdinalIgnoreCase))
                lock (memory) memory[p.name] = Convert.ToString(p.value, Inv);
    }

    public object[] Fill(object[] row)
    {
        var filled = (object[])row.Clone();
        for (int i = 0; i < filled.Length; i++)
        {
            if (filled[i] is not string s || !s.Contains("{@")) continue;
            bool missing = false;
            lock (memory)
                filled[i] = Regex.Replace(s, @"\{(@\w+)\}", m =>
                {
                    if (memory.TryGetValue(m.Groups[1].Value, out var v)) return v;
                    missing = true;
                    return "";
                });
            if (missing) return null;
        }
        return filled;
    }

    public DataFile(string path, Log log)
    {
        this.path = path;
        this.log = log;
        Reload();
    }

    public static string Fold(string s) => Regex.Replace(s, @"\s+", " ").Trim().ToLowerInvariant();

    public Entry Find(string text, string parameters = "")
    {
        Reload();
        string folded = Fold(text), foldedParams = Fold(parameters);
        return entries.FirstOrDefault(e => folded.Contains(e.Folded, StringComparison.Ordinal)
                                           && (e.Params == null || foldedParams.Contains(e.Params, StringComparison.Ordinal)));
    }

    void Reload()
    {
        lock (gate)
        {
            var stamp = File.Exists(path) ? File.GetLastWriteTimeUtc(path) : DateTime.MinValue;
            if (stamp == loadedStamp) return;
            string[] lines;
            try { lines = stamp == DateTime.MinValue ? Array.Empty<string>() : File.ReadAllLines(path); }
            catch (IOException e) { log.Write(0, $"data file not read, will retry: {e.Message}"); return; }
            loadedStamp = stamp;
            entries = Parse(lines);
            log.Write(0, stamp == DateTime.MinValue ? $"data file {path} not found" : $"data file loaded: {entries.Count} entries");
        }
    }

    List<Entry> Parse(string[] lines)
    {
        var list = new List<Entry>();
        Entry cur = null;
        for (int i = 0; i < lines.Length; i++)
        {
            string line = lines[i].Trim();
            if (line.Length == 0 || line.StartsWith('#')) continue;
            try
            {
                if (line.StartsWith("=="))
                {
                    string match = line[2..].Trim();
                    list.Add(cur = new Entry { Match = match, Folded = Fold(match), Line = i + 1 });
                    continue;
                }
                int colon = line.IndexOf(':');
                if (cur == null || colon < 0) throw new FormatException("expected '== match text' or 'keyword: ...'");
                string key = Fold(line[..colon]), rest = lines[i].TrimStart()[(colon + 1)..];
                switch (key)
                {
                    case "columns":
                        cur.Items.Add(new ResultSet { Columns = ParseColumns(rest) });
                        break;
                    case "row":
                        if (cur.Items.LastOrDefault() is not ResultSet rs) throw new FormatException("row: without columns:");
                        rs.Rows.Add(ParseRow(rs.Columns, rest));
                        break;
                    case "rows affected":
                        cur.Items.Add(new RowsAffected(long.Parse(rest.Trim(), Inv)));
                        break;
                    case "error":
                        var parts = rest.Split('|', 2);
                        cur.Items.Add(new ErrorReply(int.Parse(parts[0].Trim(), Inv), parts.Length > 1 ? Unescape(parts[1].Trim()) : "error"));
                        break;
                    case "remember":
                        cur.Remember = rest.Trim();
                        break;
                    case "delay":
                        cur.DelayMs = int.Parse(rest.Trim(), Inv);
                        break;
                    case "params":
                        cur.Params = Fold(rest);
                        break;
                    default:
                        throw new FormatException($"unknown keyword '{key}'");
                }
            }
            catch (Exception e) when (e is FormatException or OverflowException or ArgumentException)
            {
                log.Write(0, $"data file line {i + 1} ignored: {e.Message}");
            }
        }
        return list;
    }

    static List<Column> ParseColumns(string text)
    {
        var cols = new List<Column>();
        // split on commas that are outside parentheses, e.g. "a:decimal(18,2), b:int"
        foreach (string spec in Regex.Split(text, @",(?![^(]*\))"))
        {
            int colon = spec.LastIndexOf(':');
            if (colon < 0) throw new FormatException($"column '{spec.Trim()}' needs name:type");
            var m = Regex.Match(spec[(colon + 1)..].Replace(" ", "").ToLowerInvariant(), @"^(\w+)(?:\((\w+)(?:,(\d+))?\))?$");
            if (!m.Success) throw new FormatException($"bad column type in '{spec.Trim()}'");
            string type = m.Groups[1].Value, size = m.Groups[2].Value;
            var c = new Column { Name = spec[..colon].Trim(), Max = size == "max" };
            // Several SQL Server types are folded into one. For example, nchar, sysname and ntext
            // are described to the client as nvarchar, and numeric as decimal, where SQL Server
            // reports the declared type.
            c.Type = type switch
            {
                "int" or "bigint" or "smallint" or "tinyint" or "bit" or "float" or "real" or "money" or "datetime"
                    or "date" or "datetime2" or "nvarchar" or "varchar" or "varbinary" or "uniqueidentifier" => type,
                "decimal" or "numeric" => "decimal",
                "nchar" or "sysname" or "ntext" => "nvarchar",
                "char" or "text" => "varchar",
                "binary" or "image" => "varbinary",
                _ => throw new FormatException($"unknown type '{type}'"),
            };
            if (c.Type == "decimal")
            {
                c.Precision = size.Length > 0 ? int.Parse(size, Inv) : 18;
                c.Scale = m.Groups[3].Success ? int.Parse(m.Groups[3].Value, Inv) : 0;
                if (c.Precision < 1 || c.Precision > 38 || c.Scale > c.Precision) throw new FormatException("bad decimal precision/scale");
            }
            cols.Add(c);
        }
        return cols;
    }

    object[] ParseRow(List<Column> cols, string text)
    {
        var raw = SplitRow(text);
        if (raw.Count != cols.Count) throw new FormatException($"row has {raw.Count} values, columns: has {cols.Count}");
        var row = new object[cols.Count];
        for (int i = 0; i < row.Length; i++)
        {
            if (raw[i] == null) continue;
            var c = cols[i];
            try { row[i] = ParseValue(c.Type, raw[i]); }
            catch (Exception e) when (e is FormatException or OverflowException) { throw new FormatException($"column {c.Name}: {e.Message}"); }
            // long values need the (max) form
            if ((row[i] is string s && s.Length > (c.Type == "nvarchar" ? 4000 : 8000)) || (row[i] is byte[] b && b.Length > 8000))
                c.Max = true;
        }
        return row;
    }

    static object ParseValue(string type, string v)
    {
        switch (type)
        {
            // All integer types parse as long, with no check against the column type's own range
            // as SQL Server makes.
            case "int": case "bigint": case "smallint": case "tinyint":
                return long.Parse(v, NumberStyles.Integer, Inv);
            case "bit":
                return v == "1" || v.Equals("true", StringComparison.OrdinalIgnoreCase) ? true
                    : v == "0" || v.Equals("false", StringComparison.OrdinalIgnoreCase) ? false : throw new FormatException($"bad bit '{v}'");
            case "float": case "real":
                return double.Parse(v, NumberStyles.Float, Inv);
            case "money": case "decimal":
                return decimal.Parse(v, NumberStyles.Float, Inv);
            case "datetime": case "date": case "datetime2":
                return DateTime.ParseExact(v, DateFormats, Inv, DateTimeStyles.None);
            case "varbinary":
                return Convert.FromHexString(v.StartsWith("0x", StringComparison.OrdinalIgnoreCase) ? v[2..] : v);
            case "uniqueidentifier":
                return Guid.Parse(v);
            default:
                return v;
        }
    }

    // Values separated by '|', trimmed; NULL is null; escapes \| \n \t \\ .
    static List<string> SplitRow(string text)
    {
        var values = new List<string>();
        var sb = new StringBuilder();
        bool escapedAny = false;
        void Finish()
        {
            string v = sb.ToString().Trim();
            values.Add(v == "NULL" && !escapedAny ? null : Unescape(v));
            sb.Clear();
            escapedAny = false;
        }
        for (int i = 0; i < text.Length; i++)
        {
            if (text[i] == '\\' && i + 1 < text.Length) { sb.Append(text[i]).Append(text[++i]); escapedAny = true; }
            else if (text[i] == '|') Finish();
            else sb.Append(text[i]);
        }
        Finish();
        return values;
    }

    static string Unescape(string v) => Regex.Replace(v, @"\\(.)", m => m.Groups[1].Value switch
    {
        "n" => "\n", "r" => "\r", "t" => "\t", var other => other,
    });
}
