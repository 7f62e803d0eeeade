/*
 * Exposes a native cooling feature whose one property, a cooling hole data array with no declared
 * element type, is read and written on DispId 3.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport]
    [TypeLibType(2)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("E48194AF-EFA3-4DC1-9709-F29DC6179F79")]
    public class TDFeatTMCoolingClass : ITDFeatTMCooling, TDFeatTMCooling {
        
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern Array get_CoolingHoleData();
        /// <summary>
        /// [In] means changes the COM side makes to the array are not copied back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void set_CoolingHoleData([In] ref Array pVal);
    }
}
