/*
 * Declares a single-method COM interface that redefines a symbolic reference with a new tag string
 * and a new ISmartId entity.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("D847A8FF-6B04-11D5-962F-00D0B7291B16"), TypeLibType((short) 0x1040)]
    public interface ITDSymbolicReference
    {
        [DispId(3)]
        void Redefine([In, MarshalAs(UnmanagedType.BStr)] string newTag, [In, MarshalAs(UnmanagedType.Interface)] ISmartId newEntity);
    }
}
