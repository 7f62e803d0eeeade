// Stands in for Oracle.ManagedDataAccess.Client.OracleCommand (ODP.NET). It runs nothing: no Oracle server can be had here.
using System;
using System.Data;
using System.Data.Common;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleCommand : DbCommand
    {
        private readonly DbParameterCollection _parameters = new System.Data.SqlClient.SqlCommand().Parameters;

        public int InitialLOBFetchSize { get; set; }

        public override string CommandText { get; set; } = "";
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        protected override DbConnection DbConnection { get; set; }
        protected override DbTransaction DbTransaction { get; set; }
        protected override DbParameterCollection DbParameterCollection => _parameters;

        public override void Cancel() { }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() => new System.Data.SqlClient.SqlParameter();
        public override int ExecuteNonQuery() => throw NotAvailable();
        public override object ExecuteScalar() => throw NotAvailable();
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => throw NotAvailable();

        private static Exception NotAvailable() => new NotSupportedException("Oracle (ODP.NET) is not available on this machine.");
    }
}
