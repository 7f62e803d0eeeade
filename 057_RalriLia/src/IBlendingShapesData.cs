/*
 * Declares a COM-imported interface for reading and writing a set of settings on a native object;
 * every member is InternalCall, so the runtime's interop layer routes each call to the COM object.
 * Most settings take a BS_WHICH_CURVES argument and appear as get_/set_ method pairs that share
 * one DispId, which together form one parameterized COM property. Others are ordinary C#
 * properties or out/ref method pairs. Keep the member order as it is, because a ComImport
 * interface maps its declarations to vtable slots in order.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, TypeLibType(4160), Guid("C5F1023D-1DB2-43E1-9AE5-0E1BA25AF7DD")]
    public interface IBlendingShapesData
    {
        /// <summary>
        /// Returns a SAFEARRAY of IDispatch elements marshalled as ISmartId; set_Curves writes the
        /// same property under the same DispId 1.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_Curves([In] BS_WHICH_CURVES pWhich);
        /// <summary>
        /// Takes the array by reference as a SAFEARRAY with the same ISmartId element type that
        /// get_Curves returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1), SpecialName]
        void set_Curves([In] BS_WHICH_CURVES pWhich, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        [DispId(2)]
        bool IsSameContinuity { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(3)]
        BS_CURVES_CONTINUITY SameContinuity { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        /// <summary>
        /// IndexerName gives this indexer's accessors the name Continuity, so C# callers write
        /// data[which], while COM sees DispId 4 as a property that takes a BS_WHICH_CURVES
        /// argument.
        /// </summary>
        [IndexerName("Continuity"), DispId(4)]
        BS_CURVES_CONTINUITY this[[In] BS_WHICH_CURVES pWhich] { [DispId(4), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(4), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(5)]
        BS_TRANSVERSAL_CONTINUITY TransversalContinuity { [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(6)]
        BS_DISCONTINUITY DiscontinuityOrder { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(7)]
        BS_MATCHING MatchingType { [DispId(7), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(7), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(8)]
        BS_LENGTH_LAW LengthLawType { [DispId(8), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(8), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(9)]
        int LengthLawDegree { [DispId(9), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(9), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        /// <summary>
        /// Holds one double per BS_WHICH_CURVES value; set_GlobalWeight writes it under the same
        /// DispId 10.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(10)]
        double get_GlobalWeight([In] BS_WHICH_CURVES pWhich);
        [SpecialName, DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void set_GlobalWeight([In] BS_WHICH_CURVES pWhich, [In] double pVal);
        /// <summary>
        /// Read-only, with no setter declared; it returns an interface pointer.
        /// </summary>
        [DispId(11)]
        AdvCvApproxData ApproxData { [DispId(11), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [SpecialName, DispId(12), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IBSControl get_StartBSControl([In] BS_WHICH_CURVES pWhich);
        [SpecialName, DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IBSControl get_EndBSControl([In] BS_WHICH_CURVES pWhich);
        /// <summary>
        /// The start and end getters each return one IBSControl, while this one returns a SAFEARRAY
        /// of IBSControl dispatch pointers; none of the three has a setter.
        /// </summary>
        [DispId(14), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IBSControl))]
        Array get_InternalBSControl([In] BS_WHICH_CURVES pWhich);
        [DispId(15), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        double get_ClosureParameter([In] BS_WHICH_CURVES pWhich);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15), SpecialName]
        void set_ClosureParameter([In] BS_WHICH_CURVES pWhich, [In] double pVal);
        /// <summary>
        /// Reversed is a single read/write flag and, unlike most settings here, takes no
        /// BS_WHICH_CURVES argument.
        /// </summary>
        [DispId(0x10)]
        bool Reversed { [DispId(0x10), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0x10), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        /// <summary>
        /// Neither Options accessor has a MarshalAs, so its elements get default interop marshaling
        /// rather than a fixed interface subtype like Curves.
        /// </summary>
        [SpecialName, DispId(0x11), MethodImpl(MethodImplOptions.InternalCall)]
        Array get_Options();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11), SpecialName]
        void set_Options([In] ref Array Options);
        /// <summary>
        /// Returns two separate arrays through out parameters; PutExclusionParameters takes the
        /// same pair of arrays by reference for a BS_WHICH_CURVES value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        void GetExclusionParameters([In] BS_WHICH_CURVES pWhich, out Array prms, out Array dists);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        void PutExclusionParameters([In] BS_WHICH_CURVES pWhich, [In] ref Array prms, [In] ref Array dists);
    }
}
