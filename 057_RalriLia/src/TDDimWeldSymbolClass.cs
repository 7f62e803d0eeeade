/*
 * Wraps a COM object as an imported class whose extern methods the runtime forwards to the COM
 * implementation. SetData and GetData exchange the same four values in the same order: a point, a
 * BStr description, a position and a matrix. GetStandard returns one string. Three reference-line
 * getters share a single 32-value out signature, and three GB getters each return two flags, so
 * the first, second and third lines are read through parallel calls.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace RalriLia
{
    /// <summary>
    /// The Guid identifies the COM class that new instantiates. With ClassInterfaceType.None,
    /// callers go through ITDDimWeldSymbol or TDDimWeldSymbol.
    /// </summary>
    [Guid("85EE2B16-D051-4B18-9DF0-B067C3742ED5")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDDimWeldSymbolClass : ITDDimWeldSymbol, TDDimWeldSymbol
    {
        /// <summary>
        /// Unlike the Set methods on the length, ordinate and radius classes, pRefSys has no
        /// default here, so callers must always supply a matrix argument, even if it is null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void SetData([MarshalAs(UnmanagedType.Interface), In] IPoint pPtOfInterest, [MarshalAs(UnmanagedType.BStr), In] string pDescription, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void GetData([MarshalAs(UnmanagedType.Interface), Out] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.BStr), Out] out string pDescription, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        /// <summary>
        /// The standard arrives as a BStr that is converted to a .NET string on return.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void GetStandard([MarshalAs(UnmanagedType.BStr), Out] out string std);
        /// <summary>
        /// Every result is an out parameter: one int, four bools, nine BStr strings, sixteen
        /// doubles and two more ints, 32 in all. Most values come as _up/_dw pairs of the same
        /// type, so swapped arguments compile without error. The types also interleave, e.g. N_up
        /// (int) sits after e_P_up and before s_c_d_dw, so callers must match every position
        /// exactly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void GetFirstRefLine([Out] out int dashLinePosition, [Out] out bool insite, [Out] out bool allaround, [Out] out bool refnote, [Out] out bool staggered, [MarshalAs(UnmanagedType.BStr), Out] out string note, [MarshalAs(UnmanagedType.BStr), Out] out string weld_up, [MarshalAs(UnmanagedType.BStr), Out] out string weld_dw, [MarshalAs(UnmanagedType.BStr), Out] out string contour_up, [MarshalAs(UnmanagedType.BStr), Out] out string contour_dw, [MarshalAs(UnmanagedType.BStr), Out] out string suppl_up, [MarshalAs(UnmanagedType.BStr), Out] out string suppl_dw, [MarshalAs(UnmanagedType.BStr), Out] out string finish_up, [MarshalAs(UnmanagedType.BStr), Out] out string finish_dw, [Out] out double a_up, [Out] out double z_E_up, [Out] out double z2_up, [Out] out double a_dw, [Out] out double z_E_dw, [Out] out double z2_dw, [Out] out double R_up, [Out] out double Ang_up, [Out] out double R_dw, [Out] out double Ang_dw, [Out] out double s_c_d_up, [Out] out double L_up, [Out] out double e_P_up, [Out] out int N_up, [Out] out double s_c_d_dw, [Out] out double L_dw, [Out] out double e_P_dw, [Out] out int N_dw);
        /// <summary>
        /// Takes the same 32 out parameters in the same order as GetFirstRefLine; only the method
        /// name and its dispatch ID differ.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void GetSecondRefLine([Out] out int dashLinePosition, [Out] out bool insite, [Out] out bool allaround, [Out] out bool refnote, [Out] out bool staggered, [MarshalAs(UnmanagedType.BStr), Out] out string note, [MarshalAs(UnmanagedType.BStr), Out] out string weld_up, [MarshalAs(UnmanagedType.BStr), Out] out string weld_dw, [MarshalAs(UnmanagedType.BStr), Out] out string contour_up, [MarshalAs(UnmanagedType.BStr), Out] out string contour_dw, [MarshalAs(UnmanagedType.BStr), Out] out string suppl_up, [MarshalAs(UnmanagedType.BStr), Out] out string suppl_dw, [MarshalAs(UnmanagedType.BStr), Out] out string finish_up, [MarshalAs(UnmanagedType.BStr), Out] out string finish_dw, [Out] out double a_up, [Out] out double z_E_up, [Out] out double z2_up, [Out] out double a_dw, [Out] out double z_E_dw, [Out] out double z2_dw, [Out] out double R_up, [Out] out double Ang_up, [Out] out double R_dw, [Out] out double Ang_dw, [Out] out double s_c_d_up, [Out] out double L_up, [Out] out double e_P_up, [Out] out int N_up, [Out] out double s_c_d_dw, [Out] out double L_dw, [Out] out double e_P_dw, [Out] out int N_dw);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void GetThirdRefLine([Out] out int dashLinePosition, [Out] out bool insite, [Out] out bool allaround, [Out] out bool refnote, [Out] out bool staggered, [MarshalAs(UnmanagedType.BStr), Out] out string note, [MarshalAs(UnmanagedType.BStr), Out] out string weld_up, [MarshalAs(UnmanagedType.BStr), Out] out string weld_dw, [MarshalAs(UnmanagedType.BStr), Out] out string contour_up, [MarshalAs(UnmanagedType.BStr), Out] out string contour_dw, [MarshalAs(UnmanagedType.BStr), Out] out string suppl_up, [MarshalAs(UnmanagedType.BStr), Out] out string suppl_dw, [MarshalAs(UnmanagedType.BStr), Out] out string finish_up, [MarshalAs(UnmanagedType.BStr), Out] out string finish_dw, [Out] out double a_up, [Out] out double z_E_up, [Out] out double z2_up, [Out] out double a_dw, [Out] out double z_E_dw, [Out] out double z2_dw, [Out] out double R_up, [Out] out double Ang_up, [Out] out double R_dw, [Out] out double Ang_dw, [Out] out double s_c_d_up, [Out] out double L_up, [Out] out double e_P_up, [Out] out int N_up, [Out] out double s_c_d_dw, [Out] out double L_dw, [Out] out double e_P_dw, [Out] out int N_dw);
        /// <summary>
        /// Returns two flags through out parameters and nothing else. The second and third variants
        /// below have the identical shape and differ only in name and dispatch ID.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void GetFirstRefLineGB([Out] out bool threeSided, [Out] out bool emptyFlag);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void GetSecondRefLineGB([Out] out bool threeSided, [Out] out bool emptyFlag);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern void GetThirdRefLineGB([Out] out bool threeSided, [Out] out bool emptyFlag);
    }
}
