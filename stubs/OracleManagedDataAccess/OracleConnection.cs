// Stands in for Oracle.ManagedDataAccess.Client.OracleConnection (ODP.NET). No Oracle server can be had here:
// Open fails; the session settings are kept on the connection object.
using System;
using System.Data;
using System.Data.Common;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleConnection : DbConnection
    {
        private OracleGlobalization _session = new OracleGlobalization();
        private ConnectionState _state = ConnectionState.Closed;

        public override string ConnectionString { get; set; } = "";
        public override string Database => "";
        public override string DataSource => "";
        public override string ServerVersion => "";
        public override ConnectionState State => _state;

        public OracleGlobalization GetSessionInfo() => _session.Copy();
        public void SetSessionInfo(OracleGlobalization oraGlob) => _session = oraGlob.Copy();

        public override void Open() =>
            throw new NotSupportedException("Oracle (ODP.NET) is not available on this machine.");
        public override void Close() => _state = ConnectionState.Closed;
        public override void ChangeDatabase(string databaseName) => throw new NotSupportedException();
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => throw new NotSupportedException();
        protected override DbCommand CreateDbCommand() => new OracleCommand { Connection = this };
    }
}
