/*
 * Declares interop types: six enums whose members carry explicit int values, and a COM-creatable
 * class whose two methods have no managed body and are forwarded by the runtime to an external COM
 * object. Constructing GridAttributesClass has the runtime create the COM object named by its
 * GUID. Add sends a name as a BSTR and a value as a VARIANT, and NextAttribute returns a BSTR
 * converted to a managed string. The class has no fields, so no state is kept on the managed side.
 */
namespace RalriLia
{
    
    
    /// <summary>
    /// Values run from 0 to 50 and then from 65 to 74, so the range has a gap. A check such as
    /// value &lt;= 74 also accepts 51 through 64, which name no member. An array indexed by this
    /// enum needs 75 slots, 14 of them unused. Enum.IsDefined tests whether an integer names a
    /// member.
    /// </summary>
    public enum GM_MATCHING_OPTION
    {
        
        GM_MATCHING_OPTION_Free = 0,
        
        GM_MATCHING_OPTION_G0target = 1,
        
        GM_MATCHING_OPTION_G0target_G1init = 2,
        
        GM_MATCHING_OPTION_G0target_G1init_G2init = 3,
        
        GM_MATCHING_OPTION_G0target_G1target = 4,
        
        GM_MATCHING_OPTION_G0target_G1target_G2target = 5,
        
        GM_MATCHING_OPTION_G1target = 6,
        
        GM_MATCHING_OPTION_G1target_G2target = 7,
        
        GM_MATCHING_OPTION_G0init_G1target = 8,
        
        GM_MATCHING_OPTION_G0init_G1target_G2target = 9,
        
        GM_MATCHING_OPTION_Linetarget = 10,
        
        GM_MATCHING_OPTION_Planetarget = 11,
        
        GM_MATCHING_OPTION_CV_G0target_G1init = 12,
        
        GM_MATCHING_OPTION_CV_G0target_G1init_G2init = 13,
        
        GM_MATCHING_OPTION_CV_G0target_G1target = 14,
        
        GM_MATCHING_OPTION_CV_G0target_G1target_G2target = 15,
        
        GM_MATCHING_OPTION_CV_G1target = 16,
        
        GM_MATCHING_OPTION_CV_G1target_G2target = 17,
        
        GM_MATCHING_OPTION_CV_G0init_G1target = 18,
        
        GM_MATCHING_OPTION_CV_G0init_G1target_G2target = 19,
        
        GM_MATCHING_OPTION_CV_G0target_G1Planeinit = 20,
        
        GM_MATCHING_OPTION_CV_G0target_G1G2Planeinit = 21,
        
        GM_MATCHING_OPTION_CV_G0init_G1Planetarget = 22,
        
        GM_MATCHING_OPTION_CV_G0init_G1G2Planetarget = 23,
        
        GM_MATCHING_OPTION_CV_G0target_G1Planetarget = 24,
        
        GM_MATCHING_OPTION_CV_G0target_G1G2Planetarget = 25,
        
        GM_MATCHING_OPTION_CV_G1Planetarget = 26,
        
        GM_MATCHING_OPTION_CV_G1G2Planetarget = 27,
        
        GM_MATCHING_OPTION_CV_G0target_G1init_Planeinit = 28,
        
        GM_MATCHING_OPTION_CV_G0init_G1target_Planetarget = 29,
        
        GM_MATCHING_OPTION_CV_G0target_G1target_Planetarget = 30,
        
        GM_MATCHING_OPTION_CV_G1target_Planetarget = 31,
        
        GM_MATCHING_OPTION_CV_SF_G0init_G1Planetarget = 32,
        
        GM_MATCHING_OPTION_CV_SF_G0init_G1G2Planetarget = 33,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1Planetarget = 34,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1G2Planetarget = 35,
        
        GM_MATCHING_OPTION_CV_SF_G1Planetarget = 36,
        
        GM_MATCHING_OPTION_CV_SF_G1G2Planetarget = 37,
        
        GM_MATCHING_OPTION_SF_CV_G0target_G1target = 38,
        
        GM_MATCHING_OPTION_SF_CV_G0target_G1Planetarget = 39,
        
        GM_MATCHING_OPTION_CV_SF_G0init_G1G2NormalPlanetarget = 40,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1G2NormalPlanetarget = 41,
        
        GM_MATCHING_OPTION_CV_SF_G1G2NormalPlanetarget = 42,
        
        GM_MATCHING_OPTION_CV_SF_G0init_G1G2NormalPlanetarget_G2target = 43,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1G2NormalPlanetarget_G2target = 44,
        
        GM_MATCHING_OPTION_CV_SF_G1G2NormalPlanetarget_G2target = 45,
        
        GM_MATCHING_OPTION_SF_CV_G0target_G1Planetarget_G2target = 46,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1Planetarget_Planeinit = 47,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1Planetarget_Planeinit_G2target = 48,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1Planetarget_TcNsPlaneinit = 49,
        
        GM_MATCHING_OPTION_CV_SF_G0target_G1Planetarget_TcNsPlaneinit_G2target = 50,
        
        /// <summary>
        /// The numbering jumps from 50 to 65 here. A member inserted without an explicit value
        /// takes the previous value plus one, so one placed after 50 would get 51, and one appended
        /// after 74 would get 75.
        /// </summary>
        GM_MATCHING_OPTION_CV_G0target_G1init_G2init_G3init = 65,
        
        GM_MATCHING_OPTION_CV_G0target_G1target_G2target_G3target = 66,
        
        GM_MATCHING_OPTION_CV_G0init_G1target_G2target_G3target = 67,
        
        GM_MATCHING_OPTION_CV_G1target_G2target_G3target = 68,
        
        GM_MATCHING_OPTION_SF_CV_G1target = 69,
        
