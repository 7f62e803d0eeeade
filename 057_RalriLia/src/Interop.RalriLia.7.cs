/*
 * Declares managed bindings for COM interfaces so that C# code can call feature objects that live
 * in an unmanaged component. None of the interfaces has a managed body; calls go through the
 * runtime callable wrapper. Code gets an object and casts it to one of these interfaces, which
 * makes the runtime run QueryInterface with that interface's Guid. Each call then goes through the
 * vtable slot given by declaration order. The feature interfaces mostly exchange SAFEARRAYs of COM
 * objects typed as ISmartId, ILength or IAngle, and each getter returns the same types its setter
 * takes. ITDEnumRefsNtuple has the Next, Skip, Reset, Clone enumerator shape over TD_REFS_NTUPLE
 * values.
 */
namespace RalriLia
{
    /// <summary>
    /// Derives only from IUnknown, so its vtable holds the three IUnknown slots followed by Next,
    /// Skip, Reset and Clone in exactly this order. Reordering or inserting members shifts every
    /// later slot, and calls would then reach the wrong native function. The Guid is the IID the
    /// runtime requests when an object is cast to this type, so a wrong value makes the cast throw
    /// InvalidCastException.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("54377DD4-50B5-11D4-9349-0000F87597DF")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface ITDEnumRefsNtuple
    {

        /// <summary>
        /// rgelt is a single struct rather than an array, so one call carries back at most one
        /// TD_REFS_NTUPLE. Without PreserveSig the HRESULT is hidden: the usual end-of-sequence
        /// S_FALSE returns normally, while failure codes become exceptions. A loop must therefore
        /// stop when pceltFetched comes back below celt, for example 0 when asked for 1, rather
        /// than wait for an exception.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Next([System.Runtime.InteropServices.InAttribute()] uint celt, out RalriLia.TD_REFS_NTUPLE rgelt, out uint pceltFetched);

        /// <summary>
        /// Moves the position forward by celt without returning elements. Under the usual
        /// enumerator contract, skipping past the end reports a success code, so it does not throw
        /// here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Skip([System.Runtime.InteropServices.InAttribute()] uint celt);

        /// <summary>
        /// Puts the position back at the start, so the next Next call yields the first element
        /// again.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Reset();

        /// <summary>
        /// Returns a second enumerator at the same position. Under the enumerator contract the two
        /// advance independently, so a caller can read ahead on the clone without moving this one.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Clone([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ITDEnumRefsNtuple ppenum);
    }

    /// <summary>
    /// Has no InterfaceType attribute, so as a ComImport interface it defaults to dual. Its vtable
    /// starts with the IUnknown and IDispatch slots and then follows declaration order, while
    /// late-bound callers go by each member's DispId. TypeLibType only records type-library flags
    /// and does not change how calls bind.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("1ED48E81-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatChamfer
    {

        /// <summary>
        /// Fills six out arrays in one call, so the caller need not allocate them. Each element of
        /// select_ref arrives as a COM wrapper the caller can cast to ISmartId, and each element of
        /// prim_dist as one castable to ILength. The other four arrays have no MarshalAs, so their
        /// element type is whatever the native side builds and must be checked before casting.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void GetChamferData([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array select_ref, out System.Array select_type, out System.Array chamf_law, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ILength))] out System.Array prim_dist, out System.Array second_value, out System.Array invert_orient);

        /// <summary>
        /// Takes the same six arrays in the same order, with the same element types, as
        /// GetChamferData, so arrays read there fit here unchanged. Because they are ref, C#
        /// requires each argument to be an assigned variable. Elements of select_ref and prim_dist
        /// are sent as IDispatch pointers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void SetChamferData([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array select_ref, [System.Runtime.InteropServices.In()] ref System.Array select_type, [System.Runtime.InteropServices.In()] ref System.Array chamf_law, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ILength))] ref System.Array prim_dist, [System.Runtime.InteropServices.In()] ref System.Array second_value, [System.Runtime.InteropServices.In()] ref System.Array invert_orient);
    }

