/*
 * Declares COM interfaces through which managed code drives a native hyperMILL API: a tag manager,
 * tagged objects, text entities and text tags, tools, tool sets and transformations. Each
 * interface is marked ComImport with a fixed GUID, so the runtime hands back an interface wrapper
 * over a native object and routes each call into that object. Objects are reached by chaining
 * calls, for example ITagManager returns ITagClass objects and IToolSet exposes ITools, which
 * yields ITool items. None of the methods set PreserveSig, so a failing HRESULT from the native
 * side surfaces as an exception rather than a return code.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID must match the native interface ID exactly, since the runtime asks the native
    /// object for this interface by that ID. Early-bound calls go through vtable slots in
    /// declaration order, while late-bound IDispatch callers use the DispId numbers, so both the
    /// order and the numbers must be kept.
    /// </summary>
    [ComImport, Guid("EAD79551-C161-4C7E-A7E9-B974381ECE97"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ITagManager
    {
        /// <summary>
        /// The out parameter comes before the inputs, matching the native parameter order. Because
        /// it is not last, it is not turned into a return value, and moving it would break the
        /// call.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        void CreateTagClass([MarshalAs(UnmanagedType.Interface)] out ITagClass ppTag, [In, ComAliasName("JALBETRA.hyperMILL.API.TagType")] TagType Type, [In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        /// <summary>
        /// The native side fills a SAFEARRAY of IDispatch pointers, which the marshaler turns into
        /// a managed array of ITagClass wrappers.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void GetAllTagClasses([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out ITagClass[] ppTagClsArr);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveTagClass([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void FindTagClass([MarshalAs(UnmanagedType.Interface)] out ITagClass ppTagCls, [In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void GetAllKeywords([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] ppKeywords);
        /// <summary>
        /// The tag keyword selects which tagged objects are returned, and the objects come back as
        /// a SAFEARRAY of dispatch pointers converted to ITaggedObject wrappers.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void GetAllTaggedObjects([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out ITaggedObject[] ppTagObjs, [In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void GetAllCategoryNames([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] ppSA, [In, MarshalAs(UnmanagedType.BStr)] string Parent);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void GetAllTagClassesByCategory([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out ITagClass[] ppTagClsArr, [In, MarshalAs(UnmanagedType.BStr)] string Parent);
        /// <summary>
        /// This is the category-aware variant of CreateTagClass. It takes a root and a sub category
        /// string before the same tag type and keyword inputs.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void CreateTagClassWithCategory([MarshalAs(UnmanagedType.Interface)] out ITagClass ppTag, [In, MarshalAs(UnmanagedType.BStr)] string rootCategory, [In, MarshalAs(UnmanagedType.BStr)] string subCategory, [In, ComAliasName("JALBETRA.hyperMILL.API.TagType")] TagType Type, [In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
    }

    /// <summary>
    /// Tags are attached, found and removed by keyword string. This interface uses the same
    /// out-first parameter layout as ITagManager.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("20049165-72E1-40A8-8F7F-E991E96CAFE4")]
    public interface ITaggedObject
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        void AssignTag([MarshalAs(UnmanagedType.Interface)] out ITag ppTag, [In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void GetAllTags([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out ITag[] ppTagArr);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void FindTag([MarshalAs(UnmanagedType.Interface)] out ITag ppTag, [In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveTag([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        /// <summary>
        /// A bool without MarshalAs is marshalled in COM interop as VARIANT_BOOL. The result
        /// arrives through the out parameter, not as a return value.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void DoesTagExist(out bool exists, [In, MarshalAs(UnmanagedType.BStr)] string bstrKeyword);
    }

    /// <summary>
    /// .NET does not place a base interface's members in a derived ComImport interface's vtable, so
    /// only the members declared here define this interface's slots. Reordering, adding or removing
    /// any of them shifts every later call onto the wrong native method.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("396BB9D4-95D6-4A49-8E03-1E85EAACDF2F")]
    public interface IText : ICadEntity
    {
        [DispId(1)]
        int IsATypeOf
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(2)]
        string DisplayId
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(3)]
        string Name
        {
            [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        /// <summary>
        /// The colour is passed as three separate doubles through out parameters rather than as a
        /// struct. SetColour takes them in the same r, g, b order.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void GetColour(out double r, out double g, out double b);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer
        {
            [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8)]
        bool Visibility
        {
            [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void SetVisibility([In] bool show_hide);
        /// <summary>
        /// The native side is declared to take a C-style array of 16 doubles (0x10), passed in by
        /// pointer. Callers should supply an array of exactly that length.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void Erase();
        /// <summary>
        /// Clone is a read-only property, so each read of it calls the native getter again. It
        /// returns a generic ICadEntity, which callers must cast to a more specific interface if
        /// they need one.
        /// </summary>
        [DispId(12)]
        ICadEntity Clone
        {
            [DispId(12), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(13)]
        bool IsValid
        {
            [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// The key, type and class members are declared again here because the inherited ITag members
    /// are not part of this interface's vtable. Declaration order therefore fixes each slot.
    /// </summary>
    [ComImport, Guid("DB204E19-B225-449E-90EA-983A02C6693F"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ITextTag : ITag
    {
        [DispId(1)]
        string key
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(2)]
        int IsATypeOf
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(3)]
        ITagClass TagClass
        {
            [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// DispIds need not be contiguous, so the jump to 10 is kept as is. Late-bound callers bind
        /// text and SetText by these exact numbers.
        /// </summary>
        [DispId(10)]
        string text
        {
            [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetText([In, MarshalAs(UnmanagedType.BStr)] string value);
    }

    /// <summary>
    /// Derives from ITagClass, but as with the other derived interfaces only the members listed
    /// here form its vtable. The text-specific default-text members carry DispIds 10 and 11.
    /// </summary>
    [ComImport, Guid("30160753-6276-46E0-A530-91FF1F846765"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ITextTagClass : ITagClass
    {
        [DispId(1)]
        string KeyWord
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void SetKeyword([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(3)]
        bool Visibility
        {
            [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void SetVisibility([In] bool Visibility);
        [DispId(5)]
        int IsATypeOf
        {
            [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(6)]
        string description
        {
            [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDescription([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        [DispId(10)]
        string DefaultText
        {
            [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDefaultText([In, MarshalAs(UnmanagedType.BStr)] string text);
    }

    /// <summary>
    /// Besides name and UUID, a tool exposes named string properties, a configuration VARIANT, an
    /// indexed list of custom data entries and image rendering.
    /// </summary>
    [ComImport, Guid("80D20AAD-956E-457E-A357-231195CAF1AF"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ITool
    {
        [DispId(1)]
        string Name
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(2)]
        string UUID
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);
        /// <summary>
        /// The return is a VARIANT unmarshalled into object. Its concrete content depends on the
        /// native side and on the mode argument.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)]
        object GetCfgParameters([In] int mode);
        /// <summary>
        /// The VARIANT is passed by reference, so after the call the managed variable holds
        /// whatever value the native side left in it.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCfgParameters([In, MarshalAs(UnmanagedType.Struct)] ref object pParameters);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        uint GetCustomDataCount();
        /// <summary>
        /// Custom data is read one entry at a time: GetCustomDataCount gives the number of entries,
        /// and each call returns the name, value, data type and scope for one index through out
        /// parameters.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void GetCustomData([In] uint idx, [MarshalAs(UnmanagedType.BStr)] out string Name, [MarshalAs(UnmanagedType.BStr)] out string value, [ComAliasName("JALBETRA.hyperMILL.API.TypeToolCustomData")] out TypeToolCustomData dataType, [ComAliasName("JALBETRA.hyperMILL.API.ScopeToolCustomData")] out ScopeToolCustomData dataScope);
        /// <summary>
        /// Writes a rendered tool image to pathName. Size, colour table, axis orientation, render
        /// style and flag bits are passed straight through to the native renderer.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void CreateImage([In, MarshalAs(UnmanagedType.BStr)] string pathName, [In, ComAliasName("JALBETRA.hyperMILL.API.ToolImageType")] ToolImageType imageType, [In] uint width, [In] uint height, [In, MarshalAs(UnmanagedType.BStr)] string colorTable, [In, ComAliasName("JALBETRA.hyperMILL.API.ToolAxisOrientation")] ToolAxisOrientation axisOrientation, [In, ComAliasName("JALBETRA.hyperMILL.API.ToolRenderStyle")] ToolRenderStyle renderStyle, [In] uint flags);
        /// <summary>
        /// Returned as a raw IUnknown in object, so callers must cast it to a concrete COM
        /// interface before use.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IUnknown)]
        object GetLocalDBTool();
    }

    /// <summary>
    /// Tools reaches the tool collection, and the remaining methods change the set by tool UUID or
    /// database tool ID.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), ComImport, Guid("EEA595B4-40CA-41E5-93FF-29140EAA9D61")]
    public interface IToolSet
    {
        [DispId(1)]
        ITools Tools
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string UUID, [In, MarshalAs(UnmanagedType.BStr)] string newName);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void AddDBTool([MarshalAs(UnmanagedType.BStr)] string toolID);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void AddDBToolFromDepot([MarshalAs(UnmanagedType.BStr)] string toolID, [MarshalAs(UnmanagedType.BStr)] string depotPath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void UnlinkAllTools();
        /// <summary>
        /// The UUIDs are marshalled in as a SAFEARRAY of BSTRs, and the integer flags are passed
        /// through unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void ExportTools([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] string[] UUIDs, [In, MarshalAs(UnmanagedType.BStr)] string path, [In] int flags);
    }

    /// <summary>
    /// A count plus an integer-indexed getter, so callers enumerate the tools by looping over
    /// indexes and calling GetItem for each one.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), ComImport, Guid("AC113BAD-510C-408E-A98D-11F9487F1669")]
    public interface ITools
    {
        [DispId(1)]
        int Count
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        ITool GetItem([In] int item);
    }

    /// <summary>
    /// Declares the same first six members as ITool, with the same DispIds, so transformations are
    /// handled through the same name, UUID, property and configuration calls.
    /// </summary>
    [ComImport, Guid("0B7DA949-560A-483E-9819-BC0B10C13176"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ITransformation
    {
        [DispId(1)]
        string Name
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(2)]
        string UUID
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)]
        object GetCfgParameters([In] int mode);
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCfgParameters([In, MarshalAs(UnmanagedType.Struct)] ref object pParameters);
    }
}
