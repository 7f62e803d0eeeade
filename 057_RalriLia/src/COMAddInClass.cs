namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    /// <summary>
    /// Class COMAddInClass.
    /// </summary>
    [ClassInterface((short) 0), Guid("6920f224-6245-11d4-be0a-0050040dac32")]
    [ComImport]
    public class COMAddInClass : ICOMAddIn, COMAddIn
    {
        /// <summary>
        /// Updates this instance.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Update();
    }
}
