// Stand-in for System.Data.OleDb.OleDbCommandBuilder: builds the INSERT/UPDATE/DELETE commands of
// a stand-in data adapter with "?" markers and [bracket] quoting, as it does for Access.
using System.Data.Common;

namespace System.Data.OleDb.Sqlite
{
    /// <summary>
    /// Builds an adapter's INSERT, UPDATE and DELETE commands with ? markers and bracket-quoted
    /// names, hooking the adapter's RowUpdating event.
    /// </summary>
    public sealed class AccessCommandBuilder : DbCommandBuilder
    {
        public AccessCommandBuilder()
        {
            QuotePrefix = "[";
            QuoteSuffix = "]";
        }

        public AccessCommandBuilder(AccessDataAdapter adapter) : this() { DataAdapter = adapter; }

        /// <summary>
        /// Leaves each parameter's type as it is, unlike OleDbCommandBuilder, which sets its
        /// OleDbType from the schema.
        /// </summary>
        protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }

        protected override string GetParameterName(int parameterOrdinal) { return "p" + parameterOrdinal.ToString(); }
        protected override string GetParameterName(string parameterName) { return parameterName; }
        protected override string GetParameterPlaceholder(int parameterOrdinal) { return "?"; }

        protected override void SetRowUpdatingHandler(DbDataAdapter adapter)
        {
            var access = adapter as AccessDataAdapter;
            if (access == null) return;
            // The framework calls this with the adapter being let go (still DataAdapter) or taken on.
            if (adapter == DataAdapter) access.RowUpdating -= Handler;
            else access.RowUpdating += Handler;
        }

        private void Handler(object sender, RowUpdatingEventArgs e) { RowUpdatingHandler(e); }

        public override string QuoteIdentifier(string unquotedIdentifier)
        {
            return QuotePrefix + unquotedIdentifier.Replace(QuoteSuffix, QuoteSuffix + QuoteSuffix) + QuoteSuffix;
        }

        public override string UnquoteIdentifier(string quotedIdentifier)
        {
            string s = quotedIdentifier;
            if (s.StartsWith(QuotePrefix) && s.EndsWith(QuoteSuffix))
                s = s.Substring(QuotePrefix.Length, s.Length - QuotePrefix.Length - QuoteSuffix.Length);
            return s.Replace(QuoteSuffix + QuoteSuffix, QuoteSuffix);
        }
    }
}
