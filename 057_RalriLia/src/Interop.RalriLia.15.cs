/*
 * Declares managed bindings for two COM classes and the enumerations used with them. Each class is
 * a ComImport shell whose extern methods have no managed body, so the runtime forwards each call
 * to the COM object named by the class Guid and matches members by DispId. The enumerations are
 * int-valued sets of named constants. A few hold bit values whose composite members are ORs of
 * others, and several start at 1, which leaves the default value 0 without a name.
 */
namespace RalriLia
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Constructing this class with new creates the COM object registered under this Guid.
    /// ClassInterfaceType.None means no class interface is generated, so late-bound clients reach
    /// the members only through the four listed interfaces.
    /// </summary>
    [ComImport()]
    [Guid("D3442099-C991-11D3-BDD6-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDXhatchClass : ITDXhatch, TDXhatch, ISmartId, ITDEntity2
    {
        
        /// <summary>
        /// The Document argument is passed in only, as an interface pointer, and the result comes
        /// back as an IObject interface pointer. Clone uses DispId 3 here and in TDVariableClass,
        /// as both classes implement the same interface.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In()] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        /// <summary>
        /// SpecialName marks this as a property getter that takes an argument. The argument is
        /// optional, so a C# caller that omits it passes 0. The result is marshaled as a raw
        /// IDispatch pointer and typed as object, so a caller has to cast it, or use dynamic, to
        /// reach any member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [DispIdAttribute(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In()] [Optional] [DefaultParameterValue(0)] int trick);

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(12)]
        public virtual extern void Update();

        /// <summary>
        /// The matrix is marshaled in only, as an interface pointer; nothing is copied back to the
        /// caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(13)]
        public virtual extern void SetMove([In()] [MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(14)]
        public virtual extern void Draw();

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(24)]
        public virtual extern bool isDeleted();

        /// <summary>
        /// Both arrays are marshaled as SAFEARRAYs of IDispatch pointers: the first has ISmartId as
        /// its element type and the second has IPoint. Both are passed by reference. wp is
        /// optional, so omitting it passes null.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(41)]
        public virtual extern void SetBoundaries([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pCvs, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref System.Array pPts, [In()] [Optional] [DefaultParameterValue(null)] [MarshalAs(UnmanagedType.Interface)] TDArs wp);

        /// <summary>
        /// The result comes back as a SAFEARRAY of IDispatch pointers typed as ISmartId and
        /// surfaces as an untyped System.Array, so elements need casting. Its DispId, 42, sits next
        /// to SetBoundaries' 41.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(42)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern System.Array GetBoundaries();
    }
    
    /// <summary>
    /// Like TDXhatchClass, this is a ComImport shell bound by its Guid with no generated class
    /// interface. It implements three interfaces rather than four and leaves out ITDEntity2. Its
    /// Clone and get_SmartId use the same DispIds, 3 and 5, as the other class.
    /// </summary>
    [ComImport()]
    [Guid("D3442097-C991-11D3-BDD6-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDVariableClass : ITDVariable, TDVariable, ISmartId
    {

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In()] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [DispIdAttribute(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In()] [Optional] [DefaultParameterValue(0)] int trick);

        /// <summary>
        /// The object is handed over as an interface pointer, marshaled in only.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(13)]
        public virtual extern void Assign([In()] [MarshalAs(UnmanagedType.Interface)] ISmartId pObj);

        /// <summary>
        /// Takes the same kind of ISmartId argument as Assign, also marshaled in only, under the
        /// next DispId, 14.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [DispIdAttribute(14)]
        public virtual extern void Deassign([In()] [MarshalAs(UnmanagedType.Interface)] ISmartId pVal);

        /// <summary>
        /// This getter and set_ValueSet share DispId 24, as a COM property's get and put do, and
        /// SpecialName on both marks them as an accessor pair. Neither carries MarshalAs, so
        /// default marshaling applies to the System.Array, unlike GetBoundaries, which fixes the
        /// element type.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [DispIdAttribute(24)]
        public virtual extern System.Array get_ValueSet();

        /// <summary>
        /// The array is passed by reference and tagged [In].
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        [DispIdAttribute(24)]
        public virtual extern void set_ValueSet([In()] ref System.Array pVal);
    }

    /// <summary>
    /// The three values run from 0 to 2, so a variable of this type defaults to TD_BY_VALUE.
    /// </summary>
    public enum TD_ATTRIBUTE
    {
        TD_BY_VALUE = 0,
        TD_BY_LAYER = 1,
        TD_BY_SOLID = 2,
    }

    public enum TD_BALLOON_STACKING_TYPE
    {
        TD_BALLOON_STACK_NONE = 0,
        TD_BALLOON_STACK_HORIZONTLE = 1,
        TD_BALLOON_STACK_VERTICAL_UP = 2,
        TD_BALLOON_STACK_VERTICAL_DOWN = 3,
    }

    public enum TD_BOOLOPTION_TYPE
    {
        TD_BOOL_UNION = 0,
        TD_BOOL_DIFFERENCE = 1,
        TD_BOOL_INTERSECTION = 2,
        TD_BOOL_SPLIT_F = 3,
        TD_BOOL_SPLIT_ALL_F = 4,
        TD_BOOL_MERGE = 5,
    }

    public enum TD_BOOL_KEEP_TYPE
    {
        TD_BOOL_KEEP_NONE = 0,
        TD_BOOL_KEEP_BOTH = 1,
        TD_BOOL_KEEP_SECOND = 2,
    }

    /// <summary>
    /// TD_BOUND_BOTH equals the bitwise OR of the two single options: 1 | 2 = 3.
    /// </summary>
    public enum TD_BOUND_TYPE
    {
        TD_BOUND_NONE = 0,
        TD_BOUND_SURFACES = 1,
        TD_BOUND_OPEN_SOLIDS = 2,
        TD_BOUND_BOTH = 3,
    }

    /// <summary>
    /// BACK_BUFFER is 0, so it is the value a variable of this type holds by default.
    /// </summary>
    public enum TD_BUFFER
    {
        BACK_BUFFER = 0,
        FRONT_BUFFER = 1,
    }

    public enum TD_CAPPING_GROUP_TYPE
    {
        CAPPING_GROUP_BoundaryCurves = 0,
        CAPPING_GROUP_InternalCurves = 1,
        CAPPING_GROUP_InternalPoints = 2,
        CAPPING_GROUP_VirtualVertices = 3,
        CAPPING_GROUP_SmoothingPoint = 4,
    }

    public enum TD_CAPPING_TYPE
    {
        TD_NO_CAPPING = 0,
        TD_TANG_CONT_CAPPING = 1,
        TD_CURV_CONT_CAPPING = 2,
    }

    public enum TD_CATERPILLAR_TYPE
    {
        TD_CATERPILLAR = 0,
        TD_SEAMING = 1,
        TD_PLUG = 2,
        TD_SLOT = 3,
        TD_SPOT = 4,
    }

    public enum TD_CHAINOFFSET_TYPE
    {
        TD_CHAINOFFSET_NONE = 0,
        TD_CHAINOFFSET_EXTEND_PARAMETER = 1,
        TD_CHAINOFFSET_EXTEND_CURVATURE = 2,
        TD_CHAINOFFSET_EXTEND_TANGENT = 3,
        TD_CHAINOFFSET_FILLET = 4,
    }

    public enum TD_CHAMFER_LAW
    {
        TD_CHAMFER_DIST_45 = 0,
        TD_CHAMFER_DIST_ANG = 1,
        TD_CHAMFER_DIST_DIST = 2,
    }

    /// <summary>
    /// Numbering starts at 1, so default(TD_CHAMFER_SELECTION), which is 0, matches no member and
    /// prints as the bare number 0.
    /// </summary>
    public enum TD_CHAMFER_SELECTION
    {
        TD_CHAMFER_ON_FACE = 1,
        TD_CHAMFER_ON_EDGE = 2,
        TD_CHAMFER_ON_NEXT_EDGE = 3,
        TD_CHAMFER_ON_SINGLE_EDGE = 4,
        TD_CHAMFER_ON_FEATURE_EDGE = 5,
        TD_CHAMFER_ON_NEXT_SINGLE_EDGE = 6,
    }

    public enum TD_CHANGE
    {
        TD_BLANK = 0,
        TD_UNBLANK = 1,
        TD_DELETE = 2,
        TD_CHANGE_ATTRIBUTE = 3,
    }

    public enum TD_CLOSEPROFILEMODE
    {
        TD_DONTCLOSEPROFILE = 0,
        TD_CLOSEPROFILE = 1,
        TD_CLOSEFORCEDPROFILE = 2,
    }

    /// <summary>
    /// TD_COLOR_INTERP_NONE sits below the valid modes, so a check such as value &gt;= 0 separates
    /// the real interpolation modes, 0 to 2, from none.
    /// </summary>
    public enum TD_COLOR_INTERP_MODE
    {
        TD_COLOR_INTERP_NONE = -1, // 0xFFFFFFFF
        TD_COLOR_INTERP_HSV = 0,
        TD_COLOR_INTERP_RGB = 1,
        TD_COLOR_INTERP_YMC = 2,
    }

    public enum TD_COMMAND_PROPERTY
    {
        TD_CMD_UNDO_LABEL = 0,
        TD_CMD_SL_VISIBLE = 1,
        TD_CMD_DOCUMENT_ACTIVE = 2,
        TD_CMD_APPLY_ENABLED = 3,
        TD_CMD_UNDO_ENABLED = 4,
        TD_CMD_ICON = 5,
        TD_CMD_CHECK_UPDLIST = 6,
        TD_CMD_MORE_OPTIONS_PERSISTENT = 7,
        TD_CMD_KEY = 8,
        TD_CMD_UNDO_AUTOREPLAY = 9,
        TD_CMD_SEMIMODAL = 10,
    }

    public enum TD_COMPDEF_SELECTION
    {
        TD_COMPDEF_CURR_LEVEL_ONLY = 0,
        TD_COMPDEF_BELOW_CURR_LEVEL = 1,
        TD_COMPDEF_ALL = 2,
    }

    public enum TD_CONE_DEFINITION
    {
        TD_CONE_NOTRUNCATION = 0,
        TD_CONE_MINORRADIUS = 1,
        TD_CONE_VERTEXANGLE = 2,
        TD_CONE_TAPERRATIO = 3,
    }

    /// <summary>
    /// The negative values from -11 to -1 hold the dimensional entries: length, distance, angle and
    /// radius. Zero is TD_CONSTRAINT_NONE, and 1 to 30 hold the geometric relations, so the sign of
    /// a value alone tells the two groups apart.
    /// </summary>
    public enum TD_CONSTRAINT_TYPE
    {
        TD_LENGTH = -11,
        TD_DISTANCE = -10,
        TD_ANGULAR = -9,
        TD_DIST_LN_LN = -8,
        TD_DIST_PT_LN = -7,
        TD_DIST_DBL_PT_LN = -6,
        TD_DX_PT_PT = -5,
        TD_DY_PT_PT = -4,
        TD_DIST_PT_PT = -3,
        TD_RADIUS = -2,
        TD_DIAMETER = -1,
        TD_CONSTRAINT_NONE = 0,
        TD_COINCIDENT = 1,
        TD_COINCIDENT_X = 2,
        TD_COINCIDENT_Y = 3,
        TD_COLLINEAR = 4,
        TD_COLLINEAR_LN_LN = 5,
        TD_COLLINEAR_LN_PT = 6,
        TD_FIXED_DIRECTION = 7,
        TD_GROUND = 8,
        TD_GROUND_X = 9,
        TD_GROUND_Y = 10,
        TD_HORIZONTAL = 11,
        TD_PARALLEL = 12,
        TD_PERPENDICULAR = 13,
        TD_POINT_ON_CIRCARC = 14,
        TD_SPLINE_INTERP = 15,
        TD_TANGENT = 16,
        TD_VERTICAL = 17,
        TD_SYMMETRY = 18,
        TD_EQUAL_RADIUS = 19,
        TD_EQUAL_LENGTH = 20,
        TD_EQUAL_CURVATURE = 21,
        TD_OFFSET = 22,
        TD_COINCIDENCE_Z = 23,
        TD_GROUND_Z = 24,
        TD_ALONGZ = 25,
        TD_PARALLEL_XY = 26,
        TD_PARALLEL_XZ = 27,
        TD_PARALLEL_YZ = 28,
        TD_COPLANARITY = 29,
        TD_POINT_ON_SURFACE = 30,
    }

    public enum TD_CONTINUITY
    {
        TD_EG0 = 0,
        TD_EG1 = 1,
        TD_EG2 = 2,
    }

    public enum TD_CURSOR_TYPE
    {
        TD_CURSOR_NORMAL = 0,
        TD_CURSOR_BLANK = 1,
        TD_CURSOR_UNBLANK = 2,
        TD_CURSOR_DIMENSION = 3,
    }

    public enum TD_CURVE_CLEAN_MODE
    {
        TD_CC_NONE = 0,
        TD_CC_BASIC_CLEAN = 1,
    }

    /// <summary>
    /// Only two values, 0 and 1, so FIRST is the default.
    /// </summary>
    public enum TD_CV_END
    {
        FIRST = 0,
        SECOND = 1,
    }

    public enum TD_DATUM_AXIS_TYPE
    {
        TD_DAXIS_EDGE = 0,
        TD_DAXIS_2PTS = 1,
        TD_DAXIS_FEAT = 2,
    }

    /// <summary>
    /// Numbering starts at 1, so 0, the default for a new variable, has no name here.
    /// </summary>
    public enum TD_DATUM_PLANE_EXTENSION
    {
        TD_DPLANE_BOUND_TO_OBJECT = 1,
        TD_DPLANE_BOUND_TO_FACE = 2,
        TD_DPLANE_BOUND_TO_WH = 3,
    }

    public enum TD_DATUM_POINT_ON_AXIS_TYPE
    {
        TD_DPOINT_AXIS_NONE = 0,
        TD_DPOINT_AXIS_ALONG = 1,
    }

    public enum TD_DATUM_POINT_ON_EDGE_TYPE
    {
        TD_DPOINT_EDGE_NONE = 0,
        TD_DPOINT_EDGE_CENTER = 1,
        TD_DPOINT_EDGE_ALONG = 2,
    }

    public enum TD_DATUM_POINT_ON_FACE_TYPE
    {
        TD_DPOINT_FACE_INT = 0,
        TD_DPOINT_FACE_POLAR = 1,
        TD_DPOINT_FACE_ALONG_FROM_EDGE = 2,
        TD_DPOINT_FACE_FROM_2EDGES = 3,
        TD_DPOINT_FACE_PARAM = 4,
        TD_DPOINT_FACE_CYLINDRICAL = 5,
    }

    public enum TD_DIMENSION_DATA
    {
        TD_DIM_TEXT_BBOX = 0,
        TD_DIM_TOLL_OUT = 1,
        TD_DIM_TOT_DIM = 2,
        TD_DIM_TEXT_CENTER = 3,
        TD_DIM_LIN_INVERT = 4,
        TD_DIM_REF1_NPTS = 5,
        TD_DIM_REF1_PTS = 6,
        TD_DIM_REF2_NPTS = 7,
        TD_DIM_REF2_PTS = 8,
        TD_DIM_FRAME_PTS = 9,
        TD_DIM_STEM_INFO = 10,
        TD_DIM_ARROW_POS = 11,
        TD_DIM_ARROW1_ORI = 12,
        TD_DIM_ARROW2_ORI = 13,
        TD_DIM_JOG1_NPTS = 14,
        TD_DIM_JOG1_PTS = 15,
        TD_DIM_JOG2_NPTS = 16,
        TD_DIM_JOG2_PTS = 17,
    }

    /// <summary>
    /// Numbering starts at 1 and skips 15, going from TD_DIRECTION_TANGENT_U_INV = 14 to
    /// TD_DIRECTION_TANGENT_V = 16. Casting 0 or 15 to this type therefore gives values that no
    /// member names.
    /// </summary>
    public enum TD_DIRECTION_TYPE
    {
        TD_DIRECTION_2PTS = 1,
        TD_DIRECTION_LINE = 2,
        TD_DIRECTION_WP_X = 3,
        TD_DIRECTION_WP_Y = 4,
        TD_DIRECTION_WP_Z = 5,
        TD_DIRECTION_INVERTED = 6,
        TD_DIRECTION_TANGENT = 7,
        TD_DIRECTION_TANGENT_INV = 8,
        TD_DIRECTION_NORMAL = 9,
        TD_DIRECTION_NORMAL_INV = 10,
        TD_DIRECTION_BINORMAL = 11,
        TD_DIRECTION_BINORMAL_INV = 12,
        TD_DIRECTION_TANGENT_U = 13,
        TD_DIRECTION_TANGENT_U_INV = 14,
        TD_DIRECTION_TANGENT_V = 16,
        TD_DIRECTION_TANGENT_V_INV = 17,
        TD_DIRECTION_UNDEF = 18,
        TD_DIRECTION_PT_VERS = 19,
        TD_DIRECTION_SRF_AXIS = 20,
    }

    public enum TD_DISPLAY_MODE
    {
        TD_MINIMIZED = 0,
        TD_REGULAR = 1,
        TD_EXPANDED = 2,
    }

    /// <summary>
    /// The values start at 1, so a document-type variable left at its default of 0 matches neither
    /// member.
    /// </summary>
    public enum TD_DOCUMENT_TYPE
    {
        TD_DOC_MODEL = 1,
        TD_DOC_DRAWING = 2,
    }

    public enum TD_DRAFT_TYPE
    {
        TD_DRAFT_NEUTRAL_PLANE = 0,
        TD_DRAFT_NEUTRAL_CURVES = 1,
    }

    /// <summary>
    /// REALTIME is the only member and is 0, so every variable of this type defaults to it.
    /// </summary>
    public enum TD_DRAWING_SEQUENCE
    {
        REALTIME = 0,
    }

    public enum TD_EXTEND_TANGENT_MODE
    {
        TD_EXTTG_LENGTH = 0,
        TD_EXTTG_PT = 1,
        TD_EXTTG_BOUND = 2,
    }

    /// <summary>
    /// The first four values run from 1 to 4. TD_EXT_FREEARCHWA = 256 is a single bit above them
    /// and shares no bits with 1 through 4.
    /// </summary>
    public enum TD_EXT_REF_REDEF
    {
        TD_EXT_KEEP = 1,
        TD_EXT_UNLINK = 2,
        TD_EXT_REDEF = 3,
        TD_EXT_DANGLING = 4,
        TD_EXT_FREEARCHWA = 256,
    }

    /// <summary>
    /// Each value is a distinct power of two, 1, 2 and 4, so ORing them gives a unique number for
    /// every combination. For example, TD_FB_OPEN | TD_FB_IMPORT = 5.
    /// </summary>
    public enum TD_FB_ACTION
    {
        TD_FB_OPEN = 1,
        TD_FB_SAVE = 2,
        TD_FB_IMPORT = 4,
    }

    /// <summary>
    /// Explicit values run from 0 to 8 without gaps, in declaration order.
    /// </summary>
    public enum TD_FEATURE_TYPE
    {
        TD_FEAT_THRU = 0,
        TD_FEAT_BLIND = 1,
        TD_FEAT_FROMTO = 2,
        TD_FEAT_UNTILNEXT = 3,
        TD_FEAT_THRUNEXT = 4,
        TD_FEAT_UPTOFACE = 5,
        TD_FEAT_FROMTOEXT = 6,
        TD_FEAT_UPTOFACEEXT = 7,
        TD_FEAT_CONSTDEPTH = 8,
    }

    public enum TD_FILLET_COLLISION
    {
        TD_FILLET_KEEP_FACE = 0,
        TD_FILLET_KEEP_EDGE = 1,
    }

    public enum TD_FILLET_EXTENSION
    {
        TD_EXTENSION_DISABLED = 0,
        TD_EXTENSION_TRIMMED = 1,
        TD_EXTENSION_FULL = 2,
    }

    public enum TD_FILLET_LAW
    {
        TD_FILLET_CONSTANT_R = 0,
        TD_FILLET_VARIABLE_R = 1,
        TD_FILLET_CONST_ARC = 2,
    }

    /// <summary>
    /// Numbering starts at 1 and runs through 9 without gaps, so 0, the default, has no member.
    /// </summary>
    public enum TD_FILLET_SELECTION
    {
        TD_FILLET_ON_FACE = 1,
        TD_FILLET_ON_EDGE = 2,
        TD_FILLET_ON_SOLID = 3,
        TD_FILLET_ON_NEXT_EDGE = 4,
        TD_FILLET_ON_FEATURE_EDGE = 5,
        TD_FILLET_ON_NEXT_EDGE_VAR = 6,
        TD_FILLET_ON_SINGLE_EDGE = 7,
        TD_FILLET_ON_NEXT_SINGLE_EDGE = 8,
        TD_FILLET_FACE_FACE = 9,
    }

    public enum TD_FLIPVIEW_FORMINGTOOL
    {
        TD_FLIPVIEW_FORMINGTOOL_WITHINLINES = 0,
        TD_FLIPVIEW_FORMINGTOOL_INHERITVIEW = 1,
        TD_FLIPVIEW_FORMINGTOOL_REMOVE = 2,
    }

    public enum TD_GCBCALLBACK_EXEC_MODE
    {
        TD_CONSENT_MODE = 0,
        TD_EXECUTE_MODE = 1,
    }

    public enum TD_GCBCALLBACK_OP_TYPE
    {
        TD_NoOperation = 0,
        TD_OpDocLoad = 1,
        TD_OpDocSave = 2,
        TD_OpDocImport = 3,
        TD_OpDocPrint = 4,
        TD_OpDocClose = 5,
        TD_OpCompImport = 6,
        TD_OpCompMakeXref = 7,
        TD_OpCompSetCurr = 8,
        TD_OpCompReload = 9,
        TD_OpCompReplace = 10,
        TD_OpDocLoadForLy = 11,
        TD_OpFileProtCheck = 12,
        TD_OpRefModelAccess = 13,
        TD_OpDocsAlreadyOpen = 14,
        TD_OpDocsReset = 15,
        TD_OpLightRepAccess = 16,
    }

    /// <summary>
    /// TD__MAX_CB_TYPES = 23 is one past the last real entry, TD_FilePathToCheck = 22, so it equals
    /// the number of entries from 0 through 22. It can bound a loop or size an array indexed by
    /// these values.
    /// </summary>
    public enum TD_GCBCALLBACK_TYPE
    {
        TD_NoCallback = 0,
        TD_DocLoadPre = 1,
        TD_DocLoadPost = 2,
        TD_DocSavePre = 3,
        TD_DocSavePost = 4,
        TD_DocPrintPre = 5,
        TD_DocPrintPost = 6,
        TD_WaLoadPre = 7,
        TD_WaLoadArchPre = 8,
        TD_WaLoadArchPost = 9,
        TD_WaLoadPost = 10,
        TD_WaSavePre = 11,
        TD_WaSavePost = 12,
        TD_CompSetCurPre = 13,
        TD_CompSetCurPost = 14,
        TD_FileCheckProtPre = 15,
        TD_DocClose = 16,
        TD_RefModelAccess = 17,
        TD_DocsAlreadyOpen = 18,
        TD_DocsReset = 19,
        TD_SRepsApplyPre = 20,
        TD_SRepsApplyPost = 21,
        TD_FilePathToCheck = 22,
        TD__MAX_CB_TYPES = 23,
    }

    public enum TD_GEOTOLL_MC
    {
        TD_NO_MATERIAL = 0,
        TD_MAXIMUM_MATERIAL = 1,
        TD_LEAST_MATERIAL = 2,
        TD_REGARDELESS_FEAT_SIZE = 3,
        TD_STATISTICAL_TOL = 4,
        TD_TANGENT_PLANE = 5,
    }

    public enum TD_GEOTOLL_TYPE
    {
        TD_GT_STRAIGHTNESS = 0,
        TD_GT_FLATNESS = 1,
        TD_GT_CIRCULARITY = 2,
        TD_GT_CYLINDRICITY = 3,
        TD_GT_PROF_ON_LINE = 4,
        TD_GT_PROF_ON_SURF = 5,
        TD_GT_PARALLELISM = 6,
        TD_GT_PEPRPENDICULARITY = 7,
        TD_GT_ANGULARITY = 8,
        TD_GT_POSITION = 9,
        TD_GT_CONCENTRICITY = 10,
        TD_GT_SYMMETRY = 11,
        TD_GT_CIRCULAR_RUNOUT = 12,
        TD_GT_TOTAL_RUNOUT = 13,
    }

    /// <summary>
    /// Most members are single bits, and some are unions of them. HevGetParAll = -1 has every bit
    /// set in a 32-bit int, so ANDing it with any member returns that member.
    /// </summary>
    public enum TD_GETPARENT_ENUM
    {
        HevGetParComp1 = 1,
        HevGetParSwSect = 2,
        HevGetParExtSol = 4,
        HevGetParExtProf = 8,
        HevGetParExtDtm = 16,
        HevGetParExtAssyComp = 32,
        HevGetParExtCrv = 64,
        HevGetParExtSrf = 65536,
        /// <summary>
        /// 65660 is the OR of the Ext bits: 4 + 8 + 16 + 32 + 64 + 65536. It leaves out
        /// HevGetParExtDim (16384).
        /// </summary>
        HevGetParExt = 65660,
        HevGetParComposed = 128,
        HevGetParComp2 = 256,
        /// <summary>
        /// 257 is HevGetParComp1 (1) OR HevGetParComp2 (256).
        /// </summary>
        HevGetParComp = 257,
        HevGetParAssyArch = 512,
        HevGetParPosiz = 1024,
        HevGetParBaseObj = 2048,
        HevGetParSwSpine = 4096,
        /// <summary>
        /// 4098 is HevGetParSwSpine (4096) OR HevGetParSwSect (2).
        /// </summary>
        HevGetParBase = 4098,
        HevGetParSheetMet = 8192,
        HevGetParExtDim = 16384,
        HevGetParMeasure = 32768,
        HevGetParSemSel = 131072,
        HevGetParAll = -1, // 0xFFFFFFFF
    }

    /// <summary>
    /// The single-flag members are powers of two from 1 to 65536, and the later members are unions
    /// of them. HevGetRefAll = -1 sets every bit.
    /// </summary>
    public enum TD_GETREFS_ENUM
    {
        HevGetRefDim = 1,
        HevGetRefGeom = 2,
        /// <summary>
        /// 3 is HevGetRefDim (1) OR HevGetRefGeom (2).
        /// </summary>
        HevGetRefBasic = 3,
        HevGetRefInProfile = 4,
        HevGetRefProfArs = 8,
        HevGetRefProfAnchor = 16,
        HevGetRefSolAnchor = 32,
        HevGetRefSFCompEvs = 64,
        HevGetRefShTagg = 128,
        HevGetRefOptions = 256,
        HevGetRefProfExtConstr = 512,
        HevGetRefCompEvs = 1024,
        HevGetRefInDtmPlane = 2048,
        HevGetRefHierOnly = 4096,
        HevGetRefRMakProcEvs = 8192,
        HevGetRefMultipleGeom = 16384,
        HevGetRefAdditionalData = 32768,
        HevGetRefEdgesThreadedHole = 65536,
        /// <summary>
        /// 100559 is 1 + 2 + 4 + 8 + 64 + 128 + 2048 + 32768 + 65536. It leaves out 16, 32, 256,
        /// 512, 1024, 4096, 8192 and 16384, so for example HevGetRefProfAnchor and
        /// HevGetRefHierOnly are not in it.
        /// </summary>
        ALL_REF = 100559,
        /// <summary>
        /// 104655 is ALL_REF (100559) plus HevGetRefHierOnly (4096). It differs from ALL_REF only
        /// in that bit.
        /// </summary>
        ALL_HIER_REF = 104655,
        HevGetRefAll = -1, // 0xFFFFFFFF
    }

    public enum TD_GM_GROUP_TYPE
    {
        GM_GROUP_PreservingCurve = 0,
        GM_GROUP_PreservingPoint = 1,
        GM_GROUP_PreservingVirtualVertices = 2,
        GM_GROUP_MatchingCurve = 3,
        GM_GROUP_MatchingPoint = 4,
        GM_GROUP_MatchingVirtualVertices = 5,
        GM_GROUP_SmoothingPoint = 6,
    }

    public enum TD_GM_TYPE
    {
        TD_GM_ADVANCED = 0,
        TD_GM_BEND = 1,
        TD_GM_RADIALBEND = 2,
        TD_GM_TWIST = 3,
    }

    public enum TD_GM_WARNING
    {
        TD_GM_NEED_PROMOTE = 0,
        TD_GM_NOT_MOVABLE = 1,
        TD_GM_IMPOSSIBLE_TO_DEFORM = 2,
        TD_GM_NO_INSERT_MODE = 3,
        TD_GM_POSITION_PRECISION = 4,
        TD_GM_TANGENCY_PRECISION = 5,
        TD_GM_CURVATURE_PRECISION = 6,
        TD_GM_TORSION_PRECISION = 7,
        TD_GM_INVALID_GROUP = 8,
        TD_GM_NO_VALID_SYMMETRY = 9,
        TD_GM_APPROXSRF_PRECISION_G0 = 10,
        TD_GM_APPROXSRF_PRECISION_G1 = 11,
        TD_GM_APPROXSRF_PRECISION_G2 = 12,
        TD_GM_APPROXCV_PRECISION_G0 = 13,
        TD_GM_APPROXSRF_FAILED = 14,
        TD_GM_APPROXCV_FAILED = 15,
        TD_GM_NO_ASSOC_SMOOTHING = 16,
    }

    /// <summary>
    /// This enum has a single member, 0, so every variable of this type holds it by default.
    /// </summary>
    public enum TD_GP_MODE
    {
        TD_GP_NONE = 0,
    }

    public enum TD_GRID_ITEM_TYPE
    {
        TD_GRID_NODEITEM = 0,
        TD_GRID_ELEMENTITEM = 1,
        TD_GRID_NORMALITEM = 2,
    }

    /// <summary>
    /// The values run from 0 to 9, but TD_GV_ISO3 and TD_GV_ISO4 come after the six face views, at
    /// 8 and 9, rather than next to TD_GV_ISO2 at 1.
    /// </summary>
    public enum TD_GV_ORIENTATION
    {
        TD_GV_FREE = 0,
        TD_GV_ISO2 = 1,
        TD_GV_TOP = 2,
        TD_GV_BOTTOM = 3,
        TD_GV_LEFT = 4,
        TD_GV_RIGHT = 5,
        TD_GV_BACK = 6,
        TD_GV_FRONT = 7,
        TD_GV_ISO3 = 8,
        TD_GV_ISO4 = 9,
    }

    public enum TD_HAND_TYPE
    {
        TD_RIGHT = 0,
        TD_LEFT = 1,
    }

    public enum TD_HDCOPY_FILETYPE
    {
        TD_HDC_BMP = 0,
        TD_HDC_GIF = 1,
        TD_HDC_PPM = 2,
        TD_HDC_TIF = 3,
        TD_HDC_JPG = 4,
        TD_HDC_PNG = 5,
    }

    /// <summary>
    /// The two options are separate bits, 1 and 2, so TD_HDC_TRANSPBGD | TD_HDC_INTERLACD = 3 names
    /// both at once. Zero names neither.
    /// </summary>
    public enum TD_HDCOPY_GIFOPT
    {
        TD_HDC_TRANSPBGD = 1,
        TD_HDC_INTERLACD = 2,
    }

    public enum TD_HDCOPY_PPMOPT
    {
        TD_HDC_UNCOMPASCII = 0,
        TD_HDC_UNCOMPBIN = 1,
    }

    public enum TD_HDCOPY_PRTAREA
    {
        TD_HDC_SCREEN = 0,
        TD_HDC_APPWIN = 1,
        TD_HDC_GRAWIN = 2,
        TD_HDC_GRAB = 3,
    }

    public enum TD_HDCOPY_SIZE
    {
        TD_HDC_WYSIWYG = 0,
        TD_HDC_PXLSIZE = 1,
        TD_HDC_FITPAGE = 2,
    }

    public enum TD_HDCOPY_TIFFOPT
    {
        TD_HDC_UNCOMP = 0,
        TD_HDC_MACPACK = 1,
        TD_HDC_LZWPACK = 2,
    }

    public enum TD_HELIXLAW
    {
        TD_HELIXLAW_NONE = 0,
        TD_HELIXLAW_LINEAR = 1,
        TD_HELIXLAW_QUADRATIC = 2,
    }

    /// <summary>
    /// TD_HELIX_ENDCAP_BOTH equals TD_HELIX_ENDCAP_FIRST | TD_HELIX_ENDCAP_SECOND, that is 1 | 2 =
    /// 3.
    /// </summary>
    public enum TD_HELIX_ENDCAP
    {
        TD_HELIX_ENDCAP_NONE = 0,
        TD_HELIX_ENDCAP_FIRST = 1,
        TD_HELIX_ENDCAP_SECOND = 2,
        TD_HELIX_ENDCAP_BOTH = 3,
    }

    public enum TD_HIGHLIGHT_TYPE
    {
        TD_HLIGHT_NONE = 0,
        TD_HLIGHT_PRIMARY = 1,
        TD_HLIGHT_SECONDARY = 2,
    }

    public enum TD_HOLE_CONVTYPE
    {
        TD_CONV_HOLE2SIMPLE = 0,
        TD_CONV_HOLE2SHAPED = 1,
        TD_CONV_HOLE2STANDARD = 2,
    }

    /// <summary>
    /// The explicit numbers, not declaration order, fix each value. The members cover 0 through 10
    /// without gaps even though they are listed out of numeric order, for example
    /// TD_SHPDHOLE_CBORED = 4 after TD_SHPDHOLE_TAPERED_DRILLED = 10.
    /// </summary>
    public enum TD_HOLE_SHAPEDTYPE
    {
        TD_SHPDHOLE_NOPREDEF = 0,
        TD_SHPDHOLE_SIMPLE = 1,
        TD_SHPDHOLE_SIMPLE_DRILLED = 8,
        TD_SHPDHOLE_TAPERED = 9,
        TD_SHPDHOLE_TAPERED_DRILLED = 10,
        TD_SHPDHOLE_CBORED = 4,
        TD_SHPDHOLE_CBORED_DRILLED = 5,
        TD_SHPDHOLE_CDRILLED = 2,
        TD_SHPDHOLE_CDRILLED_DRILLED = 3,
        TD_SHPDHOLE_CSUNK = 6,
        TD_SHPDHOLE_CSUNK_DRILLED = 7,
    }

    /// <summary>
    /// The values run from 0 to 6, and 0 is TD_STDHOLE_NOSTANDARD, so an unset variable of this
    /// type holds that value.
    /// </summary>
    public enum TD_HOLE_STDTYPE
    {
        TD_STDHOLE_NOSTANDARD = 0,
        TD_STDHOLE_SIMPLE = 1,
        TD_STDHOLE_CBORED_CYL = 2,
        TD_STDHOLE_CBORED_HEX = 3,
        TD_STDHOLE_CDRILLED = 4,
        TD_STDHOLE_CSUNK = 5,
        TD_STDHOLE_THREADED = 6,
    }
}
