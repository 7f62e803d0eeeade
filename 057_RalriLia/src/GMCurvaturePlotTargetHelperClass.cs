/*
 * A COM helper whose extern members the runtime forwards to the object under this class GUID.
 * Properties appear as get_/set_ method pairs. Curve lists are SAFEARRAYs of ISmartId dispatch
 * pointers, while weights and options are plain arrays. Boundary continuity is read and written as
 * two integers. The DMR methods add, remove and list controls, each made of a parameter, a value
 * and a status.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("FE52102C-8C29-441E-B4E2-2500913AC770")]
	public class GMCurvaturePlotTargetHelperClass : IGMCurvaturePlotTargetHelper, GMCurvaturePlotTargetHelper
	{
		/// <summary>
		/// The getter and setter share DispId 1, and COM tells them apart by invocation kind:
		/// property get versus property put.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
		public virtual extern Array get_Curves();

		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_Curves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In] ref Array pVal);

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
		public virtual extern Array get_TargetFocalCurves();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(3)]
		public virtual extern void set_TargetFocalCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] [In] ref Array pVal);

		/// <summary>
		/// WeightFactors follows the same get/put pattern under DispId 5, but it has no element
		/// subtype, so any SAFEARRAY is accepted.
		/// </summary>
		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern Array get_WeightFactors();

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_WeightFactors([In] ref Array WeightFactors);

		/// <summary>
		/// Both values are read in one call. PutBoundaryContinuityConditions, at DispId 7, writes
		/// the same two integers.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(6)]
		public virtual extern void GetBoundaryContinuityConditions(out int ContAtStart, out int ContAtEnd);

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void PutBoundaryContinuityConditions([In] int ContAtStart, [In] int ContAtEnd);

		[DispId(13)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern Array get_Options();

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(13)]
		public virtual extern void set_Options([In] ref Array Options);

		[DispId(14)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void DMRGetAdviseConditions(out int advdeg, out int advflex);

		[DispId(17)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void DMRAddControl([In] double prm, [In] double val, [In] int Status);

		[DispId(18)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void DMRRemoveControl([In] double prm);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(19)]
		public virtual extern void DMRGetControls(out Array prm, out Array val, out Array Status);
	}
}
