/*
 * Wraps a COM object as an imported class that also implements ISmartId and ITDEntity2, so one
 * instance can be used through any of those interfaces. Each method is an extern stub routed to
 * the COM side by the dispatch ID it carries. The IDs are not consecutive (3, 5, 12 up to 47), so
 * each must stay exactly as listed.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace RalriLia
{
    [Guid("D344207E-C991-11D3-BDD6-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDDimensionClass : ITDDimension, TDDimension, ISmartId, ITDEntity2
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([MarshalAs(UnmanagedType.Interface), In] Document pDoc);
        /// <summary>
        /// The int argument is optional and passes 0 when omitted. The result is marshaled as
        /// IDispatch and typed as object, so callers must cast it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In, Optional, DefaultParameterValue(0)] int trick);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void Update();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetMove([MarshalAs(UnmanagedType.Interface), In] IMatrix motion);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void Draw();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern bool isDeleted();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(40)]
        public virtual extern bool IsDriving();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(46)]
        public virtual extern void Regenerate();
        /// <summary>
        /// Marked hidden in the type library. numdata goes in by ref, and val comes back as an
        /// untyped Array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(47)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public virtual extern void GetData([In] ref Array numdata, [Out] out Array val);
    }
}
