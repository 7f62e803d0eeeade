/*
 * Declares a COM interface with one array property, read and written through a get_/set_ method
 * pair that shares DispId 2.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("B2EE45D7-3526-4FAF-873E-539A5EA0C74F"), TypeLibType(0x10c0)]
    public interface IAFHandler
    {
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        System.Array get_SelComponents();
        /// <summary>
        /// The array goes to the server as a SAFEARRAY of IDispatch pointers typed as ISmartId, the
        /// same layout the getter returns.
        /// </summary>
        [DispId(2)]
        void set_SelComponents([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pComps);
    }
}
