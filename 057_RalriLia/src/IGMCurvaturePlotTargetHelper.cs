/*
 * Declares a COM helper that holds curve and target focal curve ids, weight factors, options and
 * boundary continuity, and keeps a set of controls added, removed and read by parameter. Each
 * property is a SpecialName get_/set_ pair that shares one DispId, and each setter takes its
 * SAFEARRAY by ref.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("ECA2E089-D677-4FCD-B01B-75E3CE210896")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IGMCurvaturePlotTargetHelper
    {
        /// <summary>
        /// Curves are SAFEARRAYs of ISmartId objects marshaled as IDispatch.
        /// </summary>
        [SpecialName]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_Curves();

        [SpecialName]
        [DispId(1)]
        void set_Curves(
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            ref Array pVal);

        [SpecialName]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_TargetFocalCurves();

        [SpecialName]
        [DispId(3)]
        void set_TargetFocalCurves(
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            ref Array pVal);

        /// <summary>
        /// Weight factors and options use untyped SAFEARRAYs, so the element type is not checked on
        /// the managed side.
        /// </summary>
        [SpecialName]
        [DispId(5)]
        Array get_WeightFactors();

        [SpecialName]
        [DispId(5)]
        void set_WeightFactors([In] ref Array WeightFactors);

        /// <summary>
        /// Start and end continuity are plain ints, read through out parameters and written with
        /// the separate PutBoundaryContinuityConditions.
        /// </summary>
        [DispId(6)]
        void GetBoundaryContinuityConditions(out int ContAtStart, out int ContAtEnd);

        [DispId(7)]
        void PutBoundaryContinuityConditions(
            [In] int ContAtStart,
            [In] int ContAtEnd);

        [SpecialName]
        [DispId(13)]
        Array get_Options();

        [SpecialName]
        [DispId(13)]
        void set_Options([In] ref Array Options);

        [DispId(14)]
        void DMRGetAdviseConditions(out int advdeg, out int advflex);

        /// <summary>
        /// A control is a parameter, a value and a status, and DMRRemoveControl is given only the
        /// parameter.
        /// </summary>
        [DispId(17)]
        void DMRAddControl(
            [In] double prm,
            [In] double val,
            [In] int Status);

        [DispId(18)]
        void DMRRemoveControl(
            [In] double prm);

        /// <summary>
        /// Returns the controls as three parallel untyped arrays, one for each field.
        /// </summary>
        [DispId(19)]
        void DMRGetControls(
            out Array prm,
            out Array val,
            out Array Status);

    }
}
