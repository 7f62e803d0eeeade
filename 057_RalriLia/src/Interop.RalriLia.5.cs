/*
 * Declares five COM-imported dual interfaces that have no managed body. Every method is marked
 * InternalCall and runtime-implemented, so a call on a COM object cast to one of these interfaces
 * goes through its vtable, and the DispId is used instead when the call is late-bound through
 * IDispatch. Most members come in Get/Set pairs that share one argument list: Get returns every
 * value through out parameters, and Set takes the same values as inputs. Values cross the boundary
 * as COM interface pointers, BSTR strings, VARIANTs, enums and SAFEARRAYs of IDispatch pointers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	/// <summary>
	/// Each Get/Set pair here covers one alternative way of specifying the same point. The DispIds
	/// are part of the COM contract because late-bound callers dispatch by number, so they must not
	/// be renumbered or reused.
	/// </summary>
	[ComImport]
	[Guid("01BC74AB-0230-11D5-A988-0001027DA814")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
	public interface ITDDatumPtOnFace
	{
		/// <summary>
		/// The two doubles come back by value through out parameters, so no COM object is created
		/// and nothing needs releasing.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetParam(out double u, out double v);

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetParam([In] double u, [In] double v);

		/// <summary>
		/// Each out interface arrives as a runtime callable wrapper around the returned native
		/// pointer, and a null pointer from the native side arrives as null. The trailing Z length
		/// is shared by several schemes below.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetFrom2Edges([MarshalAs(UnmanagedType.Interface)] out ISmartId pEdge1, [MarshalAs(UnmanagedType.Interface)] out ISmartId pEdge2, [MarshalAs(UnmanagedType.Interface)] out ILength pDist1, [MarshalAs(UnmanagedType.Interface)] out ILength pDist2, [MarshalAs(UnmanagedType.Interface)] out ILength Z);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetFrom2Edges([In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdge1, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdge2, [In][MarshalAs(UnmanagedType.Interface)] ILength pDist1, [In][MarshalAs(UnmanagedType.Interface)] ILength pDist2, [In][MarshalAs(UnmanagedType.Interface)] ILength Z);

		/// <summary>
		/// tMode is an enum and is marshalled as its underlying integer, so a value outside the
		/// enum's declared members still passes through unchanged.
		/// </summary>
		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetAlongFromEdge([MarshalAs(UnmanagedType.Interface)] out ISmartId pEdge1, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefFace, out TD_CV_END tMode, [MarshalAs(UnmanagedType.Interface)] out ILength pDistAlong, [MarshalAs(UnmanagedType.Interface)] out ILength pDistFrom, [MarshalAs(UnmanagedType.Interface)] out ILength Z);

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetAlongFromEdge([In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdge1, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pRefFace, [In] TD_CV_END tMode, [In][MarshalAs(UnmanagedType.Interface)] ILength pDistAlong, [In][MarshalAs(UnmanagedType.Interface)] ILength pDistFrom, [In][MarshalAs(UnmanagedType.Interface)] ILength Z);

		/// <summary>
		/// The polar scheme returns an origin point, a reference direction and a reference plane,
		/// plus radius and angle objects, where the Cartesian pair below returns two lengths.
		/// </summary>
		[DispId(8)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetPolar([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOrig, [MarshalAs(UnmanagedType.Interface)] out IVector pRefDir, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefPlane, [MarshalAs(UnmanagedType.Interface)] out ILength pRadius, [MarshalAs(UnmanagedType.Interface)] out IAngle pAngle, [MarshalAs(UnmanagedType.Interface)] out ILength Z);

		[DispId(9)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetPolar([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOrig, [In][MarshalAs(UnmanagedType.Interface)] IVector pRefDir, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pRefPlane, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In][MarshalAs(UnmanagedType.Interface)] IAngle pAngle, [In][MarshalAs(UnmanagedType.Interface)] ILength Z);

		/// <summary>
		/// The intersection index is a plain 32-bit integer passed by value, and the axis comes
		/// back as an interface wrapper.
		/// </summary>
		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetInters(out int IntersectionIndex, [MarshalAs(UnmanagedType.Interface)] out IAxis pAxis);

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetInters([In] int IntersectionIndex, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis);

		/// <summary>
		/// This has the same shape as GetPolar except that the two polar values are replaced by X
		/// and Y lengths, so code handling both schemes can share its origin, direction and plane
		/// handling.
		/// </summary>
		[DispId(15)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetCartesian([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOrig, [MarshalAs(UnmanagedType.Interface)] out IVector pRefDir, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefPlane, [MarshalAs(UnmanagedType.Interface)] out ILength pX, [MarshalAs(UnmanagedType.Interface)] out ILength pY, [MarshalAs(UnmanagedType.Interface)] out ILength Z);

		[DispId(16)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetCartesian([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOrig, [In][MarshalAs(UnmanagedType.Interface)] IVector pRefDir, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pRefPlane, [In][MarshalAs(UnmanagedType.Interface)] ILength pX, [In][MarshalAs(UnmanagedType.Interface)] ILength pY, [In][MarshalAs(UnmanagedType.Interface)] ILength Z);

		/// <summary>
		/// Two line identifiers and a reference plane come back here, where GetFrom2Edges returns
		/// only two edge identifiers and no plane.
		/// </summary>
		[DispId(17)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetFrom2Lines([MarshalAs(UnmanagedType.Interface)] out ISmartId pLine1, [MarshalAs(UnmanagedType.Interface)] out ISmartId pLine2, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefPlane, [MarshalAs(UnmanagedType.Interface)] out ILength pDist1, [MarshalAs(UnmanagedType.Interface)] out ILength pDist2, [MarshalAs(UnmanagedType.Interface)] out ILength Z);

		[DispId(18)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetFrom2Lines([In][MarshalAs(UnmanagedType.Interface)] ISmartId pLine1, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pLine2, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pRefPlane, [In][MarshalAs(UnmanagedType.Interface)] ILength pDist1, [In][MarshalAs(UnmanagedType.Interface)] ILength pDist2, [In][MarshalAs(UnmanagedType.Interface)] ILength Z);

		/// <summary>
		/// pDir is marshalled as IDispatch into a plain object, so the caller has to cast it to the
		/// interface it expects before use.
		/// </summary>
		[DispId(19)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetCylindrical([MarshalAs(UnmanagedType.Interface)] out ISmartId pRefOrig, [MarshalAs(UnmanagedType.IDispatch)] out object pDir, [MarshalAs(UnmanagedType.Interface)] out IAngle pAngle, [MarshalAs(UnmanagedType.Interface)] out ILength pZ);

		[DispId(20)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetCylindrical([In][MarshalAs(UnmanagedType.Interface)] ISmartId pRefOrig, [In][MarshalAs(UnmanagedType.IDispatch)] object pDir, [In][MarshalAs(UnmanagedType.Interface)] IAngle pAngle, [In][MarshalAs(UnmanagedType.Interface)] ILength pZ);
	}

	/// <summary>
	/// The frame is described by four 16-bit shorts, so any position or size outside -32768 to
	/// 32767 cannot be passed across this interface.
	/// </summary>
	[ComImport]
	[Guid("8446018F-653D-43B8-A2EE-866CA20D137A")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
	public interface ITDDimANote
	{
		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetFrameCoord(out short xPos, out short yPos, out short xSize, out short ySize);

		[DispId(8)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetFrameCoord([In] short xPos, [In] short yPos, [In] short xSize, [In] short ySize);
	}

	[ComImport]
	[Guid("45006AF8-2D4C-4230-9483-064E04F3C31B")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
	public interface ITDDimAngle
	{
		/// <summary>
		/// bReflex is a bool in a COM interface method, so by default it is marshalled as a
		/// VARIANT_BOOL, where true is -1 and false is 0.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetAngleData([MarshalAs(UnmanagedType.Interface)] out ISmartId pRef1, [MarshalAs(UnmanagedType.Interface)] out IVector pFixedDir1, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRef2, [MarshalAs(UnmanagedType.Interface)] out IVector pFixedDir2, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys, [MarshalAs(UnmanagedType.Interface)] out IPoint pPtSector, out bool bReflex);

		/// <summary>
		/// The last three parameters have default values, so a C# caller may omit them, which sends
		/// null interface pointers and false to the native side.
		/// </summary>
		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetAngleData([In][MarshalAs(UnmanagedType.Interface)] ISmartId pRef1, [In][MarshalAs(UnmanagedType.Interface)] IVector pFixedDir1, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pRef2, [In][MarshalAs(UnmanagedType.Interface)] IVector pFixedDir2, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPtSector = null, [In] bool bReflex = false);

		/// <summary>
		/// This variant describes both lines by bare points, two per line, instead of by
		/// identifiers and fixed directions.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetAngleDataUnrel([MarshalAs(UnmanagedType.Interface)] out IPoint p1FstLine, [MarshalAs(UnmanagedType.Interface)] out IPoint p2FstLine, [MarshalAs(UnmanagedType.Interface)] out IPoint p1SndLine, [MarshalAs(UnmanagedType.Interface)] out IPoint p2SndLine, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetAngleDataUnrel([In][MarshalAs(UnmanagedType.Interface)] IPoint p1FstLine, [In][MarshalAs(UnmanagedType.Interface)] IPoint p2FstLine, [In][MarshalAs(UnmanagedType.Interface)] IPoint p1SndLine, [In][MarshalAs(UnmanagedType.Interface)] IPoint p2SndLine, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);
	}

	[ComImport]
	[Guid("A4255720-49D8-4A34-81C7-6A79FF704DA2")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
	public interface ITDDimBalloon
	{
		/// <summary>
		/// pText is converted from a BSTR to a managed string. pMidPts comes back as a SAFEARRAY of
		/// IDispatch pointers typed as System.Array, so each element must be cast to IPoint before
		/// use, and an empty array means there are no middle points.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetBalloonData([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pMidPts, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

		/// <summary>
		/// pMidPts is passed by reference but marked [In], so the marshaller copies the array
		/// inbound only and does not copy changes from the native side back into the caller's
		/// array.
		/// </summary>
		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetBalloonData([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOfInterest, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.BStr)] string pText, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pMidPts, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

		/// <summary>
		/// The signature matches GetBalloonData exactly, so callers can read either form with the
		/// same code.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetBalloonDataUnrel([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pMidPts, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

		/// <summary>
		/// The [In] ref rule for pMidPts applies here as it does in SetBalloonData.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetBalloonDataUnrel([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOfInterest, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.BStr)] string pText, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pMidPts, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

		/// <summary>
		/// The stacking type comes back as an enum, and the identifiers come back as a System.Array
		/// of IDispatch pointers whose elements must be cast to ISmartId.
		/// </summary>
		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetRelatedBalloonData(out TD_BALLOON_STACKING_TYPE stackType, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array balloonIds);

		/// <summary>
		/// The bool out parameter is marshalled as a VARIANT_BOOL and reports alongside the
		/// returned identifier.
		/// </summary>
		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetReference([MarshalAs(UnmanagedType.Interface)] out ISmartId pRefrence, out bool isRferenceFromModel);
	}

	/// <summary>
	/// ComConversionLoss marks that not every detail of the native signatures is represented in
	/// these managed declarations. The GetData/SetData pair carries the full set of values, and the
	/// welding pair carries two descriptive strings.
	/// </summary>
	[ComImport]
	[Guid("EDAAC82E-916C-4016-95E2-9610B0DB7973")]
	[ComConversionLoss]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
	public interface ITDDimCaterpillar
	{
		/// <summary>
		/// vCurves is a SAFEARRAY of ISmartId pointers. value1 to value3 are marshalled as VARIANTs
		/// because UnmanagedType.Struct on an object means VARIANT, so each can hold a number, a
		/// string or a COM object, depending on what the native side accepts for the chosen type
		/// and alignment.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetData([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array vCurves, [In] bool invertDir, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys, [In] TD_CATERPILLAR_TYPE cType, [In][MarshalAs(UnmanagedType.Interface)] ILength Width, [In] TD_SIDE_TYPE sideType, [In][MarshalAs(UnmanagedType.Interface)] ILength startOffs, [In][MarshalAs(UnmanagedType.Interface)] ILength endOffs, [In] TD_INTERMIT_ALIGN alignType, [In][MarshalAs(UnmanagedType.Struct)] object value1, [In][MarshalAs(UnmanagedType.Struct)] object Value2, [In][MarshalAs(UnmanagedType.Struct)] object value3, [In][MarshalAs(UnmanagedType.Interface)] IAngle Slant);

		/// <summary>
		/// GetData returns the path as an array of IPoint rather than the ISmartId curves that
		/// SetData takes, so its output cannot be passed straight back to SetData. value1 to value3
		/// come back as boxed .NET values converted from VARIANTs.
		/// </summary>
		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array vPoints, out bool invertDir, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys, out TD_CATERPILLAR_TYPE cType, [MarshalAs(UnmanagedType.Interface)] out ILength Width, out TD_SIDE_TYPE sideType, [MarshalAs(UnmanagedType.Interface)] out ILength startOffs, [MarshalAs(UnmanagedType.Interface)] out ILength endOffs, out TD_INTERMIT_ALIGN alignType, [MarshalAs(UnmanagedType.Struct)] out object value1, [MarshalAs(UnmanagedType.Struct)] out object Value2, [MarshalAs(UnmanagedType.Struct)] out object value3, [MarshalAs(UnmanagedType.Interface)] out IAngle Slant);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void SetWeldingTypeDescription([Out] IntPtr standard, [Out] IntPtr weldType);

		/// <summary>
		/// Both strings are BSTRs that the native side allocates; the marshaller converts each to a
		/// managed string and frees the native copy.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void GetWeldingTypeDescription([MarshalAs(UnmanagedType.BStr)] out string standard, [MarshalAs(UnmanagedType.BStr)] out string weldType);
	}
}
