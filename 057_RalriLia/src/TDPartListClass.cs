/*
 * Imports a COM coclass that exposes a single extern Update call, dispatched with DispId 1 to the
 * native object created from the GUID.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None), Guid("415CDC20-8884-4686-8CCC-FC2431C528C9"), ComImport]
    public class TDPartListClass : ITDPartList, TDPartList
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void Update();
    }
}
