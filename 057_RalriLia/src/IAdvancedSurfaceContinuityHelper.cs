/*
 * Declares a COM interface with three query methods: two return arrays directly and one fills
 * three arrays through out parameters.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType(0x1040), Guid("2AAC8CF3-E42B-422A-884A-4601F282B9EE")]
    public interface IAdvancedSurfaceContinuityHelper
    {
        [DispId(5)]
        System.Array PossibleContinuity();
        /// <summary>
        /// Only pSurfaces carries an element type, ISmartId; the two index arrays use default
        /// marshalling.
        /// </summary>
        [DispId(6)]
        void PreservingEntities(out System.Array pLoopIndex, out System.Array pCurveIndex, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out System.Array pSurfaces);
        [DispId(7)]
        System.Array PossibleBulge();
    }
}
