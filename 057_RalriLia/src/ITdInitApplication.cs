/*
 * Declares a COM interface whose one method creates an Application from an argument string passed
 * as a BSTR.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("A23083D0-154C-41FB-A8D4-7271A4BF6313")]
    public interface ITdInitApplication
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1)]
        Application CreateApplication([In, MarshalAs(UnmanagedType.BStr)] string args);
    }
}
