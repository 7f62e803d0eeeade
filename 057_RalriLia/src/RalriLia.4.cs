/*
 * Declares managed views of dual COM interfaces so that .NET code can call methods on native
 * objects and receive points, matrices, lengths, angles, strings and arrays back from them. Every
 * interface is imported rather than implemented. The runtime supplies each method body and
 * forwards each call either through a vtable slot or by its dispatch ID. ITDDimension and
 * ITDDwgView extend ITDEntity, which in turn extends IObject, and ITDEntityManager takes ITDEntity
 * arguments. Casting a native object to one of these interfaces queries it for that interface's
 * Guid, so one object can be reached through several of them.
 */
namespace RalriLia
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;


    /// <summary>
    /// FDual together with FDispatchable lets callers bind early through vtable slots or late
    /// through IDispatch using the DispId values below. The Guid is the interface ID that the
    /// runtime asks for when a COM object is cast to this type.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("B88416DF-3DAE-4D0E-BE37-C9ACCDD8496D")]
    [ComImport]
    public interface ITDDimRadius
    {
        /// <summary>
        /// Returns three interface pointers through out parameters. PreserveSig is not set, so a
        /// failing HRESULT from the native side is raised as an exception instead of being
        /// returned.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(1)]
        void GetRadiusData([Out, MarshalAs(UnmanagedType.Interface)] out ISmartId pRef1, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [Out, MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);
        /// <summary>
        /// Takes the same three values in the same order as GetRadiusData, so the values read by
        /// that call can be written back. pRefSys is a C# optional parameter, and leaving it out
        /// sends a null interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(2)]
        void SetRadiusData([In, MarshalAs(UnmanagedType.Interface)] ISmartId pRef1, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [In, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);
        /// <summary>
        /// Returns six separate interface pointers: a center point, a length object, two angle
        /// objects, a position and a reference system.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetRadiusDataUnrel([Out, MarshalAs(UnmanagedType.Interface)] out IPoint pCenter, [MarshalAs(UnmanagedType.Interface), Out] out ILength dRadius, [MarshalAs(UnmanagedType.Interface), Out] out IAngle pFstAng, [MarshalAs(UnmanagedType.Interface), Out] out IAngle pSndAng, [Out, MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        /// <summary>
        /// Takes the six values in exactly the order GetRadiusDataUnrel returns them, so a caller
        /// can read them, change one and write them back. Only the trailing pRefSys may be left
        /// out, and it then defaults to null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(4)]
        void SetRadiusDataUnrel([MarshalAs(UnmanagedType.Interface), In] IPoint pCenter, [In, MarshalAs(UnmanagedType.Interface)] ILength dRadius, [MarshalAs(UnmanagedType.Interface), In] IAngle pFstAng, [In, MarshalAs(UnmanagedType.Interface)] IAngle pSndAng, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);
    }

    /// <summary>
    /// DispIds start again at 1 here because dispatch IDs are scoped to each interface.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("75B0B23C-8316-4E6A-938C-27C2F253F10E")]
    [ComImport]
    public interface ITDDimSRoughness
    {
        /// <summary>
        /// eTyp comes back as the enum value and pText as a BSTR converted to a managed string.
        /// pPts is a SAFEARRAY of IDispatch pointers declared with IPoint as its subtype, so the
        /// caller casts each element to IPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(1)]
        void GetSRoughnessData(out TD_SROUGHNESS_TYPE eTyp, [Out, MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint)), Out] out Array pPts, [Out, MarshalAs(UnmanagedType.Interface)] out IPoint pTextOri, [Out, MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);
        /// <summary>
        /// The array is passed by reference but marked In only. Its elements must be
        /// IDispatch-compatible objects that match the declared IPoint subtype.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(2)]
        void SetSRoughnessPosition([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pMidPts);
    }

    /// <summary>
    /// Reads and writes one object through four values plus three reference lines that are each
    /// queried separately by index-specific getters.
    /// </summary>
    [ComImport]
    [Guid("EF722F04-FEAF-41C1-A805-8730D3CFE092")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ITDDimWeldSymbol
    {
        /// <summary>
        /// Takes the same four values in the same order that GetData fills them, so a GetData
        /// result can be passed straight back after one value is changed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(1)]
        void SetData([MarshalAs(UnmanagedType.Interface), In] IPoint pPtOfInterest, [In, MarshalAs(UnmanagedType.BStr)] string pDescription, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [In, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(2)]
        void GetData([Out, MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.BStr), Out] out string pDescription, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        /// <summary>
        /// Returns a single BSTR as a managed string.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetStandard([Out, MarshalAs(UnmanagedType.BStr)] out string std);
        /// <summary>
        /// Fills 32 out parameters positionally, so their order must match the native signature
        /// exactly. After five flags/ints and the note, each value with an _up suffix has a _dw
        /// partner: four string pairs, then numeric pairs, ending with N_up and N_dw as ints.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetFirstRefLine(out int dashLinePosition, out bool insite, out bool allaround, out bool refnote, out bool staggered, [Out, MarshalAs(UnmanagedType.BStr)] out string note, [MarshalAs(UnmanagedType.BStr), Out] out string weld_up, [MarshalAs(UnmanagedType.BStr), Out] out string weld_dw, [Out, MarshalAs(UnmanagedType.BStr)] out string contour_up, [MarshalAs(UnmanagedType.BStr), Out] out string contour_dw, [MarshalAs(UnmanagedType.BStr), Out] out string suppl_up, [Out, MarshalAs(UnmanagedType.BStr)] out string suppl_dw, [MarshalAs(UnmanagedType.BStr), Out] out string finish_up, [MarshalAs(UnmanagedType.BStr), Out] out string finish_dw, out double a_up, out double z_E_up, out double z2_up, out double a_dw, out double z_E_dw, out double z2_dw, out double R_up, out double Ang_up, out double R_dw, out double Ang_dw, out double s_c_d_up, out double L_up, out double e_P_up, out int N_up, out double s_c_d_dw, out double L_dw, out double e_P_dw, out int N_dw);
        /// <summary>
        /// Has the identical 32-parameter list of GetFirstRefLine, and only the dispatch ID
        /// differs. Code that unpacks one reference line therefore works unchanged for the second.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(5)]
        void GetSecondRefLine(out int dashLinePosition, out bool insite, out bool allaround, out bool refnote, out bool staggered, [Out, MarshalAs(UnmanagedType.BStr)] out string note, [MarshalAs(UnmanagedType.BStr), Out] out string weld_up, [MarshalAs(UnmanagedType.BStr), Out] out string weld_dw, [MarshalAs(UnmanagedType.BStr), Out] out string contour_up, [MarshalAs(UnmanagedType.BStr), Out] out string contour_dw, [Out, MarshalAs(UnmanagedType.BStr)] out string suppl_up, [Out, MarshalAs(UnmanagedType.BStr)] out string suppl_dw, [MarshalAs(UnmanagedType.BStr), Out] out string finish_up, [Out, MarshalAs(UnmanagedType.BStr)] out string finish_dw, out double a_up, out double z_E_up, out double z2_up, out double a_dw, out double z_E_dw, out double z2_dw, out double R_up, out double Ang_up, out double R_dw, out double Ang_dw, out double s_c_d_up, out double L_up, out double e_P_up, out int N_up, out double s_c_d_dw, out double L_dw, out double e_P_dw, out int N_dw);
        /// <summary>
        /// Third reference-line getter with the same parameter list. The differing order of In/Out
        /// and MarshalAs inside the attribute lists has no effect on marshaling.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetThirdRefLine(out int dashLinePosition, out bool insite, out bool allaround, out bool refnote, out bool staggered, [MarshalAs(UnmanagedType.BStr), Out] out string note, [MarshalAs(UnmanagedType.BStr), Out] out string weld_up, [Out, MarshalAs(UnmanagedType.BStr)] out string weld_dw, [MarshalAs(UnmanagedType.BStr), Out] out string contour_up, [MarshalAs(UnmanagedType.BStr), Out] out string contour_dw, [Out, MarshalAs(UnmanagedType.BStr)] out string suppl_up, [Out, MarshalAs(UnmanagedType.BStr)] out string suppl_dw, [Out, MarshalAs(UnmanagedType.BStr)] out string finish_up, [Out, MarshalAs(UnmanagedType.BStr)] out string finish_dw, out double a_up, out double z_E_up, out double z2_up, out double a_dw, out double z_E_dw, out double z2_dw, out double R_up, out double Ang_up, out double R_dw, out double Ang_dw, out double s_c_d_up, out double L_up, out double e_P_up, out int N_up, out double s_c_d_dw, out double L_dw, out double e_P_dw, out int N_dw);
        /// <summary>
        /// Returns two flags for the first reference line. These are separate calls from the full
        /// reference-line getters, so a caller needing both makes two round trips.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetFirstRefLineGB(out bool threeSided, out bool emptyFlag);
        /// <summary>
        /// Same two flags for the second reference line, under DispId 8.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetSecondRefLineGB(out bool threeSided, out bool emptyFlag);
        /// <summary>
        /// Same two flags for the third reference line, under DispId 9.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetThirdRefLineGB(out bool threeSided, out bool emptyFlag);
    }

    /// <summary>
    /// Members inherited from ITDEntity are redeclared with new because .NET interface inheritance
    /// does not place base members in a COM vtable. The redeclared members must stay first and in
    /// the base order, or early-bound calls would reach the wrong slot.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("D344207D-C991-11D3-BDD6-00500400405B")]
    [ComImport]
    public interface ITDDimension : ITDEntity
    {
        /// <summary>
        /// Uses the same DispId 3 as ITDEntity.Clone, so late-bound and early-bound calls reach the
        /// same native method. It takes the target Document and returns an IObject.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        new IObject Clone([MarshalAs(UnmanagedType.Interface), In] Document pDoc);
        /// <summary>
        /// SpecialName with the get_ prefix marks this as a property getter. trick defaults to 0 so
        /// callers may omit it, and the result is handed back as a plain IDispatch object.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName]
        new object get_SmartId([In] int trick = 0);
        /// <summary>
        /// DispIds 12, 13, 14 and 24 on this and the next three members repeat the base
        /// declarations one for one.
        /// </summary>
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new void Update();
        /// <summary>
        /// motion is passed in as an IMatrix interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        new void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(14)]
        new void Draw();
        /// <summary>
        /// Last redeclared base member. Members below it occupy the slots that follow.
        /// </summary>
        [DispId(24), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new bool isDeleted();
        /// <summary>
        /// First member that is not in ITDEntity. New members belong after the existing ones so
        /// that the earlier slots keep their positions.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(40)]
        bool IsDriving();
        /// <summary>
        /// Takes no arguments and returns nothing, so its effect is only observable through other
        /// calls.
        /// </summary>
        [DispId(46), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Regenerate();
        /// <summary>
        /// FHidden hides this method from type-library browsers but leaves it callable. numdata is
        /// passed by reference as input, and val returns a separate array.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(47), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetData([In] ref Array numdata, out Array val);
    }

    /// <summary>
    /// Follows the same pattern as ITDDimension: the ITDEntity members are redeclared first, in
    /// base order, with the same dispatch IDs.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("D344207F-C991-11D3-BDD6-00500400405B")]
    [ComImport]
    public interface ITDDwgView : ITDEntity
    {
        /// <summary>
        /// Matches ITDEntity.Clone's slot position and DispId 3.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        new IObject Clone([MarshalAs(UnmanagedType.Interface), In] Document pDoc);
        [DispId(5)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        new object get_SmartId([In] int trick = 0);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new void Update();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        new void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new void Draw();
        [DispId(24), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new bool isDeleted();
        /// <summary>
        /// newVal is marshaled as a VARIANT, so any object convertible to a VARIANT can be passed.
        /// DispId 47 is used by AddUnRelatedEntities, not by this method.
        /// </summary>
        [DispId(45), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AddRelatedEntities([MarshalAs(UnmanagedType.Struct), In] object newVal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(47)]
        void AddUnRelatedEntities([MarshalAs(UnmanagedType.Struct), In] object newVal);
        /// <summary>
        /// pEnt is also passed as a VARIANT rather than as a typed interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(51)]
        void ExtractEntity([MarshalAs(UnmanagedType.Struct), In] object pEnt);
        /// <summary>
        /// Takes a point and returns a new interface pointer. get_PointFromModel below takes its
        /// argument in the opposite role.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(52), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        IPoint get_PointOnModel([MarshalAs(UnmanagedType.Interface), In] IPoint pPt);
        /// <summary>
        /// Counterpart of get_PointOnModel, with pPtModel as input.
        /// </summary>
        [DispId(53), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IPoint get_PointFromModel([MarshalAs(UnmanagedType.Interface), In] IPoint pPtModel);
        /// <summary>
        /// Open and Close are plain calls with no managed state between them, so pairing them is
        /// left to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(54)]
        void Open();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(55)]
        void Close();
        /// <summary>
        /// Takes and returns an IPoint like get_PointOnModel, but is an ordinary method rather than
        /// a property getter.
        /// </summary>
        [DispId(56), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IPoint SelectPointOnModel([MarshalAs(UnmanagedType.Interface), In] IPoint pPt);
        /// <summary>
        /// The five out values line up with SetMultiInterruptedHeader's first five parameters. The
        /// returned TDParVers corresponds to that method's last parameter, pDir.
        /// </summary>
        [DispId(58), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDParVers GetMultiInterruptedHeader(out int pTypePortion, out double pGap, out int pPortionStyle, out double pIrrLen, out double pIrrAmp);
        /// <summary>
        /// Takes the values in the order GetMultiInterruptedHeader yields them, with pDir last.
        /// </summary>
        [DispId(59), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetMultiInterruptedHeader([In] int iTypePortion, [In] double dGap, [In] int iPortionStyle, [In] double dIrrLen, [In] double dIrrAmp, [MarshalAs(UnmanagedType.Interface), In] TDParVers pDir);
        /// <summary>
        /// iIndex selects the bound. pPoints is a by-reference SAFEARRAY of IPoint-subtyped
        /// IDispatch pointers. bRemInside has no counterpart in GetIthBreakBound.
        /// </summary>
        [DispId(60), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetIthBreakBound([In] int iIndex, [MarshalAs(UnmanagedType.Interface), In] TDParPt pPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint)), In] ref Array pPoints, [In] int iDirType, [In] bool bRemInside);
        /// <summary>
        /// Returns a bool together with the point, the array and the direction type for the given
        /// index. The outs mirror SetIthBreakBound's parameters, apart from bRemInside.
        /// </summary>
        [DispId(61), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetIthBreakBound([In] int iIndex, [Out, MarshalAs(UnmanagedType.Interface)] out TDParPt pPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint)), Out] out Array pPoints, out int pDirType);
    }

    /// <summary>
    /// Base interface for ITDDimension and ITDDwgView. It redeclares its own IObject members with
    /// new so that they occupy vtable slots in this order.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("00BA8301-B916-11D3-BDCF-00500400405B")]
    public interface ITDEntity : IObject
    {
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        new IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        /// <summary>
        /// Same getter shape as in the derived interfaces: trick is optional and defaults to 0.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        new object get_SmartId([In] int trick = 0);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new void Update();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        new void SetMove([MarshalAs(UnmanagedType.Interface), In] IMatrix motion);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(14)]
        new void Draw();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(24)]
        new bool isDeleted();
    }
    /// <summary>
    /// Does not extend IObject or ITDEntity, and its DispIds begin at 2.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("063048D5-C6D4-455A-B71C-6784EB4EB295")]
    public interface ITDEntityManager
    {
        /// <summary>
        /// Takes one entity and returns four arrays through out parameters. None of them carries a
        /// MarshalAs attribute, so default array marshaling applies.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ExplodedData([In, MarshalAs(UnmanagedType.Interface)] ITDEntity pEnt, out Array pPt, out Array pPtPolyline, out Array pDefPolyline, out Array pPtMultiline);
        /// <summary>
        /// Returns a SAFEARRAY of IDispatch pointers declared as ITDGeomEntity for the given
        /// entity.
        /// </summary>
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ITDGeomEntity))]
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        Array get_RelatedGeometry([In, MarshalAs(UnmanagedType.Interface)] ITDEntity pEnt);
        /// <summary>
        /// The two filter enums and the two VARIANT arguments select entities, and the result comes
        /// back as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4), SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_LayerEntities([In] TD_LAYER_ENTITY_FILTER layerFilter, [In] TD_LAYER_INSIDE_CONTAINER_FILTER layerInsideFilter, [In, MarshalAs(UnmanagedType.Struct)] object entTypesToDiscard, [MarshalAs(UnmanagedType.Struct), In] object inLayers);
        /// <summary>
        /// Takes the same four arguments as get_LayerEntities in the same order, so one set of
        /// filter values can be passed to both.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_LayerEntitiesCount([In] TD_LAYER_ENTITY_FILTER layerFilter, [In] TD_LAYER_INSIDE_CONTAINER_FILTER layerInsideFilter, [In, MarshalAs(UnmanagedType.Struct)] object entTypesToDiscard, [MarshalAs(UnmanagedType.Struct), In] object inLayers);
    }
}
