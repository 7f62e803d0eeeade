/*
 * Negative error codes in which each member without an explicit value is one more than the
 * previous member. Adding or reordering members therefore shifts every later implicit value.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("EA412327-3B05-4E24-B2E4-9D04F5DC9683")]
    public enum ReturnCode
    {
        /// <summary>
        /// Counting up from here, kErrorCodeNoLicense is -1996488702, and the run continues to
        /// kErrorCodeNoTurningAreaSet at -1996488663.
        /// </summary>
        kErrorCodeMissingBridgeDLL = -1996488703,
        kErrorCodeNoLicense,
        kErrorCodeNoActiveDocument,
        kErrorCodeNoJoblistSet,
        kErrorCodeNoJoblists,
        kErrorCodeNoJoblist,
        kErrorCodeNoJobs,
        kErrorCodeNoJob,
        kErrorCodeNoMillingAreaSet,
        kErrorCodeNoStockSet,
        kErrorCodeNoMillingAreas,
        kErrorCodeNoStocks,
        kErrorCodeNoMillingArea,
        kErrorCodeNoStock,
        kErrorCodeNoToolSet,
        kErrorCodeNoTools,
        kErrorCodeNoTool,
        kErrorCodeNoFeaturelistSet,
        kErrorCodeNoFeaturelists,
        kErrorCodeNoFeaturelist,
        kErrorCodeNoFeatures,
        kErrorCodeNoFeature,
        kErrorCodeNoObjects,
        kErrorCodeNoObject,
        kErrorCodeCanNotCalculateStock,
        kErrorCodeCanNotCalculateNC,
        kErrorCodeNoFrameSet,
        kErrorCodeNoFrames,
        kErrorCodeNoFrame,
        kErrorCodeNoOrigins,
        kErrorCodeNoOrigin,
        kErrorCodeNoResourceMgr,
        kErrorCodeNoFixtureAreaSet,
        kErrorCodeNoFixtureAreas,
        kErrorCodeNoFixtureArea,
        kErrorCodeNoToolFoundInDB,
        kErrorCodeNoUserVariables,
        kErrorCodeNoBaseApplication,
        kErrorCodeNoBaseDocument,
        kErrorCodeNoBaseDocumentManager,
        kErrorCodeNoTurningAreaSet,
        /// <summary>
        /// This explicit value skips the 16 numbers after -1996488663; the members after it count
        /// up from here to kErrorCodeToolExportFailed at -1996488640.
        /// </summary>
        kErrorCodeNoTurningAreas = -1996488646,
        kErrorCodeNoTurningArea,
        kErrorCodeCanNotGenerateReport,
        kErrorCodeNoTransformationSet,
        kErrorCodeNoTransformations,
        kErrorCodeNoTransformation,
        kErrorCodeToolExportFailed
    }
}
