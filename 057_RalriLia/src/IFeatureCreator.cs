/*
 * Gives managed code access to a native COM dual interface. Its members are named AddSlot,
 * AddHole, AddFillet, AddSMFlange and so on, and each takes geometry handles, enums, lengths and
 * angles and returns a TDHEvent interface pointer. No managed body runs for these calls. The
 * runtime marshals interface arguments as pointers, typed SafeArrays as SAFEARRAYs of IDispatch
 * elements, strings as BSTRs and bool as VARIANT_BOOL, then dispatches to the native object.
 * Numbered successors such as AddSlot2 and AddSlot3 restate an earlier member with parameters
 * added, moved or retyped, and the earlier member stays in place. A result can flow back in,
 * because AddInheritedPattern accepts a TDHEvent as basePatt.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// ComImport means no managed class implements this interface, and casting a COM object to it
    /// makes the runtime query that object for the Guid shown, so the Guid must not change. With no
    /// InterfaceType attribute the runtime treats the interface as dual. Callers may bind through
    /// IDispatch by DispId, or through the vtable, whose slots follow IDispatch's methods in
    /// declaration order. Reordering, inserting or deleting a member shifts every later slot and
    /// sends calls to the wrong native entry, so new members belong at the end with the next unused
    /// DispId.
    /// </summary>
    [ComImport, Guid("078E4E85-3078-11D4-9344-0000F87597DF"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IFeatureCreator
    {
        /// <summary>
        /// Every member here carries the same three attributes. DispId serves late-bound calls, the
        /// return is marshaled as an interface pointer that the runtime wraps for the caller, and
        /// InternalCall leaves the body to the runtime's COM dispatch. AddSlot requires face,
        /// profile, draft angle and feature type. Its trailing optional parameters default to null
        /// or false at the call site, so omitted interfaces reach the native side as null pointers.
        /// It differs from AddProtrusion only by the final invertCut flag.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSlot([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraftAngle, [In] TD_FEATURE_TYPE styp, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight = null, [In] bool middle = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool invertCut = false);

        /// <summary>
        /// Has the same parameters as AddSlot, in the same order, minus invertCut, so an AddSlot
        /// call that does not pass invertCut also compiles here. C# default values are copied into
        /// each caller when that caller is compiled. Editing a default in this interface leaves
        /// already built callers sending the old value until they are rebuilt.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddProtrusion([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraftAngle, [In] TD_FEATURE_TYPE ptyp, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight = null, [In] bool middle = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null);

        /// <summary>
        /// rems and Diff are declared as SafeArrays of ISmartId and diffThick as a SafeArray of
        /// ILength, each with VT_DISPATCH elements, so every element has to be an object that can
        /// be marshaled as IDispatch. Because the parameters are ref Array, callers must pass a
        /// variable declared as Array. An ISmartId[] variable passed with ref fails to compile
        /// until it is stored in an Array variable. Diff and diffThick sit side by side, but the
        /// signature does not tie their lengths together.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddShell([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array rems, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array Diff, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array diffThick);

        /// <summary>
        /// Takes an IAxis and an IAngle in place of AddSlot's face, draft angle, feature type and
        /// height. The thin, thinmiddle and pThickness trio keeps the order it has in AddSlot, and
        /// invertCut is again the last optional flag.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddRotSlot([In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis, [In][MarshalAs(UnmanagedType.Interface)] IAngle pAng, [In] bool middle = false, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null, [In] bool invertCut = false);

        /// <summary>
        /// Mirrors AddRotSlot without invertCut. Supplying only the three leading arguments sends
        /// middle, thin and thinmiddle as false and pThickness as a null interface pointer.
        /// </summary>
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddRotProtrusion([In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis, [In][MarshalAs(UnmanagedType.Interface)] IAngle pAng, [In] bool middle = false, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null);

        /// <summary>
        /// Takes a surface, an IPoint and a TD_FEATURE_TYPE, then diameter, height and draft as
        /// required arguments. middle, the from/to faces, direction and createAxis are optional.
        /// Unlike AddSlot, pHeight has no default here, so a caller must write a value, possibly
        /// null, which goes out as a null pointer.
        /// </summary>
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddShaft([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In] TD_FEATURE_TYPE ptyp, [In][MarshalAs(UnmanagedType.Interface)] ILength pDiam, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraft, [In] bool middle = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool createAxis = false);

        /// <summary>
        /// Follows AddShaft's layout with one extra enum, htyp of type TD_HOLE_TYPE, after dtyp,
        /// and with bothdirection where AddShaft has middle. Because htyp is inserted fourth, every
        /// later positional argument sits one place to the right. For example, pDiam is the fifth
        /// argument here and the fourth in AddShaft.
        /// </summary>
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddHole([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In] TD_FEATURE_TYPE dtyp, [In] TD_HOLE_TYPE htyp, [In][MarshalAs(UnmanagedType.Interface)] ILength pDiam, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraft, [In] bool bothdirection = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool createAxis = false);

        /// <summary>
        /// pFeat is a SafeArray of ISmartId. Two groups of seven follow, split by bidim: ptyp1,
        /// mode1, pAxis1, pDir1, nCopy1, pStep1 and pDim1, then the same seven with the suffix 2.
        /// nCopy1 and nCopy2 are plain 32-bit ints here, whereas AddPattern2 and AddPattern3 turn
        /// them into VARIANTs. None of the eighteen parameters is optional.
        /// </summary>
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddPattern([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFeat, [In] TD_PATT_MODE mode, [In] TD_PATTPREVIEW_MODE prvmode, [In] TD_PATTDIR_TYPE ptyp1, [In] TD_PATTPLACE_MODE mode1, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis1, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir1, [In] int nCopy1, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep1, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim1, [In] bool bidim, [In] TD_PATTDIR_TYPE ptyp2, [In] TD_PATTPLACE_MODE mode2, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis2, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir2, [In] int nCopy2, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep2, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim2);

        /// <summary>
        /// Takes the same feature SafeArray and TD_PATT_MODE as AddPattern, then two IPlane
        /// arguments. Neither plane has a default, so a caller holding only one plane must still
        /// write a second argument, such as null, which reaches the native side as a null pointer.
        /// </summary>
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddMirror([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFeat, [In] TD_PATT_MODE mode, [In][MarshalAs(UnmanagedType.Interface)] IPlane firstPlane, [In][MarshalAs(UnmanagedType.Interface)] IPlane secondPlane);

        /// <summary>
        /// pProfs is typed as a SafeArray of ISmartId, pPts as IPoint and pOffset as ILength.
        /// thinmiddle is also a by-ref Array but carries no MarshalAs, so this declaration does not
        /// fix its element type, while the thin beside it is a single bool. A single ISmartId
        /// pSpine sits between the profile and point arrays.
        /// </summary>
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSpinedSlot([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pProfs, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pSpine, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pPts, [In] TD_SWEEPBLEND_TYPE btyp, [In] bool Close, [In] bool thin, [In] ref Array thinmiddle, [In] bool inv, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pOffset);

        /// <summary>
        /// Has exactly the parameter list of AddSpinedSlot, including inv, so only the member name
        /// and DispId 11 instead of 10 select which native entry runs.
        /// </summary>
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSpinedProtrusion([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pProfs, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pSpine, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pPts, [In] TD_SWEEPBLEND_TYPE btyp, [In] bool Close, [In] bool thin, [In] ref Array thinmiddle, [In] bool inv, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pOffset);

        /// <summary>
        /// Needs only a spine, a diameter, thin and pThickness, and none of the four is optional.
        /// pThickness has to be written even when thin is false, for example as null.
        /// </summary>
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddPipeSlot([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSpine, [In][MarshalAs(UnmanagedType.Interface)] ILength pDiam, [In] bool thin, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness);

        /// <summary>
        /// Same four parameters as AddPipeSlot. Unlike AddSlot and AddRotSlot, the pipe slot member
        /// has no invertCut, so the two pipe members differ only by name and DispId.
        /// </summary>
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddPipeProtrusion([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSpine, [In][MarshalAs(UnmanagedType.Interface)] ILength pDiam, [In] bool thin, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness);

        /// <summary>
        /// Takes four by-ref arrays. Only selected_ref is typed, as ISmartId dispatch pointers.
        /// selection_type, radius_law and collision_management carry no MarshalAs, so this
        /// declaration does not fix their element types. The signature does not check that the four
        /// arrays have matching lengths.
        /// </summary>
        [DispId(14)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFillet([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array selected_ref, [In] ref Array selection_type, [In] ref Array radius_law, [In] ref Array collision_management);

        /// <summary>
        /// Takes one neutral IPlane, a SafeArray of ISmartId faces and a SafeArray of IAngle
        /// values. inside is the only optional parameter and defaults to false.
        /// </summary>
        [DispId(15)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddDraft([In][MarshalAs(UnmanagedType.Interface)] IPlane neutralPlane, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array faceToDraft, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] ref Array draftAngles, [In] bool inside = false);

        /// <summary>
        /// One surface plus changeOrientation, which defaults to false, so AddCut(surf) is a
        /// complete call.
        /// </summary>
        [DispId(16)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddCut([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In] bool changeOrientation = false);

        /// <summary>
        /// Takes seven by-ref arrays. selected_ref is typed as ISmartId and primary_distance as
        /// ILength. The other five, selection_type, chamfer_law, secondary_value,
        /// invert_orientation and collision_management, are untyped. selection_type and
        /// collision_management reuse the names AddFillet gives its untyped arrays.
        /// </summary>
        [DispId(17)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddChamfer([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array selected_ref, [In] ref Array selection_type, [In] ref Array chamfer_law, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array primary_distance, [In] ref Array secondary_value, [In] ref Array invert_orientation, [In] ref Array collision_management);

        /// <summary>
        /// Starts like AddHole with surface, point and TD_FEATURE_TYPE, then takes a
        /// TD_HOLE_SHAPEDTYPE and two arrays in place of separate lengths. names is untyped and
        /// pValue is typed as ILength. createAxis is the one optional parameter.
        /// </summary>
        [DispId(18)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddShapedHole([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In] TD_FEATURE_TYPE dtyp, [In] TD_HOLE_SHAPEDTYPE hstyp, [In] ref Array names, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pValue, [In] bool createAxis = false);

        /// <summary>
        /// Takes only an ILength radius, with no face or edge reference. AddFilletOnSolid2 and
        /// AddFilletOnSolid3 keep this radius first and append curvCont, Weight and then
        /// useCapping.
        /// </summary>
        [DispId(19)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnSolid([In][MarshalAs(UnmanagedType.Interface)] ILength pRadius);

        /// <summary>
        /// Adds a face ISmartId before the radius and a TD_FILLET_COLLISION after it. The collision
        /// setting is a single enum here, while AddFillet passes collision_management as an array.
        /// </summary>
        [DispId(20)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnFace([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] TD_FILLET_COLLISION coll_mngt);

        /// <summary>
        /// edges is typed as ISmartId, while chain and rads are untyped arrays. coll_mngt is one
        /// enum value for the whole call, not an array. rads has no ILength subtype, unlike aradius
        /// in AddFilletOnEdgesConstantArcLength, so this declaration does not restrict its elements
        /// to ILength.
        /// </summary>
        [DispId(21)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnEdges([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array edges, [In] ref Array chain, [In] ref Array rads, [In] TD_FILLET_COLLISION coll_mngt);

        /// <summary>
        /// Takes a pivot ISmartId, a SafeArray of selected ISmartIds and a
        /// TD_SM_UNBEND_REBEND_TYPE. AddSMRebend uses the same three types, and AddSMUnbend2
        /// appends two bools to this list.
        /// </summary>
        [DispId(22)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMUnbend([In][MarshalAs(UnmanagedType.Interface)] ISmartId pPivot, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSelect, [In] TD_SM_UNBEND_REBEND_TYPE pOption);

        /// <summary>
        /// Same three parameter types as AddSMUnbend. The enum parameter is named pOptiont here
        /// rather than pOption, so a named argument has to use that exact spelling to compile
        /// against this member.
        /// </summary>
        [DispId(23)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMRebend([In][MarshalAs(UnmanagedType.Interface)] ISmartId pPivot, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSelect, [In] TD_SM_UNBEND_REBEND_TYPE pOptiont);

        /// <summary>
        /// Introduces a parameter group that AddSMSketchBend and the AddSMFlange and
        /// AddSMExtrFlange members repeat in this order: radiusDer with pRadius, rollThresDer with
        /// rollThres, bendRelDer and bendRelEnable with pbendRelData, cornerRelDer and corRelEnable
        /// with pcornerReldata, and allowDer with pAllowanceData. Each flag sits directly before
        /// the value it is named for. SMBendRelData, SMCornerRelData and SMAllowData go as
        /// interface pointers. None of the fourteen parameters is optional.
        /// </summary>
        [DispId(24)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMBend([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array bendEnts, [In] TD_SM_BEND_TYPE ptype, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool cornerRelDer, [In] bool corRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData);

        /// <summary>
        /// Puts a profile ISmartId, a bend face, a TD_SM_SKBEND_ALIGN_TYPE with alignmentDer, an
        /// int Side and a bend IAngle in front of the AddSMBend group, which then follows unchanged
        /// from radiusDer to pAllowanceData. Side is a raw int, so no enum constrains its values on
        /// the managed side. The first parameter is named pProfofileId.
        /// </summary>
        [DispId(25)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMSketchBend([In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfofileId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pBendFace, [In] TD_SM_SKBEND_ALIGN_TYPE ptype, [In] bool alignmentDer, [In] int Side, [In][MarshalAs(UnmanagedType.Interface)] IAngle pBendAngle, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool cornerRelDer, [In] bool corRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData);

        /// <summary>
        /// Takes thirty positional parameters with no defaults. These are three ISmartIds, two
        /// angles, two distances, offset and extension enums, the pDepth, pOffset and pWidth
        /// lengths, placement and alignment enums with alignmentDer, a virtual-type enum with
        /// vrtIntrDer, a bend angle, and the AddSMBend group. Many neighbours share a type, so
        /// swapping pFirstDist with pSecondDist, or pDepth with pOffset, still compiles. Named
        /// arguments are the only compile-time guard against misplaced values.
        /// </summary>
        [DispId(26)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMFlange([In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdgeId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pVertexSId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pOffPtSId, [In][MarshalAs(UnmanagedType.Interface)] IAngle pFirstAngle, [In][MarshalAs(UnmanagedType.Interface)] IAngle pSecondAngle, [In][MarshalAs(UnmanagedType.Interface)] ILength pFirstDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pSecondDist, [In] TD_SM_FLANGE_OFFSET_TYPE offType, [In] TD_SM_FLANGE_EXT_TYPE fExtType, [In][MarshalAs(UnmanagedType.Interface)] ILength pDepth, [In][MarshalAs(UnmanagedType.Interface)] ILength pOffset, [In][MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In] TD_SM_FLANGE_PLC_TYPE fPlcType, [In] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In] bool alignmentDer, [In] TD_SM_VIRTUAL_TYPE fVirtualType, [In] bool vrtIntrDer, [In][MarshalAs(UnmanagedType.Interface)] IAngle pBendAngle, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool cornerRelDer, [In] bool corRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData);

        /// <summary>
        /// RipEdgeData is a single untyped by-ref Array. gapDer with pGapVal is the flag-and-value
        /// pair that AddSMSketchRip, AddSMClsCorner and AddSMRipByPoints also take.
        /// </summary>
        [DispId(27)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMRipEdge([In] ref Array RipEdgeData, [In] bool gapDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pGapVal);

        /// <summary>
        /// Takes a profile, a face, prAdjFac, the gapDer and pGapVal pair and a TD_SM_SK_RIP_TYPE.
        /// AddSMRipByPoints keeps pFaceSId, gapDer, pGapVal and ptype in that order.
        /// </summary>
        [DispId(28)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMSketchRip([In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfofileSId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFaceSId, [In] bool prAdjFac, [In] bool gapDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pGapVal, [In] TD_SM_SK_RIP_TYPE ptype);

        /// <summary>
        /// Takes two edge ISmartIds, an int extindex, the gap pair, then ProcessbendDer and
        /// Processbend with a TD_SM_PROCESSBEND_TYPE and a diameter length, and finally a
        /// TD_SM_CLSCORNER_TYPE. extindex is a plain int, and the declaration expresses no range
        /// for it.
        /// </summary>
        [DispId(29)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMClsCorner([In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdge0, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdge1, [In] int extindex, [In] bool gapDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pGapVal, [In] bool ProcessbendDer, [In] bool Processbend, [In] TD_SM_PROCESSBEND_TYPE processtype, [In][MarshalAs(UnmanagedType.Interface)] ILength pDiamVal, [In] TD_SM_CLSCORNER_TYPE ptype);

        /// <summary>
        /// Takes a SafeArray of edge ISmartIds, a profile, an untyped transData array, edge and
        /// placement enums and three lengths. Then come miterGapDer, pMitterGap and miterOn, the
        /// alignment enum with alignmentDer, and the AddSMBend group. It has no bend angle or
        /// virtual-type parameters, unlike AddSMFlange.
        /// </summary>
        [DispId(30)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMExtrFlange([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array EdgeIds, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfileId, [In] ref Array transData, [In] TD_SM_EXTFLANGE_EDGE_TYPE edgetyp, [In] TD_SM_EXTFLANGE_PLC_TYPE extrfPlcType, [In][MarshalAs(UnmanagedType.Interface)] ILength pFirstDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pSecondDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In] bool miterGapDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pMitterGap, [In] bool miterOn, [In] TD_SM_EXTFLANGE_ALIGN_TYPE bAlignType, [In] bool alignmentDer, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool cornerRelDer, [In] bool corRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData);

        /// <summary>
        /// This is the only member that takes a TDHEvent as input. Any TDHEvent returned by a
        /// member here is type-compatible with basePatt and goes back out as the same interface
        /// pointer. The remaining parameters are AddPattern's first three, with no direction
        /// groups.
        /// </summary>
        [DispId(31)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddInheritedPattern([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFeat, [In][MarshalAs(UnmanagedType.Interface)] TDHEvent basePatt, [In] TD_PATT_MODE mode, [In] TD_PATTPREVIEW_MODE prvmode);

        /// <summary>
        /// The single argument is a SafeArray of face ISmartIds, the same shape as AddSplitFaces
        /// with its Crvs array.
        /// </summary>
        [DispId(32)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMRipFace([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFaces);

        /// <summary>
        /// stype and sDesignation are managed strings that the marshaler converts to BSTRs for the
        /// duration of the call. After thType, a TD_THREAD_EXTENSION, come pEdge, pDepth and
        /// invertDepth. hand is a TD_HAND_TYPE with no default here, unlike AddStandardHole, where
        /// it defaults to TD_RIGHT.
        /// </summary>
        [DispId(33)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddThread([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.BStr)] string stype, [In][MarshalAs(UnmanagedType.BStr)] string sDesignation, [In] TD_THREAD_EXTENSION thType, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdge, [In][MarshalAs(UnmanagedType.Interface)] ILength pDepth, [In] bool invertDepth, [In] TD_HAND_TYPE hand);

        /// <summary>
        /// Equals AddSMExtrFlange with one bool, fxdProfOrntOn, inserted after miterOn, so every
        /// later argument moves one place right. For example, bAlignType is the twelfth argument in
        /// AddSMExtrFlange and the thirteenth here. An unadjusted positional call would put an enum
        /// into a bool slot and fail to compile.
        /// </summary>
        [DispId(34)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMExtrFlange2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array EdgeIds, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfileId, [In] ref Array transData, [In] TD_SM_EXTFLANGE_EDGE_TYPE edgetyp, [In] TD_SM_EXTFLANGE_PLC_TYPE extrfPlcType, [In][MarshalAs(UnmanagedType.Interface)] ILength pFirstDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pSecondDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In] bool miterGapDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pMitterGap, [In] bool miterOn, [In] bool fxdProfOrntOn, [In] TD_SM_EXTFLANGE_ALIGN_TYPE bAlignType, [In] bool alignmentDer, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool cornerRelDer, [In] bool corRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData);

        /// <summary>
        /// Keeps all thirty AddSMFlange parameters in place and appends refplnType, a
        /// TD_SM_FLANGE_REFPLNTYPE, and pDir, an ISmartId. A positional AddSMFlange call becomes a
        /// valid call here by adding two trailing arguments.
        /// </summary>
        [DispId(35)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMFlange2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdgeId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pVertexSId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pOffPtSId, [In][MarshalAs(UnmanagedType.Interface)] IAngle pFirstAngle, [In][MarshalAs(UnmanagedType.Interface)] IAngle pSecondAngle, [In][MarshalAs(UnmanagedType.Interface)] ILength pFirstDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pSecondDist, [In] TD_SM_FLANGE_OFFSET_TYPE offType, [In] TD_SM_FLANGE_EXT_TYPE fExtType, [In][MarshalAs(UnmanagedType.Interface)] ILength pDepth, [In][MarshalAs(UnmanagedType.Interface)] ILength pOffset, [In][MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In] TD_SM_FLANGE_PLC_TYPE fPlcType, [In] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In] bool alignmentDer, [In] TD_SM_VIRTUAL_TYPE fVirtualType, [In] bool vrtIntrDer, [In][MarshalAs(UnmanagedType.Interface)] IAngle pBendAngle, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool cornerRelDer, [In] bool corRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData, [In] TD_SM_FLANGE_REFPLNTYPE refplnType, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pDir);

        /// <summary>
        /// Extends the AddFilletOnEdges shape with typed arrays: aradius and arclength as ILength
        /// and pChosenPt as ISmartId, while chain stays untyped. coll_mngt moves to the end, after
        /// all the arrays.
        /// </summary>
        [DispId(36)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnEdgesConstantArcLength([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array edges, [In] ref Array chain, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array aradius, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pChosenPt, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array arclength, [In] TD_FILLET_COLLISION coll_mngt);

        /// <summary>
        /// Takes edges as ISmartId, one IVector direction, an untyped pSide array and IAngle draft
        /// angles. inside has no default here, unlike AddDraft. AddDraftNeutralCurves2 keeps this
        /// order but types pSide as ISmartId.
        /// </summary>
        [DispId(37)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddDraftNeutralCurves([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdges, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] ref Array pSide, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] ref Array pDraftAngles, [In] bool inside);

        /// <summary>
        /// Crvs, a SafeArray of ISmartId, is the only argument. As with every ref Array here, the
        /// caller must hold it in a variable declared as Array.
        /// </summary>
        [DispId(38)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSplitFaces([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array Crvs);

        /// <summary>
        /// AddSMUnbend with bNormalSideFaceDer and bNormalSideFace appended, a Der flag followed by
        /// its value as in the AddSMBend group.
        /// </summary>
        [DispId(39)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMUnbend2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pPivot, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSelect, [In] TD_SM_UNBEND_REBEND_TYPE pOption, [In] bool bNormalSideFaceDer, [In] bool bNormalSideFace);

        /// <summary>
        /// Takes face, the two BSTR strings and a hand, without AddThread's extension type, edge or
        /// depth. The hand parameter is named pHand, so a named argument written as hand: for
        /// AddThread has to change here.
        /// </summary>
        [DispId(40)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddThreadFull([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.BStr)] string stype, [In][MarshalAs(UnmanagedType.BStr)] string sDesignation, [In] TD_HAND_TYPE pHand);

        /// <summary>
        /// Turns AddThread's scalars into by-ref arrays while pFace stays a single ISmartId. pEdge
        /// is typed as ISmartId and pDepth as ILength, while stype, sDesignation, pInvertDepth and
        /// pHand are untyped. The string arrays carry no BStr directive, so their element form is
        /// not set by this declaration.
        /// </summary>
        [DispId(41)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddThreadDepth([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In] ref Array stype, [In] ref Array sDesignation, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdge, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pDepth, [In] ref Array pInvertDepth, [In] ref Array pHand);

        /// <summary>
        /// Replaces AddSMSketchRip's profile with two IPoint arguments and drops prAdjFac. From
        /// pFaceSId on, the parameter list matches that member, so the same gap pair and
        /// TD_SM_SK_RIP_TYPE value fit both calls.
        /// </summary>
        [DispId(42)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMRipByPoints([In][MarshalAs(UnmanagedType.Interface)] IPoint pPoint1, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPoint2, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFaceSId, [In] bool gapDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pGapVal, [In] TD_SM_SK_RIP_TYPE ptype);

        /// <summary>
        /// Takes the same thirty-two parameters, in the same order, as AddSMFlange2 except for the
        /// corner-relief triple. Here the flags are named fcornerRelDer and fcorRelEnable, and the
        /// data is an SMFlangeCornerRelData instead of an SMCornerRelData.
        /// </summary>
        [DispId(43)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMFlange3([In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdgeId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pVertexSId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pOffPtSId, [In][MarshalAs(UnmanagedType.Interface)] IAngle pFirstAngle, [In][MarshalAs(UnmanagedType.Interface)] IAngle pSecondAngle, [In][MarshalAs(UnmanagedType.Interface)] ILength pFirstDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pSecondDist, [In] TD_SM_FLANGE_OFFSET_TYPE offType, [In] TD_SM_FLANGE_EXT_TYPE fExtType, [In][MarshalAs(UnmanagedType.Interface)] ILength pDepth, [In][MarshalAs(UnmanagedType.Interface)] ILength pOffset, [In][MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In] TD_SM_FLANGE_PLC_TYPE fPlcType, [In] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In] bool alignmentDer, [In] TD_SM_VIRTUAL_TYPE fVirtualType, [In] bool vrtIntrDer, [In][MarshalAs(UnmanagedType.Interface)] IAngle pBendAngle, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool fcornerRelDer, [In] bool fcorRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMFlangeCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData, [In] TD_SM_FLANGE_REFPLNTYPE refplnType, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pDir);

        /// <summary>
        /// AddSlot with skinOpt appended after invertCut and defaulting to false, so any AddSlot
        /// call compiles unchanged here and sends skinOpt as false.
        /// </summary>
        [DispId(44)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSlot2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraftAngle, [In] TD_FEATURE_TYPE styp, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight = null, [In] bool middle = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool invertCut = false, [In] bool skinOpt = false);

        /// <summary>
        /// AddHole with skinOpt appended. As with AddSlot2, positional and named AddHole calls
        /// carry over and send false for the new flag.
        /// </summary>
        [DispId(45)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddHole2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In] TD_FEATURE_TYPE dtyp, [In] TD_HOLE_TYPE htyp, [In][MarshalAs(UnmanagedType.Interface)] ILength pDiam, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraft, [In] bool bothdirection = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool createAxis = false, [In] bool skinOpt = false);

        /// <summary>
        /// AddShapedHole with skinOpt after createAxis. Both optional flags default to false.
        /// </summary>
        [DispId(46)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddShapedHole2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In] TD_FEATURE_TYPE dtyp, [In] TD_HOLE_SHAPEDTYPE hstyp, [In] ref Array names, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pValue, [In] bool createAxis = false, [In] bool skinOpt = false);

        /// <summary>
        /// AddFillet with two more untyped by-ref arrays, G2options and G2weights, at the end. C#
        /// ref parameters cannot have defaults, so every caller must supply both arrays.
        /// </summary>
        [DispId(47)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFillet2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array selected_ref, [In] ref Array selection_type, [In] ref Array radius_law, [In] ref Array collision_management, [In] ref Array G2options, [In] ref Array G2weights);

        /// <summary>
        /// Adds curvCont and a double Weight after the radius. AddFilletOnFace2 appends the same
        /// pair, in the same order, after its own leading arguments.
        /// </summary>
        [DispId(48)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnSolid2([In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool curvCont, [In] double Weight);

        /// <summary>
        /// AddFilletOnFace followed by the curvCont and Weight pair, leaving the face, radius and
        /// collision prefix unchanged.
        /// </summary>
        [DispId(49)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnFace2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] TD_FILLET_COLLISION coll_mngt, [In] bool curvCont, [In] double Weight);

        /// <summary>
        /// AddFilletOnEdges with G2options and G2weights appended after coll_mngt. The scalar
        /// collision enum stays fourth.
        /// </summary>
        [DispId(50)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnEdges2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array edges, [In] ref Array chain, [In] ref Array rads, [In] TD_FILLET_COLLISION coll_mngt, [In] ref Array G2options, [In] ref Array G2weights);

        /// <summary>
        /// AddFilletOnEdgesConstantArcLength with the same G2options and G2weights arrays appended
        /// after coll_mngt.
        /// </summary>
        [DispId(51)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnEdgesConstantArcLength2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array edges, [In] ref Array chain, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array aradius, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pChosenPt, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array arclength, [In] TD_FILLET_COLLISION coll_mngt, [In] ref Array G2options, [In] ref Array G2weights);

        /// <summary>
        /// nCopy1 and nCopy2 become object values marshaled with UnmanagedType.Struct, which sends
        /// them as VARIANTs. A boxed int such as 4 goes as a VARIANT holding a 32-bit integer, and
        /// other boxed types go with their own VARIANT type. Five parameters are inserted between
        /// pDim1 and bidim: pCvs, pCvStartPt, pSurfs, cvAlignMode and cvReverse, with both arrays
        /// typed as ISmartId. The second direction group is unchanged.
        /// </summary>
        [DispId(52)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddPattern2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFeat, [In] TD_PATT_MODE mode, [In] TD_PATTPREVIEW_MODE prvmode, [In] TD_PATTDIR_TYPE ptyp1, [In] TD_PATTPLACE_MODE mode1, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis1, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir1, [In][MarshalAs(UnmanagedType.Struct)] object nCopy1, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep1, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim1, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pCvs, [In][MarshalAs(UnmanagedType.Interface)] IPoint pCvStartPt, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSurfs, [In] TD_PATTCV_ALIGN_MODE cvAlignMode, [In] bool cvReverse, [In] bool bidim, [In] TD_PATTDIR_TYPE ptyp2, [In] TD_PATTPLACE_MODE mode2, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis2, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir2, [In][MarshalAs(UnmanagedType.Struct)] object nCopy2, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep2, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim2);

        /// <summary>
        /// Takes a face array, allowDer with pAllowanceData, radiusDer with pRadius and a
        /// TD_SM_STEPBEND_STEPS value. Next come pStepsNum and chordErr, both passed as ILength,
        /// and then constAngle. The allowance pair comes before the radius pair here, the reverse
        /// of their order in the AddSMBend group.
        /// </summary>
        [DispId(53)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMStepBend([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFaces, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] TD_SM_STEPBEND_STEPS ptype, [In][MarshalAs(UnmanagedType.Interface)] ILength pStepsNum, [In][MarshalAs(UnmanagedType.Interface)] ILength chordErr, [In] bool constAngle);

        /// <summary>
        /// AddPattern2 with pRefPtOffset, an ILength, inserted after cvReverse. bidim moves from
        /// the sixteenth argument to the seventeenth, and every later argument shifts with it, so
        /// positional AddPattern2 calls need the extra value in that spot.
        /// </summary>
        [DispId(54)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddPattern3([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFeat, [In] TD_PATT_MODE mode, [In] TD_PATTPREVIEW_MODE prvmode, [In] TD_PATTDIR_TYPE ptyp1, [In] TD_PATTPLACE_MODE mode1, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis1, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir1, [In][MarshalAs(UnmanagedType.Struct)] object nCopy1, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep1, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim1, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pCvs, [In][MarshalAs(UnmanagedType.Interface)] IPoint pCvStartPt, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSurfs, [In] TD_PATTCV_ALIGN_MODE cvAlignMode, [In] bool cvReverse, [In][MarshalAs(UnmanagedType.Interface)] ILength pRefPtOffset, [In] bool bidim, [In] TD_PATTDIR_TYPE ptyp2, [In] TD_PATTPLACE_MODE mode2, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis2, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir2, [In][MarshalAs(UnmanagedType.Struct)] object nCopy2, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep2, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim2);

        /// <summary>
        /// AddDraftNeutralCurves with pSide typed as a SafeArray of ISmartId. Its elements must now
        /// be objects that marshal as IDispatch, which the untyped pSide of the first form did not
        /// declare.
        /// </summary>
        [DispId(55)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddDraftNeutralCurves2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdges, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSide, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] ref Array pDraftAngles, [In] bool inside);

        /// <summary>
        /// Takes clicked and stop face arrays, both ISmartId, and a TD_ISM_EXTENSION_TYPE. The same
        /// pClickedFaces and pStopFaces pair opens each AddTweakFacesTransform and
        /// AddTweakOffsetFace member below.
        /// </summary>
        [DispId(56)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakFacesRemove([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In] TD_ISM_EXTENSION_TYPE ism_ext_ty);

        /// <summary>
        /// Takes five ISmartId arrays, then the extension enum: the old clicked and stop faces,
        /// pSolidSurf, then the new clicked and stop faces. The fifth array is named pStoFacesNew,
        /// which named arguments have to match.
        /// </summary>
        [DispId(57)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakFacesChange([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFacesOld, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFacesOld, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSolidSurf, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFacesNew, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStoFacesNew, [In] TD_ISM_EXTENSION_TYPE ism_ext_ty);

        /// <summary>
        /// Passes two IMatrix interfaces after the face arrays, pTransform and then pTransfBegin.
        /// They share one type, so swapping them still compiles.
        /// </summary>
        [DispId(58)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakFacesTransform([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransform, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransfBegin);

        /// <summary>
        /// Takes an edge loop of ISmartIds, an untyped pSizes array and a double extensionFactor.
        /// AddTweakSolidExtension has an identical parameter list, so only the member chosen, and
        /// with it DispId 59 or 60, tells the two calls apart.
        /// </summary>
        [DispId(59)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakSolidClosure([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdgeLoop, [In] ref Array pSizes, [In] double extensionFactor);

        /// <summary>
        /// Takes the same three parameters as AddTweakSolidClosure, laid out across several lines.
        /// Line layout has no effect on marshaling or on the vtable slot, which still follows
        /// declaration order.
        /// </summary>
        [DispId(60)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakSolidExtension(
            [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdgeLoop,
            [In] ref Array pSizes, [In] double extensionFactor);

        /// <summary>
        /// AddSMFlange3 with pProfileId inserted second, right after pEdgeId, making thirty-three
        /// required parameters. A thirty-two-argument call fails to compile, but inserting the new
        /// value third or fourth would compile, because those slots are ISmartIds too. Doing so
        /// hands the vertex or offset point to the wrong parameter.
        /// </summary>
        [DispId(61)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMFlange4(
            [In][MarshalAs(UnmanagedType.Interface)] ISmartId pEdgeId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfileId,
            [In][MarshalAs(UnmanagedType.Interface)] ISmartId pVertexSId, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pOffPtSId,
            [In][MarshalAs(UnmanagedType.Interface)] IAngle pFirstAngle, [In][MarshalAs(UnmanagedType.Interface)] IAngle pSecondAngle,
            [In][MarshalAs(UnmanagedType.Interface)] ILength pFirstDist, [In][MarshalAs(UnmanagedType.Interface)] ILength pSecondDist,
            [In] TD_SM_FLANGE_OFFSET_TYPE offType, [In] TD_SM_FLANGE_EXT_TYPE fExtType,
            [In][MarshalAs(UnmanagedType.Interface)] ILength pDepth, [In][MarshalAs(UnmanagedType.Interface)] ILength pOffset,
            [In][MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In] TD_SM_FLANGE_PLC_TYPE fPlcType,
            [In] TD_SM_FLANGE_ALIGN_TYPE bAlignType, [In] bool alignmentDer,
            [In] TD_SM_VIRTUAL_TYPE fVirtualType, [In] bool vrtIntrDer,
            [In][MarshalAs(UnmanagedType.Interface)] IAngle pBendAngle, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius,
            [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres,
            [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData,
            [In] bool fcornerRelDer, [In] bool fcorRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMFlangeCornerRelData pcornerReldata,
            [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData,
            [In] TD_SM_FLANGE_REFPLNTYPE refplnType, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pDir);

        /// <summary>
        /// Takes clicked and stop face arrays plus one ILength offsetValue. AddTweakOffsetFace2 and
        /// AddTweakOffsetFace3 append side-face, update and extension enums after it.
        /// </summary>
        [DispId(62)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakOffsetFace([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In][MarshalAs(UnmanagedType.Interface)] ILength offsetValue);

        /// <summary>
        /// Adds pScaleFactor and pCopyFlag as a by-ref double and a by-ref bool. Callers must pass
        /// variables rather than literals, for example ref scale after setting scale to 1.0.
        /// </summary>
        [DispId(63)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakFacesTransform2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransform, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransfBegin, [In] ref double pScaleFactor, [In] ref bool pCopyFlag);

        /// <summary>
        /// AddFillet2 with a trailing int useCapping. AddFillet4 retypes this parameter as
        /// TD_CAPPING_TYPE, so an enum value passed here needs a cast to int.
        /// </summary>
        [DispId(64)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFillet3([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array selected_ref, [In] ref Array selection_type, [In] ref Array radius_law, [In] ref Array collision_management, [In] ref Array G2options, [In] ref Array G2weights, [In] int useCapping);

        /// <summary>
        /// AddFilletOnSolid2 with useCapping appended as an int after Weight. Nothing in the
        /// declared type limits its range.
        /// </summary>
        [DispId(65)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnSolid3([In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool curvCont, [In] double Weight, [In] int useCapping);

        /// <summary>
        /// AddFilletOnFace2 with the same trailing int useCapping as AddFillet3 and
        /// AddFilletOnSolid3.
        /// </summary>
        [DispId(66)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnFace3([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] TD_FILLET_COLLISION coll_mngt, [In] bool curvCont, [In] double Weight, [In] int useCapping);

        /// <summary>
        /// AddFilletOnEdges2 with useCapping appended. This makes four fillet members, AddFillet3,
        /// AddFilletOnSolid3, AddFilletOnFace3 and this one, that take it as an int.
        /// </summary>
        [DispId(67)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletOnEdges3([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array edges, [In] ref Array chain, [In] ref Array rads, [In] TD_FILLET_COLLISION coll_mngt, [In] ref Array G2options, [In] ref Array G2weights, [In] int useCapping);

        /// <summary>
        /// AddFillet2's six arrays, then useCapping as a TD_CAPPING_TYPE, then sbVertices and
        /// sbEdges as ISmartId arrays, untyped sbSizes and sbDists, and an int sbDiffDistances.
        /// None of the twelve parameters has a default, so every array variable must be supplied.
        /// </summary>
        [DispId(68)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFillet4([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array selected_ref, [In] ref Array selection_type, [In] ref Array radius_law, [In] ref Array collision_management, [In] ref Array G2options, [In] ref Array G2weights, [In] TD_CAPPING_TYPE useCapping, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array sbVertices, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array sbEdges, [In] ref Array sbSizes, [In] ref Array sbDists, [In] int sbDiffDistances);

        /// <summary>
        /// AddTweakFacesTransform2 with a TD_ISM_SIDE_FACES value at the end. The parameter is
        /// named ceateSideFaces here, while AddTweakFacesTransform4 names the same enum
        /// createSideFaces, which matters only for named arguments.
        /// </summary>
        [DispId(69)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakFacesTransform3([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransform, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransfBegin, [In] ref double pScaleFactor, [In] ref bool pCopyFlag, [In] TD_ISM_SIDE_FACES ceateSideFaces);

        /// <summary>
        /// AddTweakOffsetFace with the TD_ISM_SIDE_FACES value appended, again named
        /// ceateSideFaces.
        /// </summary>
        [DispId(70)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakOffsetFace2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In][MarshalAs(UnmanagedType.Interface)] ILength offsetValue, [In] TD_ISM_SIDE_FACES ceateSideFaces);

        /// <summary>
        /// AddShapedHole2 with a required IVector pDirection inserted before createAxis. The two
        /// optional flags stay last, so a caller that relied on their defaults only adds the
        /// direction, which may be null.
        /// </summary>
        [DispId(71)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddShapedHole3([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In] TD_FEATURE_TYPE dtyp, [In] TD_HOLE_SHAPEDTYPE hstyp, [In] ref Array names, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pValue, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection, [In] bool createAxis = false, [In] bool skinOpt = false);

        /// <summary>
        /// AddSMExtrFlange2 with pFirstDist and pSecondDist replaced by one SafeArray of ILength,
        /// pDists. The list shrinks by one, so from pWidth on every positional argument moves one
        /// place left; pWidth goes from eighth to seventh.
        /// </summary>
        [DispId(72)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMExtrFlange3([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array EdgeIds, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfileId, [In] ref Array transData, [In] TD_SM_EXTFLANGE_EDGE_TYPE edgetyp, [In] TD_SM_EXTFLANGE_PLC_TYPE extrfPlcType, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pDists, [In][MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In] bool miterGapDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pMitterGap, [In] bool miterOn, [In] bool fxdProfOrntOn, [In] TD_SM_EXTFLANGE_ALIGN_TYPE bAlignType, [In] bool alignmentDer, [In] bool radiusDer, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] bool rollThresDer, [In][MarshalAs(UnmanagedType.Interface)] ILength rollThres, [In] bool bendRelDer, [In] bool bendRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData, [In] bool cornerRelDer, [In] bool corRelEnable, [In][MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata, [In] bool allowDer, [In][MarshalAs(UnmanagedType.Interface)] SMAllowData pAllowanceData);

        /// <summary>
        /// AddTweakSolidClosure plus an ILength extensionDistance, a TD_ISM_CLOSURE_SELECTIONTYPE,
        /// the extension enum and creatnewfaces. extensionFactor stays a double while
        /// extensionDistance is an ILength, so the two are not interchangeable in a call.
        /// </summary>
        [DispId(73)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakSolidClosure2([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdgeLoop, [In] ref Array pSizes, [In] double extensionFactor, [In][MarshalAs(UnmanagedType.Interface)] ILength extensionDistance, [In] TD_ISM_CLOSURE_SELECTIONTYPE selType, [In] TD_ISM_EXTENSION_TYPE ism_ext_ty, [In] bool creatnewfaces);

        /// <summary>
        /// Takes two face-and-point pairs and a radius. coll_mngt is an int here rather than the
        /// TD_FILLET_COLLISION used by the other fillet members, so an enum value has to be cast to
        /// int first. bIsG2 and dG2Weight come last.
        /// </summary>
        [DispId(74)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddFilletFaceFace([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace1, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt1, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace2, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt2, [In][MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] int coll_mngt, [In] bool bIsG2, [In] double dG2Weight);

        /// <summary>
        /// AddTweakFacesTransform3's parameters with a TD_ISM_UPDATE_USES and a
        /// TD_ISM_EXTENSION_TYPE appended in that order.
        /// </summary>
        [DispId(75)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakFacesTransform4([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransform, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pTransfBegin, [In] ref double pScaleFactor, [In] ref bool pCopyFlag, [In] TD_ISM_SIDE_FACES createSideFaces, [In] TD_ISM_UPDATE_USES updateUse, [In] TD_ISM_EXTENSION_TYPE ism_ext_ty);

        /// <summary>
        /// AddTweakOffsetFace2 with the same two trailing enums as AddTweakFacesTransform4, in the
        /// same order.
        /// </summary>
        [DispId(76)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddTweakOffsetFace3([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pClickedFaces, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces, [In][MarshalAs(UnmanagedType.Interface)] ILength offsetValue, [In] TD_ISM_SIDE_FACES createSideFaces, [In] TD_ISM_UPDATE_USES updateUse, [In] TD_ISM_EXTENSION_TYPE ism_ext_ty);

        /// <summary>
        /// AddProtrusion with two optional lengths, pHeight2 and pOffset, inserted after pHeight. A
        /// positional AddProtrusion call with six or more arguments no longer lines up, because its
        /// sixth argument, the bool middle, lands on pHeight2 and fails to compile. Named arguments
        /// carry over unchanged.
        /// </summary>
        [DispId(77)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddProtrusion2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraftAngle, [In] TD_FEATURE_TYPE ptyp, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight = null, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight2 = null, [In][MarshalAs(UnmanagedType.Interface)] ILength pOffset = null, [In] bool middle = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null);

        /// <summary>
        /// AddSlot2 with the same pHeight2 and pOffset insertion as AddProtrusion2. invertCut and
        /// skinOpt remain the last two optional flags.
        /// </summary>
        [DispId(78)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSlot3([In][MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAngle pDraftAngle, [In] TD_FEATURE_TYPE styp, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight = null, [In][MarshalAs(UnmanagedType.Interface)] ILength pHeight2 = null, [In][MarshalAs(UnmanagedType.Interface)] ILength pOffset = null, [In] bool middle = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool invertCut = false, [In] bool skinOpt = false);

        /// <summary>
        /// Takes a profile and a SafeArray of curve ISmartIds, then four optional parameters.
        /// eMotionMode defaults to BDS_MOTION_CONSTANT, pDirection to null and both flags to false.
        /// The curve array is a ref parameter, which C# does not allow to be optional, so it stays
        /// among the required ones.
        /// </summary>
        [DispId(79)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddLipProtrusion([In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pCrvs, [In] BDS_ADVISED_MOTION eMotionMode = BDS_ADVISED_MOTION.BDS_MOTION_CONSTANT, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool bInvert = false, [In] bool bClose = false);

        /// <summary>
        /// Takes the same parameters and defaults as AddLipProtrusion, and unlike the other slot
        /// members has no invertCut or skinOpt.
        /// </summary>
        [DispId(80)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddLipSlot([In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pCrvs, [In] BDS_ADVISED_MOTION eMotionMode = BDS_ADVISED_MOTION.BDS_MOTION_CONSTANT, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool bInvert = false, [In] bool bClose = false);

        /// <summary>
        /// Takes a TD_HOLE_STDTYPE, the BSTR stype and sDesignation strings that AddThread also
        /// uses, and depth and screw-depth lengths. hand is the first optional parameter and
        /// defaults to TD_HAND_TYPE.TD_RIGHT. The remaining optional parameters follow AddHole2's
        /// tail, from bothdirection to skinOpt.
        /// </summary>
        [DispId(81)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddStandardHole([In][MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In] TD_FEATURE_TYPE dtyp, [In] TD_HOLE_STDTYPE htyp, [In][MarshalAs(UnmanagedType.BStr)] string stype, [In][MarshalAs(UnmanagedType.BStr)] string sDesignation, [In][MarshalAs(UnmanagedType.Interface)] ILength pDepth, [In][MarshalAs(UnmanagedType.Interface)] ILength pScrewDepth, [In] TD_HAND_TYPE hand = TD_HAND_TYPE.TD_RIGHT, [In] bool bothdirection = false, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection = null, [In] bool createAxis = false, [In] bool skinOpt = false);

        /// <summary>
        /// AddRotSlot with skinOpt appended after invertCut, defaulting to false.
        /// </summary>
        [DispId(82)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddRotSlot2([In][MarshalAs(UnmanagedType.Interface)] ISmartId pProfile, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis, [In][MarshalAs(UnmanagedType.Interface)] IAngle pAng, [In] bool middle = false, [In] bool thin = false, [In] bool thinmiddle = false, [In][MarshalAs(UnmanagedType.Interface)] ILength pThickness = null, [In] bool invertCut = false, [In] bool skinOpt = false);

        /// <summary>
        /// Takes profile and spine arrays, a BDS_ADVISED_MOTION and a direction. Then come the
        /// point array, Close, thin, an untyped thinmiddle array and ILength pThickvals, ahead of
        /// the optional invertCut and skinOpt. Unlike AddLipSlot, eMotionMode and pDirection have
        /// no defaults, because the by-ref arrays after them cannot be optional.
        /// </summary>
        [DispId(83)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddGenSlot([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pProfs, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSpines, [In] BDS_ADVISED_MOTION eMotionMode, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pPts, [In] bool Close, [In] bool thin, [In] ref Array thinmiddle, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pThickvals, [In] bool invertCut = false, [In] bool skinOpt = false);

        /// <summary>
        /// Takes AddGenSlot's required parameters in the same order, without the two optional
        /// flags.
        /// </summary>
        [DispId(84)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddGenProt([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pProfs, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSpines, [In] BDS_ADVISED_MOTION eMotionMode, [In][MarshalAs(UnmanagedType.Interface)] IVector pDirection, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pPts, [In] bool Close, [In] bool thin, [In] ref Array thinmiddle, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array pThickvals);

        /// <summary>
        /// Takes one vertex ISmartId and two untyped by-ref arrays. As the last member it holds
        /// DispId 85 and the highest vtable slot, so a member added after it would take DispId 86
        /// and the next slot.
        /// </summary>
        [DispId(85)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        TDHEvent AddSMRipVertex([In][MarshalAs(UnmanagedType.Interface)] ISmartId pVertex, [In] ref Array pSMVRRipBendData, [In] ref Array pSMVRRipEdgeData);
    }
}
