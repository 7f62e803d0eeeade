#pragma warning disable 1591

namespace JALBETRA.hyperMILL.API {
    /// <summary>
    /// Tag-class binding whose default value is three doubles. The GUID is the IID the runtime uses
    /// in QueryInterface when a COM object is cast to this type, so it must match the server
    /// exactly, and a mismatch makes every cast throw InvalidCastException. A ComImport interface's
    /// vtable is built only from its own declared members, so the members shared with ITagClass are
    /// restated here ahead of the type-specific ones. Declaration order sets slot order, so
    /// reordering or removing any member shifts every later call to the wrong slot.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1592188B-0FF8-4CCC-B0ED-A52842857AE7")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface IRGBTagClass : JALBETRA.hyperMILL.API.ITagClass {

        /// <summary>
        /// DispId 1 appears on both the property and its getter, so late-bound IDispatch callers
        /// reach this name with id 1, while early-bound calls use the vtable slot instead.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string KeyWord {
            // Because of the BStr return, the runtime converts the native BSTR into a managed
            // string and frees the native copy, and a null BSTR arrives as null.
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Keyword changes go through this method because the property has no setter. The managed
        /// string is copied into a BSTR that lives only for the duration of the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetKeyword([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyWord);

        /// <summary>
        /// In COM interop a bool without MarshalAs crosses as VARIANT_BOOL, so the server's -1 and
        /// 0 become true and false here.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        bool Visibility {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// This is the write side of Visibility, and the bool is marshaled as VARIANT_BOOL in the
        /// other direction.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetVisibility([System.Runtime.InteropServices.InAttribute()] bool Visibility);

        /// <summary>
        /// The value comes back as a raw int with no enum type attached, so callers compare it as a
        /// number.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        int IsATypeOf {
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Member names matter only to C# callers. DispId 6 and the vtable position are what bind
        /// the call, so renaming this member is harmless but renumbering it or moving it is not.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        string description {
            [System.Runtime.InteropServices.DispIdAttribute(6)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Parameter names are not part of the vtable or DispId contract, so this argument is
        /// matched by position alone.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDescription([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyWord);

        /// <summary>
        /// The caller allocates the double array and passes it, and the marshaler hands the server
        /// a pointer to its first element. The array must hold at least three elements, because
        /// SizeConst=3 only sizes native-to-managed copies and does not grow or check a managed
        /// array.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DefaultValue([System.Runtime.InteropServices.OutAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst=3)] double[] rgb);

        /// <summary>
        /// The layout is the same as DefaultValue but runs the other way: the server reads three
        /// doubles from the caller's array, for example new double[] { 1.0, 0.5, 0.0 }. This
        /// declaration applies no range check to the values.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDefaultValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst=3)] double[] rgb);
    }

    /// <summary>
    /// Tag instance that holds a list of reals, as opposed to the TagClass interfaces, which
    /// describe a kind of tag and its default. The ITag members are restated first for the same
    /// vtable-layout reason given above. key, IsATypeOf and TagClass take DispIds 1 to 3, and the
    /// value accessors start at 10.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("40072640-2462-4D11-A6E5-D0D31C2AAFDC")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface IRealArrayTag : JALBETRA.hyperMILL.API.ITag {

        /// <summary>
        /// The name is lower-case here but KeyWord on the class interfaces. Binding goes by DispId
        /// and slot, not by name.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string key {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(2)]
        int IsATypeOf {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// This returns the class object typed as the base ITagClass. To reach typed defaults, a
        /// caller casts it, for example to IRealArrayTagClass. That cast performs a QueryInterface
        /// and throws InvalidCastException if the object lacks that IID.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        JALBETRA.hyperMILL.API.ITagClass TagClass {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// The values come back as a SAFEARRAY of VARIANT, so each element is a boxed value whose
        /// runtime type follows its variant type; for example, VT_R8 becomes a boxed double.
        /// Callers convert each element themselves, and an empty safearray yields a zero-length
        /// array.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_VARIANT)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object[] GetRealArray();

        /// <summary>
        /// This method writes in a different shape from the one GetRealArray reads. It takes a
        /// SAFEARRAY of VT_R8 built from a double[], and size travels as a separate argument that
        /// this declaration does not derive from pSA.Length. A round trip therefore needs the
        /// object[] converted back to double[] first.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetRealArray([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_R8)] double[] pSA, [System.Runtime.InteropServices.InAttribute()] int size);
    }

