/*
 * Declares COM interop interfaces through which managed code reads and writes the settings, helper
 * operations and warnings of a COM server whose members refer to planes, points, curves, surfaces
 * and solids. Every body is supplied by the runtime, which forwards each call to the COM object
 * behind a runtime callable wrapper. Data interfaces pair getters and setters over enums, doubles,
 * ints and SAFEARRAYs; arrays of object references are marshaled as SAFEARRAYs of IDispatch
 * elements. Helper interfaces add operations such as adding or removing group entries and querying
 * offered values, and three warnings interfaces extend IWarningsData with a location, a VARIANT
 * payload and a typed warning kind. Member order and DispId values must match the server's
 * definitions, because early-bound calls use vtable slots in declaration order and late-bound
 * calls use the DispIds.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// The value 0x1040 sets the TypeLibTypeFlags FDual and FDispatchable bits, so the interface
    /// can be called through its vtable or through IDispatch. ComImport with this Guid means no
    /// managed class implements it; casting a wrapper to it runs QueryInterface on the COM object.
    /// </summary>
    [ComImport, Guid("B7FD8C2E-4B17-4C36-978C-084AE14EE8AF"), TypeLibType((short) 0x1040)]
    public interface IGMSmoothingPointGroupData
    {
        /// <summary>
        /// A property with a plain getter and setter, because the enum travels by value in both
        /// directions.
        /// </summary>
        [DispId(1)]
        GM_SMOOTHING_OPTION Option
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [param: In]
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }

        /// <summary>
        /// From is declared as an explicit get_/set_ pair marked SpecialName, not as a property,
        /// because its setter takes the array by ref and a C# property setter cannot. Both methods
        /// share DispId 2, so late-bound callers still see one property.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        Array get_From();
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_From([In] ref Array pVal);

        /// <summary>
        /// To follows the same by-ref pattern as From under DispId 3, so a caller writing both
        /// ranges makes two separate calls.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        Array get_To();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void set_To([In] ref Array pVal);

        /// <summary>
        /// Only a getter is declared, so the LocalData reference cannot be replaced through this
        /// interface. The result comes back as an interface pointer wrapped for managed use.
        /// </summary>
        [DispId(4)]
        IGMLocalData LocalData
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }

    [ComImport, Guid("56715064-4CA0-4CA8-8D64-78CA762A56BD"), TypeLibType((short) 0x1040)]
    public interface IGMSymmetryData
    {
        /// <summary>
        /// Each element crosses as an IDispatch pointer and comes out as an object that can be cast
        /// to IPlane. The setter takes the array by ref, which is why this is a method pair rather
        /// than a property.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPlane))]
        Array get_SymmetryPlanes();
        [DispId(1), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_SymmetryPlanes([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPlane))] ref Array pVal);
    }

    [Guid("2BCF4676-4790-41C8-9108-472EDBC11D9C"), ComImport, TypeLibType((short) 0x1040)]
    public interface IGMTensionHelper
    {
        /// <summary>
        /// The curve list is a SAFEARRAY of IDispatch elements typed as ISmartId. The setter below
        /// uses the same element marshaling so the array round-trips unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_Curves();
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_Curves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);

        /// <summary>
        /// The two zone arrays move together: GetZones fills both out arrays in one call and
        /// PutZones writes both in one call. These are ordinary methods under separate DispIds 3
        /// and 4, not a property pair, so a change means reading both, editing, then putting both
        /// back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void GetZones(out Array zonetype, out Array zonestend);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void PutZones([In] ref Array zonetype, [In] ref Array zonestend);

        /// <summary>
        /// No element type is declared for this array, so the caller must inspect what the server
        /// puts in it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5), SpecialName]
        Array get_TensionObj();
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_TensionObj([In] ref Array pVal);
        /// <summary>
        /// The start and end conditions are raw ints with no enum, so the valid values are set by
        /// the server alone. PutBoundaryContinuityConditions takes the same pair back by value.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetBoundaryContinuityConditions(out int ContAtStart, out int ContAtEnd);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void PutBoundaryContinuityConditions([In] int ContAtStart, [In] int ContAtEnd);

        /// <summary>
        /// Options sits at DispId 13; the gap after 7 is harmless because late binding looks
        /// members up by id, not by position.
        /// </summary>
        [DispId(13), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        Array get_Options();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        void set_Options([In] ref Array Options);
    }

    [Guid("A3DD66C9-3793-11D7-806B-0050BAEEF105"), ComImport, TypeLibType((short) 0x1040)]
    public interface IGMToBeModifiedData
    {
        /// <summary>
        /// Each category here can be written two ways. The property setter passes the SAFEARRAY by
        /// value under DispIds 1 to 5, while the SetX methods under DispIds 6 to 10 pass it by ref.
        /// </summary>
        [DispId(1)]
        Array Solids
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [param: In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }

        [DispId(2)]
        Array Surfaces
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [param: In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }

        [DispId(3)]
        Array Curves
        {
            [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [param: In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }

        [DispId(4)]
        Array Points
        {
            [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [param: In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
            set;
        }

        /// <summary>
        /// TypeLibFunc(0x40) is the FHidden flag: Grids is hidden from type browsers but stays
        /// callable like the other properties.
        /// </summary>
        [DispId(5)]
        Array Grids
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40), DispId(5)]
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [param: In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            [DispId(5), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }

        /// <summary>
        /// By-ref counterparts of the property setters. They carry their own DispIds, so late-bound
        /// callers reach them under names distinct from the properties.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetSolids([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetSurfaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetPoints([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        /// <summary>
        /// SetGrids carries the same FHidden flag as the Grids property.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(0x40)]
        void SetGrids([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
    }

    [TypeLibType((short) 0x1040), Guid("A3DD66CA-3793-11D7-806B-0050BAEEF105"), ComImport]
    public interface IGMToleranceData
    {
        /// <summary>
        /// Three independent doubles. No range is checked on the managed side, so any double,
        /// including NaN or a negative value, reaches the server unchanged.
        /// </summary>
        [DispId(1)]
        double TolerancePosition
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [param: In]
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }

        [DispId(2)]
        double ToleranceTangency
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [param: In]
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }

        [DispId(3)]
        double ToleranceCurvature
        {
            [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [param: In]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
            set;
        }
    }

    [Guid("0C353D5C-B71C-4103-A409-36A4EADB322B"), TypeLibType((short) 0x1040), ComImport]
    public interface IGMTwistData
    {
        /// <summary>
        /// A parameterized property: the bool is the index argument of DispId 3. C# cannot declare
        /// a named property with an argument, so both accessors are methods, and the getter and
        /// setter must get the same onFirst value to address the same entry.
        /// </summary>
        [SpecialName, DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        GMBENDTWIST_CONTINUITY get_Continuity([In] bool onFirst);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3), SpecialName]
        void set_Continuity([In] bool onFirst, [In] GMBENDTWIST_CONTINUITY pVal);
    }

    [ComImport, TypeLibType((short) 0x1040), Guid("A9CE79C0-FB3A-11D7-8140-0050BAEEF105")]
    public interface IGMTwistHelper
    {
        /// <summary>
        /// Both queries take the same onFirst flag and hand back one enum value in defaultOption
        /// plus an array whose element type is not declared here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void PossibleStatus([In] bool onFirst, out GMBENDTWIST_STATUS defaultOption, out Array pVal);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void PossibleContinuity([In] bool onFirst, out GMBENDTWIST_CONTINUITY defaultOption, out Array pVal);
    }

    /// <summary>
    /// Location, MoreInfo and WarningType use DispIds 1, 2 and 10, the same layout as the other two
    /// warnings interfaces in this namespace. Only the enum type of WarningType differs.
    /// </summary>
    [TypeLibType((short) 0x1040), ComImport, Guid("698D0CF0-FD98-11D7-8141-0050BAEEF105")]
    public interface IGMTwistWarningsData : IWarningsData
    {
        [DispId(1)]
        IPoint Location
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// MarshalAs Struct makes the payload a VARIANT, so the managed value can be of any type,
        /// or null when the VARIANT is empty.
        /// </summary>
        [DispId(2)]
        object MoreInfo
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
        }

        [DispId(10)]
        GMTWIST_WARNING WarningType
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
            get;
        }
    }

    [Guid("BCA6E527-C75C-4114-88C2-554804CB4B67"), TypeLibType((short) 0x1040), ComImport]
    public interface IGMTwoDTensionData
    {
        /// <summary>
        /// The group list is a SAFEARRAY of IDispatch elements typed as IGMTwoDTensionGroupData.
        /// Groups can also be added and removed one at a time through IGMTwoDTensionHelper.
        /// </summary>
        [DispId(1), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMTwoDTensionGroupData))]
        Array get_GMTwoDTensionGroupData();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1), SpecialName]
        void set_GMTwoDTensionGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMTwoDTensionGroupData))] ref Array pVal);

        /// <summary>
        /// The getter hands back two arrays, one through optionsInt and one as the return value.
        /// The setter takes the pair as optionsInt and optionsDbl, both by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(2)]
        Array get_Options(out Array optionsInt);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2), SpecialName]
        void set_Options([In] ref Array optionsInt, [In] ref Array optionsDbl);
    }

    [TypeLibType((short) 0x1040), ComImport, Guid("037F0A6A-62CA-4F74-97D6-9BD93E1CA58C")]
    public interface IGMTwoDTensionGroupData
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_ControlCurves();
        [SpecialName, DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_ControlCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);

        /// <summary>
        /// Same shape as get_Options: zonetype arrives through the out parameter and the other
        /// array is the return value. set_Zones takes both back in one call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2), SpecialName]
        Array get_Zones(out Array zonetype);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2), SpecialName]
        void set_Zones([In] ref Array zonetype, [In] ref Array zonestend);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3), SpecialName]
        Array get_TensionObj();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(3)]
        void set_TensionObj([In] ref Array pVal);

        /// <summary>
        /// Roundness is a plain double, and ControlPointNumber below is a plain int. Both are
        /// passed by value, so ordinary property syntax works.
        /// </summary>
        [DispId(4)]
        double Roundness
        {
            [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [param: In]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
            set;
        }

        [DispId(5)]
        int ControlPointNumber
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
            get;
            [param: In]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
            set;
        }
    }

    [ComImport, Guid("774A947D-F06F-4AEF-A2F2-EB2C3D4234BB"), TypeLibType((short) 0x1040)]
    public interface IGMTwoDTensionHelper
    {
        /// <summary>
        /// A single call hands back both the new group object and its index. The group can be
        /// filled through the returned reference without looking it up again.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AddGroupData(out int index, [MarshalAs(UnmanagedType.Interface)] out IGMTwoDTensionGroupData pVal);
        /// <summary>
        /// RemoveGroupData takes an index of the same int kind that AddGroupData returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void RemoveGroupData([In] int index);
    }

    [Guid("D728D00F-93A4-494C-94E3-9811DAED226F"), TypeLibType((short) 0x1040), ComImport]
    public interface IGMTwoDTensionWarningsData : IWarningsData
    {
        [DispId(1)]
        IPoint Location
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(2)]
        object MoreInfo
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
        }

        /// <summary>
        /// GMTWODTENSION_WARNING is a separate enum type, so this value cannot be compared directly
        /// with WarningType from the other warnings interfaces without a cast.
        /// </summary>
        [DispId(10)]
        GMTWODTENSION_WARNING WarningType
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
            get;
        }
    }

    [ComImport, TypeLibType((short) 0x1040), Guid("A3DD66DC-3793-11D7-806B-0050BAEEF105")]
    public interface IGMWarningsData : IWarningsData
    {
        /// <summary>
        /// The point comes back as an interface pointer wrapped for managed use, the same as in the
        /// other warnings interfaces.
        /// </summary>
        [DispId(1)]
        IPoint Location
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(2)]
        object MoreInfo
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
        }

        /// <summary>
        /// This interface's warning kind uses TD_GM_WARNING. The Location and MoreInfo layout above
        /// it matches the twist and two-D tension variants.
        /// </summary>
        [DispId(10)]
        TD_GM_WARNING WarningType
        {
            [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
    }
}
