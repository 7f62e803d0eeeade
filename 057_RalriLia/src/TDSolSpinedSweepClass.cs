/*
 * Wraps a COM class so that managed code can read and write the state of a COM object through
 * plain method calls. Constructing the class makes the runtime create the COM object from the GUID
 * below. Every member is an extern call with no managed body, so all state lives in the COM
 * object. That state covers a thin flag, thickness values as arrays of ILength objects, a
 * ThinSymmetric array, a curve-index array and a Spines3d array of ISmartId objects.
 */
namespace RalriLia {
    /// <summary>
    /// ComImport with this GUID makes new activate the COM object by that class ID.
    /// ClassInterfaceType.None means no extra class interface is generated, so callers reach
    /// members only through the listed interfaces.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("1ED48E60-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDSolSpinedSweepClass : ITDSolSpinedSweep, TDSolSpinedSweep {
        /// <summary>
        /// InternalCall plus extern means the runtime forwards the call to the COM object, and
        /// DispId 2 is the member number used for late-bound IDispatch calls.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        public virtual extern void IsThin(out bool thin);

        /// <summary>
        /// The out array is marshalled as a SAFEARRAY whose elements are IDispatch pointers typed
        /// as ILength.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        public virtual extern void GetThickness([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] out System.Array pThickness);

        /// <summary>
        /// Takes no arguments, so the flag can only be cleared here and is read back through
        /// IsThin.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        public virtual extern void SetThinFalse();

        /// <summary>
        /// Passed by ref with In, so the array goes to the COM object and no changes are copied
        /// back.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(5)]
        public virtual extern void SetThickness([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref System.Array pThickness);

        /// <summary>
        /// SpecialName plus the shared DispId 7 make this and set_ThinSymmetric the get and set
        /// halves of one property.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern System.Array get_ThinSymmetric();

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_ThinSymmetric([System.Runtime.InteropServices.In] ref System.Array thinmiddle);

        /// <summary>
        /// Declares no MarshalAs, so this array uses default interop marshalling, unlike the
        /// ILength arrays.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(10)]
        public virtual extern void GetCurveIndex(out System.Array pcv_Ind);

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(11)]
        public virtual extern void SetCurveIndex([System.Runtime.InteropServices.In] ref System.Array pcv_Ind);

        /// <summary>
        /// TypeLibFunc 64 is the FHidden flag, which hides the property from type-library browsers.
        /// The returned elements are ISmartId dispatch pointers.
        /// </summary>
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFunc((short)64)]
        [System.Runtime.InteropServices.DispId(12)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern System.Array get_Spines3d();

        /// <summary>
        /// Shares DispId 12 with get_Spines3d, so the two accessors form one hidden property.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.TypeLibFunc((short)64)]
        [System.Runtime.InteropServices.DispId(12)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_Spines3d([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref System.Array pSpines3d);
    }
}
