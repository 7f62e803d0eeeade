/*
 * Declares a COM interface with one InternalCall method, Update, dispatched under DispId 7.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, Guid("6920F223-6245-11D4-BE0A-0050040DAC32"), TypeLibType(4160)]
    public interface ICOMAddIn
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void Update();
    }
}
