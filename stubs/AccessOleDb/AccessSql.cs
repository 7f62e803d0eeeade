// Stand-in for the Access SQL dialect of the Access engine: rewrites only the syntax SQLite lacks.
//   SELECT [DISTINCT] TOP n ...   ->  SELECT [DISTINCT] ... LIMIT n   (DISTINCTROW -> DISTINCT)
//   #date#                        ->  'yyyy-MM-dd HH:mm:ss' (the form Mono.Data.Sqlite stores dates in)
//   "text"                        ->  'text'  (double quotes delimit strings in Access)
//   a & b                         ->  a || b
//   DELETE * FROM t               ->  DELETE FROM t
//   ?                             ->  @__p0, @__p1 ... (positional parameters)
// Access functions (IsNumeric, Val, CDbl, CInt, Mid, Len, UCase, LCase, Nz, Format, Now, LIKE patterns)
// are SQLite functions of the same names (AccessFunctions); [brackets] and IIf work in SQLite as they are.
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace System.Data.OleDb.Sqlite
{
    public static class AccessSql
    {
        public const string DateFormat = "yyyy-MM-dd HH:mm:ss";

        public static string PositionalName(int index) { return "@__p" + index.ToString(CultureInfo.InvariantCulture); }

        public static string Translate(string sql, out int positional)
        {
            positional = 0;
            var sb = new StringBuilder(sql.Length + 16);
            // Pending LIMIT per parenthesis depth: a TOP inside "( ... )" ends at its ')'.
            var limits = new Dictionary<int, string>();
            int depth = 0;
            string prevWord = "", prevPrevWord = "";
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i];
                if (c == '\'' || c == '"')
                {
                    int end = EndOfQuoted(sql, i, c);
                    string body = sql.Substring(i + 1, end - i - 1);
                    if (c == '"') body = body.Replace("\"\"", "\"").Replace("'", "''");
                    sb.Append('\'').Append(body).Append('\'');
                    i = end + 1;
                    continue;
                }
                if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
                {
                    // A "--" comment (SQL scripts such as the schema file) is copied as it is.
                    int end = sql.IndexOf('\n', i);
                    if (end < 0) end = sql.Length - 1;
                    sb.Append(sql, i, end - i + 1);
                    i = end + 1;
                    continue;
                }
                if (c == '[')
                {
                    int end = sql.IndexOf(']', i);
                    if (end < 0) end = sql.Length - 1;
                    sb.Append(sql, i, end - i + 1);
                    i = end + 1;
                    prevPrevWord = prevWord; prevWord = "[";
                    continue;
                }
                if (c == '#')
                {
                    int end = sql.IndexOf('#', i + 1);
                    DateTime date;
                    if (end > i && TryParseDate(sql.Substring(i + 1, end - i - 1), out date))
                    {
                        sb.Append('\'').Append(date.ToString(DateFormat, CultureInfo.InvariantCulture)).Append('\'');
                        i = end + 1;
                        continue;
                    }
                }
                if (c == '?') { sb.Append(PositionalName(positional++)); i++; continue; }
                if (c == '&') { sb.Append("||"); i++; continue; }
                if (c == '*' && prevWord == "DELETE") { i++; continue; }
                if (c == '(') { depth++; sb.Append(c); i++; prevPrevWord = prevWord; prevWord = "("; continue; }
                if (c == ')' || c == ';')
                {
                    string limit;
                    if (limits.TryGetValue(depth, out limit)) { sb.Append(limit); limits.Remove(depth); }
                    if (c == ')') depth--;
                    sb.Append(c); i++; prevPrevWord = prevWord; prevWord = c.ToString();
                    continue;
                }
                if (char.IsLetter(c) || c == '_')
                {
                    int start = i;
                    while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_')) i++;
                    string word = sql.Substring(start, i - start);
                    string upper = word.ToUpperInvariant();
                    if (upper == "TOP" && (prevWord == "SELECT" || (prevPrevWord == "SELECT" && (prevWord == "DISTINCT" || prevWord == "ALL"))))
                    {
                        int j = i;
                        while (j < sql.Length && char.IsWhiteSpace(sql[j])) j++;
                        int numStart = j;
                        while (j < sql.Length && char.IsDigit(sql[j])) j++;
                        if (j > numStart)
                        {
                            limits[depth] = " LIMIT " + sql.Substring(numStart, j - numStart);
                            i = j;
                            continue;
                        }
                    }
                    if (upper == "DISTINCTROW") { word = "DISTINCT"; upper = word; }
                    sb.Append(word);
                    prevPrevWord = prevWord; prevWord = upper;
                    continue;
                }
                if (!char.IsWhiteSpace(c)) { prevPrevWord = prevWord; prevWord = c.ToString(); }
                sb.Append(c);
                i++;
            }
            string last;
            if (limits.TryGetValue(depth, out last)) sb.Append(last);
            return sb.ToString();
        }

        private static int EndOfQuoted(string sql, int start, char quote)
        {
            int i = start + 1;
            while (i < sql.Length)
            {
                if (sql[i] == quote)
                {
                    if (i + 1 < sql.Length && sql[i + 1] == quote) { i += 2; continue; }
                    return i;
                }
                i++;
            }
            return sql.Length - 1;
        }

        /// <summary>Access reads #...# as a US (M/d/yyyy) or ISO date, optionally with a time.</summary>
        public static bool TryParseDate(string text, out DateTime date)
        {
            text = text.Trim();
            date = DateTime.MinValue;
            if (text.Length == 0 || text.Length > 40) return false;
            foreach (char ch in text)
                if (!(char.IsDigit(ch) || char.IsWhiteSpace(ch) || "/-.:AaPpMm".IndexOf(ch) >= 0)) return false;
            return DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out date)
                || DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, out date);
        }
    }
}
