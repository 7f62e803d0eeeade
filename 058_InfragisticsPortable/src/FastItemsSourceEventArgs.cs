/*
 * Event data describing a change in an items source: an action, the starting position and how many
 * items it covers. The second constructor always describes a one-item Change of a named property,
 * while the first leaves PropertyName null.
 */
using System;
using System.ComponentModel;

namespace Infragistics.Portable
{
    [EditorBrowsable(EditorBrowsableState.Never)]    
    public sealed class FastItemsSourceEventArgs : EventArgs
    {
        public FastItemsSourceEventArgs(FastItemsSourceEventAction action, int position, int count)
        {
            this.Action = action;
            this.Position = position;
            this.Count = count;

            this.PropertyName = null;
        }

        public FastItemsSourceEventArgs(int position, string propertyName)
        {
            this.Action = FastItemsSourceEventAction.Change;
            this.Position = position;
            this.Count = 1;

            this.PropertyName = propertyName;
        }
        public FastItemsSourceEventAction Action { get; private set; }
        public int Position { get; private set; }
        public int Count { get; private set; }
        public string PropertyName { get; private set; }
    }
}
