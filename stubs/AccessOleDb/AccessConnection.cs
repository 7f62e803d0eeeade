// Stand-in for System.Data.OleDb.OleDbConnection to an Access database: the file named by
// "Data Source=" in the OleDb connection string (Provider=Microsoft.ACE.OLEDB.12.0 or
// Microsoft.Jet.OLEDB.4.0) is opened as an SQLite database. Schema queries (GetSchema) answer from
// SQLite's catalog.
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.OleDb.Sqlite
{
    public sealed class AccessConnection : DbConnection
    {
        private string _connectionString = "";
        private string _dataSource = "";
        private SqliteConnection _inner;

        static AccessConnection()
        {
            AccessFunctions.Register();
        }

        public AccessConnection() { }
        public AccessConnection(string connectionString) { ConnectionString = connectionString; }

        internal SqliteConnection Inner { get { return _inner; } }

        public override string ConnectionString
        {
            get { return _connectionString; }
            set
            {
                _connectionString = value ?? "";
                var csb = new DbConnectionStringBuilder();
                csb.ConnectionString = _connectionString;
                object source;
                _dataSource = csb.TryGetValue("Data Source", out source) ? Convert.ToString(source) : "";
            }
        }

        public override string DataSource { get { return _dataSource; } }
        public override string Database { get { return ""; } }
        public override string ServerVersion { get { return _inner != null ? _inner.ServerVersion : ""; } }
        public override ConnectionState State { get { return _inner != null ? _inner.State : ConnectionState.Closed; } }

        /// <summary>Windows paths (backslashes) as the settings write them are read as this system's paths.</summary>
        internal static string LocalPath(string path)
        {
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }

        public override void Open()
        {
            if (State == ConnectionState.Open) throw new InvalidOperationException("The connection is already open.");
            string file = LocalPath(_dataSource.Trim().Trim('"'));
            // Like the Access engine, a missing file is an error, never a new empty database.
            if (file.Length == 0 || !File.Exists(file))
                throw new OleDbStandInException(string.Format("Could not find file '{0}'.", _dataSource));
            var csb = new SqliteConnectionStringBuilder();
            csb.DataSource = file;
            csb.Version = 3;
            csb.FailIfMissing = true;
            _inner = new SqliteConnection(csb.ConnectionString);
            _inner.Open();
            OnStateChange(new StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open));
        }

        public override void Close()
        {
            if (_inner == null) return;
            bool wasOpen = _inner.State == ConnectionState.Open;
            _inner.Dispose();
            _inner = null;
            if (wasOpen) OnStateChange(new StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw new NotSupportedException("An Access database has no other database to change to.");
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            if (_inner == null) throw new InvalidOperationException("The connection is not open.");
            return _inner.BeginTransaction();
        }

        protected override DbCommand CreateDbCommand()
        {
            return new AccessCommand { Connection = this };
        }

        public override DataTable GetSchema() { return OpenInner().GetSchema(); }
        public override DataTable GetSchema(string collectionName) { return OpenInner().GetSchema(collectionName); }
        public override DataTable GetSchema(string collectionName, string[] restrictionValues)
        {
            return OpenInner().GetSchema(collectionName, restrictionValues);
        }

        private SqliteConnection OpenInner()
        {
            if (_inner == null) throw new InvalidOperationException("The connection is not open.");
            return _inner;
        }
    }

    /// <summary>Error of the stand-in where the OleDb provider throws an OleDbException.</summary>
    [Serializable]
    public class OleDbStandInException : DbException
    {
        public OleDbStandInException(string message) : base(message) { }
    }
}