    /// <summary>
    /// Dual like ITDFeatChamfer. Its DispIds skip 3 and 4, so late-bound callers must use the
    /// listed numbers, while early-bound calls use declaration order; the two numberings need not
    /// line up.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("1ED48E7D-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatDraft
    {

        /// <summary>
        /// Returns face references as ISmartId wrappers and angles as IAngle wrappers. There is
        /// only one inside flag for the whole call, not one per element.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void GetDraftAngle([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array facees, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.IAngle))] out System.Array draftAngs, out bool inside);

        /// <summary>
        /// Mirrors GetDraftAngle with the same parameter order: arrays by ref and inside by value.
        /// A read, modify and write round trip can therefore pass the fetched variables straight
        /// back.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void SetDraftAngle([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array facees, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.IAngle))] ref System.Array draftAngs, [System.Runtime.InteropServices.In()] bool inside);

        /// <summary>
        /// Returns edge references, a single direction as one IVector pointer rather than an array,
        /// an untyped pSide array, IAngle-wrapped angles and one inside flag. pSide has no
        /// MarshalAs, so its element type must be read from the array received.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(5)]
        void GetNeutralCurves([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array pEdges, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.IVector pDir, out System.Array pSide, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.IAngle))] out System.Array pDraftAngles, out bool inside);

        /// <summary>
        /// pDir goes by value as an interface pointer while the arrays go by ref, matching the
        /// shape GetNeutralCurves returns. Passing null for pDir sends a null interface pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        void SetNeutralCurves([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pEdges, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.IVector pDir, [System.Runtime.InteropServices.In()] ref System.Array pSide, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.IAngle))] ref System.Array pDraftAngles, [System.Runtime.InteropServices.In()] bool inside);

        /// <summary>
        /// Differs from GetNeutralCurves only in its third value: pFaces is a typed SAFEARRAY of
        /// ISmartId references instead of the untyped pSide array. It has its own DispId and vtable
        /// slot, and its third array has the type SetNeutralCurves2 takes, not SetNeutralCurves.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        void GetNeutralCurves2([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array pEdges, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.IVector pDir, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array pFaces, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.IAngle))] out System.Array pDraftAngles, out bool inside);

        /// <summary>
        /// Setter for the GetNeutralCurves2 shape. Elements of pFaces, like those of pEdges, are
        /// sent as IDispatch pointers, and pDraftAngles elements as IAngle objects.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        void SetNeutralCurves2([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pEdges, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.IVector pDir, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pFaces, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.IAngle))] ref System.Array pDraftAngles, [System.Runtime.InteropServices.In()] bool inside);
    }

    /// <summary>
    /// Dual interface whose setter carries DispId 1 and getter DispId 2, the reverse of
    /// ITDFeatChamfer. Its vtable order follows suit, so SetFilletData takes the first slot after
    /// IDispatch.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("1ED48E87-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatFillet
    {

        /// <summary>
        /// Only selected_ref has a declared element type. The other three arrays get their
        /// SAFEARRAY type from the managed arrays passed in; for example, a double[] goes as VT_R8
        /// and an int[] as VT_I4.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void SetFilletData([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array selected_ref, [System.Runtime.InteropServices.In()] ref System.Array selection_type, [System.Runtime.InteropServices.In()] ref System.Array radius_law, [System.Runtime.InteropServices.In()] ref System.Array collision_management);

        /// <summary>
        /// Unlike the other getters in this file, its four arrays are ref marked In and Out instead
        /// of out. C# makes the caller assign each variable first (null is allowed), that value
        /// goes to the native side, and whatever array the native side leaves there is marshaled
        /// back into the same variable.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void GetFilletData([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array selected_ref, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array selection_type, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array radius_law, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref System.Array collision_management);
    }

    /// <summary>
    /// Dual interface pairing a getter and a setter over the same four values: three arrays and one
    /// TD_FILLET_COLLISION value.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("8B513AC8-EC6A-11D4-BE2D-0050040DAC32")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatFilletEdges
    {

        /// <summary>
        /// Edges arrive as ISmartId wrappers, while chain and rads are untyped arrays. coll_mngt is
        /// a single TD_FILLET_COLLISION for the whole call, not an array like collision_management
        /// in ITDFeatFillet.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void GetFilletOnEdgesData([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array edges, out System.Array chain, out System.Array rads, out RalriLia.TD_FILLET_COLLISION coll_mngt);

        /// <summary>
        /// Same order and types as GetFilletOnEdgesData, with the arrays by ref and coll_mngt by
        /// value, so a fetched set of four values can be sent back as is.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void SetFilletOnEdgesData([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array edges, [System.Runtime.InteropServices.In()] ref System.Array chain, [System.Runtime.InteropServices.In()] ref System.Array rads, [System.Runtime.InteropServices.In()] RalriLia.TD_FILLET_COLLISION coll_mngt);
    }

    /// <summary>
    /// Dual interface whose two members exchange single interface pointers rather than arrays. As
    /// in ITDFeatFillet, the setter is declared first and holds DispId 1.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("8B513AC6-EC6A-11D4-BE2D-0050040DAC32")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatFilletFace
    {

        /// <summary>
        /// pFace and pRadius are marshaled as plain interface pointers; a null argument reaches the
        /// native side as a null pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void SetFilletOnFaceData([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pFace, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pRadius, [System.Runtime.InteropServices.In()] RalriLia.TD_FILLET_COLLISION coll_mngt);

        /// <summary>
        /// Returns the three values in the order SetFilletOnFaceData takes them. Each interface is
        /// wrapped by the runtime, and a null native pointer comes back as null.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void GetFilletOnFaceData([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ISmartId pFace, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ILength pRadius, out RalriLia.TD_FILLET_COLLISION coll_mngt);
    }

    /// <summary>
    /// Dual interface whose getter and setter exchange two face references, a radius, a collision
    /// value, and a trailing bool and double.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("479213D9-6F5F-4D50-B181-9B02D0CDD0B9")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatFilletFaceFace
    {

        /// <summary>
        /// Getter at DispId 1, declared before the setter, unlike ITDFeatFillet and
        /// ITDFeatFilletFace. The six outs come in the order SetFilletFaceFaceData takes them, with
        /// dG2Weight a plain double rather than an ILength.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void GetFilletFaceFaceData([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ISmartId pFirstFace, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ISmartId pSecondFace, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ILength pRadius, out RalriLia.TD_FILLET_COLLISION coll_mngt, out bool bIsG2, out double dG2Weight);

        /// <summary>
        /// All six values go in by value. The two ISmartId arguments are separate positional
        /// parameters, so swapping them changes which face is passed first.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void SetFilletFaceFaceData([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pFirstFace, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pSecondFace, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pRadius, [System.Runtime.InteropServices.In()] RalriLia.TD_FILLET_COLLISION coll_mngt, [System.Runtime.InteropServices.In()] bool bIsG2, [System.Runtime.InteropServices.In()] double dG2Weight);
    }

    /// <summary>
    /// Property-style members come as get_ and set_ methods that share one DispId per pair (1, 3, 6
    /// and 8). A late-bound caller therefore sees one property per pair, while early-bound calls
    /// use two vtable slots, getter first. It has the same members and DispIds as ITDFeatGenSlot
    /// but a different Guid, so an object cast to one is castable to the other only if its
    /// QueryInterface answers both IIDs.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("999DBEF5-2509-4328-A526-6D48C83202B3")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatGenProt
    {

        /// <summary>
        /// Returns the boundary references as a SAFEARRAY whose elements are ISmartId wrappers. The
        /// HRESULT is hidden, so a failure surfaces as an exception rather than a return code.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        System.Array get_Boundaries();

        /// <summary>
        /// Takes the array by ref, unlike the getter's return value, so C# needs a variable as the
        /// argument rather than a call expression.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void set_Boundaries([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pProf);

        /// <summary>
        /// Reports the flag through an out parameter rather than a return value, so it is called as
        /// IsThin(out var thin).
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void IsThin(out bool thin);

        /// <summary>
        /// Returns thickness values as a SAFEARRAY of ILength wrappers, so even a single thickness
        /// arrives as an array the caller indexes.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ILength))]
        System.Array get_Thickness();

        /// <summary>
        /// Elements of pThickness are sent as IDispatch pointers to build the VT_DISPATCH array,
        /// the same shape get_Thickness returns.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        void set_Thickness([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ILength))] ref System.Array pThickness);

        /// <summary>
        /// Has no MarshalAs, so the returned array's element type follows the native SAFEARRAY; a
        /// SAFEARRAY of VT_BOOL, for example, arrives as bool[].
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        System.Array get_ThinSymmetric();

        /// <summary>
        /// Accepts any managed array, and its element type picks the SAFEARRAY type: a bool[] goes
        /// as VT_BOOL, an int[] as VT_I4.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        void set_ThinSymmetric([System.Runtime.InteropServices.In()] ref System.Array thinmiddle);

        /// <summary>
        /// Returns curve references with the same ISmartId element type as get_Boundaries, but as a
        /// separate property under DispId 8.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        System.Array get_DriveCurves();

        /// <summary>
        /// Marshals like set_Boundaries; because pCurves is passed by ref, it must be a local
        /// variable or field.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        void set_DriveCurves([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pCurves);

        /// <summary>
        /// Returns its array through an out parameter with no declared element type, unlike the
        /// get_ members above, so the caller reads the element type from the array it receives.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(9)]
        void GetStartPointData(out System.Array pPts);

        /// <summary>
        /// Uses DispId 10, separate from the getter's 9, so a late-bound caller sees two methods
        /// rather than one property, unlike the get_/set_ pairs.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(10)]
        void SetStartPointData([System.Runtime.InteropServices.In()] ref System.Array pPts);
    }

    /// <summary>
    /// Repeats ITDFeatGenProt's members and DispIds one by one under its own Guid. COM binds by IID
    /// and slot, so code written against one interface cannot call through the other, and a change
    /// to one declaration does not carry over to the other.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("EEC4CD1A-058D-447C-9B0F-D230E8BF71CA")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatGenSlot
    {

        /// <summary>
        /// Takes the first slot after the IDispatch slots; the getter-then-setter order of each
        /// pair fixes every later slot.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        System.Array get_Boundaries();

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void set_Boundaries([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pProf);

        /// <summary>
        /// Sits between the Boundaries and Thickness pairs, so moving it would shift the vtable
        /// entries of every later member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void IsThin(out bool thin);

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ILength))]
        System.Array get_Thickness();

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        void set_Thickness([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ILength))] ref System.Array pThickness);

        /// <summary>
        /// Returns an untyped array; a native SAFEARRAY of VT_I4, for example, reaches the caller
        /// as int[].
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        System.Array get_ThinSymmetric();

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        void set_ThinSymmetric([System.Runtime.InteropServices.In()] ref System.Array thinmiddle);

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        System.Array get_DriveCurves();

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        void set_DriveCurves([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pCurves);

        /// <summary>
        /// pPts comes back through an out parameter, so the variable need not be assigned before
        /// the call, unlike the ref argument of SetStartPointData.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(9)]
        void GetStartPointData(out System.Array pPts);

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(10)]
        void SetStartPointData([System.Runtime.InteropServices.In()] ref System.Array pPts);
    }

    /// <summary>
    /// Dual interface whose DispIds start at 7 and skip 9 to 11. Early-bound calls ignore these
    /// numbers and use declaration order from SetHoleType onward.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("1ED48E83-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface ITDFeatHole
    {

        /// <summary>
        /// pFromFace and pToFace are optional and default to null, so SetHoleType(t) sends two null
        /// interface pointers. C# compiles the defaults into each call site, so changing them here
        /// affects callers only when they are rebuilt.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        void SetHoleType([System.Runtime.InteropServices.In()] RalriLia.TD_FEATURE_TYPE dtyp, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pFromFace = null, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pToFace = null);

        /// <summary>
        /// Returns the type and both face references as out interfaces. A null native pointer comes
        /// back as null, so callers check the faces before use.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        void GetHoleType(out RalriLia.TD_FEATURE_TYPE dtyp, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ISmartId pFromFace, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ISmartId pToFace);

        /// <summary>
        /// Like SetThruNext it takes no arguments and returns nothing, so its only visible outcome
        /// in managed code is an exception when the native side reports failure.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(12)]
        void SetThruAll();

        /// <summary>
        /// pHeight is a single ILength interface pointer, not a number, so the caller passes an
        /// object implementing ILength rather than a double.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(13)]
        void SetBlind([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pHeight);

        /// <summary>
        /// Takes the same two ISmartId faces that SetHoleType accepts as optional arguments, but
        /// here both are required, and their order decides which goes as pFromFace.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(14)]
        void SetFromTo([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pFromFace, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pToFace);

        /// <summary>
        /// Takes no arguments; a failing HRESULT from the native side becomes an exception because
        /// the method is declared void without PreserveSig.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(15)]
        void SetThruNext();

        /// <summary>
        /// Takes only the target face, the same ISmartId type as pToFace in SetFromTo and
        /// SetHoleType.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(16)]
        void SetUpToFace([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pToFace);

        /// <summary>
        /// Reads the flag through an out bool, the same pattern as IsThin on the protrusion and
        /// slot interfaces.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(17)]
        void IsNormal(out bool nor);

        /// <summary>
        /// Declared last, so it holds the final vtable slot: members declared after it would shift
        /// no existing slot, while members inserted before it would.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(18)]
        void SetNormalTrue();
    }
}
