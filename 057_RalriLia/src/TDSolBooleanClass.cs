/*
 * Exposes the solid list of a COM boolean object as one property, read and written as a SAFEARRAY
 * of IDispatch elements typed ISmartId. Both accessors are stubs forwarded by the runtime.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("15D86A6C-88DF-4A79-A334-5369A4BF003C"), ClassInterface((short) 0)]
    public class TDSolBooleanClass : ITDSolBoolean, TDSolBoolean
    {
        /// <summary>
        /// The getter and setter share DispId 1, which COM treats as the get and put halves of one
        /// property. The setter passes the array by reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_Solids();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        public virtual extern void set_Solids([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
    }
}
