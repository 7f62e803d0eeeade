/*
 * Event data carrying a double's previous and new value, both set at construction and read-only
 * afterwards.
 */
using System;
using Infragistics.Portable.Runtime;

namespace Infragistics.Portable
{
    [ XamWidget ]
    internal sealed class DoubleValueChangedEventArgs : System.EventArgs
    {
        public DoubleValueChangedEventArgs(double oldValue, double newValue )
        {
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }

        public double OldValue { get; private set; }
        public double NewValue { get; private set; }
    }
}
