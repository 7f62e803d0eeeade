// Stand-in for the OleDb provider factory (System.Data.OleDb.OleDbFactory) with the Access engine
// behind it. After AccessFactory.Register(), DbProviderFactories.GetFactory("System.Data.OleDb")
// hands out these classes. The namespace starts with "System.Data.OleDb." because BrariTro's
// clsDbPf.GetPfType recognises OleDb by type name.
using System.Data.Common;
using System.Reflection;
using Mono.Data.Sqlite;

namespace System.Data.OleDb.Sqlite
{
    public sealed class AccessFactory : DbProviderFactory
    {
        public static readonly AccessFactory Instance = new AccessFactory();
        private const string Invariant = "System.Data.OleDb";
        private static readonly object Gate = new object();
        private static bool _registered;

        /// <summary>
        /// Puts this factory in place of the framework's System.Data.OleDb entry. The framework lists
        /// its own providers before those of the .config files and drops a .config entry of the same
        /// invariant name, so the entry is replaced in the framework's provider table.
        /// </summary>
        public static void Register()
        {
            lock (Gate)
            {
                if (_registered) return;
                DbProviderFactories.GetFactoryClasses();
                var field = typeof(DbProviderFactories).GetField("_providerTable", BindingFlags.NonPublic | BindingFlags.Static);
                var table = (DataTable)field.GetValue(null);
                DataRow row = table.Rows.Find(Invariant);
                if (row != null) table.Rows.Remove(row);
                var values = new object[table.Columns.Count];
                values[table.Columns["Name"].Ordinal] = "Access OleDb stand-in (SQLite)";
                values[table.Columns["Description"].Ordinal] = "Access databases (.accdb/.mdb) kept as SQLite files";
                values[table.Columns["InvariantName"].Ordinal] = Invariant;
                values[table.Columns["AssemblyQualifiedName"].Ordinal] = typeof(AccessFactory).AssemblyQualifiedName;
                table.Rows.Add(values);
                _registered = true;
            }
        }

        public override DbConnection CreateConnection() { return new AccessConnection(); }
        public override DbCommand CreateCommand() { return new AccessCommand(); }
        public override DbParameter CreateParameter() { return new SqliteParameter(); }
        public override DbDataAdapter CreateDataAdapter() { return new AccessDataAdapter(); }
        public override DbCommandBuilder CreateCommandBuilder() { return new AccessCommandBuilder(); }
        public override DbConnectionStringBuilder CreateConnectionStringBuilder() { return new DbConnectionStringBuilder(); }
    }
}
