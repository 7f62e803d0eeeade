/*
 * Declares managed views of COM dual interfaces so .NET code can read and edit a document model of
 * compound jobs, curve selections, curves and faces. Each interface is marked ComImport with a
 * fixed GUID, so the runtime matches it to the native interface by that identifier. Early-bound
 * calls go through the vtable slot given by declaration order, while late-bound IDispatch callers
 * use the DispId values. Navigation starts at IDocument, whose properties return the sets and
 * managers it holds. Strings cross as BSTRs, and loosely typed values cross as VARIANTs or
 * SAFEARRAYs, which the marshaler converts on every call.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Vtable slots follow declaration order, so these members must keep this order. Inserting,
    /// removing or reordering one sends early-bound calls to the wrong native function even though
    /// the DispIds still match.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("8AC3E02D-E9B4-429A-95FA-E7E16685F55E")]
    public interface ICompoundJob
    {
        [DispId(1)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [DispId(2)]
        string UUID { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        /// <summary>
        /// Marshaled as a bare IDispatch and typed object, so callers cast it to a concrete
        /// interface. That cast goes through QueryInterface and throws InvalidCastException if the
        /// native object lacks the interface.
        /// </summary>
        [DispId(3)]
        object Parent { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        get; }
        [DispId(4)]
        IObjects Children { [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(5)]
        IJobs Jobs { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        /// <summary>
        /// Property access is keyed by free-form strings in both directions, so a misspelled name
        /// compiles and fails only at run time.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);
        /// <summary>
        /// UnmanagedType.Struct on an object return means a VARIANT, which the marshaler turns into
        /// the matching managed value. For example, a SAFEARRAY inside it becomes a managed array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetCfgParameters([In] int mode);
        /// <summary>
        /// Passed as a VARIANT by reference: the caller's value goes in, and anything the native
        /// side writes back replaces the caller's variable after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetCfgParameters([In, MarshalAs(UnmanagedType.Struct)] ref object pParameters);
    }

    /// <summary>
    /// ComImport interfaces do not inherit vtable slots from their base interface. ICadEntity's
    /// members are therefore redeclared with new, ahead of anything else and in the same order, so
    /// the inherited slots stay at the front of the layout.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("CF2F8D66-3B71-45E2-9864-5C3F9EB781E3")]
    public interface ICurve : ICadEntity
    {
        [DispId(1)]
        new int IsATypeOf { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        get; }
        [DispId(2)]
        new string DisplayId { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [DispId(3)]
        new string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        /// <summary>
        /// The three components come back through out parameters rather than as one value, so a
        /// caller needs three double variables.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetColour(out double r, out double g, out double b);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8)]
        new bool Visibility { [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetVisibility([In] bool show_hide);
        /// <summary>
        /// The marshaler passes a pointer to the array's data. The caller should therefore supply
        /// an array of at least 16 doubles, the SizeConst value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void Erase();
        /// <summary>
        /// Exposed as a read-only property, yet typed as ICadEntity rather than ICurve. Code that
        /// needs curve members must cast the result.
        /// </summary>
        [DispId(12)]
        new ICadEntity Clone { [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(13)]
        new bool IsValid { [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        get; }
    }

    [ComImport, Guid("CC72A4DE-CD2E-4D99-B449-8A5DAD6C75B3"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ICurveSelection
    {
        /// <summary>
        /// Settable as well as readable. The [param: In] on the setter marks the new value as input
        /// only.
        /// </summary>
        [DispId(1)]
        bool Chaining { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        get; [param: In]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        set; }
        [DispId(2)]
        double ChainingTolerance { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        get; [param: In]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        set; }
        /// <summary>
        /// Takes a VARIANT. A managed string array assigned here marshals as a SAFEARRAY of BSTR,
        /// the same shape that GetSelection returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void SetSelection([In, MarshalAs(UnmanagedType.Struct)] object dispIds);
        /// <summary>
        /// The SAFEARRAY of BSTR is copied into a new managed string array on return, so changing
        /// that array does not alter the selection.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]
        string[] GetSelection();
        /// <summary>
        /// Each element arrives as an IDispatch pointer and is exposed through the
        /// ICurveSelectionItem view declared below.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)]
        ICurveSelectionItem[] GetSelectionItems();
    }

    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("3549D647-D5F7-44A5-87C7-C6D0A4BEF686")]
    public interface ICurveSelectionItem
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);
    }

    /// <summary>
    /// Root of the model. Each set property returns an interface owned by the document, and the two
    /// Get/SetProperty methods use the same string-keyed pattern as the job and selection
    /// interfaces.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("06836F92-B498-43C1-A8CD-5BF24E47BA39")]
    public interface IDocument
    {
        [DispId(1)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [DispId(2)]
        IJoblistSet JoblistSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(3)]
        IMillingAreaSet MillingAreaSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(4)]
        IStockSet StockSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(5)]
        IToolSet ToolSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(6)]
        IFeaturelistSet FeaturelistSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(7)]
        IFrameSet FrameSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void UpdateSelScripts();
        /// <summary>
        /// The property shares its name with its type, which C# allows. Inside this interface, the
        /// identifier refers to the type wherever a type is expected.
        /// </summary>
        [DispId(9)]
        HMEventManager HMEventManager { [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);
        [DispId(12)]
        IFixtureAreaSet FixtureAreaSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(13)]
        string ToolDatabaseURL { [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [DispId(14)]
        IUserVariables UserVariables { [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(15)]
        ITurningAreaSet TurningAreaSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(16)]
        void ClearStrategyFeatureCache();
        /// <summary>
        /// When the argument is omitted, 0x7f is passed, which sets the low seven bits (decimal
        /// 127). A caller can pass a narrower mask to clear only some of them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(17)]
        void RemoveUnusedData([In] int options = 0x7f);
        [DispId(0x12)]
        ITransformationSet TransformationSet { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        /// <summary>
        /// Defaults to 0x3f, the low six bits (decimal 63), following the same bit-mask convention
        /// as RemoveUnusedData.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        void ClearDocumentData([In] int options = 0x3f);
    }

    /// <summary>
    /// Repeats the ICadEntity redeclaration pattern used by ICurve, then appends face-specific
    /// members. The first thirteen slots must therefore mirror ICurve's in order.
    /// </summary>
    [ComImport, Guid("41C3FD40-9398-4E89-9E9E-DA4DA8F3A5D4"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IFace : ICadEntity
    {
        [DispId(1)]
        new int IsATypeOf { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        get; }
        [DispId(2)]
        new string DisplayId { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [DispId(3)]
        new string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetColour(out double r, out double g, out double b);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8)]
        new bool Visibility { [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetVisibility([In] bool show_hide);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void Erase();
        [DispId(12)]
        new ICadEntity Clone { [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [DispId(13)]
        new bool IsValid { [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        get; }
        /// <summary>
        /// The DispId jumps from 13 to 20. That affects only late-bound callers; the vtable slot
        /// still comes directly after IsValid because slots follow declaration order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(20)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ISolid GetSolid();
        /// <summary>
        /// The caller allocates all three arrays, with 2, 3 and 3 elements. They are marked In and
        /// Out, so whatever the native side writes is visible in the same arrays after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        void GetCenterAndNormal([In, Out, MarshalAs(UnmanagedType.LPArray, SizeConst=2)] double[] uv, [In, Out, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] center, [In, Out, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] normal);
        /// <summary>
        /// The result comes back through an out bool rather than a return value, so callers must
        /// declare a variable to receive it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        void CheckTopology(out bool used);
    }
}
