/*
 * Declares managed views of COM dual interfaces so .NET code can call the CAD server's automation
 * objects directly. None of these members has a managed body: because each interface is marked
 * ComImport, the runtime sends every call through the COM object's vtable. It marshals BSTR
 * strings, safe arrays and fixed-length double arrays as each member's attributes request. The
 * Guid on each interface is the identifier the runtime queries for, and each DispId is the member
 * number late-bound callers use through IDispatch, so both must match the server's type library
 * exactly. The objects lead to one another: an integer tag returns its tag class, and a group
 * returns its parent and children as entities.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Count gives the number of items, and GetItem fetches one by an integer argument, returned as
    /// an IFrame interface pointer.
    /// </summary>
    [ComImport, Guid("61528079-D54F-4B67-919A-A322685E8B12"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IFrames
    {
        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        IFrame GetItem([In] int item);
    }

    /// <summary>
    /// Colour goes in and out as three doubles, while layer and visibility are read as properties
    /// and changed only through SetLayer and SetVisibility. Because the interface is dual, vtable
    /// slots follow declaration order, so inserting or reordering members here would make
    /// early-bound calls reach the wrong server method.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("1C900CE4-3869-4E5E-9E4A-2C692CCD318C")]
    public interface IGraphicEntity : ICadEntity
    {
        [DispId(1)]
        int IsATypeOf { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(2)]
        string DisplayId { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(3)]
        string Name { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// The colour is passed as three separate doubles in r, g, b order and returned through out
        /// parameters in a single call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetColour(out double r, out double g, out double b);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// Visibility and IsValid are bools, which COM interop marshals as VARIANT_BOOL by default
        /// for interface members.
        /// </summary>
        [DispId(8)]
        bool Visibility { [DispId(8), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void SetVisibility([In] bool show_hide);
        /// <summary>
        /// SizeConst 0x10 fixes the marshaled length at sixteen doubles, passed as a pointer to a
        /// C-style array rather than as a safe array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void Erase();
        /// <summary>
        /// Clone is a property getter, so merely reading it, even in a debugger watch, calls into
        /// the server.
        /// </summary>
        [DispId(12)]
        ICadEntity Clone { [DispId(12), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(13)]
        bool IsValid { [DispId(13), MethodImpl(MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Repeats the same thirteen entity members with the same DispIds, 1 to 13, as IGraphicEntity,
    /// then adds hierarchy members. Keeping the shared members first and in this order preserves
    /// the vtable layout the server expects.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("D35A3D12-469F-4125-9F85-33FC2D7CBF0D")]
    public interface IGroup : ICadEntity
    {
        [DispId(1)]
        int IsATypeOf { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(2)]
        string DisplayId { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(3)]
        string Name { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetColour(out double r, out double g, out double b);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8)]
        bool Visibility { [DispId(8), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetVisibility([In] bool show_hide);
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void Erase();
        [DispId(12)]
        ICadEntity Clone { [DispId(12), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(13)]
        bool IsValid { [DispId(13), MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The DispIds continue as 20, then 0x15 (21), 0x16 (22), 0x17 (23) and 0x18 (24). The gap
        /// after 13 is part of the server's numbering and must be kept.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall)]
        ICadEntity GetParent();
        /// <summary>
        /// The SAFEARRAY of VT_DISPATCH elements is converted to a managed array, and the marshaler
        /// casts each element to ICadEntity.
        /// </summary>
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        ICadEntity[] GetChildren();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        void SetGroupName([In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// The base point is three doubles, passed as a fixed-length C-style array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        void SetBasePoint([In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] basepoint);
        /// <summary>
        /// The array goes across as a SAFEARRAY of IDispatch pointers and is declared ref, matching
        /// a by-reference SAFEARRAY parameter on the server side.
        /// </summary>
        [DispId(0x18), MethodImpl(MethodImplOptions.InternalCall)]
        void AddChildren([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref ICadEntity[] ppSA);
    }

    /// <summary>
    /// FNonExtensible marks the dispatch interface as fixed, so late-bound callers can reach only
    /// the two listed members. Registering and deregistering both identify the event by its name
    /// string.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable), Guid("75269002-FC38-4F22-AA3B-322DEAE851E2")]
    public interface IHMEventManager
    {
        /// <summary>
        /// The event name is a BSTR passed by reference, so callers must supply a string variable
        /// with ref even though it serves as an input name.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void RegisterEvent([MarshalAs(UnmanagedType.BStr)] ref string @event);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void DeregisterEvent([MarshalAs(UnmanagedType.BStr)] ref string @event);
    }

    /// <summary>
    /// Three independent getters return the registration id, the process id and the Application
    /// object.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("A2A1ED55-FB7E-4FAD-8CE6-11C75744E270")]
    public interface IHmAddInManagerROT
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        int GetROTRegistrationID();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        int GetProcessID();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        Application GetAPIApplication();
    }

    /// <summary>
    /// A single call returns the Application object.
    /// </summary>
    [ComImport, Guid("B7F0FDB1-8EA9-45B0-934E-6643BF99B09D"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IHmApplicationCreator
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        Application GetApplication();
    }

    /// <summary>
    /// The x, y and z coordinates have getters only, so a point's values can be read but not
    /// changed through this interface.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("B1FA9354-65C2-439D-8710-A21BC4968B9E")]
    public interface IHmPoint
    {
        [DispId(1)]
        double x { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(2)]
        double y { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(3)]
        double z { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Same shape and DispIds as IHmPoint but with a different Guid. The runtime queries for this
    /// Guid, so the server decides which interface an object supports, not the matching members.
    /// </summary>
    [ComImport, Guid("F15C4552-40FA-42BE-9D8F-D224C4A99BDE"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IHmVector
    {
        [DispId(1)]
        double x { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(2)]
        double y { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(3)]
        double z { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] get; }
    }

    /// <summary>
    /// DispIds 1 to 3 cover the key, the type code and the tag class, and 10 and 11 cover the
    /// integer value. The value is read through Int and changed only through SetInt.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("4C9DB84E-0726-4619-8B46-6B8AFE486B55")]
    public interface IIntegerTag : ITag
    {
        [DispId(1)]
        string key { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(2)]
        int IsATypeOf { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] get; }
        [DispId(3)]
        ITagClass TagClass { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(10)]
        int Int { [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void SetInt([In] int value);
    }

    /// <summary>
    /// Keyword, visibility and description are read as properties and changed through setter
    /// methods with DispIds 1 to 7. The default value uses 10 and 11, the same numbers as the value
    /// members of IIntegerTag.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("8024D571-BD4F-45C1-90A3-5EA7721CBB87")]
    public interface IIntegerTagClass : ITagClass
    {
        [DispId(1)]
        string KeyWord { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void SetKeyword([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(3)]
        bool Visibility { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void SetVisibility([In] bool Visibility);
        [DispId(5)]
        int IsATypeOf { [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(6)]
        string description { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// The string passed here is the new description, even though the parameter is named
        /// KeyWord.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDescription([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(10)]
        int DefaultValue { [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDefaultValue([In] int value);
    }
}
