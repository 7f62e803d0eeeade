/*
 * Declares a COM interface for handling ErrorSystem objects, with methods to read, push, pop and
 * clear them.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("A6F6E940-64A6-11D3-84EB-0060B0C3520C"), ComImport, TypeLibType(0x1040)]
    public interface IApplError
    {
        /// <summary>
        /// Unlike getSysError, which fills a typed out parameter, this returns a late-bound
        /// IDispatch object that the caller must cast.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object sysError();
        [DispId(2)]
        void getSysError([MarshalAs(UnmanagedType.Interface)] out ErrorSystem pVal);
        [DispId(3)]
        void pushSysError([In, MarshalAs(UnmanagedType.Interface)] ErrorSystem pVal);
        [DispId(4)]
        void popSysError();
        [DispId(5)]
        void clearAll();
    }
}
