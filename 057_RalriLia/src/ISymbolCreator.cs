/*
 * Declares a COM interface whose methods create TDSymbol objects from a file name, from an array
 * of entities, or from a TDSymbolDef with a matrix and scale, and generate a symbol name. The
 * runtime forwards each call to the COM object, so member order and DispIds must match the native
 * interface.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [ComImport, TypeLibType((short) 0x1040), Guid("FF381FA0-2C45-11D6-9AB8-000102538866")]
    public interface ISymbolCreator
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        TDSymbol AddSymbolFromFile([In, MarshalAs(UnmanagedType.BStr)] string filename);
        /// <summary>
        /// pEntities is passed by reference as a SAFEARRAY of dispatch pointers whose elements must
        /// be ISmartId objects; the mode, name and IPoint origin go in as given.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        TDSymbol AddSymbol([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pEntities, [In] TD_EXT_REF_REDEF mode, [In, MarshalAs(UnmanagedType.BStr)] string symbolName, [In, MarshalAs(UnmanagedType.Interface)] IPoint pOrigin);
        /// <summary>
        /// The name comes back as a BSTR; callers may omit symbolName, and the declared default is
        /// then sent.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string GenerateNewSymbolName([In, MarshalAs(UnmanagedType.BStr)] string symbolName = "");
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        TDSymbol AddSymbolFromDef([In, MarshalAs(UnmanagedType.Interface)] TDSymbolDef pSymbDef, [In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat, [In] double dScale);
    }
}
