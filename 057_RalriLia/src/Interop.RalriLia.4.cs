/*
 * Declares managed views of COM interfaces from a type library so .NET code can call native
 * geometry and feature objects. Each interface is ComImport and dual: calls go through the vtable,
 * and the DispId values let late-bound callers reach the same members through IDispatch. Member
 * declaration order defines the vtable slots, so reordering, inserting or removing a member breaks
 * every call after it. The creator interfaces turn ISmartId references, lengths and feature
 * objects into ITDParRef, TDHEvent or TDPoint results, while IPlane and IPoint hold raw
 * coordinates and an error value.
 */
namespace RalriLia
{
	using System;
	using Microsoft.Win32.SafeHandles;
	using System.Runtime.InteropServices;

	// interfaces from typelib: 'RalriLia (1.0)'
	#region Interface IParamRefCreator
	/// <summary>
	///    Dual Interface IParamRefCreator
	/// </summary>
	[
		ComImport, 
		Guid("865742CA-41F2-11D4-9348-0000F87597DF"), 
		InterfaceType(ComInterfaceType.InterfaceIsDual), 
		TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)
	]
	public interface IParamRefCreator
	{
		/// <summary>
		/// Takes two ISmartId references and a direction option; Axis has the same signature, so
		/// only the dispatch id and vtable slot tell them apart.
		/// </summary>
		[DispId(0x00000001)]
		ITDParRef Versor(
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId a, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId b, 
			[In] TD_DIRECTION_TYPE opt);
		[DispId(0x00000002)]
		ITDParRef Axis(
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId a, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId b, 
			[In] TD_DIRECTION_TYPE opt);
		[DispId(0x00000003)]
		ITDParRef Point([In, MarshalAs(UnmanagedType.Interface)] ISmartId a);
		[DispId(0x00000004)]
		ITDParRef Angle([In] double ang);
		[DispId(0x00000005)]
		ITDParRef Length([In] double len);
		/// <summary>
		/// Takes a plain int rather than one of the TD_ enum types used elsewhere, so any integer
		/// is passed through as is.
		/// </summary>
		[DispId(0x00000006)]
		ITDParRef Option([In] int opt);
		/// <summary>
		/// In COM interface methods a bool marshals as VARIANT_BOOL by default, so true arrives as
		/// -1 on the native side; Cell uses the same convention.
		/// </summary>
		[DispId(0x00000007)]
		ITDParRef Curve([In, MarshalAs(UnmanagedType.Interface)] ISmartId c, [In] bool bounded);
		[DispId(0x00000008)]
		ITDParRef Cell([In, MarshalAs(UnmanagedType.Interface)] ISmartId a, [In] bool bounded);
		[DispId(0x00000009)]
		ITDParRef HEvent([In, MarshalAs(UnmanagedType.Interface)] ISmartId a);
		/// <summary>
		/// Both arrays are passed by reference as SAFEARRAYs of VT_DISPATCH holding ISmartId
		/// objects, so the native side can replace the Array either caller variable holds.
		/// </summary>
		[DispId(0x0000000A)]
		ITDParRef Plane(
			[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array primaryRefs, 
			[In] TD_PARPLANE_PRIMARY_TYPE ptype, 
			[In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array secondaryRefs, 
			[In] TD_PARPLANE_SECONDARY_TYPE stype);
		[DispId(0x0000000B)]
		ITDParRef FeatureEdge([In, MarshalAs(UnmanagedType.Interface)] ITDFeature a, [In] int edge_type);
		/// <summary>
		/// rads is sent as a SAFEARRAY of dispatch pointers to ILength objects, and pPoint as one
		/// of ISmartId objects, together with a single constant radius and a spine curve.
		/// </summary>
		[DispId(0x0000000C)]
		ITDParRef RLaw(
			[In] int LawType, 
			[In, MarshalAs(UnmanagedType.Interface)] ILength const_radius, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId spine_curve, 
			[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array rads, 
			[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pPoint, 
			[In] bool start_dim_visi, 
			[In] bool end_dim_visi);
		[DispId(0x0000000D)]
		ITDParRef RLawConst([In, MarshalAs(UnmanagedType.Interface)] ILength pRadius);
		[DispId(0x0000000E)]
		ITDParRef RLawLinear(
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId spine_curve, 
			[In, MarshalAs(UnmanagedType.Interface)] ILength r1, 
			[In, MarshalAs(UnmanagedType.Interface)] ILength r2, 
			[In] bool r1_visi, 
			[In] bool r2_visi);
		[DispId(0x0000000F)]
		ITDParRef CurveOnSurfBound(
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId pSrf, 
			[In] int loopIndex, 
			[In] int curveIndex);
		[DispId(0x00000010)]
		ITDParRef OriginalFace([In, MarshalAs(UnmanagedType.Interface)] ISmartId pSrf);
		/// <summary>
		/// Takes a TDHEvent, the same type that AddReplicas and AddAssyFeature on
		/// IPartFeatureCreator return.
		/// </summary>
		[DispId(0x00000011)]
		ITDParRef LengthByHEvent([In] double len, [In, MarshalAs(UnmanagedType.Interface)] TDHEvent pHEv);
		[DispId(0x00000012)]
		ITDParRef Variable([In, MarshalAs(UnmanagedType.Interface)] TDVariable a);
		/// <summary>
		/// Has the same argument list as RLaw, with an extra short Smooth after LawType and the
		/// point array named pPoints.
		/// </summary>
		[DispId(0x00000013)]
		ITDParRef RLaw2(
			[In] int LawType, 
			[In] short Smooth, 
			[In, MarshalAs(UnmanagedType.Interface)] ILength const_radius, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId spine_curve, 
			[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array rads, 
			[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pPoints, 
			[In] bool start_dim_visi, 
			[In] bool end_dim_visi);
		[DispId(0x00000014)]
		ITDParRef RLawConstArcLength(
			[In, MarshalAs(UnmanagedType.Interface)] ILength aradius, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId reference_pt, 
			[In, MarshalAs(UnmanagedType.Interface)] ILength arc_length);
		/// <summary>
		/// Pairs each reference with its own direction type, and a TD_MEASURE_TYPE option follows
		/// them.
		/// </summary>
		[DispId(0x00000015)]
		ITDParRef Measure(
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId ref1, 
			[In] TD_DIRECTION_TYPE dirType1, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId ref2, 
			[In] TD_DIRECTION_TYPE dirType2, 
			[In] TD_MEASURE_TYPE opt);
		/// <summary>
		/// Versor2 and Axis2 take an IVector and an IAxis directly instead of a pair of ISmartId
		/// references.
		/// </summary>
		[DispId(0x00000016)]
		ITDParRef Versor2([In, MarshalAs(UnmanagedType.Interface)] IVector pIVect);
		[DispId(0x00000017)]
		ITDParRef Axis2([In, MarshalAs(UnmanagedType.Interface)] IAxis pIAx);
	}
	#endregion

	#region Interface IParametersCvApproxFeedBack
	/// <summary>
	///    Dual Interface IParametersCvApproxFeedBack
	/// </summary>
	[
		ComImport, 
		Guid("DAE455F0-03EA-11D8-8149-0050BAEEF105"), 
		InterfaceType(ComInterfaceType.InterfaceIsDual), 
		TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)
	]
	public interface IParametersCvApproxFeedBack
	{
		/// <summary>
		/// The DispId sits on both the property and its getter; with no setter declared, the value
		/// can only be read.
		/// </summary>
		[DispId(0x00000001)]
		double AchievedTolerancePosition {[DispId(0x00000001)]get;}
	}
	#endregion

	#region Interface IParametersSrfApproxFeedBack
	/// <summary>
	///    Dual Interface IParametersSrfApproxFeedBack
	/// </summary>
	[
		ComImport, 
		Guid("F1CB605B-89F1-449D-9499-9EC8F8C4BD29"), 
		InterfaceType(ComInterfaceType.InterfaceIsDual), 
		TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)
	]
	public interface IParametersSrfApproxFeedBack
	{
		/// <summary>
		/// Uses the same tolerance property and DispId as IParametersCvApproxFeedBack, and adds
		/// UParam and VParam as further read-only doubles.
		/// </summary>
		[DispId(0x00000001)]
		double AchievedTolerancePosition {[DispId(0x00000001)]get;}
		[DispId(0x00000002)]
		double UParam {[DispId(0x00000002)]get;}
		[DispId(0x00000003)]
		double VParam {[DispId(0x00000003)]get;}
	}
	#endregion

	#region Interface IPartFeatureCreator
	/// <summary>
	///    Dual Interface IPartFeatureCreator
	/// </summary>
	[
		ComImport, 
		Guid("D98803D1-5710-11D4-9349-0000F87597DF"), 
		InterfaceType(ComInterfaceType.InterfaceIsDual), 
		TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)
	]
	public interface IPartFeatureCreator
	{
		[DispId(0x00000001)]
		TDHEvent AddReplicas(
			[In, MarshalAs(UnmanagedType.Interface)] ITDFeature @base, 
			[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array comps);
		/// <summary>
		/// Takes an AFHandler, the type that create_AFHandler and create_AFHandlerForRedef return;
		/// the redefinition variant starts from an existing TDHEvent.
		/// </summary>
		[DispId(0x00000002)]
		TDHEvent AddAssyFeature([In, MarshalAs(UnmanagedType.Interface)] AFHandler pObj);
		[DispId(0x00000003)]
		AFHandler create_AFHandler();
		[DispId(0x00000004)]
		AFHandler create_AFHandlerForRedef([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pAFEvent);
	}
	#endregion

	#region Interface IPlane
	/// <summary>
	///    Dual Interface IPlane
	/// </summary>
	[
		ComImport, 
		Guid("0279F598-406B-11D4-9348-0000F87597DF"), 
		InterfaceType(ComInterfaceType.InterfaceIsDual), 
		TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)
	]
	public interface IPlane
	{
		[DispId(0x00000002)]
		void CopyFrom([In, MarshalAs(UnmanagedType.Interface)] IPlane pOther);
		/// <summary>
		/// Callers that omit arguments send these constants, so Set() with no arguments passes
		/// coefficients 0, 0, 1, 0 and the listed error value.
		/// </summary>
		[DispId(0x00000003)]
		void Set(
			[In] double dA = 0d, 
			[In] double dB = 0d, 
			[In] double dC = 1d, 
			[In] double dD = 0d, 
			[In] double dError = 2.220446049250313e-12);
		[DispId(0x00000004)]
		void Transform([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
		/// <summary>
		/// get_AsArray and set_AsArray share DispId 5, so through IDispatch they are the getter and
		/// setter of one AsArray property; here they are separate methods and must keep this order
		/// in the vtable.
		/// </summary>
		[DispId(0x00000005)]
		Array get_AsArray();
		[DispId(0x00000005)]
		void set_AsArray([In] ref Array pVal);
		/// <summary>
		/// Returns an IPlane, while CopyFrom takes another IPlane and returns nothing.
		/// </summary>
		[DispId(0x00000006)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IPlane Clone();
		/// <summary>
		/// Returns the four coefficients and the error value through out parameters, in the order
		/// Set takes them.
		/// </summary>
		[DispId(0x00000007)]
		void Get(
			out double pA, 
			out double pB, 
			out double pC, 
			out double pD, 
			out double pError);
		/// <summary>
		/// Takes an IMatrix and returns nothing here, whereas IPoint.Apply returns an IPoint.
		/// </summary>
		[DispId(0x00000008)]
		void Apply([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
	}
	#endregion

	#region Interface IPoint
	/// <summary>
	///    Dual Interface IPoint
	/// </summary>
	[
		ComImport, 
		Guid("283075AD-B177-11D3-BE8E-0060B0EB1D67"), 
		InterfaceType(ComInterfaceType.InterfaceIsDual), 
		TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)
	]
	public interface IPoint
	{
		[DispId(0x00000005)]
		void CopyFrom([In, MarshalAs(UnmanagedType.Interface)] IPoint pOther);
		/// <summary>
		/// With no arguments, Set sends X, Y and Z of 0 and the same default error value as
		/// IPlane.Set.
		/// </summary>
		[DispId(0x00000006)]
		void Set(
			[In] double dX = 0d, 
			[In] double dY = 0d, 
			[In] double dZ = 0d, 
			[In] double dError = 2.220446049250313e-12);
		/// <summary>
		/// Add and Sub return an IPoint, while SetAdd and SetSub take the same IVector and return
		/// nothing.
		/// </summary>
		[DispId(0x00000007)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IPoint Add([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
		[DispId(0x00000008)]
		void SetAdd([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
		[DispId(0x00000009)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IPoint Sub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
		[DispId(0x0000000A)]
		void SetSub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
		[DispId(0x0000000B)]
		void Transform([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
		/// <summary>
		/// The getter and setter share one DispId here too, as on IPlane, this time 0x0C.
		/// </summary>
		[DispId(0x0000000C)]
		Array get_AsArray();
		[DispId(0x0000000C)]
		void set_AsArray([In] ref Array pVal);
		[DispId(0x0000000D)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IPoint Clone();
		[DispId(0x0000000E)]
		void Get(
			out double pX, 
			out double pY, 
			out double pZ, 
			out double pError);
		[DispId(0x0000000F)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IVector ToVector();
		/// <summary>
		/// Takes a second IPoint and returns an IVector, while ToVector takes no argument.
		/// </summary>
		[DispId(0x00000010)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IVector Diff([In, MarshalAs(UnmanagedType.Interface)] IPoint pOther);
		[DispId(0x00000011)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IPoint Apply([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
	}
	#endregion

	#region Interface IPointCreator
	/// <summary>
	///    Dual Interface IPointCreator
	/// </summary>
	[
		ComImport, 
		Guid("B3C50620-B88D-11D3-BDCE-00500400405B"), 
		InterfaceType(ComInterfaceType.InterfaceIsDual), 
		TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)
	]
	public interface IPointCreator
	{
		/// <summary>
		/// Takes a raw IPoint and returns a TDPoint, while SnapPoint builds a TDSnapPt from a
		/// TD_SNAP_TYPE, two ISmartId references and two data values.
		/// </summary>
		[DispId(0x00000001)]
		TDPoint AddPoint([In, MarshalAs(UnmanagedType.Interface)] IPoint pPt);
		/// <summary>
		/// dat1 and dat2 are marshalled as VARIANTs, so any value that converts to a VARIANT can be
		/// passed, and null arrives as VT_EMPTY.
		/// </summary>
		[DispId(0x00000002)]
		TDSnapPt SnapPoint(
			[In] TD_SNAP_TYPE typ, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId ref1, 
			[In, MarshalAs(UnmanagedType.Struct)] object dat1, 
			[In, MarshalAs(UnmanagedType.Interface)] ISmartId ref2, 
			[In, MarshalAs(UnmanagedType.Struct)] object dat2);
	}
	#endregion
}
