/*
 * Sets and reads a surface selection through COM. SetSelection takes the ids as a single VARIANT,
 * while GetSelection returns the current selection as a SAFEARRAY of BSTRs marshalled into a
 * managed string array, so the two directions use different types.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)), Guid("606ADBD3-4874-43B1-84EE-911C03589DD2")]
    public interface ISurfaceSelection
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void SetSelection([In, MarshalAs(UnmanagedType.Struct)] object dispIds);
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string[] GetSelection();
    }
}
