/*
 * Declares COM interop interfaces that describe the input data for matching, preserving, smoothing
 * and shape-control operations, plus a modifier interface with one method per operation. Each
 * interface is bound to its unmanaged counterpart by the Guid on it. Most of the data is passed as
 * SAFEARRAYs of IDispatch pointers typed as ISmartId. IGMPreservingData and IGMSmoothingData hold
 * arrays of group-data objects, and IGMModifier methods take a helper object and return an
 * ISmartId array. Because these are ComImport interfaces, the runtime maps members to vtable slots
 * in declaration order, so members must not be reordered, inserted or removed.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia {

    /// <summary>
    /// Data required to create a GMMatchingPointGroup
    /// </summary>
    [Guid("A3DD66D8-3793-11D7-806B-0050BAEEF105")]
    [ComImport, TypeLibType((short)0x1040), ]
    public interface IGMMatchingPointGroupData {
        /// <summary>
        /// The getter and the setter share DispId 1, which is how IDispatch pairs a property get
        /// with its put; late-bound callers resolve the property by this id, not by its name.
        /// </summary>
        [DispId(1)]
        GM_MATCHING_OPTION Option {
            // InternalCall has no managed body here; the runtime forwards the call through the COM
            // interface pointer.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [param: In]
            set;
        }

        /// <summary>
        /// The element subtype is declared as VT_DISPATCH with the user-defined type ISmartId, so
        /// each element crosses the boundary as an IDispatch pointer and the caller must cast items
        /// to ISmartId after reading.
        /// </summary>
        [DispId(2)]
        Array From {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        /// <summary>
        /// Marshalled as UnmanagedType.Struct, so the object travels as a VARIANT. What the VARIANT
        /// holds is decided by the COM side, and the managed type gives no guarantee.
        /// </summary>
        [DispId(3)]
        object FromPointsOnSrf {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// Same marshalling as From (DispId 2): a SAFEARRAY of ISmartId dispatch pointers, exposed
        /// as an untyped Array.
        /// </summary>
        [DispId(4)]
        Array To {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        [DispId(5)]
        object ToPointsOnSrf {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// Has only a getter, so callers can read the IGMLocalData object but cannot replace it
        /// through this interface.
        /// </summary>
        [DispId(6)]
        IGMLocalData LocalData {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Sets the same data as the From setter, but passes the array by reference with In
        /// direction, for clients that need to pass a SAFEARRAY by pointer. Changes the callee
        /// makes to the array are not copied back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetFrom([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void SetTo([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
    }


    /// <summary>
    /// Data required to create a GMMatchingVirtualVerticesGroup
    /// </summary>
    [Guid("A3DD66D6-3793-11D7-806B-0050BAEEF105")]
    [ComImport, TypeLibType((short)0x1040), ]
    public interface IGMMatchingVirtualVerticesGroupData {

        /// <summary>
        /// Here From is DispId 1, not 2 as in IGMMatchingPointGroupData. The two interfaces number
        /// their members independently, so ids cannot be carried over from one to the other.
        /// </summary>
        [DispId(1)]
        Array From {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        [DispId(2)]
        Array To {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        /// <summary>
        /// A GM_VIRTUAL_VERTICE_TYPE enum, marshalled as its underlying integer with no MarshalAs
        /// attribute.
        /// </summary>
        [DispId(3)]
        GM_VIRTUAL_VERTICE_TYPE VVType {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            [param: In]
            set;
        }

        /// <summary>
        /// A plain double. Paired with ToBallRadius (DispId 5), one radius for each side of the
        /// match.
        /// </summary>
        [DispId(4)]
        double FromBallRadius {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            [param: In]
            set;
        }

        [DispId(5)]
        double ToBallRadius {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
            [param: In]
            set;
        }

        /// <summary>
        /// By-reference variant of the From setter, with DispId 6, following the same pattern as
        /// SetFrom in IGMMatchingPointGroupData.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void SetFrom([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetTo([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
    }

    /// <summary>
    /// Modifier Methods
    /// </summary>
    [Guid("A3DD66C0-3793-11D7-806B-0050BAEEF105")]
    [ComImport, TypeLibType((short)0x1040), ]
    public interface IGMModifier {
        /// <summary>
        /// Each modifier method takes a helper object, passed to COM as an interface pointer, and
        /// returns a SAFEARRAY of ISmartId dispatch pointers. The DispIds are even numbers only, so
        /// new methods cannot assume consecutive ids.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array Replicate([In, MarshalAs(UnmanagedType.Interface)] GMReplicateHelper pVal);

        /// <summary>
        /// Same contract as Replicate: the class-typed helper is marshalled as
        /// UnmanagedType.Interface, and the result comes back as an untyped Array of ISmartId
        /// objects.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array Advanced([In, MarshalAs(UnmanagedType.Interface)] GMAdvancedHelper pVal);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array Bend([In, MarshalAs(UnmanagedType.Interface)] GMBendHelper pVal);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array Twist([In, MarshalAs(UnmanagedType.Interface)] GMTwistHelper pVal);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array Tension([In, MarshalAs(UnmanagedType.Interface)] GMTensionHelper pVal);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array CurvaturePlotTarget([In, MarshalAs(UnmanagedType.Interface)] GMCurvaturePlotTargetHelper pVal);

        /// <summary>
        /// The parameter name pVal2 differs from the other methods. COM binds by position and
        /// DispId, so the name has no effect on calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array TwoDTension([In, MarshalAs(UnmanagedType.Interface)] GMTwoDTensionHelper pVal2);
    }


    /// <summary>
    /// Data required to create a GMPreservingData
    /// </summary>
    [Guid("A3DD66D5-3793-11D7-806B-0050BAEEF105")]
    [ComImport, TypeLibType((short)0x1040), ]
    public interface IGMPreservingData {		
        /// <summary>
        /// The SAFEARRAY elements are typed as IGMPreservingGroupData, which ties this setter to
        /// the group-data interface declared below. Callers build those group objects first and
        /// then pass them here together as one array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void SetPCurveGroupData([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMPreservingGroupData))] ref Array newVal);		

        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetPPointGroupData([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMPreservingGroupData))] ref Array newVal);		

        /// <summary>
        /// Takes IGMPreservingVirtualVerticesGroupData elements, unlike the two setters above,
        /// which take IGMPreservingGroupData.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void SetPVirtualVerticesGroupData([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMPreservingVirtualVerticesGroupData))] ref Array newVal);
    }


    /// <summary>
    /// Data required to create a GMPreservingGroup
    /// </summary>	
    [Guid("A3DD66D4-3793-11D7-806B-0050BAEEF105")]
    [ComImport, TypeLibType((short)0x1040), ]
    public interface IGMPreservingGroupData {
			
        /// <summary>
        /// A GM_PRESERVING_OPTION enum with a getter and a setter, both on DispId 1.
        /// </summary>
        [DispId(1)]
        GM_PRESERVING_OPTION Option {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [param: In]
            set;
        }

        [DispId(2)]
        Array ToPreserve {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        /// <summary>
        /// Another VARIANT-marshalled object, like FromPointsOnSrf. Its contents are decided by the
        /// COM side.
        /// </summary>
        [DispId(3)]
        object ToPreservePointsOnSrf {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// The vector crosses as a COM interface pointer in both directions, so the getter hands
        /// back a reference to an IVector object rather than vector values.
        /// </summary>
        [DispId(4)]
        IVector ProjectionDirection {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }

        /// <summary>
        /// Has only a getter, like LocalData in IGMMatchingPointGroupData, but here it uses DispId
        /// 5.
        /// </summary>
        [DispId(5)]
        IGMLocalData LocalData {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Declared between LocalData and PerpDirection. Its vtable slot comes from this position,
        /// so moving it below PerpDirection would shift the slots of both members.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void SetToPreserve([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);

        /// <summary>
        /// Carries DispId 7, after SetToPreserve (DispId 6). It is marshalled as an interface
        /// pointer, like ProjectionDirection.
        /// </summary>
        [DispId(7)]
        IVector PerpDirection {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }
    }


    /// <summary>
    /// Preserving Virtual Vertices Data
    /// </summary>
    [Guid("A3DD66D3-3793-11D7-806B-0050BAEEF105")]
    [ComImport, TypeLibType((short)0x1040), ]
    public interface IGMPreservingVirtualVerticesGroupData {

        /// <summary>
        /// A SAFEARRAY of ISmartId dispatch pointers, marshalled like ToPreserve in
        /// IGMPreservingGroupData but on DispId 1.
        /// </summary>
        [DispId(1)]
        Array ToPreserve {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [return: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        [DispId(2)]
        GM_VIRTUAL_VERTICE_TYPE VVType {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [param: In]
            set;
        }

        /// <summary>
        /// One radius, in place of the From and To pair used in
        /// IGMMatchingVirtualVerticesGroupData.
        /// </summary>
        [DispId(3)]
        double BallRadius {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
            [param: In]
            set;
        }

        /// <summary>
        /// By-reference counterpart of the ToPreserve setter. The array is marshalled in only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void SetToPreserve([In, MarshalAs(UnmanagedType.SafeArray,  SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
    }

    /// <summary>
    /// ShapeControlDataEx
    /// </summary>
    [Guid("A3DD66D1-3793-11D7-806B-0050BAEEF105")]
    [ComImport, TypeLibType((short)4176), ]
    public interface IGMShapeControlDataEx {

        /// <summary>
        /// TypeLibType 4176 adds the FHidden flag to the FDispatchable and FDual flags used
        /// elsewhere in this file. The arrays here carry no MarshalAs attribute, so their element
        /// type is not fixed by this declaration.
        /// </summary>
        [DispId(1)]
        Array InternalFlags {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
            [param: In]
            set;
        }

        [DispId(2)]
        Array InternalVals {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
            [param: In]
            set;
        }

        /// <summary>
        /// Passes the flags array by reference with In direction. No element subtype is declared,
        /// unlike the ISmartId setters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void SetInternalFlags([In] ref Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void SetInternalVals([In] ref Array pVal);
    }

    /// <summary>
    /// GMSmoothingData interface definition.
    /// </summary>
    [Guid("D5DC9FE4-9B63-4CDF-ACD1-A350501FF3BC")]
    [ComImport, TypeLibType((short)0x1040), ]
    public interface IGMSmoothingData {
        
        //Array SPointGroupData properties
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMSmoothingPointGroupData))]
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        Array get_SPointGroupData();
        
        /// <summary>
        /// The getter and setter are declared as explicit get_ and set_ methods with SpecialName
        /// instead of a C# property, which lets the setter take the array by ref while both keep
        /// DispId 1. The elements are IGMSmoothingPointGroupData dispatch pointers.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_SPointGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMSmoothingPointGroupData))] ref Array pVal);
    }

    /// <summary>
    /// GMSmoothingDataEx interface definition.
    /// </summary>
    [Guid("45EAF094-335B-44DF-A574-E194A75650A7")]
    [ComImport, TypeLibType((short)4176), ]
    public interface IGMSmoothingDataEx {
        
        //Array SInternals properties
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        Array get_SInternals(out Array pValInt);
        
        /// <summary>
        /// The getter returns one array and yields a second through its out parameter, and this
        /// setter takes both arrays by ref. The two calls therefore move the same pair of arrays,
        /// in the same order, in each direction.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_SInternals([In] ref Array pValInt,  [In] ref Array pValDbl);
    }
}
