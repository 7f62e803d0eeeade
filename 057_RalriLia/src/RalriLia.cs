/*
 * Declares the managed side of a COM type library: three event sink classes, a set of int-backed
 * enums, and COM-imported classes whose extern methods have no managed body and are dispatched to
 * the native component. ApplicationClass names _IApplicationEvents as its event source, and
 * _IApplicationEvents_SinkHelper implements that interface, passing each callback on to a
 * delegate. The enums travel as plain ints through helper methods such as
 * PossibleDiscontinuityOrder, which takes a BDS_WHICH_CURVES and hands back a
 * BDS_DISCONTINUITY_ORDER. Arrays cross the boundary as SAFEARRAYs surfaced as System.Array, some
 * typed to ISmartId elements.
 */
namespace RalriLia {
    /// <summary>
    /// FHidden keeps this sink out of type-library browsers. ClassInterfaceType.None means no class
    /// interface is generated, so COM reaches it only through _IDocumentsEvents. It declares no
    /// handler delegates, so its only state is the cookie field.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _IDocumentsEvents_SinkHelper : RalriLia._IDocumentsEvents {
        /// <summary>
        /// Public so that code outside the class can store and read it; the class itself only sets
        /// it to 0.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Internal, so only code in this assembly can create a sink.
        /// </summary>
        internal _IDocumentsEvents_SinkHelper() {
            this.m_dwCookie = 0;
        }
    }
    /// <summary>
    /// Same shape as the documents sink, but for _IDocumentEvents; it also has no delegate fields
    /// and holds only the cookie.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _IDocumentEvents_SinkHelper : RalriLia._IDocumentEvents {
        public int m_dwCookie;
        internal _IDocumentEvents_SinkHelper() {
            this.m_dwCookie = 0;
        }
    }
    /// <summary>
    /// Sink for the application events. It keeps one public delegate field per event, and each
    /// event method calls its field only when the field is set.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _IApplicationEvents_SinkHelper : RalriLia._IApplicationEvents {
        /// <summary>
        /// Delegates are multicast, so a combined delegate stored here calls every handler in it in
        /// order, all with the same flag.
        /// </summary>
        public RalriLia._IApplicationEvents_OnInteractiveChangeEventHandler m_OnInteractiveChangeDelegate;
        public RalriLia._IApplicationEvents_OnVisibleChangeEventHandler m_OnVisibleChangeDelegate;
        public int m_dwCookie;
        /// <summary>
        /// Passes the flag a through unchanged. With no delegate assigned, the call returns doing
        /// nothing, so an event arriving with no subscriber is dropped instead of raising
        /// NullReferenceException.
        /// </summary>
        public void OnInteractiveChange(bool a) {
            if ((this.m_OnInteractiveChangeDelegate != null)) {
                this.m_OnInteractiveChangeDelegate(a);
            }
        }
        /// <summary>
        /// Same null-guarded forwarding as OnInteractiveChange, using the visibility delegate.
        /// </summary>
        public void OnVisibleChange(bool a) {
            if ((this.m_OnVisibleChangeDelegate != null)) {
                this.m_OnVisibleChangeDelegate(a);
            }
        }
        /// <summary>
        /// Starts with cookie 0 and both delegates null, so both event methods do nothing until a
        /// handler is assigned.
        /// </summary>
        internal _IApplicationEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_OnInteractiveChangeDelegate = null;
            this.m_OnVisibleChangeDelegate = null;
        }
    }
    /// <summary>
    /// Values 0 to 2 rank continuity as position, tangency and curvature. They are fixed explicitly
    /// because they cross COM as bare ints, and renumbering would change what the component
    /// receives.
    /// </summary>
    public enum ADV_APPROX_CONTINUITY : int {
        ADV_APPROX_POSITION = 0,
        ADV_APPROX_TANGENCY = 1,
        ADV_APPROX_CURVATURE = 2,
    }
    /// <summary>
    /// ComImport with a Guid means that new on this class creates the COM object with that CLSID.
    /// Each extern InternalCall method is routed by the runtime to the matching interface member.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("DCCA9B59-B3F1-49D7-90EB-02BF1DAECED6")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AFHandlerClass : RalriLia.IAFHandler, RalriLia.AFHandler {
        /// <summary>
        /// SpecialName and the DispId 2 it shares with set_SelComponents make these two the get and
        /// set accessors of one property. The result is a SAFEARRAY of IDispatch elements typed as
        /// ISmartId.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern System.Array get_SelComponents();
        
        /// <summary>
        /// The array goes by ref but is marked In, so it is marshaled only toward the component,
        /// with the same ISmartId element typing as the getter.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_SelComponents([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pComps);
    }
    /// <summary>
    /// Shares the 0-to-2 scale of ADV_APPROX_CONTINUITY and adds ASC_FREE at -1. As a result,
    /// default(ASC_CONTINUITY) is ASC_POSITION, not ASC_FREE.
    /// </summary>
    public enum ASC_CONTINUITY : int {
        ASC_FREE = -1,
        ASC_POSITION = 0,
        ASC_TANGENCY = 1,
        ASC_CURVATURE = 2,
    }
    /// <summary>
    /// Selects one of three kinds of curve input by its int value, 0 to 2.
    /// </summary>
    public enum ASC_ENTITY : int {
        ASC_INITIAL_CONTOUR = 0,
        ASC_TARGET_CONTOUR = 1,
        ASC_PRESERVING_CURVES = 2,
    }
    /// <summary>
    /// Warning codes run without gaps from 0 to 8. Three of them, precision for position, tangency
    /// and curvature, mirror the ASC_CONTINUITY levels.
    /// </summary>
    public enum ASC_WARNING : int {
        ASC_NEED_PROMOTE = 0,
        ASC_NOT_ASSOCIATIVE = 1,
        ASC_BELONGS_TO_MULTIFACE_SKIN = 2,
        ASC_NOT_SURFACE_BOUNDARY = 3,
        ASC_NOT_CONTOUR = 4,
        ASC_NOT_SAME_DISCONTINUITY_NUMBER = 5,
        ASC_POSITION_PRECISION = 6,
        ASC_TANGENCY_PRECISION = 7,
        ASC_CURVATURE_PRECISION = 8,
    }
    /// <summary>
    /// COM-imported helper with dispatch ids 5, 6 and 7. Any of its methods can fail in the
    /// component and raise a COMException.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("0C374BDF-0F99-437F-90DB-BCAD3A148A72")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AdvancedSurfaceContinuityHelperClass : RalriLia.IAdvancedSurfaceContinuityHelper, RalriLia.AdvancedSurfaceContinuityHelper {
        /// <summary>
        /// Returns an untyped System.Array. No element type is declared here, so callers must cast
        /// each element to whatever the component puts in.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern System.Array PossibleContinuity();
        /// <summary>
        /// Fills three out arrays in one call. Only pSurfaces declares an element type (ISmartId);
        /// the element types of the two index arrays are left to the component.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern void PreservingEntities([System.Runtime.InteropServices.OutAttribute()] out System.Array pLoopIndex, [System.Runtime.InteropServices.OutAttribute()] out System.Array pCurveIndex, [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array pSurfaces);
        /// <summary>
        /// Like PossibleContinuity, returns an array whose element type is not declared in this
        /// signature.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern System.Array PossibleBulge();
    }
    /// <summary>
    /// ComSourceInterfaces takes a list of interface names, each ended by a null character and the
    /// whole list ended by another one; here it names only _IApplicationEvents. FCanCreate marks
    /// the class as creatable. Because it also implements IPrintSetupManager, an instance can be
    /// passed to its own CopyFrom.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.ComSourceInterfacesAttribute("RalriLia._IApplicationEvents\0\0")]
    [System.Runtime.InteropServices.GuidAttribute("39AAEA36-F71F-11D2-BD59-00500400405B")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class ApplicationClass : RalriLia.IApplication, RalriLia.Application, RalriLia._IApplicationEvents_Event, RalriLia.IApplError, RalriLia.IPrintSetupManager {
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        public virtual extern void Quit();
        
        /// <summary>
        /// Both arrays go by ref and are marked In, so neither is marshaled back to the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        public virtual extern void SetParameters([System.Runtime.InteropServices.InAttribute()] ref System.Array numpar, [System.Runtime.InteropServices.InAttribute()] ref System.Array val);
        
        /// <summary>
        /// Sends numpar in and returns the component's array; its length and element type are not
        /// fixed by this signature.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        public virtual extern System.Array GetParameters([System.Runtime.InteropServices.InAttribute()] ref System.Array numpar);
        
        /// <summary>
        /// Returns the component's IDispatch as a plain object. The trick parameter defaults to 0,
        /// so callers can leave it out.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern object get_PrinterSetupManager([System.Runtime.InteropServices.InAttribute()] int trick = 0);
        
        /// <summary>
        /// FHidden hides this method from type-library browsers. The string is marshaled as a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        public virtual extern void APL([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ccode);
        
        /// <summary>
        /// Hidden like APL, with the same single BSTR parameter.
        /// </summary>
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        public virtual extern void RPL([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ccode);
        
        /// <summary>
        /// Returns an IDispatch as object. Unlike most members here, it carries no DispId
        /// attribute.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        public virtual extern object sysError();
        
        /// <summary>
        /// Hands back an ErrorSystem interface pointer through an out parameter instead of a return
        /// value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void getSysError([System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] out RalriLia.ErrorSystem pVal);
        
        /// <summary>
        /// Passes an ErrorSystem interface pointer into the component.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void pushSysError([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ErrorSystem pVal);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void popSysError();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void clearAll();

        /// <summary>
        /// modeMask defaults to TD_PRT_MARG_PHY, so get_RMargin() alone reads the margin for that
        /// mode.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern double get_RMargin([System.Runtime.InteropServices.InAttribute()] RalriLia.TD_PRINT_MARGIN modeMask = RalriLia.TD_PRINT_MARGIN.TD_PRT_MARG_PHY);
        
        /// <summary>
        /// In C#, the "= value" default syntax is allowed only on trailing parameters. modeMask
        /// comes before the required pVal, so its default is recorded with the Optional and
        /// DefaultParameterValue attributes instead.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_RMargin([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(RalriLia.TD_PRINT_MARGIN.TD_PRT_MARG_PHY)] RalriLia.TD_PRINT_MARGIN modeMask, [System.Runtime.InteropServices.InAttribute()] double pVal);
        
        /// <summary>
        /// Top margin getter, with the same TD_PRT_MARG_PHY default as get_RMargin.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern double get_TMargin([System.Runtime.InteropServices.InAttribute()] RalriLia.TD_PRINT_MARGIN modeMask = RalriLia.TD_PRINT_MARGIN.TD_PRT_MARG_PHY);
        
        /// <summary>
        /// Uses the attribute-based default for the same reason as set_RMargin: modeMask precedes
        /// the required pVal.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_TMargin([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(RalriLia.TD_PRINT_MARGIN.TD_PRT_MARG_PHY)] RalriLia.TD_PRINT_MARGIN modeMask, [System.Runtime.InteropServices.InAttribute()] double pVal);
        
        /// <summary>
        /// Bottom margin getter, with the same default mode.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern double get_BMargin([System.Runtime.InteropServices.InAttribute()] RalriLia.TD_PRINT_MARGIN modeMask = RalriLia.TD_PRINT_MARGIN.TD_PRT_MARG_PHY);
        
        /// <summary>
        /// Same parameter layout as set_RMargin and set_TMargin.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_BMargin([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.DefaultParameterValueAttribute(RalriLia.TD_PRINT_MARGIN.TD_PRT_MARG_PHY)] RalriLia.TD_PRINT_MARGIN modeMask, [System.Runtime.InteropServices.InAttribute()] double pVal);
        
        /// <summary>
        /// eWidthClass is a bare int with no enum attached, so nothing on the managed side checks
        /// its range before the call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern double get_EntWidth([System.Runtime.InteropServices.InAttribute()] int eWidthClass);
        
        /// <summary>
        /// Takes the same unchecked int selector as get_EntWidth, plus the new width.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_EntWidth([System.Runtime.InteropServices.InAttribute()] int eWidthClass, [System.Runtime.InteropServices.InAttribute()] double dVal);
        
        /// <summary>
        /// Takes any IPrintSetupManager implementation, including an ApplicationClass instance.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void CopyFrom([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.IPrintSetupManager pVal);
        
        /// <summary>
        /// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, so any value that
        /// converts to a VARIANT can be passed.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void Print([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object vVal);
        
        /// <summary>
        /// Hidden from browsers. It returns a VARIANT chosen by the int gpName and surfaced as
        /// object.
        /// </summary>
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern object get_GraPar([System.Runtime.InteropServices.InAttribute()] int gpName);
        
        /// <summary>
        /// Pairs with get_GraPar under the same int key and sends the value as a VARIANT.
        /// </summary>
        [System.Runtime.InteropServices.TypeLibFuncAttribute(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_GraPar([System.Runtime.InteropServices.InAttribute()] int gpName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object vVal);
    }
    /// <summary>
    /// Value 4 is skipped. Casting 4 to this enum gives a value that Enum.IsDefined rejects, so
    /// keep the numbers as given.
    /// </summary>
    public enum BDS_ADVISED_MOTION : int {
        BDS_MOTION_CONSTANT = 0,
        BDS_MOTION_CONSTANTAXIS = 1,
        BDS_MOTION_FRENET = 2,
        BDS_MOTION_FRENET_2 = 3,
        BDS_MOTION_ALONGONEPLANE = 5,
        BDS_MOTION_SURFBASED = 6,
        BDS_MOTION_BIDRIVEN = 7,
    }
    /// <summary>
    /// The numbers follow a two-bit pattern: bit 0 is set when the first name is G1 and bit 1 when
    /// the second is. For example, G1G1 (3) equals G1G0 (1) OR G0G1 (2). The enum has no Flags
    /// attribute, so this is only a pattern in the values.
    /// </summary>
    public enum BDS_CONSTRAINT_TYPE : int {
        BDS_CONSTRAINT_G0G0 = 0,
        BDS_CONSTRAINT_G1G0 = 1,
        BDS_CONSTRAINT_G0G1 = 2,
        BDS_CONSTRAINT_G1G1 = 3,
    }
    /// <summary>
    /// This is the order type that PossibleDiscontinuityOrder returns through its out parameter.
    /// </summary>
    public enum BDS_DISCONTINUITY_ORDER : int {
        BDS_DISCONTINUITY_POSITION = 0,
        BDS_DISCONTINUITY_TANGENT = 1,
        BDS_DISCONTINUITY_CURVATURE = 2,
    }
    /// <summary>
    /// Two-valued selector, 0 or 1.
    /// </summary>
    public enum BDS_DRIVE2_TYPE : int {
        BDS_CURVES = 0,
        BDS_SURFACES = 1,
    }
    public enum BDS_EXTENSION : int {
        BDS_EXTENSION_PARAMETER = 0,
        BDS_EXTENSION_TANGENT = 1,
        BDS_EXTENSION_CURVATURE = 2,
    }
    /// <summary>
    /// With 0 as AUTO, default(BDS_MOTION_MODE) is BDS_MOTION_AUTO.
    /// </summary>
    public enum BDS_MOTION_MODE : int {
        BDS_MOTION_AUTO = 0,
        BDS_MOTION_ADVISED = 1,
        BDS_MOTION_FREE = 2,
    }
    /// <summary>
    /// Its members carry the GSW_ prefix, unlike the enum's BDS_ name, so search by member name
    /// when tracing uses.
    /// </summary>
    public enum BDS_PARAM : int {
        GSW_PARAM_ARCLENGTH = 0,
        GSW_PARAM_INTRINSIC = 1,
    }
    /// <summary>
    /// Values run from 0 to 8 with BDS_ROT_AXIS_NONE last at 8, so a zero-initialized field is
    /// BDS_ROT_AXIS_FREE, not NONE.
    /// </summary>
    public enum BDS_ROTATIONAXIS_TYPE : int {
        BDS_ROT_AXIS_FREE = 0,
        BDS_ROT_AXIS_CONSTANT = 1,
        BDS_ROT_AXIS_TGT_DRIVE = 2,
        BDS_ROT_AXIS_NORMAL_DRIVE = 3,
        BDS_ROT_AXIS_BINORM_DRIVE = 4,
        BDS_ROT_AXIS_TGT_SECTION = 5,
        BDS_ROT_AXIS_NORMAL_SECTION = 6,
        BDS_ROT_AXIS_BINORM_SECTION = 7,
        BDS_ROT_AXIS_NONE = 8,
    }
    public enum BDS_SIDE : int {
        BDS_DEFAULT_SIDE = 0,
        BDS_REVERSE_SIDE = 1,
        BDS_BOTH_SIDES = 2,
    }
    /// <summary>
    /// Codes run without gaps from 0 to 24. New codes would go after 24 so that existing ints keep
    /// their meaning.
    /// </summary>
    public enum BDS_WARNING : int {
        BDS_DRIVE_CONTOUR_OPEN = 0,
        BDS_NO_SUPPORT_SURFACE = 1,
        BDS_NO_ENOUGH_CONTINUOUS_DRIVES = 2,
        BDS_TOLG0 = 3,
        BDS_TOLG1 = 4,
        BDS_MAX_TOLG0 = 5,
        BDS_MAX_TOLG1 = 6,
        BDS_APPROX_FAILED = 7,
        BDS_CONSTRAINED_MOTION_FAILED = 8,
        BDS_NO_ENOUGH_CONTINUOUS_SECTION = 9,
        BDS_CONTACT_IN_EXTENSION = 10,
        BDS_INITIAL_POSITION_NOT_FULFILLED = 11,
        BDS_INITIAL_TANGENCY_NOT_FULFILLED = 12,
        BDS_APPROX_POSITION_ERROR = 13,
        BDS_APPROX_TANGENT_ERROR = 14,
        BDS_TRIM_FAILED = 15,
        BDS_CONTACT_DRIVE2_IN_EXTENSION = 16,
        BDS_ADVISED_MOTION_FRAME = 17,
        BDS_SING_ON_MOTION_CSTAXIS_PARALLELTO_TGT = 18,
        BDS_DISC_ON_ADVISEDMOTION = 19,
        BDS_SELF_INTERSECTION = 20,
        BDS_CVALREADYINDRIVESELECTOR = 21,
        BDS_ADVCVALREADYINDRIVESELECTOR = 22,
        BDS_CVALREADYINADVDRIVESELECTOR = 23,
        BDS_ADVCVALREADYINADVDRIVESELECTOR = 24,
    }
    /// <summary>
    /// This is the in argument of PossibleDiscontinuityOrder. Values 3 and 4 add the ADVDRIVE
    /// curves after the two drives and the section.
    /// </summary>
    public enum BDS_WHICH_CURVES : int {
        BDS_FIRST_DRIVE = 0,
        BDS_SECOND_DRIVE = 1,
        BDS_SECTION = 2,
        BDS_FIRST_ADVDRIVE = 3,
        BDS_SECOND_ADVDRIVE = 4,
    }
    /// <summary>
    /// Five alignment choices from 0 to 4, with BS_FREE_DIR as the zero default.
    /// </summary>
    public enum BS_ALIGN_DIR : int {
        BS_FREE_DIR = 0,
        BS_PERP_DIR = 1,
        BS_ISO_MOST_PERP_DIR = 2,
        BS_ISO_OTHER_DIR = 3,
        BS_OTHER_BOUNDARY_DIR = 4,
    }
    public enum BS_CURVES_CONTINUITY : int {
        BS_CURVES_POSITION = 0,
        BS_CURVES_TANGENCY = 1,
        BS_CURVES_CURVATURE = 2,
    }
    /// <summary>
    /// Starts at 1, so default(BS_DISCONTINUITY) is 0, which is not a named member.
    /// </summary>
    public enum BS_DISCONTINUITY : int {
        BS_DISCONTINUITY_TANGENT = 1,
        BS_DISCONTINUITY_CURVATURE = 2,
    }
    /// <summary>
    /// Three length-law choices from 0 to 2, with BS_BEST_FIT as the zero default.
    /// </summary>
    public enum BS_LENGTH_LAW : int {
        BS_BEST_FIT = 0,
        BS_FIXED_EXTREMITIES = 1,
        BS_S_SHAPED = 2,
    }
    /// <summary>
    /// Value 1 is skipped, so only 0 and 2 are named members.
    /// </summary>
    public enum BS_MATCHING : int {
        BS_CURVILINEAR = 0,
        BS_ORDERED_DISCONTINUITY = 2,
    }
    public enum BS_TANGENCY_LAW_TYPE : int {
        BS_TANGENCY_LAW_T = 0,
        BS_TANGENCY_LAW_CT = 1,
    }
    /// <summary>
    /// 0 is FREE and 1 is POSITION. This is unlike the other continuity enums, where POSITION is 0.
    /// </summary>
    public enum BS_TRANSVERSAL_CONTINUITY : int {
        BS_TRANSVERSAL_FREE = 0,
        BS_TRANSVERSAL_POSITION = 1,
    }
    /// <summary>
    /// Codes 0 to 4, without gaps.
    /// </summary>
    public enum BS_WARNING : int {
        BS_NOT_CONTOUR = 0,
        BS_POSITION_PRECISION = 1,
        BS_TANGENCY_PRECISION = 2,
        BS_CURVATURE_PRECISION = 3,
        BS_NULL_TANGENCY_FIELD = 4,
    }
    /// <summary>
    /// Picks between two curve sets, 0 or 1.
    /// </summary>
    public enum BS_WHICH_CURVES : int {
        BS_FIRST_CURVES = 0,
        BS_SECOND_CURVES = 1,
    }
    /// <summary>
    /// COM-imported helper with dispatch ids 3 and 4, created through its Guid like the other
    /// helper classes.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.GuidAttribute("40FBD63E-C53E-48B2-8006-3B51CC01E274")]
    public class BiDrivenSweepHelperClass : RalriLia.IBiDrivenSweepHelper, RalriLia.BiDrivenSweepHelper {
        /// <summary>
        /// Returns its result through an out array, not a return value. The element type is not
        /// declared in this signature.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void PossibleConstraints([System.Runtime.InteropServices.OutAttribute()] out System.Array pVal);
        /// <summary>
        /// which goes in as the int value of BDS_WHICH_CURVES, and order comes back as an int cast
        /// to BDS_DISCONTINUITY_ORDER without validation. A value outside 0 to 2 would arrive as an
        /// unnamed enum value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void PossibleDiscontinuityOrder([System.Runtime.InteropServices.InAttribute()] RalriLia.BDS_WHICH_CURVES which, [System.Runtime.InteropServices.OutAttribute()] out RalriLia.BDS_DISCONTINUITY_ORDER order);
    }
}
