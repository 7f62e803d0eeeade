/*
 * Exposes a COM object to .NET that holds angle data in two forms, each with a Get/Set pair. The
 * related form takes ISmartId references with fixed directions. The Unrel form takes four plain
 * points, a position and a reference matrix. All calls are extern InternalCall and are forwarded
 * to the COM object.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// With the CoClass attribute, new TDDimAngle() compiles to creating a TDDimAngleClass.
    /// </summary>
    [global::System.Runtime.InteropServices.CoClass(typeof(TDDimAngleClass))]
    [global::System.Runtime.InteropServices.Guid("FB738FE6-81D4-4963-9C8C-F73D672AAAE4")]
    public interface TDDimAngle : ITDDimAngle
    {
    }

    [ComImport]
    [Guid("FB738FE8-81D4-4963-9C8C-F73D672AAAE4")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDDimAngleClass : ITDDimAngle, TDDimAngle
    {
        /// <summary>
        /// Returns all eight values SetAngleData takes, in the same order. bReflex comes back as a
        /// bool, which COM interop marshals by default as VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetAngleData(
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pRef1,
            [MarshalAs(UnmanagedType.Interface)] out IVector pFixedDir1,
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pRef2,
            [MarshalAs(UnmanagedType.Interface)] out IVector pFixedDir2,
            [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition,
            [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys,
            [MarshalAs(UnmanagedType.Interface)] out IPoint pPtSector,
            out bool bReflex);

        /// <summary>
        /// Callers may omit the last three arguments, which then default to null, null and false at
        /// the calling site. A null interface travels as a null pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetAngleData(
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRef1,
            [In] [MarshalAs(UnmanagedType.Interface)] IVector pFixedDir1,
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRef2,
            [In] [MarshalAs(UnmanagedType.Interface)] IVector pFixedDir2,
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pPosition,
            [In] [MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null,
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pPtSector = null,
            [In] bool bReflex = false);

        /// <summary>
        /// Returns the six values SetAngleDataUnrel takes, in the same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void GetAngleDataUnrel(
            [MarshalAs(UnmanagedType.Interface)] out IPoint p1FstLine,
            [MarshalAs(UnmanagedType.Interface)] out IPoint p2FstLine,
            [MarshalAs(UnmanagedType.Interface)] out IPoint p1SndLine,
            [MarshalAs(UnmanagedType.Interface)] out IPoint p2SndLine,
            [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition,
            [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

        /// <summary>
        /// The four points come in named pairs, p1FstLine with p2FstLine and p1SndLine with
        /// p2SndLine. pRefSys may be omitted and then defaults to null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void SetAngleDataUnrel(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint p1FstLine,
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint p2FstLine,
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint p1SndLine,
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint p2SndLine,
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pPosition,
            [In] [MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);
    }
}
