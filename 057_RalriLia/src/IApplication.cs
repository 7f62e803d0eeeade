/*
 * Declares a COM interface with Quit, array-based parameter access, an IDispatch accessor and two
 * hidden methods that take a BSTR.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("39AAEA35-F71F-11D2-BD59-00500400405B"), TypeLibType(0x1040)]
    public interface IApplication
    {
        [DispId(9)]
        void Quit();
        [DispId(13)]
        void SetParameters([In] ref System.Array numpar, [In] ref System.Array val);
        [DispId(14)]
        System.Array GetParameters([In] ref System.Array numpar);
        [DispId(0x11)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_PrinterSetupManager([In] int trick = 0);
        /// <summary>
        /// TypeLibFunc 0x40 is TypeLibFuncFlags.FHidden, which hides APL and RPL from type-library
        /// browsers.
        /// </summary>
        [TypeLibFunc(0x40), DispId(0x12)]
        void APL([In, MarshalAs(UnmanagedType.BStr)] string ccode);
        [DispId(0x13), TypeLibFunc(0x40)]
        void RPL([In, MarshalAs(UnmanagedType.BStr)] string ccode);
    }
}
