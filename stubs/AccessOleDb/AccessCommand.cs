// Stand-in for System.Data.OleDb.OleDbCommand against an Access database: the Access SQL is
// translated where SQLite lacks it (AccessSql) and run through Mono.Data.Sqlite. Parameters bind
// as in OleDb: by position for "?" markers (the text clsDbPf.CommandFix makes of "@name").
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.OleDb.Sqlite
{
    public sealed class AccessCommand : DbCommand
    {
        // Holds the parameters the callers add; they are bound to a fresh SQLite command per run.
        private readonly SqliteCommand _parameterHolder = new SqliteCommand();
        private AccessConnection _connection;

        public AccessCommand() { }
        public AccessCommand(string commandText) { CommandText = commandText; }

        public override string CommandText { get; set; } = "";
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; } = UpdateRowSource.Both;

        protected override DbConnection DbConnection
        {
            get { return _connection; }
            set { _connection = (AccessConnection)value; }
        }

        protected override DbTransaction DbTransaction { get; set; }

        protected override DbParameterCollection DbParameterCollection { get { return _parameterHolder.Parameters; } }

        protected override DbParameter CreateDbParameter() { return new SqliteParameter(); }

        public override void Cancel() { }
        public override void Prepare() { }

        public override int ExecuteNonQuery() { return Build().ExecuteNonQuery(); }
        public override object ExecuteScalar() { return Build().ExecuteScalar(); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { return Build().ExecuteReader(behavior); }

        private SqliteCommand Build()
        {
            if (_connection == null || _connection.Inner == null || _connection.State != ConnectionState.Open)
                throw new InvalidOperationException("The command needs an open and available connection.");

            string text = CommandText ?? "";
            if (CommandType == CommandType.TableDirect || CommandType == CommandType.StoredProcedure)
                text = "SELECT * FROM [" + text + "]";
            int positional;
            string sql = AccessSql.Translate(text, out positional);

            var cmd = new SqliteCommand(sql, _connection.Inner);
            cmd.CommandTimeout = CommandTimeout;
            var tx = Transaction as SqliteTransaction;
            if (tx != null && tx.Connection != null) cmd.Transaction = tx;

            var given = _parameterHolder.Parameters;
            if (positional > 0)
            {
                // "?" markers take the parameters in the order they were added, whatever their names.
                for (int i = 0; i < positional && i < given.Count; i++)
                    cmd.Parameters.Add(Bind(AccessSql.PositionalName(i), given[i]));
            }
            else
            {
                foreach (SqliteParameter p in given)
                    cmd.Parameters.Add(Bind(p.ParameterName, p));
            }
            return cmd;
        }

        private static SqliteParameter Bind(string name, DbParameter given)
        {
            var p = new SqliteParameter(name);
            object value = given.Value;
            if (value == null || value is DBNull)
            {
                p.Value = DBNull.Value;
                return p;
            }
            // The value's own type decides how SQLite stores it (dates in the format Mono.Data.Sqlite
            // reads back, numbers as numbers), as the Access engine converts to the column's type.
            switch (Type.GetTypeCode(value.GetType()))
            {
                case TypeCode.Boolean: p.DbType = DbType.Boolean; break;
                case TypeCode.Byte: p.DbType = DbType.Byte; break;
                case TypeCode.Int16: p.DbType = DbType.Int16; break;
                case TypeCode.Int32: p.DbType = DbType.Int32; break;
                case TypeCode.Int64: p.DbType = DbType.Int64; break;
                case TypeCode.Single: p.DbType = DbType.Single; break;
                case TypeCode.Double: p.DbType = DbType.Double; break;
                case TypeCode.Decimal: p.DbType = DbType.Decimal; break;
                case TypeCode.DateTime: p.DbType = DbType.DateTime; break;
                case TypeCode.String: p.DbType = DbType.String; break;
                default:
                    if (value is byte[]) p.DbType = DbType.Binary;
                    else if (value is Guid) p.DbType = DbType.Guid;
                    else { p.DbType = DbType.String; value = Convert.ToString(value); }
                    break;
            }
            p.Value = value;
            return p;
        }
    }
}
