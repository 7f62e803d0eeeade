/*
 * Exposes the host's spreadsheet variables to .NET through COM. getAllVariableNames returns the
 * matching variable names, and each name can then be passed to getVariable to read its type code,
 * numeric value and associativity flag.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("042E136C-3293-44CA-9ACB-89AA9A1F7B14"), TypeLibType((System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable))]
    public interface ISpreadSheetManager
    {
        /// <summary>
        /// The names come back through the first parameter, an out SAFEARRAY of BSTRs, while the
        /// filter string is the second argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void getAllVariableNames([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] ppSA, [In, MarshalAs(UnmanagedType.BStr)] string Filter);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void getVariable([In, MarshalAs(UnmanagedType.BStr)] string Name, out int Type, out double value, out bool isAssociative);
    }
}