    /// <summary>
    /// Class-side counterpart of IRealArrayTag, holding a keyword, visibility, description and a
    /// default list of reals. Its default accessors mirror the tag's value accessors: they read a
    /// VARIANT safearray and write a VT_R8 safearray plus a count.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("24F5DAB3-6913-4A16-8054-CF970B1940A1")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface IRealArrayTagClass : JALBETRA.hyperMILL.API.ITagClass {

        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string KeyWord {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetKeyword([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyWord);

        [System.Runtime.InteropServices.DispIdAttribute(3)]
        bool Visibility {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetVisibility([System.Runtime.InteropServices.InAttribute()] bool Visibility);

        [System.Runtime.InteropServices.DispIdAttribute(5)]
        int IsATypeOf {
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(6)]
        string description {
            [System.Runtime.InteropServices.DispIdAttribute(6)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDescription([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyWord);

        /// <summary>
        /// Here the default is a method, not a property as on IRealTagClass. Each call returns a
        /// fresh managed copy of the safearray, so editing that copy does not change the server's
        /// default until SetDefaultValue is called.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_VARIANT)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object[] DefaultValue();

        /// <summary>
        /// Example: new double[] { 0.1, 0.2 } is passed with size 2. The array and the count are
        /// marshaled independently of each other.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDefaultValue([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_R8)] double[] pSA, [System.Runtime.InteropServices.InAttribute()] int size);
    }

    /// <summary>
    /// Tag instance that holds a single double. Real reads the value, SetReal writes it, and
    /// TagClass links back to the tag's class object.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("BC1917CA-DC37-4C2F-945B-838FAAB86CB1")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface IRealTag : JALBETRA.hyperMILL.API.ITag {

        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string key {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(2)]
        int IsATypeOf {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(3)]
        JALBETRA.hyperMILL.API.ITagClass TagClass {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// double is blittable and crosses unchanged, so NaN and infinities pass through as they
        /// are.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        double Real {
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// This is the only write path for the value, because Real has no setter.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetReal([System.Runtime.InteropServices.InAttribute()] double value);
    }

    /// <summary>
    /// Definition side of a single-real tag. Its default is a getter-only property here, and it is
    /// written back through SetDefaultValue.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("8B0DD0A4-41CA-4F22-9FC5-FC244A00F58F")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface IRealTagClass : JALBETRA.hyperMILL.API.ITagClass {

        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string KeyWord {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetKeyword([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyWord);

        [System.Runtime.InteropServices.DispIdAttribute(3)]
        bool Visibility {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetVisibility([System.Runtime.InteropServices.InAttribute()] bool Visibility);

        [System.Runtime.InteropServices.DispIdAttribute(5)]
        int IsATypeOf {
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(6)]
        string description {
            [System.Runtime.InteropServices.DispIdAttribute(6)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDescription([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string KeyWord);

        /// <summary>
        /// The same DispId, 10, serves as a property here and as a method on IRealArrayTagClass.
        /// Each interface has its own dispatch table, so the two do not collide.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        double DefaultValue {
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDefaultValue([System.Runtime.InteropServices.InAttribute()] double value);
    }

    /// <summary>
    /// Resource and path queries on the host: directories, a version string, file and application
    /// lookups, message text, language and search-path registration. This interface derives from no
    /// tag interface, so in its dual vtable these members follow directly after the IUnknown and
    /// IDispatch methods.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("BA36AFE7-A97E-4CA2-BE63-865F821878F7")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface IResourceMgr {

        [System.Runtime.InteropServices.DispIdAttribute(1)]
        string GlobalWorkingSpace {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// The version is a string, not a numeric value, so any comparison requires the caller to
        /// parse it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        string Version {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(3)]
        string ProjectsDirectory {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// This returns a BSTR converted to a managed string for the given application name. The
        /// declaration does not say what comes back for an unknown name.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        string GetUtilAppPath([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string appName);

        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        string GetFilePath([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);

        /// <summary>
        /// The three strings are marshaled as separate BSTRs in the declared order. Swapping
        /// fileName and id still compiles but passes the wrong values.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        string GetMessage([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string id, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string defMsg);

        /// <summary>
        /// The language is a method here rather than a property, so it is called as GetLanguage()
        /// and has no late-bound property syntax.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        string GetLanguage();

        /// <summary>
        /// This method returns nothing, so a failure reaches the caller only as an exception mapped
        /// from the failing HRESULT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetAdditionalSearchPath([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string designation, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string path);
    }

    /// <summary>
    /// Selection interface whose Set filter calls each take their own geometry or tolerance
    /// arguments, with AutoSelect returning entities as ICadEntity[]. Like the other interfaces, it
    /// is bound by IID, vtable order and DispId.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("37C09DA6-1B27-48F4-A387-3F24F2DB05C4")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface ISelector {

        /// <summary>
        /// The filter is read back as an int, while SetFilter takes CadEntityType. An enum marshals
        /// as its underlying integer, so a caller casts, for example (CadEntityType)sel.Filter, to
        /// compare the two.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        int Filter {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// ComAliasName only records the type-library alias name; marshaling uses the enum's
        /// integer value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.ComAliasNameAttribute("JALBETRA.hyperMILL.API.CadEntityType")] JALBETRA.hyperMILL.API.CadEntityType Filter);

        /// <summary>
        /// The marshaler turns the SAFEARRAY of IDispatch into ICadEntity[]. Each element is
        /// wrapped in a runtime callable wrapper and cast to ICadEntity, and an empty safearray
        /// gives a zero-length array.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        JALBETRA.hyperMILL.API.ICadEntity[] AutoSelect();

        /// <summary>
        /// Plain int count. The declaration does not tie it to the length of any array returned by
        /// AutoSelect.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        int Count {
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// This method takes no arguments and returns nothing. Its only observable result from here
        /// is a failing HRESULT surfacing as an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ClearFilter();

        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetVisibilityFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.ComAliasNameAttribute("JALBETRA.hyperMILL.API.VisSelectType")] JALBETRA.hyperMILL.API.VisSelectType Filter);

        /// <summary>
        /// Entities arrive as object[] rather than ICadEntity[]. Each element must be a COM object
        /// that exposes IDispatch to fit VT_DISPATCH, so ICadEntity values from AutoSelect can be
        /// copied into an object[]. Because the parameter is ref, the caller passes a variable, for
        /// example object[] ents = ...; sel.SetLassoFilter(ref ents);.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetLassoFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH)] ref object[] pCadEnts);

        /// <summary>
        /// p1 and p2 are each passed as a pointer to three doubles, so each array must hold at
        /// least three elements, for example new double[] { 0, 0, 0 } and new double[] { 10, 10, 0
        /// }.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetWindowFilter([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst=3)] double[] p1, [System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst=3)] double[] p2);

        /// <summary>
        /// center follows the same three-double pointer rule, and radius is a plain double with no
        /// range check in this declaration.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCircularFilter([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst=3)] double[] center, [System.Runtime.InteropServices.InAttribute()] double radius);

        /// <summary>
        /// The four doubles after center are passed positionally in the order radius1, radius2,
        /// startAngle, endAngle. No unit conversion or ordering check happens in this declaration.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetSectorFilter([System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeConst=3)] double[] center, [System.Runtime.InteropServices.InAttribute()] double radius1, [System.Runtime.InteropServices.InAttribute()] double radius2, [System.Runtime.InteropServices.InAttribute()] double startAngle, [System.Runtime.InteropServices.InAttribute()] double endAngle);

        /// <summary>
        /// cadEnt is marshaled as an interface pointer for ICadEntity, and angularTol is passed as
        /// a raw double.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetTangentialFaceFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] JALBETRA.hyperMILL.API.ICadEntity cadEnt, [System.Runtime.InteropServices.InAttribute()] double angularTol);

        /// <summary>
        /// globalFlag, like the other bool parameters in this interface, crosses as VARIANT_BOOL,
        /// and the two tolerances are passed positionally as angularTol and then linearTol.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCoplanarFaceFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] JALBETRA.hyperMILL.API.ICadEntity cadEnt, [System.Runtime.InteropServices.InAttribute()] double angularTol, [System.Runtime.InteropServices.InAttribute()] double linearTol, [System.Runtime.InteropServices.InAttribute()] bool globalFlag);

        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCoaxialFaceFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] JALBETRA.hyperMILL.API.ICadEntity cadEnt, [System.Runtime.InteropServices.InAttribute()] double angularTol, [System.Runtime.InteropServices.InAttribute()] double linearTol, [System.Runtime.InteropServices.InAttribute()] bool globalFlag);

        /// <summary>
        /// The three doubles follow the order linearTol, minlength, maxlength, and the two flags
        /// follow the order sameFlag, deg45flag. Swapping arguments of the same type still compiles
        /// but changes the meaning.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetChamferFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] JALBETRA.hyperMILL.API.ICadEntity cadEnt, [System.Runtime.InteropServices.InAttribute()] double linearTol, [System.Runtime.InteropServices.InAttribute()] double minlength, [System.Runtime.InteropServices.InAttribute()] double maxlength, [System.Runtime.InteropServices.InAttribute()] bool sameFlag, [System.Runtime.InteropServices.InAttribute()] bool deg45flag);

        /// <summary>
        /// The parameter order is linearTol, minrad, maxrad, then sameRadiusFlag. minrad and maxrad
        /// are not checked against each other in this declaration.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetFilletFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] JALBETRA.hyperMILL.API.ICadEntity cadEnt, [System.Runtime.InteropServices.InAttribute()] double linearTol, [System.Runtime.InteropServices.InAttribute()] double minrad, [System.Runtime.InteropServices.InAttribute()] double maxrad, [System.Runtime.InteropServices.InAttribute()] bool sameRadiusFlag);

        /// <summary>
        /// Two independent ref SAFEARRAYs of IDispatch are passed. Each must be an object[]
        /// variable whose elements are COM objects, as described for SetLassoFilter.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetLimitingSurfaceFilter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH)] ref object[] pCadEnts1, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH)] ref object[] pCadEnts2);
    }
}
