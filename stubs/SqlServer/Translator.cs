// Part of the SQL Server stand-in: turns the T-SQL that the project sends, and SQLite lacks,
// into SQLite, and splits batches into statements.
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStub;

public static class Translator
{
    private static readonly (Regex, string)[] Rules =
    {
        (new Regex(@"\[dbo\]\.|\bdbo\.", RegexOptions.IgnoreCase), ""),
        (new Regex(@"@@IDENTITY|\bSCOPE_IDENTITY\s*\(\s*\)", RegexOptions.IgnoreCase), "last_insert_rowid()"),
        (new Regex(@"\bGETDATE\s*\(\s*\)", RegexOptions.IgnoreCase), "strftime('%Y-%m-%dT%H:%M:%f','now','localtime')"),
        (new Regex(@"\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY", RegexOptions.IgnoreCase),
            "INTEGER PRIMARY KEY AUTOINCREMENT"),
        (new Regex(@"\bn?varchar\s*\(\s*max\s*\)", RegexOptions.IgnoreCase), "ntext"),
        (new Regex(@"(?<![\w'])N'"), "'"),
    };

    /// <summary>Translates one statement, leaving the text inside string literals alone.</summary>
    public static string ToSqlite(string sql)
    {
        var sb = new StringBuilder();
        foreach (var (text, literal) in Pieces(sql))
        {
            if (literal) { sb.Append(text); continue; }
            string t = text;
            foreach (var (re, to) in Rules) t = re.Replace(t, to);
            sb.Append(t);
        }
        return sb.ToString();
    }

    /// <summary>The text in pieces: outside and inside '...' literals (an N before a literal stays outside).</summary>
    private static IEnumerable<(string, bool)> Pieces(string sql)
    {
        int start = 0, i = 0;
        while (i < sql.Length)
        {
            if (sql[i] != '\'') { i++; continue; }
            int end = i + 1;
            while (end < sql.Length && !(sql[end] == '\'' && (end + 1 >= sql.Length || sql[end + 1] != '\'')))
                end += sql[end] == '\'' ? 2 : 1;
            yield return (sql.Substring(start, i + 1 - start), false);   // up to and with the opening quote
            yield return (sql.Substring(i + 1, Math.Max(0, Math.Min(end, sql.Length) - i - 1)), true);
            start = Math.Min(end, sql.Length);   // the closing quote opens the next piece
            i = start + 1;
        }
        if (start < sql.Length) yield return (sql.Substring(start), false);
    }

    /// <summary>Statements of a batch, split at semicolons outside literals, names and comments.</summary>
    public static List<string> SplitStatements(string sql)
    {
        var list = new List<string>();
        var cur = new StringBuilder();
        for (int i = 0; i < sql.Length; i++)
        {
            char c = sql[i];
            if (c == '\'' || c == '"' || c == '[')
            {
                char close = c == '[' ? ']' : c;
                int end = sql.IndexOf(close, i + 1);
                while (end >= 0 && close != ']' && end + 1 < sql.Length && sql[end + 1] == close)
                    end = sql.IndexOf(close, end + 2);
                if (end < 0) end = sql.Length - 1;
                cur.Append(sql, i, end - i + 1);
                i = end;
            }
            else if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
            {
                int end = sql.IndexOf('\n', i);
                i = end < 0 ? sql.Length : end;
                cur.Append('\n');
            }
            else if (c == ';')
            {
                Add(list, cur);
            }
            else cur.Append(c);
        }
        Add(list, cur);
        return list;
    }

    private static void Add(List<string> list, StringBuilder cur)
    {
        string s = cur.ToString().Trim();
        if (s.Length > 0) list.Add(s);
        cur.Clear();
    }

    /// <summary>Batches of a script, split at lines that hold only GO.</summary>
    public static IEnumerable<string> SplitBatches(string script) =>
        Regex.Split(script, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase);
}
