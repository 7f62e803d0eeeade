/*
 * Wraps the native unbend feature object, and its three calls go straight to COM with no managed
 * logic.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None)]
    [Guid("33BE57D3-2CDA-11D5-9E65-0010A4B7C7F5")]
    [ComConversionLoss]
    [ComImport]
    public class TDFeatSMUnbendClass : ITDFeatSMUnbend, TDFeatSMUnbend {
        
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern bool IsNormalSideFaceDer();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void PutAll();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void SetNormalSideFaceDer();
    }
}
