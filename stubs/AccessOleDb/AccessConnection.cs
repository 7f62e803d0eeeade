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
            CreateDateTriggers();
            OnStateChange(new StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open));
        }

        /// <summary>
        /// The Access engine converts text written into a date column to a date; SQLite keeps the text,
        /// which Mono.Data.Sqlite then cannot read back. Temporary triggers of this connection store
        /// such text in the date form instead.
        /// </summary>
        private void CreateDateTriggers()
        {
            var columns = new System.Collections.Generic.List<string[]>();
            using (var cmd = new SqliteCommand("SELECT m.name, p.name FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table' AND upper(p.type) LIKE 'DATE%'", _inner))
            using (var reader = cmd.ExecuteReader())
                while (reader.Read()) columns.Add(new[] { reader.GetString(0), reader.GetString(1) });
            int n = 0;
            foreach (var tc in columns)
                foreach (var ev in new[] { "INSERT", "UPDATE OF [" + tc[1] + "]" })
                    using (var cmd = new SqliteCommand(string.Format(
                        "CREATE TEMP TRIGGER [accessdate{0}] AFTER {1} ON main.[{2}] WHEN typeof(NEW.[{3}]) = 'text' BEGIN UPDATE [{2}] SET [{3}] = ACCESSDATE(NEW.[{3}]) WHERE rowid = NEW.rowid; END",
                        n++, ev, tc[0], tc[1]), _inner))
                        cmd.ExecuteNonQuery();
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
