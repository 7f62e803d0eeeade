/*
 * Declares the COM contract of an automation server for use from .NET. It has an IDispatch event
 * interface that the server calls back with a command string and a VARIANT payload, and a delegate
 * with the same parameters for attaching managed handlers. The rest are the integer enumerations
 * passed to and from the server. Some enums are plain codes, compared for equality. Others are bit
 * sets, whose members combine with bitwise OR and are tested with AND. The values cross the COM
 * boundary as raw integers, so each must match the server's number exactly.
 */
namespace JALBETRA.hyperMILL.API
{
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("DEFBFD82-C8C5-4595-AE97-722413CBB805")]
    [global::System.Runtime.InteropServices.InterfaceTypeAttribute(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface _IHMEventManagerEvents
    {
        /// <summary>
        /// The server calls this through IDispatch with dispatch id 1, so the DispId must stay 1
        /// for calls to arrive. The command comes in as a BSTR, and pData as a VARIANT passed by
        /// reference.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispIdAttribute(1)]
        void OnEvent([global::System.Runtime.InteropServices.In(), global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string command, [global::System.Runtime.InteropServices.In(), global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] ref object pData);
    }
    
    /// <summary>
    /// Matches OnEvent parameter for parameter so a managed method can subscribe to it.
    /// ComVisible(false) keeps the delegate out of what COM clients see.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IHMEventManagerEvents_OnEventEventHandler([global::System.Runtime.InteropServices.In(), global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string command, [global::System.Runtime.InteropServices.In(), global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] ref object pData);

    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0002
    {
        /// <summary>
        /// Codes are negative and rise by one per member, except after kErrorCodeNoTurningAreaSet
        /// (-1996488663), where the next member is -1996488646, 17 higher. Map a value to a member
        /// by lookup, not by an offset from the first member.
        /// </summary>
        kErrorCodeMissingBridgeDLL = -1996488703,
        kErrorCodeNoLicense = -1996488702,
        kErrorCodeNoActiveDocument = -1996488701,
        kErrorCodeNoJoblistSet = -1996488700,
        kErrorCodeNoJoblists = -1996488699,
        kErrorCodeNoJoblist = -1996488698,
        kErrorCodeNoJobs = -1996488697,
        kErrorCodeNoJob = -1996488696,
        kErrorCodeNoMillingAreaSet = -1996488695,
        kErrorCodeNoStockSet = -1996488694,
        kErrorCodeNoMillingAreas = -1996488693,
        kErrorCodeNoStocks = -1996488692,
        kErrorCodeNoMillingArea = -1996488691,
        kErrorCodeNoStock = -1996488690,
        kErrorCodeNoToolSet = -1996488689,
        kErrorCodeNoTools = -1996488688,
        kErrorCodeNoTool = -1996488687,
        kErrorCodeNoFeaturelistSet = -1996488686,
        kErrorCodeNoFeaturelists = -1996488685,
        kErrorCodeNoFeaturelist = -1996488684,
        kErrorCodeNoFeatures = -1996488683,
        kErrorCodeNoFeature = -1996488682,
        kErrorCodeNoObjects = -1996488681,
        kErrorCodeNoObject = -1996488680,
        kErrorCodeCanNotCalculateStock = -1996488679,
        kErrorCodeCanNotCalculateNC = -1996488678,
        kErrorCodeNoFrameSet = -1996488677,
        kErrorCodeNoFrames = -1996488676,
        kErrorCodeNoFrame = -1996488675,
        kErrorCodeNoOrigins = -1996488674,
        kErrorCodeNoOrigin = -1996488673,
        kErrorCodeNoResourceMgr = -1996488672,
        kErrorCodeNoFixtureAreaSet = -1996488671,
        kErrorCodeNoFixtureAreas = -1996488670,
        kErrorCodeNoFixtureArea = -1996488669,
        kErrorCodeNoToolFoundInDB = -1996488668,
        kErrorCodeNoUserVariables = -1996488667,
        kErrorCodeNoBaseApplication = -1996488666,
        kErrorCodeNoBaseDocument = -1996488665,
        kErrorCodeNoBaseDocumentManager = -1996488664,
        kErrorCodeNoTurningAreaSet = -1996488663,
        kErrorCodeNoTurningAreas = -1996488646,
        kErrorCodeNoTurningArea = -1996488645,
        kErrorCodeCanNotGenerateReport = -1996488644,
        kErrorCodeNoTransformationSet = -1996488643,
        kErrorCodeNoTransformations = -1996488642,
        kErrorCodeNoTransformation = -1996488641,
        kErrorCodeToolExportFailed = -1996488640,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0001
    {
        /// <summary>
        /// Two independent constants rather than flags, each read on its own.
        /// </summary>
        kMajorVersion = 4,
        kMinorVersion = 403,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0003
    {
        /// <summary>
        /// Plain status codes starting at 1, compared by equality. The value 3 is a state of its
        /// own, not kJobOk combined with kJobHasErrors.
        /// </summary>
        kJobOk = 1,
        kJobHasErrors = 2,
        kJobHasWarnings = 3,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0004
    {
        /// <summary>
        /// States run from 0 to 4, and zero is kIsUpToDate, so a default-initialised field of this
        /// type reads as up to date.
        /// </summary>
        kIsUpToDate = 0,
        kUnknown = 1,
        kShouldBeCalculated = 2,
        kNeedsCalculation = 3,
        kCurrentlyCalculating = 4,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0005
    {
        /// <summary>
        /// Same 1 to 3 numbering as the job status enum, but a separate type, so comparing the two
        /// needs a cast.
        /// </summary>
        kJoblistOk = 1,
        kJoblistHasErrors = 2,
        kJoblistHasWarnings = 3,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0006
    {
        kMacroUsageJob = 0,
        kMacroUsageFeature = 1,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0007
    {
        /// <summary>
        /// Each member is a distinct power of two from 1 to 128, so options combine with OR. For
        /// example, 1 | 2 | 8 = 11 sets joblist, tools and geometry.
        /// </summary>
        kJImpIncludeJoblist = 1,
        kJImpIncludeTools = 2,
        kJImpIncludeFrames = 4,
        kJImpIncludeGeometry = 8,
        kJImpJobIdentAsMacro = 16,
        kJImpIncludeMillingAreas = 32,
        kJImpIncludeStocks = 64,
        kJImpIncludeFeatures = 128,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0008
    {
        /// <summary>
        /// Uses the same bit values as the import options, but moving a mask between the two types
        /// needs a cast through int.
        /// </summary>
        kJExpIncludeJoblist = 1,
        kJExpIncludeTools = 2,
        kJExpIncludeFrames = 4,
        kJExpIncludeGeometry = 8,
        kJExpJobIdentAsMacro = 16,
        kJExpIncludeMillingAreas = 32,
        kJExpIncludeStocks = 64,
        kJExpIncludeFeatures = 128,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0009
    {
        /// <summary>
        /// kHMRemAll is 33023, that is 32768 + 255. It sets every bit from 1 through 128 plus
        /// kHMUnusedOnly, and leaves the kHMRemJobs (4096) and kHMRemJobLists (8192) bits clear.
        /// </summary>
        kHMRemTool = 1,
        kHMRemFrame = 2,
        kHMRemModel = 4,
        kHMRemTransformation = 8,
        kHMRemFeature = 16,
        kHMRemStock = 32,
        kHMRemStockGenerated = 64,
        kHMRemJobs = 4096,
        kHMRemJobLists = 8192,
        kHMUnusedOnly = 32768,
        kHMRemAll = 33023,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0010
    {
        /// <summary>
        /// Plain codes from 1 to 4, not bits.
        /// </summary>
        kBox = 1,
        kCylinder = 2,
        kProfile = 3,
        kPipe = 4,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0011
    {
        /// <summary>
        /// kAll (4095) is the OR of the twelve bits from kSolid to kDimDistance. kUnknownEntity
        /// (65535) has all sixteen low bits set, so an AND test against any member succeeds on it;
        /// check it by equality first.
        /// </summary>
        kSolid = 1,
        kSurface = 2,
        kCurve = 4,
        kPoint = 8,
        kFace = 16,
        kPolyLine = 32,
        kGroup = 64,
        kText = 128,
        kMesh = 256,
        kGraphicEntity = 512,
        kDimAngular = 1024,
        kDimDistance = 2048,
        kAll = 4095,
        kUnknownEntity = 65535,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0012
    {
        /// <summary>
        /// kSelectAll equals kSelectHidden | kSelectVisible (1 | 2 = 3). The remaining members are
        /// single bits from 4 to 64 that can be added on.
        /// </summary>
        kSelectHidden = 1,
        kSelectVisible = 2,
        kSelectAll = 3,
        kSelectUser = 4,
        kSelectVisibleShapes = 8,
        kSelectInsideOnly = 16,
        kSelectInsideGroups = 32,
        kSelectInsideSolids = 64,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0013
    {
        /// <summary>
        /// Each tag kind is a single bit. kUnknownTag (65535) overlaps all of them, so test for it
        /// by equality.
        /// </summary>
        kKeywordTag = 1,
        kTextTag = 2,
        kIntegerTag = 4,
        kRealTag = 8,
        kRGBTag = 16,
        kPointTag = 32,
        kRealArrayTag = 64,
        kBooleanTag = 128,
        kUnknownTag = 65535,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0014
    {
        /// <summary>
        /// kAllFilters is its own bit (8), not the OR of the other three filters (7).
        /// kUnknownFilter (65535) overlaps every bit.
        /// </summary>
        kGroupFilter = 1,
        kSolidFilter = 2,
        kFeatureFilter = 4,
        kAllFilters = 8,
        kUnknownFilter = 65535,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0015
    {
        /// <summary>
        /// kIncompatible is 255, well apart from the two data kinds 1 and 2.
        /// </summary>
        kDouble = 1,
        kString = 2,
        kIncompatible = 255,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0016
    {
        /// <summary>
        /// Zero is the unknown member here and in the next two enums, so an unset field of these
        /// types reads as unknown.
        /// </summary>
        kToolCustomDataTypeUnknown = 0,
        kToolCustomDataTypeUser = 1,
        kToolCustomDataTypeCfg = 2,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0017
    {
        kToolCustomDataScopeUnknown = 0,
        kToolCustomDataScopeNCTool = 1,
        kToolCustomDataScopeTool = 2,
        kToolCustomDataScopeHolder = 3,
        kToolCustomDataScopeToolHolder = 4,
        kToolCustomDataScopeInsert = 5,
        kToolCustomDataScopeExtension = 6,
        kToolCustomDataScopeMaterial = 7,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0018
    {
        kUnknownToolImageType = 0,
        kToolImageTypeBMP = 1,
        kToolImageTypePNG = 2,
        kToolImageTypeGIF = 3,
        kToolImageTypeEMF = 4,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0019
    {
        /// <summary>
        /// Zero is vertical here and 2D in the render style below, so an unset field defaults to
        /// those.
        /// </summary>
        kToolAxisOrientationVertical = 0,
        kToolAxisOrientationHorizontal = 1,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0020
    {
        kToolRenderStyle2D = 0,
        kToolRenderStyle3D = 1,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0021
    {
        /// <summary>
        /// Single bits 1, 2 and 4. For example, 1 | 4 = 5 combines show-dimensions with hide-head.
        /// </summary>
        kCreateImageFlagShowDimensions = 1,
        kCreateImageFlagShowFreeToolGeom = 2,
        kCreateImageFlagHideHead = 4,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0022
    {
        /// <summary>
        /// Two separate bits, so 3 combines both.
        /// </summary>
        VMCollisionCheck = 1,
        VMStartSimulation = 2,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0023
    {
        /// <summary>
        /// VMOk is 0 and carries no bit; any other value is an OR of outcome bits. For example, 1 |
        /// 4 = 5 holds both VMFoundCollisions and VMFoundGouges. HasFlag(VMOk) is true for every
        /// value, so compare with 0 instead.
        /// </summary>
        VMOk = 0,
        VMFoundCollisions = 1,
        VMFoundContacts = 2,
        VMFoundGouges = 4,
        VMCCFailed = 8,
        VMNoMachineSelected = 16,
        VMNoPPCallResultFile = 32,
        VMPPRunFailed = 64,
        VMCouldNotWriteNCList = 128,
        VMCouldNotStartSimulation = 256,
        VMFoundLimitViolations = 512,
        VMMachineFileNotFound = 1024,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0024
    {
        /// <summary>
        /// Single-bit options. No member uses 8 or 128, so the values jump from 4 to 16 and from 64
        /// to 256.
        /// </summary>
        kExportNoUi = 1,
        kExportAutoCloseUi = 2,
        kExportInitialUiDelay = 4,
        kExportMountingPositions = 16,
        kExportCreateComponentSTL = 32,
        kExportCreateNCToolSTL = 64,
        kExportOmitSTLFiles = 256,
        kExportOmitCADFiles = 512,
        kExportOmitFormulas = 1024,
        kExportOmitAdvancedTechnologies = 2048,
        kExportOmitAdvancedCuttingProfiles = 4096,
    }
    
    public enum __MIDL___MIDL_itf_hmAPIServer_0000_0001_0025
    {
        /// <summary>
        /// Packs one bit and two 2-bit fields: bit 1 is the folder override, (flags &amp; 6)
        /// selects the outdated-job strategy and (flags &amp; 24) the invalid-job strategy, with 0
        /// in a field meaning stop. For example, 13 = 1 | 4 | 8 gives 13 &amp; 6 = 4 (ask) and 13
        /// &amp; 24 = 8 (continue). Both stop members are 0, so HasFlag cannot detect them.
        /// </summary>
        kGenerateHMReportOverrideFolder = 1,
        kGenerateHMReportStopOnOutdatedJobs = 0,
        kGenerateHMReportContinueOnOutdatedJobs = 2,
        kGenerateHMReportAskContinueOnOutdatedJobs = 4,
        kGenerateHMReportOutdatedJobStrategyMask = 6,
        kGenerateHMReportStopOnInvalidJobs = 0,
        kGenerateHMReportContinueOnInvalidJobs = 8,
        kGenerateHMReportAskContinueOnInvalidJobs = 16,
        kGenerateHMReportInvalidJobStrategyMask = 24,
    }
}
