/*
 * Declares the COM interop surface for a native modeling and drafting engine: enums for view
 * filters, view geometry, view orientation and crosshatch options, plus ComImport coclass wrappers
 * whose extern methods the runtime forwards to the native COM objects. None of the methods has a
 * managed body, so every behaviour and every error comes from the native side, and failures arrive
 * as COMException unless the method is marked PreserveSig. The file ends with an IDispatch event
 * interface for application state changes and delegates whose signatures match its two callbacks.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    /// <summary>
    /// The values are distinct powers of two, so filters can be OR-ed into one mask; curves plus
    /// surfaces is 2 | 4 = 6. The enum has no Flags attribute, so a combined value prints as a
    /// number rather than as names.
    /// </summary>
    public enum TD_VIEW_ENTITY_FILTER {
        TD_VIEW_DATUM_POINT = 1,
        TD_VIEW_CURVE = 2,
        TD_VIEW_SURFACE = 4,
        TD_VIEW_SOLID = 8,
        TD_VIEW_PROFILE = 0x10,
        TD_VIEW_TEXT = 0x20,
        TD_VIEW_DIMENSION = 0x40,
        TD_VIEW_XHATCH = 0x80,
        TD_VIEW_MESH = 0x100
    }
    public enum TD_VIEW_GEOMETRY {
        TD_VIEW_WIREFRAME,
        TD_VIEW_HIDDEN_LINE,
        TD_VIEW_HIDDEN_LINE_AND_AXIS
    }
    /// <summary>
    /// Implicitly numbered from 0 (top) to 23 (flat pattern); the order must match the native
    /// numbering exactly.
    /// </summary>
    public enum TD_VIEW_ORIENTATION_TYPE {
        TD_VIEW_TOP,
        TD_VIEW_FRONT,
        TD_VIEW_LEFT,
        TD_VIEW_RIGHT,
        TD_VIEW_BACK,
        TD_VIEW_BOTTOM,
        TD_VIEW_RIGHT_BACK,
        TD_VIEW_LEFT_BACK,
        TD_VIEW_RIGHT_FRONT,
        TD_VIEW_LEFT_FRONT,
        TD_VIEW_SECTIONED,
        TD_VIEW_SECTION_DEVELOPED,
        TD_VIEW_CUSTOM,
        TD_VIEW_DERIVED_PRJ_RIGHT,
        TD_VIEW_DERIVED_PRJ_TOP,
        TD_VIEW_DERIVED_PRJ_LEFT,
        TD_VIEW_DERIVED_PRJ_BOTTOM,
        TD_VIEW_DERIVED_AUXILIARY,
        TD_VIEW_DERIVED_DETAIL_SPLINE,
        TD_VIEW_DERIVED_DETAIL_CIRCLE,
        TD_VIEW_DERIVED_DETAIL_RECT,
        TD_VIEW_REVOLVED,
        TD_VIEW_EXPLODED,
        TD_VIEW_FLAT_PATTERN
    }
    public enum TD_XHATCH_MATERIAL {
        TD_XH_FILLED,
        TD_XH_IRON,
        TD_XH_STEEL,
        TD_XH_LEAD,
        TD_XH_BRICK
    }
    public enum TD_XHATCH_PATTERNTYPE {
        TD_XH_BASIC,
        TD_XH_STANDARD,
        TD_XH_PREDEFINED,
        TD_XH_CUSTOM
    }
    /// <summary>
    /// ClassInterfaceType.None gives no generated class interface, so members are reached through
    /// the implemented interfaces. FCanCreate marks the coclass as creatable by the type library.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("041BE8B7-D77F-4EBA-9CA8-5160F9D495E3")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class TMCoolingHoleDataClass : ITMCoolingHoleData, TMCoolingHoleData {
        /// <summary>
        /// Reports the lock state that SetLock writes, as a COM boolean converted to bool.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual bool IsLockOn();
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void SetLock(
            [In] bool newLockStat);
    }
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("EB2C92E9-0FA3-4992-9B1C-B6BAA313B086")]
    [ComImport]
    public class TMObjectHelperClass : ITMObjectHelper, TMObjectHelper {
        /// <summary>
        /// The result is marshalled as a late-bound IDispatch object rather than a typed interface,
        /// so the caller casts it to the interface that fits the requested workpiece type.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void GetTMWorkpieceData(
            [In] TD_TM_WORKPIECE_TYPE Type, 
            [MarshalAs(UnmanagedType.IDispatch)] out object pWorkPieceData);
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual TMCoolingHoleData GetTMCoolingHoleData();
        /// <summary>
        /// The path and default data go to native code as interface pointers; the result comes back
        /// as a SAFEARRAY typed only as Array, so callers cast its elements themselves.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual Array GetTMCoolingHoleDataList(
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pCoolingPath, 
            [In] [MarshalAs(UnmanagedType.Interface)] TMCoolingHoleData pTMDefaultCoolingHoleData);
    }
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("DCD6D8B4-9DF9-4884-A413-EF2364B471B4")]
    [ComImport]
    public class TMWorkpieceDataCubeClass : ITMWorkpieceDataCube, TMWorkpieceDataCube {
        /// <summary>
        /// The get_ and set_ pair share DispId 2 and carry SpecialName, so together they form one
        /// property indexed by direction; Depth2 repeats this pattern under DispId 3.
        /// </summary>
        [DispId(2)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual ILength get_Depth1(
            [In] TD_DIRECTION_TYPE eTyp);
        [DispId(2)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void set_Depth1(
            [In] TD_DIRECTION_TYPE eTyp, 
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDepth1);
        [DispId(3)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual ILength get_Depth2(
            [In] TD_DIRECTION_TYPE eTyp);
        [DispId(3)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void set_Depth2(
            [In] TD_DIRECTION_TYPE eTyp, 
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDepth2);
    }
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D379D661-3ABB-11D3-BD96-00500400405B")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class TdInitializerClass : ITdInitializer, TdInitializer, ITdInitApplication {
        /// <summary>
        /// No member of this class has a DispId, so calls go through the vtable of the implemented
        /// interfaces rather than through IDispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void TdAtldll_register(
            [In] int registering);
        /// <summary>
        /// The class object comes back as a raw unmanaged pointer, not a runtime-callable wrapper,
        /// so the caller deals with the pointer and its reference count itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void TdAtldll_getclassobject(
            [In] ref Guid rclsid, 
            [In] ref Guid riid, 
            out IntPtr ppv);
        /// <summary>
        /// PreserveSig stops the runtime from turning the native return code into an exception; the
        /// int is returned as the native side produced it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        public extern virtual int TdExceptionFilter(
            [In] uint exc);
        /// <summary>
        /// With PreserveSig and a void return, any failure code from the loop is dropped and no
        /// exception is raised.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        public extern virtual void TdMainCommandLoop();
        /// <summary>
        /// argv is marshalled by reference as one ANSI string, not as an array, while argc is
        /// passed as given.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void TdMainInit(
            [In] int argc, 
            [In] [MarshalAs(UnmanagedType.LPStr)] ref string argv);
        /// <summary>
        /// stsize, the stack pointer passed by reference and entries describe a captured stack
        /// buffer handed to native code together with the exception code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void TdExceptionCleanupOrExit(
            [In] int exc, 
            [In] int stsize, 
            [In] ref IntPtr stack, 
            [In] int entries);
        /// <summary>
        /// The three Create…ApplicationObject methods share one shape: two int flags in, and an
        /// application object returned as a bare IUnknown that the caller casts.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void CreateApplicationObject(
            [In] int isAutomated, 
            [In] int isExt, 
            [MarshalAs(UnmanagedType.IUnknown)] out object pAppl);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void CreateLightApplicationObject(
            [In] int isAutomated, 
            [In] int isExt, 
            [MarshalAs(UnmanagedType.IUnknown)] out object pAppl);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Create2dApplicationObject(
            [In] int isAutomated, 
            [In] int isExt, 
            [MarshalAs(UnmanagedType.IUnknown)] out object pAppl);
        /// <summary>
        /// Extends TdExceptionCleanupOrExit with a managed trace text sent as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void TdExceptionCleanupOrExitEx(
            [In] int exc, 
            [In] int stsize, 
            [In] ref IntPtr stack, 
            [In] int entries, 
            [In] [MarshalAs(UnmanagedType.BStr)] string dotNetTrace);
        /// <summary>
        /// Unlike the Create…ApplicationObject methods, this returns a typed Application interface
        /// and takes its arguments as one BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual Application CreateApplication(
            [In] [MarshalAs(UnmanagedType.BStr)] string args);
    }
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("388C6B47-04CC-407E-90E1-48B5EC049B27")]
    [ComImport]
    public class ViewDirectionDataClass : IViewDirectionData, ViewDirectionData {
        /// <summary>
        /// FHidden hides this method from type-library browsers; it can still be called.
        /// </summary>
        [DispId(5)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void FreezeCurrent(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pPt);
    }
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("C84DC8F5-89B9-4750-8377-1B076B75869D")]
    [ComImport]
    public class ViewportClass : IViewport, Viewport {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void SetCurrent();
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Draw();
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Clear();
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Fit();
        /// <summary>
        /// Besides the bounding box, the native fit takes a double fraction whose use is decided by
        /// the native side.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void FitToBbox(
            [In] [MarshalAs(UnmanagedType.Interface)] IBoundingBox pbb, 
            [In] double fractVal);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual bool IsPerspective();
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Perspective();
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Orthographic();
        /// <summary>
        /// WorldToView and ViewToWorld, and WorldToLdc and LdcToWorld, are inverse pairs; each
        /// returns a new IPoint from the native side.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual IPoint WorldToView(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pW);
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual IPoint ViewToWorld(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pV);
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual IPoint WorldToLdc(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pW);
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual IPoint LdcToWorld(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pLdc);
        /// <summary>
        /// Indexed by planeIndex; the getter returns the coefficients as a SAFEARRAY and the setter
        /// passes its array by reference under the same DispId 26.
        /// </summary>
        [DispId(26)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual Array get_ClippingPlaneCoeff(
            [In] int planeIndex);
        [DispId(26)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void set_ClippingPlaneCoeff(
            [In] int planeIndex, 
            [In] ref Array pVal);
        /// <summary>
        /// Takes a view index, unlike the plane index used by ClippingPlaneCoeff.
        /// </summary>
        [DispId(27)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual int get_NumClippingPlanes(
            [In] int viewIdx);
        /// <summary>
        /// A setter with no matching getter; the point, the flag and the double go to native code
        /// together in one call.
        /// </summary>
        [DispId(29)]
        [SpecialName]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void set_ViewTargetAdvanced(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pVal, 
            [In] bool bVal, 
            [In] double p2);
    }
    /// <summary>
    /// InterfaceIsIDispatch means the native source calls these methods by DispId through
    /// IDispatch::Invoke, so the DispIds must match the native event numbering.
    /// </summary>
    [Guid("39AAEA37-F71F-11D2-BD59-00500400405B")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface _IApplicationEvents {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OnInteractiveChange([In] bool newVal);
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OnVisibleChange([In] bool newVal);
    }
    /// <summary>
    /// Matches OnInteractiveChange so a managed handler can receive it; ComVisible(false) keeps the
    /// delegate out of the COM type library.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IApplicationEvents_OnInteractiveChangeEventHandler([In] bool newVal);
    /// <summary>
    /// Matches OnVisibleChange in the same way, carrying the new visibility as bool.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IApplicationEvents_OnVisibleChangeEventHandler([In] bool newVal);
}
