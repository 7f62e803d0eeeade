// Stand-in for the Access expression service: the VBA functions that the project's Access SQL
// calls, registered as SQLite functions under their Access names (with VBA's own semantics from
// Microsoft.VisualBasic), and Access LIKE patterns as OleDb sends them (ANSI-92: %, _, [abc], [!abc];
// case-insensitive).
using System.Collections.Concurrent;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Mono.Data.Sqlite;

namespace System.Data.OleDb.Sqlite
{
    internal static class AccessFunctions
    {
        private static bool _registered;

        public static void Register()
        {
            if (_registered) return;
            _registered = true;
            foreach (var t in new[] { typeof(IsNumericFunction), typeof(ValFunction), typeof(CDblFunction), typeof(CIntFunction),
                                      typeof(Mid2Function), typeof(Mid3Function), typeof(LenFunction),
                                      typeof(UCaseFunction), typeof(LCaseFunction), typeof(Nz1Function),
                                      typeof(Nz2Function), typeof(FormatFunction), typeof(NowFunction),
                                      typeof(LikeFunction), typeof(AccessDateFunction) })
                SqliteFunction.RegisterFunction(t);
        }

        internal static bool IsNull(object value) { return value == null || value is DBNull; }

        /// <summary>Dates come back from SQLite as text; Access functions see them as dates.</summary>
        internal static object AsVba(object value)
        {
            var s = value as string;
            DateTime d;
            if (s != null && s.Length >= 10 && s[4] == '-' && s[7] == '-' &&
                DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out d))
                return d;
            return value;
        }
    }

    [SqliteFunction(Name = "ISNUMERIC", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class IsNumericFunction : SqliteFunction
    {
        /// <summary>
        /// Gives 1 for a number, unlike Access, where a true result is -1.
        /// </summary>
        public override object Invoke(object[] args) { return Information.IsNumeric(args[0]) ? 1 : 0; }
    }

    [SqliteFunction(Name = "VAL", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class ValFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Conversion.Val(Convert.ToString(args[0], CultureInfo.InvariantCulture));
        }
    }

    [SqliteFunction(Name = "CDBL", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class CDblFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Conversions.ToDouble(args[0]);
        }
    }

    [SqliteFunction(Name = "CINT", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class CIntFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return (int)Conversions.ToShort(args[0]);
        }
    }

    [SqliteFunction(Name = "MID", Arguments = 2, FuncType = FunctionType.Scalar)]
    public sealed class Mid2Function : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Strings.Mid(Convert.ToString(args[0], CultureInfo.InvariantCulture), Convert.ToInt32(args[1]));
        }
    }

    [SqliteFunction(Name = "MID", Arguments = 3, FuncType = FunctionType.Scalar)]
    public sealed class Mid3Function : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Strings.Mid(Convert.ToString(args[0], CultureInfo.InvariantCulture), Convert.ToInt32(args[1]), Convert.ToInt32(args[2]));
        }
    }

    [SqliteFunction(Name = "LEN", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class LenFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Convert.ToString(args[0], CultureInfo.InvariantCulture).Length;
        }
    }

    [SqliteFunction(Name = "UCASE", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class UCaseFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Convert.ToString(args[0], CultureInfo.InvariantCulture).ToUpper();
        }
    }

    [SqliteFunction(Name = "LCASE", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class LCaseFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Convert.ToString(args[0], CultureInfo.InvariantCulture).ToLower();
        }
    }

    [SqliteFunction(Name = "NZ", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class Nz1Function : SqliteFunction
    {
        public override object Invoke(object[] args) { return AccessFunctions.IsNull(args[0]) ? (object)"" : args[0]; }
    }

    [SqliteFunction(Name = "NZ", Arguments = 2, FuncType = FunctionType.Scalar)]
    public sealed class Nz2Function : SqliteFunction
    {
        public override object Invoke(object[] args) { return AccessFunctions.IsNull(args[0]) ? args[1] : args[0]; }
    }

    [SqliteFunction(Name = "FORMAT", Arguments = 2, FuncType = FunctionType.Scalar)]
    public sealed class FormatFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0])) return DBNull.Value;
            return Strings.Format(AccessFunctions.AsVba(args[0]), AccessFunctions.IsNull(args[1]) ? "" : Convert.ToString(args[1]));
        }
    }

    [SqliteFunction(Name = "NOW", Arguments = 0, FuncType = FunctionType.Scalar)]
    public sealed class NowFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            var now = DateTime.Now;
            return new DateTime(now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second).ToString(AccessSql.DateFormat, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>A date written as text (e.g. "MM/dd/yyyy HH:mm:ss") in the form dates are stored in; other text stays.</summary>
    [SqliteFunction(Name = "ACCESSDATE", Arguments = 1, FuncType = FunctionType.Scalar)]
    public sealed class AccessDateFunction : SqliteFunction
    {
        public override object Invoke(object[] args)
        {
            DateTime date;
            var text = args[0] as string;
            return text != null && AccessSql.TryParseDate(text, out date) ? date.ToString(AccessSql.DateFormat, CultureInfo.InvariantCulture) : args[0];
        }
    }

    /// <summary>SQLite calls like(pattern, value) for "value LIKE pattern".</summary>
    [SqliteFunction(Name = "LIKE", Arguments = 2, FuncType = FunctionType.Scalar)]
    public sealed class LikeFunction : SqliteFunction
    {
        private static readonly ConcurrentDictionary<string, Regex> Cache = new ConcurrentDictionary<string, Regex>();

        public override object Invoke(object[] args)
        {
            if (AccessFunctions.IsNull(args[0]) || AccessFunctions.IsNull(args[1])) return DBNull.Value;
            string pattern = Convert.ToString(args[0], CultureInfo.InvariantCulture);
            string value = Convert.ToString(args[1], CultureInfo.InvariantCulture);
            return Cache.GetOrAdd(pattern, ToRegex).IsMatch(value) ? 1 : 0;
        }

        private static Regex ToRegex(string pattern)
        {
            var sb = new StringBuilder("^");
            for (int i = 0; i < pattern.Length; i++)
            {
                char c = pattern[i];
                if (c == '%') sb.Append(".*");
                else if (c == '_') sb.Append('.');
                else if (c == '[')
                {
                    int end = pattern.IndexOf(']', i + 1);
                    if (end < 0) { sb.Append(Regex.Escape(c.ToString())); continue; }
                    string set = pattern.Substring(i + 1, end - i - 1);
                    i = end;
                    bool negate = set.StartsWith("!");
                    if (negate) set = set.Substring(1);
                    if (set.Length == 0) { sb.Append(negate ? "\\[!\\]" : "\\[\\]"); continue; }
                    var cls = new StringBuilder();
                    foreach (char s in set)
                        cls.Append(s == '-' ? "-" : Regex.Escape(s.ToString()).Replace("]", "\\]"));
                    sb.Append('[').Append(negate ? "^" : "").Append(cls).Append(']');
                }
                else sb.Append(Regex.Escape(c.ToString()));
            }
            sb.Append('$');
            return new Regex(sb.ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);
        }
    }
}
