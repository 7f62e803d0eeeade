/*
 * Declares a COM interface over a table of configurations addressed by index. Configurations can
 * be added from an array of values or deleted, and they can be named and given parameter values.
 * Parameter names are read by index.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("168E9A5B-0715-11D5-AE52-0001027DA838"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    public interface ISOConfTable
    {
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void delConfiguration([In] int iCnf);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void addConfiguration([In] ref Array values);
        /// <summary>
        /// get_CnfName and set_CnfName share DispId 8, so through IDispatch they are the read and
        /// write sides of one indexed property, which C# sees as two methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(8)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_CnfName([In] int iCnf);
        [SpecialName, DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_CnfName([In] int iCnf, [In, MarshalAs(UnmanagedType.BStr)] string CnfName);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ParName([In] int iPar);
        /// <summary>
        /// FHidden hides this from type library browsers, but callers can still call it.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        void SetParValues([In] int iCnf, [In] ref Array pVal);
    }
}
