// Stands in for Oracle.ManagedDataAccess.Client.OracleGlobalization (ODP.NET): the session's NLS sort and comparison.
namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleGlobalization
    {
        public string Sort { get; set; } = "BINARY";
        public string Comparison { get; set; } = "BINARY";

        internal OracleGlobalization Copy() => new OracleGlobalization { Sort = Sort, Comparison = Comparison };
    }
}