        GM_MATCHING_OPTION_SF_CV_G1Planetarget = 70,
        
        GM_MATCHING_OPTION_SF_CV_G1Planetarget_G2target = 71,
        
        GM_MATCHING_OPTION_SF_CV_G0init_G1target = 72,
        
        GM_MATCHING_OPTION_SF_CV_G0init_G1Planetarget = 73,
        
        GM_MATCHING_OPTION_SF_CV_G0init_G1Planetarget_G2target = 74,
    }
    
    /// <summary>
    /// Members are numbered 0 through 24 without gaps, so any int in that range names a member. A
    /// cast from int never rejects values outside that range.
    /// </summary>
    public enum GM_PRESERVING_OPTION
    {
        
        GM_PRESERVING_OPTION_Free = 0,
        
        GM_PRESERVING_OPTION_G0init = 1,
        
        GM_PRESERVING_OPTION_G0init_G1init = 2,
        
        GM_PRESERVING_OPTION_G0init_G1init_G2init = 3,
        
        GM_PRESERVING_OPTION_G1init = 4,
        
        GM_PRESERVING_OPTION_G1init_G2init = 5,
        
        GM_PRESERVING_OPTION_Lineinit = 6,
        
        GM_PRESERVING_OPTION_Planeinit = 7,
        
        GM_PRESERVING_OPTION_CV_G0init_G1init = 8,
        
        GM_PRESERVING_OPTION_CV_G0init_G1init_G2init = 9,
        
        GM_PRESERVING_OPTION_CV_G1init = 10,
        
        GM_PRESERVING_OPTION_CV_G1init_G2init = 11,
        
        GM_PRESERVING_OPTION_CV_G0init_G1Planeinit = 12,
        
        GM_PRESERVING_OPTION_CV_G0init_G1G2Planeinit = 13,
        
        GM_PRESERVING_OPTION_CV_G1Planeinit = 14,
        
        GM_PRESERVING_OPTION_CV_G1G2Planeinit = 15,
        
        GM_PRESERVING_OPTION_CV_G0init_G1init_Planeinit = 16,
        
        GM_PRESERVING_OPTION_CV_G1init_Planeinit = 17,
        
        GM_PRESERVING_OPTION_Projection = 18,
        
        GM_PRESERVING_OPTION_CV_G0init_G1init_G2init_G3init = 19,
        
        GM_PRESERVING_OPTION_CV_G1init_G2init_G3init = 20,
        
        GM_PRESERVING_OPTION_GlobalPlane = 21,
        
        GM_PRESERVING_OPTION_SlideLine = 22,
        
        GM_PRESERVING_OPTION_SlideLine_G1Perp = 23,
        
        GM_PRESERVING_OPTION_G1Perp = 24,
    }
    
    /// <summary>
    /// Zero is the NONE member, so a default-initialized field or zeroed memory of this type reads
    /// as NONE.
    /// </summary>
    public enum GM_ROUNDNESS_OPTIMIZATION_TYPE
    {
        
        GM_ROUNDNESS_OPTIMIZATION_NONE = 0,
        
        GM_ROUNDNESS_OPTIMIZATION_GLOBAL = 1,
        
        GM_ROUNDNESS_OPTIMIZATION_UNIFORM = 2,
        
        GM_ROUNDNESS_OPTIMIZATION_VARIABLE = 3,
    }
    
    /// <summary>
    /// Only 0 and 1 are named, and a default value of this type is Free.
    /// </summary>
    public enum GM_SMOOTHING_OPTION
    {
        
        GM_SMOOTHING_OPTION_Free = 0,
        
        GM_SMOOTHING_OPTION_G0target = 1,
    }
    
    /// <summary>
    /// The member prefix differs from the type name; a default value of this type is the FREE
    /// member.
    /// </summary>
    public enum GM_VIRTUAL_VERTICE_TYPE
    {
        
        GM_VIRTUAL_VERTICES_TYPE_FREE = 0,
        
        GM_VIRTUAL_VERTICES_TYPE_FUZZY = 1,
        
        GM_VIRTUAL_VERTICES_TYPE_STRONG = 2,
    }
    
    /// <summary>
    /// ComImport with this GUID makes new GridAttributesClass() ask COM for the object registered
    /// under that CLSID, and FCanCreate marks it creatable. ClassInterfaceType.None means no class
    /// interface is generated, so callers reach the methods through the declared interfaces or
    /// these declarations. Construction throws a COMException when nothing is registered under the
    /// GUID.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("20267A3F-1B61-4666-968B-DB3EDDFC36D8")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    public class GridAttributesClass : IGridAttributes, GridAttributes
    {
        
        /// <summary>
        /// InternalCall with extern means the runtime forwards the call to the COM object. Name is
        /// marshaled as a BSTR. Value, an object marked UnmanagedType.Struct, goes as a VARIANT, so
        /// it must be convertible, such as a number, string, bool or COM object. DispId 1 is the ID
        /// used for late-bound calls.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        public virtual extern void Add(
                    [System.Runtime.InteropServices.In()]
                    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] 
                    string Name, 
                    [System.Runtime.InteropServices.In()]
                    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] 
                    object Value);
        
        /// <summary>
        /// The marshaler copies the returned BSTR into a managed string and frees it, and a null
        /// BSTR comes back as null. DispId 3 is the ID used for late-bound calls.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string NextAttribute();
    }
    
    /// <summary>
    /// No member has the value 0, so a default value or uninitialized field of this type names no
    /// member. The named values run from 1 to 4.
    /// </summary>
    public enum HANDLE_ERROR_OPT
    {
        
        HE_MAIN_ERROR = 1,
        
        HE_SECONDARY_ERROR = 2,
        
        HE_HANDLED_ERROR = 3,
        
        HE_NESTED_ERROR = 4,
    }
}
