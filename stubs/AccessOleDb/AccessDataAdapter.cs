// Stand-in for System.Data.OleDb.OleDbDataAdapter: the framework's DbDataAdapter over the
// stand-in's commands, with the RowUpdating/RowUpdated events that provider adapters declare.
using System.Data.Common;

namespace System.Data.OleDb.Sqlite
{
    public sealed class AccessDataAdapter : DbDataAdapter
    {
        public event EventHandler<RowUpdatingEventArgs> RowUpdating;
        public event EventHandler<RowUpdatedEventArgs> RowUpdated;

        public AccessDataAdapter() { }
        public AccessDataAdapter(DbCommand selectCommand) { SelectCommand = selectCommand; }

        protected override void OnRowUpdating(RowUpdatingEventArgs value)
        {
            var handler = RowUpdating;
            if (handler != null) handler(this, value);
        }

        protected override void OnRowUpdated(RowUpdatedEventArgs value)
        {
            var handler = RowUpdated;
            if (handler != null) handler(this, value);
        }
    }
}
