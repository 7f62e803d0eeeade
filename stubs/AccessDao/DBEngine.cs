// Stand-in for DAO's DBEngine (Microsoft.Office.Interop.Access.Dao.DBEngine) as CAMMAN calls it:
// CompactDatabase(source, destination) writes a compacted copy (SQLite VACUUM INTO) to a new file,
// OpenDatabase(file) opens the database file, Database.Close() closes it.
using System;
using System.Data;
using System.IO;
using Mono.Data.Sqlite;

namespace Microsoft.Office.Interop.Access.Dao
{
    public class DBEngine
    {
        public void CompactDatabase(string SrcName, string DstName)
        {
            string src = LocalPath(SrcName), dst = LocalPath(DstName);
            // As in DAO, the destination must be a new file.
            if (File.Exists(dst)) throw new IOException(string.Format("Database '{0}' already exists.", DstName));
            using (var cnn = Open(src))
            using (var cmd = cnn.CreateCommand())
            {
                cmd.CommandText = "VACUUM INTO @dst";
                cmd.Parameters.Add(new SqliteParameter("@dst", dst));
                cmd.ExecuteNonQuery();
            }
        }

        public Database OpenDatabase(string Name)
        {
            return new Database(Open(LocalPath(Name)), Name);
        }

        internal static SqliteConnection Open(string file)
        {
            if (!File.Exists(file)) throw new FileNotFoundException(string.Format("Could not find file '{0}'.", file), file);
            var csb = new SqliteConnectionStringBuilder { DataSource = file, Version = 3, FailIfMissing = true };
            var cnn = new SqliteConnection(csb.ConnectionString);
            cnn.Open();
            return cnn;
        }

        internal static string LocalPath(string path)
        {
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }
    }

    public class Database
    {
        private SqliteConnection _cnn;

        internal Database(SqliteConnection cnn, string name)
        {
            _cnn = cnn;
            Name = name;
        }

        public string Name { get; private set; }

        public void Close()
        {
            if (_cnn == null) return;
            _cnn.Dispose();
            _cnn = null;
        }
    }
}
