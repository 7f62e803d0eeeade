/*
 * Exposes a COM object, whose class id is given on the class attribute, as a managed type whose
 * every member is an extern call forwarded across the COM boundary, so no managed state or logic
 * lives here. Some members answer simple queries, such as whether the object is deleted, manifold
 * or open. Others, such as Update, SetMove and Draw, act on the object without returning anything.
 * Most members are Add methods that pass face, edge, profile, length, angle and enum inputs to the
 * COM side and hand back a TDHEvent reference. Callers reach the members through the implemented
 * interfaces, and any order between calls is enforced by the COM object, not by this code.
 */
using System;
using System.Runtime.InteropServices;
using RalriLia;

namespace RalriLia
{
	/// <summary>
	/// Writing new TDSolidClass() makes the runtime activate the COM class whose id is in the Guid
	/// attribute, because ComImport marks the type as having no managed implementation.
	/// ClassInterfaceType.None means no class interface is generated for it, so late-bound and
	/// interop callers reach the members through the interfaces listed on the class. Every member
	/// below is public virtual extern with no body, so each call runs in the COM object.
	/// </summary>
	[Guid("D3442092-C991-11D3-BDD6-00500400405B")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class TDSolidClass : ITDSolid, TDSolid, ISmartId, IFeatureCreator, ITDEntity2
	{
		/// <summary>
		/// pDoc crosses as a plain interface pointer, and the IObject the COM side builds comes
		/// back unchanged. DispId 3 fixes the dispatch id that late-bound IDispatch callers use, so
		/// it must match the id the COM type reports, or those calls reach a different member.
		/// </summary>
		[DispId(3)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IObject Clone([MarshalAs(UnmanagedType.Interface), In()] Document pDoc);

		/// <summary>
		/// The result is marshalled as IDispatch and arrives typed as object, so callers must cast
		/// it, for example to ISmartId. A cast the COM object does not support throws
		/// InvalidCastException. trick is a C# default argument, so get_SmartId() with no arguments
		/// sends 0.
		/// </summary>
		[DispId(5)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object get_SmartId([In()] int trick = 0);

		/// <summary>
		/// Takes and returns nothing, so any effect shows only in the COM object's own state. A
		/// failing HRESULT comes back to the caller as a COMException or a mapped .NET exception,
		/// not as a return value.
		/// </summary>
		[DispId(12)]
		public virtual extern void Update();

		/// <summary>
		/// motion is passed as an IMatrix interface pointer without any check or copy here. A null
		/// reference goes through as a null pointer, and how that is handled is up to the COM side.
		/// </summary>
		[DispId(13)]
		public virtual extern void SetMove([MarshalAs(UnmanagedType.Interface), In()] IMatrix motion);

		/// <summary>
		/// Like Update, this returns nothing. Its DispId 14 sits between SetMove's 13 and
		/// isDeleted's 24, and late-bound callers rely on these exact numbers.
		/// </summary>
		[DispId(14)]
		public virtual extern void Draw();

		/// <summary>
		/// Nothing is cached on the managed side, so each call is a fresh query across the COM
		/// boundary and can change between calls made before and after other members run.
		/// </summary>
		[DispId(24)]
		public virtual extern bool isDeleted();

		/// <summary>
		/// Follows the same IDispatch-to-object pattern as get_SmartId: the value arrives as object
		/// and callers must cast it. trick again defaults to 0 when it is omitted.
		/// </summary>
		[DispId(50)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object get_FeatureCreator([In()] int trick = 0);

		/// <summary>
		/// Returns the COM object's answer directly, with no argument and no caching. DispId 51 is
		/// the id for late-bound callers.
		/// </summary>
		[DispId(51)]
		public virtual extern bool isManifold();

		/// <summary>
		/// Another parameterless query answered by the COM object each time it is called. DispId 52
		/// follows isManifold's 51.
		/// </summary>
		[DispId(52)]
		public virtual extern bool isOpen();

		/// <summary>
		/// Face is passed as a TDSurface interface pointer and the bool result comes straight back.
		/// The get_ prefix and the argument mean each face needs its own call.
		/// </summary>
		[DispId(57)]
		public virtual extern bool get_FaceOrientation([MarshalAs(UnmanagedType.Interface), In()] TDSurface Face);

		/// <summary>
		/// The int is whatever the COM call returns; nothing here checks or adjusts it. A failure
		/// shows up as an exception rather than a special value.
		/// </summary>
		[DispId(62)]
		public virtual extern int SplitClosedFaces();

		/// <summary>
		/// Four arguments are required and the other nine have defaults. For example, AddSlot(face,
		/// profile, angle, typ) sends a null pHeight, pFromFace, pToFace, pThickness and
		/// pDirection, and false for middle, thin, thinmiddle and invertCut. DefaultParameterValue
		/// defaults are compiled into each call site, so changing one takes effect only after
		/// callers are recompiled.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSlot([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraftAngle, [In()] TD_FEATURE_TYPE styp, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pHeight, [Optional(), DefaultParameterValue(false), In()] bool middle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool invertCut);

		/// <summary>
		/// Takes the same twelve parameters, in the same order, as the first twelve of AddSlot;
		/// only invertCut is absent. Code that switches between the two can keep its positional
		/// arguments, as long as it does not pass that last flag.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddProtrusion([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraftAngle, [In()] TD_FEATURE_TYPE ptyp, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pHeight, [Optional(), DefaultParameterValue(false), In()] bool middle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection);

		/// <summary>
		/// rems and Diff travel as SAFEARRAYs of IDispatch pointers marked ISmartId, and diffThick
		/// as one marked ILength. Each element must therefore be a COM-visible object. ref with
		/// In() alone limits marshalling to the caller-to-callee direction, so changes the callee
		/// makes to the arrays are not copied back. The three arrays are passed independently, and
		/// nothing here checks their lengths against each other.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddShell([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array rems, [MarshalAs(UnmanagedType.Interface), In()] ILength pThickness, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array Diff, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array diffThick);

		/// <summary>
		/// pProfile, pAxis and pAng are required. middle, thin, thinmiddle and invertCut default to
		/// false and pThickness to null, so AddRotSlot(prof, axis, ang) sends exactly those
		/// defaults.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddRotSlot([MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis, [MarshalAs(UnmanagedType.Interface), In()] IAngle pAng, [Optional(), DefaultParameterValue(false), In()] bool middle, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness, [Optional(), DefaultParameterValue(false), In()] bool invertCut);

		/// <summary>
		/// Same leading seven parameters as AddRotSlot, without invertCut. A three-argument call
		/// sends false for all three bools and a null pThickness.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddRotProtrusion([MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis, [MarshalAs(UnmanagedType.Interface), In()] IAngle pAng, [Optional(), DefaultParameterValue(false), In()] bool middle, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness);

		/// <summary>
		/// Six arguments are required: the surface, point, feature type, diameter, height and
		/// draft. middle and createAxis default to false; pFromFace, pToFace and pDirection default
		/// to null.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddShaft([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt, [In()] TD_FEATURE_TYPE ptyp, [MarshalAs(UnmanagedType.Interface), In()] ILength pDiam, [MarshalAs(UnmanagedType.Interface), In()] ILength pHeight, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraft, [Optional(), DefaultParameterValue(false), In()] bool middle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool createAxis);

		/// <summary>
		/// Shaped like AddShaft, with a TD_HOLE_TYPE inserted after the feature type and
		/// bothdirection in place of middle. That makes seven required arguments and five optional
		/// ones, all defaulting to false or null.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddHole([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt, [In()] TD_FEATURE_TYPE dtyp, [In()] TD_HOLE_TYPE htyp, [MarshalAs(UnmanagedType.Interface), In()] ILength pDiam, [MarshalAs(UnmanagedType.Interface), In()] ILength pHeight, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraft, [Optional(), DefaultParameterValue(false), In()] bool bothdirection, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool createAxis);

		/// <summary>
		/// None of the eighteen parameters has a default, so a pattern with only one direction must
		/// still supply ptyp2 through pDim2. nCopy1 and nCopy2 are plain int here, and the feature
		/// list is a SAFEARRAY of IDispatch marked ISmartId.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddPattern([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pFeat, [In()] TD_PATT_MODE mode, [In()] TD_PATTPREVIEW_MODE prvmode, [In()] TD_PATTDIR_TYPE ptyp1, [In()] TD_PATTPLACE_MODE mode1, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis1, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir1, [In()] int nCopy1, [MarshalAs(UnmanagedType.Interface), In()] ILength pStep1, [MarshalAs(UnmanagedType.Interface), In()] ILength pDim1, [In()] bool bidim, [In()] TD_PATTDIR_TYPE ptyp2, [In()] TD_PATTPLACE_MODE mode2, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis2, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir2, [In()] int nCopy2, [MarshalAs(UnmanagedType.Interface), In()] ILength pStep2, [MarshalAs(UnmanagedType.Interface), In()] ILength pDim2);

		/// <summary>
		/// pFeat follows the same SAFEARRAY-of-ISmartId convention as AddPattern, and both planes
		/// are required IPlane pointers. The TD_PATT_MODE argument uses the same enum as the
		/// pattern calls.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddMirror([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pFeat, [In()] TD_PATT_MODE mode, [MarshalAs(UnmanagedType.Interface), In()] IPlane firstPlane, [MarshalAs(UnmanagedType.Interface), In()] IPlane secondPlane);

		/// <summary>
		/// Only pProfs, pPts and pOffset carry a SAFEARRAY subtype; thinmiddle is a ref Array with
		/// none, so its element type is set by default marshalling of the array the caller builds.
		/// thin, by contrast, is a single bool.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSpinedSlot([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pProfs, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pSpine, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint)), In()] ref Array pPts, [In()] TD_SWEEPBLEND_TYPE btyp, [In()] bool Close, [In()] bool thin, [In()] ref Array thinmiddle, [In()] bool inv, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pOffset);

		/// <summary>
		/// Parameter for parameter the same list as AddSpinedSlot, including the untyped thinmiddle
		/// array. The two calls differ only in the COM method they reach.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSpinedProtrusion([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pProfs, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pSpine, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint)), In()] ref Array pPts, [In()] TD_SWEEPBLEND_TYPE btyp, [In()] bool Close, [In()] bool thin, [In()] ref Array thinmiddle, [In()] bool inv, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pOffset);

		/// <summary>
		/// All four arguments are required, with no defaults. pThickness must be supplied even when
		/// thin is false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddPipeSlot([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSpine, [MarshalAs(UnmanagedType.Interface), In()] ILength pDiam, [In()] bool thin, [MarshalAs(UnmanagedType.Interface), In()] ILength pThickness);

		/// <summary>
		/// Same four required parameters as AddPipeSlot: spine, diameter, thin flag and thickness.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddPipeProtrusion([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSpine, [MarshalAs(UnmanagedType.Interface), In()] ILength pDiam, [In()] bool thin, [MarshalAs(UnmanagedType.Interface), In()] ILength pThickness);

		/// <summary>
		/// Only selected_ref is declared as a SAFEARRAY of ISmartId. selection_type, radius_law and
		/// collision_management are bare ref Array, so their element types come from whatever
		/// arrays the caller creates. All four are inbound only.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFillet([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array selected_ref, [In()] ref Array selection_type, [In()] ref Array radius_law, [In()] ref Array collision_management);

		/// <summary>
		/// faceToDraft carries ISmartId elements and draftAngles carries IAngle elements. The two
		/// arrays are passed separately, with no check that their lengths agree. inside is the only
		/// optional argument and defaults to false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddDraft([MarshalAs(UnmanagedType.Interface), In()] IPlane neutralPlane, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array faceToDraft, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle)), In()] ref Array draftAngles, [Optional(), DefaultParameterValue(false), In()] bool inside);

		/// <summary>
		/// The shortest Add call: one surface id, plus changeOrientation, which defaults to false
		/// when it is left out.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddCut([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [Optional(), DefaultParameterValue(false), In()] bool changeOrientation);

		/// <summary>
		/// Of the seven arrays, only selected_ref (ISmartId) and primary_distance (ILength) carry
		/// an element subtype. The other five go through default array marshalling, and none is
		/// copied back to the caller.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddChamfer([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array selected_ref, [In()] ref Array selection_type, [In()] ref Array chamfer_law, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array primary_distance, [In()] ref Array secondary_value, [In()] ref Array invert_orientation, [In()] ref Array collision_management);

		/// <summary>
		/// names is an untyped ref Array while pValue is typed ILength. createAxis defaults to
		/// false, so a six-argument call leaves it off.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddShapedHole([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt, [In()] TD_FEATURE_TYPE dtyp, [In()] TD_HOLE_SHAPEDTYPE hstyp, [In()] ref Array names, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pValue, [Optional(), DefaultParameterValue(false), In()] bool createAxis);

		/// <summary>
		/// Takes a single ILength pointer, with no array and no collision option.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnSolid([MarshalAs(UnmanagedType.Interface), In()] ILength pRadius);

		/// <summary>
		/// Adds a target face and a TD_FILLET_COLLISION value to the radius; all three arguments
		/// are required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnFace([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] TD_FILLET_COLLISION coll_mngt);

		/// <summary>
		/// edges is typed ISmartId, while chain and rads are untyped arrays. coll_mngt is one enum
		/// value for the whole call, not an array like collision_management in AddFillet.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnEdges([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array edges, [In()] ref Array chain, [In()] ref Array rads, [In()] TD_FILLET_COLLISION coll_mngt);

		/// <summary>
		/// pPivot is a single id, and pSelect is a SAFEARRAY of ISmartId sent inbound only. The
		/// option enum is required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMUnbend([MarshalAs(UnmanagedType.Interface), In()] ISmartId pPivot, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSelect, [In()] TD_SM_UNBEND_REBEND_TYPE pOption);

		/// <summary>
		/// Same shape as AddSMUnbend. The last parameter is named pOptiont here but has the same
		/// TD_SM_UNBEND_REBEND_TYPE type.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMRebend([MarshalAs(UnmanagedType.Interface), In()] ISmartId pPivot, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSelect, [In()] TD_SM_UNBEND_REBEND_TYPE pOptiont);

		/// <summary>
		/// Fourteen required parameters, none optional. Each value pointer, such as pRadius,
		/// rollThres, pbendRelData, pcornerReldata and pAllowanceData, is preceded by a bool named
		/// with the same stem. The bool and the pointer are separate arguments, so both must be
		/// passed.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMBend([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array bendEnts, [In()] TD_SM_BEND_TYPE ptype, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool cornerRelDer, [In()] bool corRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData);

		/// <summary>
		/// Eighteen required parameters. After pProfofileId, pBendFace, an alignment enum and
		/// alignmentDer, Side is a plain int, followed by the bend angle and the same radius,
		/// threshold, relief and allowance groups as AddSMBend.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMSketchBend([MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfofileId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pBendFace, [In()] TD_SM_SKBEND_ALIGN_TYPE ptype, [In()] bool alignmentDer, [In()] int Side, [MarshalAs(UnmanagedType.Interface), In()] IAngle pBendAngle, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool cornerRelDer, [In()] bool corRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData);

		/// <summary>
		/// Thirty required parameters with no defaults. Positional calls are easy to misalign,
		/// because several neighbours share a type: for example pFirstDist and pSecondDist are both
		/// ILength, so swapping them still compiles.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMFlange([MarshalAs(UnmanagedType.Interface), In()] ISmartId pEdgeId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pVertexSId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pOffPtSId, [MarshalAs(UnmanagedType.Interface), In()] IAngle pFirstAngle, [MarshalAs(UnmanagedType.Interface), In()] IAngle pSecondAngle, [MarshalAs(UnmanagedType.Interface), In()] ILength pFirstDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pSecondDist, [In()] TD_SM_FLANGE_OFFSET_TYPE offType, [In()] TD_SM_FLANGE_EXT_TYPE fExtType, [MarshalAs(UnmanagedType.Interface), In()] ILength pDepth, [MarshalAs(UnmanagedType.Interface), In()] ILength pOffset, [MarshalAs(UnmanagedType.Interface), In()] ILength pWidth, [In()] TD_SM_FLANGE_PLC_TYPE fPlcType, [In()] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In()] bool alignmentDer, [In()] TD_SM_VIRTUAL_TYPE fVirtualType, [In()] bool vrtIntrDer, [MarshalAs(UnmanagedType.Interface), In()] IAngle pBendAngle, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool cornerRelDer, [In()] bool corRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData);

		/// <summary>
		/// RipEdgeData is an untyped ref Array. gapDer and pGapVal are the only other inputs, and
		/// both are required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMRipEdge([In()] ref Array RipEdgeData, [In()] bool gapDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pGapVal);

		/// <summary>
		/// Two ids, one for the profile and one for the face, then three flags or values and a
		/// TD_SM_SK_RIP_TYPE; all six are required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMSketchRip([MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfofileSId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pFaceSId, [In()] bool prAdjFac, [In()] bool gapDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pGapVal, [In()] TD_SM_SK_RIP_TYPE ptype);

		/// <summary>
		/// Takes two edge ids and extindex as a plain int, then gap, process-bend and diameter
		/// inputs and a corner type enum. Ten required arguments in all.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMClsCorner([MarshalAs(UnmanagedType.Interface), In()] ISmartId pEdge0, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pEdge1, [In()] int extindex, [In()] bool gapDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pGapVal, [In()] bool ProcessbendDer, [In()] bool Processbend, [In()] TD_SM_PROCESSBEND_TYPE processtype, [MarshalAs(UnmanagedType.Interface), In()] ILength pDiamVal, [In()] TD_SM_CLSCORNER_TYPE ptype);

		/// <summary>
		/// Twenty-five required parameters. EdgeIds is typed ISmartId while transData is an untyped
		/// array. Both distances are single ILength pointers here; AddSMExtrFlange3 later replaces
		/// them with one array.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMExtrFlange([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array EdgeIds, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfileId, [In()] ref Array transData, [In()] TD_SM_EXTFLANGE_EDGE_TYPE edgetyp, [In()] TD_SM_EXTFLANGE_PLC_TYPE extrfPlcType, [MarshalAs(UnmanagedType.Interface), In()] ILength pFirstDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pSecondDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pWidth, [In()] bool miterGapDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pMitterGap, [In()] bool miterOn, [In()] TD_SM_EXTFLANGE_ALIGN_TYPE bAlignType, [In()] bool alignmentDer, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool cornerRelDer, [In()] bool corRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData);

		/// <summary>
		/// basePatt is typed TDHEvent, so the value returned by an earlier pattern call can be
		/// passed straight back in. pFeat, mode and prvmode match the first three parameters of
		/// AddPattern.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddInheritedPattern([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pFeat, [MarshalAs(UnmanagedType.Interface), In()] TDHEvent basePatt, [In()] TD_PATT_MODE mode, [In()] TD_PATTPREVIEW_MODE prvmode);

		/// <summary>
		/// Takes only a SAFEARRAY of face ids, passed inbound only.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMRipFace([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pFaces);

		/// <summary>
		/// stype and sDesignation are marshalled as BSTRs, which the marshaller allocates for the
		/// call and frees after it. The edge, depth, invertDepth and hand parameters are all
		/// required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddThread([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.BStr), In()] string stype, [MarshalAs(UnmanagedType.BStr), In()] string sDesignation, [In()] TD_THREAD_EXTENSION thType, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pEdge, [MarshalAs(UnmanagedType.Interface), In()] ILength pDepth, [In()] bool invertDepth, [In()] TD_HAND_TYPE hand);

		/// <summary>
		/// Same list as AddSMExtrFlange, with fxdProfOrntOn inserted right after miterOn, making
		/// twenty-six. Positional callers moving from the first version must insert that bool, or
		/// every later argument shifts by one.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMExtrFlange2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array EdgeIds, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfileId, [In()] ref Array transData, [In()] TD_SM_EXTFLANGE_EDGE_TYPE edgetyp, [In()] TD_SM_EXTFLANGE_PLC_TYPE extrfPlcType, [MarshalAs(UnmanagedType.Interface), In()] ILength pFirstDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pSecondDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pWidth, [In()] bool miterGapDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pMitterGap, [In()] bool miterOn, [In()] bool fxdProfOrntOn, [In()] TD_SM_EXTFLANGE_ALIGN_TYPE bAlignType, [In()] bool alignmentDer, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool cornerRelDer, [In()] bool corRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData);

		/// <summary>
		/// Extends AddSMFlange with refplnType and pDir appended after pAllowanceData, for
		/// thirty-two required parameters. The first thirty keep their order, so existing argument
		/// lists still fit.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMFlange2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pEdgeId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pVertexSId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pOffPtSId, [MarshalAs(UnmanagedType.Interface), In()] IAngle pFirstAngle, [MarshalAs(UnmanagedType.Interface), In()] IAngle pSecondAngle, [MarshalAs(UnmanagedType.Interface), In()] ILength pFirstDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pSecondDist, [In()] TD_SM_FLANGE_OFFSET_TYPE offType, [In()] TD_SM_FLANGE_EXT_TYPE fExtType, [MarshalAs(UnmanagedType.Interface), In()] ILength pDepth, [MarshalAs(UnmanagedType.Interface), In()] ILength pOffset, [MarshalAs(UnmanagedType.Interface), In()] ILength pWidth, [In()] TD_SM_FLANGE_PLC_TYPE fPlcType, [In()] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In()] bool alignmentDer, [In()] TD_SM_VIRTUAL_TYPE fVirtualType, [In()] bool vrtIntrDer, [MarshalAs(UnmanagedType.Interface), In()] IAngle pBendAngle, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool cornerRelDer, [In()] bool corRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData, [In()] TD_SM_FLANGE_REFPLNTYPE refplnType, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pDir);

		/// <summary>
		/// pChosenPt is declared as a SAFEARRAY of ISmartId, while aradius and arclength are
		/// ILength arrays. chain stays untyped, and coll_mngt is one enum value for the whole call.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnEdgesConstantArcLength([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array edges, [In()] ref Array chain, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array aradius, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pChosenPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array arclength, [In()] TD_FILLET_COLLISION coll_mngt);

		/// <summary>
		/// pSide is an untyped ref Array here, while AddDraftNeutralCurves2 gives the same
		/// parameter an ISmartId subtype. pEdges and pDraftAngles are typed in both versions.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddDraftNeutralCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pEdges, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir, [In()] ref Array pSide, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle)), In()] ref Array pDraftAngles, [In()] bool inside);

		/// <summary>
		/// The only input is Crvs, sent as a SAFEARRAY of ISmartId.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSplitFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array Crvs);

		/// <summary>
		/// AddSMUnbend's three parameters plus two trailing bools, bNormalSideFaceDer and
		/// bNormalSideFace, both required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMUnbend2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pPivot, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSelect, [In()] TD_SM_UNBEND_REBEND_TYPE pOption, [In()] bool bNormalSideFaceDer, [In()] bool bNormalSideFace);

		/// <summary>
		/// A four-argument form of AddThread. The two strings go as BSTRs and the hand enum is
		/// required, with no edge or depth.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddThreadFull([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.BStr), In()] string stype, [MarshalAs(UnmanagedType.BStr), In()] string sDesignation, [In()] TD_HAND_TYPE pHand);

		/// <summary>
		/// stype and sDesignation are untyped arrays here, where AddThread takes BSTR strings.
		/// pEdge and pDepth are typed arrays, while pInvertDepth and pHand are untyped. pFace stays
		/// a single id.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddThreadDepth([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [In()] ref Array stype, [In()] ref Array sDesignation, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pEdge, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pDepth, [In()] ref Array pInvertDepth, [In()] ref Array pHand);

		/// <summary>
		/// The rip is set by two IPoint pointers instead of a profile id. Otherwise it matches
		/// AddSMSketchRip minus prAdjFac.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMRipByPoints([MarshalAs(UnmanagedType.Interface), In()] IPoint pPoint1, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPoint2, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pFaceSId, [In()] bool gapDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pGapVal, [In()] TD_SM_SK_RIP_TYPE ptype);

		/// <summary>
		/// Also thirty-two parameters, but the corner-relief group differs from AddSMFlange2: it
		/// uses fcornerRelDer, fcorRelEnable and an SMFlangeCornerRelData pointer. A caller holding
		/// an SMCornerRelData cannot reuse it here without a type that fits.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMFlange3([MarshalAs(UnmanagedType.Interface), In()] ISmartId pEdgeId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pVertexSId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pOffPtSId, [MarshalAs(UnmanagedType.Interface), In()] IAngle pFirstAngle, [MarshalAs(UnmanagedType.Interface), In()] IAngle pSecondAngle, [MarshalAs(UnmanagedType.Interface), In()] ILength pFirstDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pSecondDist, [In()] TD_SM_FLANGE_OFFSET_TYPE offType, [In()] TD_SM_FLANGE_EXT_TYPE fExtType, [MarshalAs(UnmanagedType.Interface), In()] ILength pDepth, [MarshalAs(UnmanagedType.Interface), In()] ILength pOffset, [MarshalAs(UnmanagedType.Interface), In()] ILength pWidth, [In()] TD_SM_FLANGE_PLC_TYPE fPlcType, [In()] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In()] bool alignmentDer, [In()] TD_SM_VIRTUAL_TYPE fVirtualType, [In()] bool vrtIntrDer, [MarshalAs(UnmanagedType.Interface), In()] IAngle pBendAngle, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool fcornerRelDer, [In()] bool fcorRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMFlangeCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData, [In()] TD_SM_FLANGE_REFPLNTYPE refplnType, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pDir);

		/// <summary>
		/// AddSlot with skinOpt appended as a fourteenth parameter defaulting to false. A call that
		/// leaves skinOpt off sends the same values AddSlot would, plus that false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSlot2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraftAngle, [In()] TD_FEATURE_TYPE styp, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pHeight, [Optional(), DefaultParameterValue(false), In()] bool middle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool invertCut, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// AddHole with skinOpt appended, defaulting to false, for thirteen parameters.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddHole2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt, [In()] TD_FEATURE_TYPE dtyp, [In()] TD_HOLE_TYPE htyp, [MarshalAs(UnmanagedType.Interface), In()] ILength pDiam, [MarshalAs(UnmanagedType.Interface), In()] ILength pHeight, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraft, [Optional(), DefaultParameterValue(false), In()] bool bothdirection, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool createAxis, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// AddShapedHole with skinOpt appended after createAxis; both default to false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddShapedHole2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt, [In()] TD_FEATURE_TYPE dtyp, [In()] TD_HOLE_SHAPEDTYPE hstyp, [In()] ref Array names, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pValue, [Optional(), DefaultParameterValue(false), In()] bool createAxis, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// AddFillet's four arrays plus G2options and G2weights, both untyped ref Array and inbound
		/// only.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFillet2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array selected_ref, [In()] ref Array selection_type, [In()] ref Array radius_law, [In()] ref Array collision_management, [In()] ref Array G2options, [In()] ref Array G2weights);

		/// <summary>
		/// Adds curvCont as a bool and Weight as a double to the single radius. All three are
		/// required, so there is no way to leave Weight off.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnSolid2([MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool curvCont, [In()] double Weight);

		/// <summary>
		/// AddFilletOnFace followed by the same curvCont and Weight pair as AddFilletOnSolid2.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnFace2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] TD_FILLET_COLLISION coll_mngt, [In()] bool curvCont, [In()] double Weight);

		/// <summary>
		/// AddFilletOnEdges with G2options and G2weights appended after coll_mngt; both arrays are
		/// untyped.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnEdges2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array edges, [In()] ref Array chain, [In()] ref Array rads, [In()] TD_FILLET_COLLISION coll_mngt, [In()] ref Array G2options, [In()] ref Array G2weights);

		/// <summary>
		/// The constant-arc-length call with the same G2options and G2weights arrays appended after
		/// coll_mngt.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnEdgesConstantArcLength2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array edges, [In()] ref Array chain, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array aradius, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pChosenPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array arclength, [In()] TD_FILLET_COLLISION coll_mngt, [In()] ref Array G2options, [In()] ref Array G2weights);

		/// <summary>
		/// nCopy1 and nCopy2 are object marshalled as VARIANT, where AddPattern uses int. For
		/// example, passing 5 boxes an Int32 and sends a VT_I4 variant, and passing null sends
		/// VT_EMPTY. pCvs, pCvStartPt, pSurfs, cvAlignMode and cvReverse are inserted before bidim,
		/// so AddPattern argument lists do not fit positionally.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddPattern2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pFeat, [In()] TD_PATT_MODE mode, [In()] TD_PATTPREVIEW_MODE prvmode, [In()] TD_PATTDIR_TYPE ptyp1, [In()] TD_PATTPLACE_MODE mode1, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis1, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir1, [MarshalAs(UnmanagedType.Struct), In()] object nCopy1, [MarshalAs(UnmanagedType.Interface), In()] ILength pStep1, [MarshalAs(UnmanagedType.Interface), In()] ILength pDim1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pCvs, [MarshalAs(UnmanagedType.Interface), In()] IPoint pCvStartPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSurfs, [In()] TD_PATTCV_ALIGN_MODE cvAlignMode, [In()] bool cvReverse, [In()] bool bidim, [In()] TD_PATTDIR_TYPE ptyp2, [In()] TD_PATTPLACE_MODE mode2, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis2, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir2, [MarshalAs(UnmanagedType.Struct), In()] object nCopy2, [MarshalAs(UnmanagedType.Interface), In()] ILength pStep2, [MarshalAs(UnmanagedType.Interface), In()] ILength pDim2);

		/// <summary>
		/// Nine required parameters. pStepsNum and chordErr are declared as ILength, and ptype is a
		/// TD_SM_STEPBEND_STEPS value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMStepBend([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pFaces, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] TD_SM_STEPBEND_STEPS ptype, [MarshalAs(UnmanagedType.Interface), In()] ILength pStepsNum, [MarshalAs(UnmanagedType.Interface), In()] ILength chordErr, [In()] bool constAngle);

		/// <summary>
		/// AddPattern2 with pRefPtOffset inserted between cvReverse and bidim. Every
		/// second-direction argument shifts one place to the right, and nCopy1 and nCopy2 are still
		/// VARIANTs.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddPattern3([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pFeat, [In()] TD_PATT_MODE mode, [In()] TD_PATTPREVIEW_MODE prvmode, [In()] TD_PATTDIR_TYPE ptyp1, [In()] TD_PATTPLACE_MODE mode1, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis1, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir1, [MarshalAs(UnmanagedType.Struct), In()] object nCopy1, [MarshalAs(UnmanagedType.Interface), In()] ILength pStep1, [MarshalAs(UnmanagedType.Interface), In()] ILength pDim1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pCvs, [MarshalAs(UnmanagedType.Interface), In()] IPoint pCvStartPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSurfs, [In()] TD_PATTCV_ALIGN_MODE cvAlignMode, [In()] bool cvReverse, [MarshalAs(UnmanagedType.Interface), In()] ILength pRefPtOffset, [In()] bool bidim, [In()] TD_PATTDIR_TYPE ptyp2, [In()] TD_PATTPLACE_MODE mode2, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis2, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir2, [MarshalAs(UnmanagedType.Struct), In()] object nCopy2, [MarshalAs(UnmanagedType.Interface), In()] ILength pStep2, [MarshalAs(UnmanagedType.Interface), In()] ILength pDim2);

		/// <summary>
		/// Differs from AddDraftNeutralCurves only in that pSide is declared as a SAFEARRAY of
		/// ISmartId, so each element must be a COM-visible object.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddDraftNeutralCurves2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pEdges, [MarshalAs(UnmanagedType.Interface), In()] IVector pDir, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSide, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle)), In()] ref Array pDraftAngles, [In()] bool inside);

		/// <summary>
		/// Takes two face-id arrays, one for clicked faces and one for stop faces, plus one
		/// TD_ISM_EXTENSION_TYPE value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakFacesRemove([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [In()] TD_ISM_EXTENSION_TYPE ism_ext_ty);

		/// <summary>
		/// Five face-id arrays, three old and two new sets plus the solid surfaces, each sent
		/// inbound only, then the extension type.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakFacesChange([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFacesOld, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFacesOld, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSolidSurf, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFacesNew, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStoFacesNew, [In()] TD_ISM_EXTENSION_TYPE ism_ext_ty);

		/// <summary>
		/// The two face arrays followed by two required IMatrix pointers.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakFacesTransform([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransform, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransfBegin);

		/// <summary>
		/// pEdgeLoop is typed ISmartId and pSizes is untyped. extensionFactor is a plain double.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakSolidClosure([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pEdgeLoop, [In()] ref Array pSizes, [In()] double extensionFactor);

		/// <summary>
		/// The exact signature of AddTweakSolidClosure, so the two can be swapped without changing
		/// arguments.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakSolidExtension([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pEdgeLoop, [In()] ref Array pSizes, [In()] double extensionFactor);

		/// <summary>
		/// AddSMFlange3 with pProfileId inserted as the second parameter, for thirty-three in all.
		/// Every later positional argument moves down one, so calls copied from AddSMFlange3 no
		/// longer line up and may still compile where neighbouring types match.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMFlange4([MarshalAs(UnmanagedType.Interface), In()] ISmartId pEdgeId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfileId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pVertexSId, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pOffPtSId, [MarshalAs(UnmanagedType.Interface), In()] IAngle pFirstAngle, [MarshalAs(UnmanagedType.Interface), In()] IAngle pSecondAngle, [MarshalAs(UnmanagedType.Interface), In()] ILength pFirstDist, [MarshalAs(UnmanagedType.Interface), In()] ILength pSecondDist, [In()] TD_SM_FLANGE_OFFSET_TYPE offType, [In()] TD_SM_FLANGE_EXT_TYPE fExtType, [MarshalAs(UnmanagedType.Interface), In()] ILength pDepth, [MarshalAs(UnmanagedType.Interface), In()] ILength pOffset, [MarshalAs(UnmanagedType.Interface), In()] ILength pWidth, [In()] TD_SM_FLANGE_PLC_TYPE fPlcType, [In()] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In()] bool alignmentDer, [In()] TD_SM_VIRTUAL_TYPE fVirtualType, [In()] bool vrtIntrDer, [MarshalAs(UnmanagedType.Interface), In()] IAngle pBendAngle, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool fcornerRelDer, [In()] bool fcorRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMFlangeCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData, [In()] TD_SM_FLANGE_REFPLNTYPE refplnType, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pDir);

		/// <summary>
		/// The two face arrays followed by one ILength offset, all required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakOffsetFace([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [MarshalAs(UnmanagedType.Interface), In()] ILength offsetValue);

		/// <summary>
		/// pScaleFactor and pCopyFlag are ref but marked In(), so each goes as a pointer to the
		/// caller's variable and the marshaller copies nothing back out. Callers must pass
		/// variables, not literals.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakFacesTransform2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransform, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransfBegin, [In()] ref double pScaleFactor, [In()] ref bool pCopyFlag);

		/// <summary>
		/// AddFillet2's six arrays plus useCapping as a plain int.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFillet3([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array selected_ref, [In()] ref Array selection_type, [In()] ref Array radius_law, [In()] ref Array collision_management, [In()] ref Array G2options, [In()] ref Array G2weights, [In()] int useCapping);

		/// <summary>
		/// AddFilletOnSolid2 with the int useCapping appended.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnSolid3([MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool curvCont, [In()] double Weight, [In()] int useCapping);

		/// <summary>
		/// AddFilletOnFace2 with the int useCapping appended.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnFace3([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] TD_FILLET_COLLISION coll_mngt, [In()] bool curvCont, [In()] double Weight, [In()] int useCapping);

		/// <summary>
		/// AddFilletOnEdges2 with the int useCapping appended.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletOnEdges3([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array edges, [In()] ref Array chain, [In()] ref Array rads, [In()] TD_FILLET_COLLISION coll_mngt, [In()] ref Array G2options, [In()] ref Array G2weights, [In()] int useCapping);

		/// <summary>
		/// useCapping is a TD_CAPPING_TYPE enum here instead of the int used by AddFillet3.
		/// sbVertices and sbEdges are ISmartId arrays, sbSizes and sbDists are untyped, and
		/// sbDiffDistances is an int. Twelve required parameters.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFillet4([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array selected_ref, [In()] ref Array selection_type, [In()] ref Array radius_law, [In()] ref Array collision_management, [In()] ref Array G2options, [In()] ref Array G2weights, [In()] TD_CAPPING_TYPE useCapping, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array sbVertices, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array sbEdges, [In()] ref Array sbSizes, [In()] ref Array sbDists, [In()] int sbDiffDistances);

		/// <summary>
		/// AddTweakFacesTransform2 with a TD_ISM_SIDE_FACES value appended; the parameter is
		/// spelled ceateSideFaces.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakFacesTransform3([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransform, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransfBegin, [In()] ref double pScaleFactor, [In()] ref bool pCopyFlag, [In()] TD_ISM_SIDE_FACES ceateSideFaces);

		/// <summary>
		/// AddTweakOffsetFace with the same TD_ISM_SIDE_FACES argument appended.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakOffsetFace2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [MarshalAs(UnmanagedType.Interface), In()] ILength offsetValue, [In()] TD_ISM_SIDE_FACES ceateSideFaces);

		/// <summary>
		/// pDirection is required and sits before the two optional bools. Callers of AddShapedHole2
		/// must therefore insert it after pValue, or createAxis would receive a non-bool and fail
		/// to compile.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddShapedHole3([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt, [In()] TD_FEATURE_TYPE dtyp, [In()] TD_HOLE_SHAPEDTYPE hstyp, [In()] ref Array names, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pValue, [MarshalAs(UnmanagedType.Interface), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool createAxis, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// The two single distances of AddSMExtrFlange2 are replaced by pDists, an ILength array,
		/// which brings the count back to twenty-five. Other parameters keep their relative order.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMExtrFlange3([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array EdgeIds, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfileId, [In()] ref Array transData, [In()] TD_SM_EXTFLANGE_EDGE_TYPE edgetyp, [In()] TD_SM_EXTFLANGE_PLC_TYPE extrfPlcType, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pDists, [MarshalAs(UnmanagedType.Interface), In()] ILength pWidth, [In()] bool miterGapDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pMitterGap, [In()] bool miterOn, [In()] bool fxdProfOrntOn, [In()] TD_SM_EXTFLANGE_ALIGN_TYPE bAlignType, [In()] bool alignmentDer, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface), In()] ILength rollThres, [In()] bool bendRelDer, [In()] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMBendRelData pbendRelData, [In()] bool cornerRelDer, [In()] bool corRelEnable, [MarshalAs(UnmanagedType.Interface), In()] SMCornerRelData pcornerReldata, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface), In()] SMAllowData pAllowanceData);

		/// <summary>
		/// AddTweakSolidClosure's three parameters plus extensionDistance, selType, ism_ext_ty and
		/// creatnewfaces, all required.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakSolidClosure2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pEdgeLoop, [In()] ref Array pSizes, [In()] double extensionFactor, [MarshalAs(UnmanagedType.Interface), In()] ILength extensionDistance, [In()] TD_ISM_CLOSURE_SELECTIONTYPE selType, [In()] TD_ISM_EXTENSION_TYPE ism_ext_ty, [In()] bool creatnewfaces);

		/// <summary>
		/// Two face-and-point pairs and a radius, then coll_mngt as a plain int, where the face and
		/// edge fillet calls take TD_FILLET_COLLISION. bIsG2 and dG2Weight follow.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddFilletFaceFace([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace1, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt1, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace2, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt2, [MarshalAs(UnmanagedType.Interface), In()] ILength pRadius, [In()] int coll_mngt, [In()] bool bIsG2, [In()] double dG2Weight);

		/// <summary>
		/// AddTweakFacesTransform3's argument list, spelled createSideFaces here, followed by
		/// updateUse and ism_ext_ty. pScaleFactor and pCopyFlag still need caller variables.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakFacesTransform4([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransform, [MarshalAs(UnmanagedType.Interface), In()] IMatrix pTransfBegin, [In()] ref double pScaleFactor, [In()] ref bool pCopyFlag, [In()] TD_ISM_SIDE_FACES createSideFaces, [In()] TD_ISM_UPDATE_USES updateUse, [In()] TD_ISM_EXTENSION_TYPE ism_ext_ty);

		/// <summary>
		/// AddTweakOffsetFace2's parameters followed by updateUse and ism_ext_ty.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddTweakOffsetFace3([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pClickedFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pStopFaces, [MarshalAs(UnmanagedType.Interface), In()] ILength offsetValue, [In()] TD_ISM_SIDE_FACES createSideFaces, [In()] TD_ISM_UPDATE_USES updateUse, [In()] TD_ISM_EXTENSION_TYPE ism_ext_ty);

		/// <summary>
		/// pHeight2 and pOffset are inserted right after pHeight, both defaulting to null. A
		/// positional AddProtrusion call that passes middle sixth will not compile here, because
		/// the sixth slot now expects an ILength, so named arguments are easier to move between
		/// versions.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddProtrusion2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraftAngle, [In()] TD_FEATURE_TYPE ptyp, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pHeight, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pHeight2, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pOffset, [Optional(), DefaultParameterValue(false), In()] bool middle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection);

		/// <summary>
		/// AddSlot2 with pHeight2 and pOffset inserted after pHeight, for sixteen parameters. A
		/// four-argument call still works and sends null or false for all twelve optional ones.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSlot3([MarshalAs(UnmanagedType.Interface), In()] ISmartId pFace, [MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAngle pDraftAngle, [In()] TD_FEATURE_TYPE styp, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pHeight, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pHeight2, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pOffset, [Optional(), DefaultParameterValue(false), In()] bool middle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool invertCut, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// pProfile and pCrvs are required. eMotionMode defaults to BDS_MOTION_CONSTANT, pDirection
		/// to null, and bInvert and bClose to false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddLipProtrusion([MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pCrvs, [Optional(), DefaultParameterValue(BDS_ADVISED_MOTION.BDS_MOTION_CONSTANT), In()] BDS_ADVISED_MOTION eMotionMode, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool bInvert, [Optional(), DefaultParameterValue(false), In()] bool bClose);

		/// <summary>
		/// Same parameters and defaults as AddLipProtrusion.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddLipSlot([MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pCrvs, [Optional(), DefaultParameterValue(BDS_ADVISED_MOTION.BDS_MOTION_CONSTANT), In()] BDS_ADVISED_MOTION eMotionMode, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool bInvert, [Optional(), DefaultParameterValue(false), In()] bool bClose);

		/// <summary>
		/// Eight required arguments, including the two BSTR strings and two depths, and seven
		/// optional ones. hand defaults to TD_RIGHT, unlike the thread calls, where hand is always
		/// passed.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddStandardHole([MarshalAs(UnmanagedType.Interface), In()] ISmartId pSurf, [MarshalAs(UnmanagedType.Interface), In()] IPoint pPt, [In()] TD_FEATURE_TYPE dtyp, [In()] TD_HOLE_STDTYPE htyp, [MarshalAs(UnmanagedType.BStr), In()] string stype, [MarshalAs(UnmanagedType.BStr), In()] string sDesignation, [MarshalAs(UnmanagedType.Interface), In()] ILength pDepth, [MarshalAs(UnmanagedType.Interface), In()] ILength pScrewDepth, [Optional(), DefaultParameterValue(TD_HAND_TYPE.TD_RIGHT), In()] TD_HAND_TYPE hand, [Optional(), DefaultParameterValue(false), In()] bool bothdirection, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ISmartId pToFace, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] IVector pDirection, [Optional(), DefaultParameterValue(false), In()] bool createAxis, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// AddRotSlot with skinOpt appended, defaulting to false.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddRotSlot2([MarshalAs(UnmanagedType.Interface), In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface), In()] IAxis pAxis, [MarshalAs(UnmanagedType.Interface), In()] IAngle pAng, [Optional(), DefaultParameterValue(false), In()] bool middle, [Optional(), DefaultParameterValue(false), In()] bool thin, [Optional(), DefaultParameterValue(false), In()] bool thinmiddle, [MarshalAs(UnmanagedType.Interface), Optional(), DefaultParameterValue(null), In()] ILength pThickness, [Optional(), DefaultParameterValue(false), In()] bool invertCut, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// Eleven parameters, and only invertCut and skinOpt are optional, so pDirection must be
		/// passed even though it is an interface pointer. thinmiddle is untyped, while pThickvals
		/// is an ILength array.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddGenSlot([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pProfs, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSpines, [In()] BDS_ADVISED_MOTION eMotionMode, [MarshalAs(UnmanagedType.Interface), In()] IVector pDirection, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint)), In()] ref Array pPts, [In()] bool Close, [In()] bool thin, [In()] ref Array thinmiddle, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pThickvals, [Optional(), DefaultParameterValue(false), In()] bool invertCut, [Optional(), DefaultParameterValue(false), In()] bool skinOpt);

		/// <summary>
		/// The first nine parameters of AddGenSlot, with neither optional flag.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddGenProt([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pProfs, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId)), In()] ref Array pSpines, [In()] BDS_ADVISED_MOTION eMotionMode, [MarshalAs(UnmanagedType.Interface), In()] IVector pDirection, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint)), In()] ref Array pPts, [In()] bool Close, [In()] bool thin, [In()] ref Array thinmiddle, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength)), In()] ref Array pThickvals);

		/// <summary>
		/// Takes one vertex id and two untyped ref Arrays, all required and sent inbound only.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent AddSMRipVertex([MarshalAs(UnmanagedType.Interface), In()] ISmartId pVertex, [In()] ref Array pSMVRRipBendData, [In()] ref Array pSMVRRipEdgeData);
	}
}
