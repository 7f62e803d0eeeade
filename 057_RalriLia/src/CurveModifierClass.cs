namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    /// <summary>
    /// Class CurveModifierClass.
    /// </summary>
    /// <seealso cref="RalriLia.ICurveModifier" />
    /// <seealso cref="RalriLia.CurveModifier" />
    [ClassInterface((short) 0), Guid("76ba7570-12b6-45ef-9d46-a95ae9ed28a5"), ComConversionLoss]
    [ComImport]
    public class CurveModifierClass : ICurveModifier, CurveModifier
    {
        /// <summary>
        /// Extends the tangent.
        /// </summary>
        /// <param name="pCurves">The p curves.</param>
        /// <param name="pEnds">The p ends.</param>
        /// <param name="pLen">The p length.</param>
        /// <returns>TDHEvent.</returns>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDHEvent ExtendTangent([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In] ref Array pEnds, [In, MarshalAs(UnmanagedType.Interface)] ILength pLen);
        
        /// <summary>
        /// Extends the tangent by point.
        /// </summary>
        /// <param name="pCurves">The p curves.</param>
        /// <param name="pEnds">The p ends.</param>
        /// <param name="pPt">The p point.</param>
        /// <param name="pDir">The p dir.</param>
        /// <returns>TDHEvent.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDHEvent ExtendTangentByPoint([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In] ref Array pEnds, [MarshalAs(UnmanagedType.Interface), In] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] ViewDirectionData pDir);
        
        /// <summary>
        /// Extends the tangent by bound.
        /// </summary>
        /// <param name="pCurves">The p curves.</param>
        /// <param name="pEnds">The p ends.</param>
        /// <param name="pBound">The p bound.</param>
        /// <param name="dVal">The d value.</param>
        /// <returns>TDHEvent.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDHEvent ExtendTangentByBound([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In] ref Array pEnds, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pBound, [In] double dVal);
        
        /// <summary>
        /// Sets the interval.
        /// </summary>
        /// <param name="pCurves">The p curves.</param>
        /// <param name="t0">The t0.</param>
        /// <param name="t1">The t1.</param>
        /// <returns>TDHEvent.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDHEvent SetInterval([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In] double t0, [In] double t1);
        
        /// <summary>
        /// Sets the interval by data.
        /// </summary>
        /// <param name="pCurves">The p curves.</param>
        /// <param name="dat1">The dat1.</param>
        /// <param name="dat2">The dat2.</param>
        /// <returns>TDHEvent.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDHEvent SetIntervalByData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object dat1, [In, MarshalAs(UnmanagedType.Struct)] object dat2);
        
        /// <summary>
        /// Divides the by position.
        /// </summary>
        /// <param name="pCvToDivide">The p cv to divide.</param>
        /// <param name="pPoints">The p points.</param>
        /// <param name="bExtendCurve">if set to <c>true</c> [b extend curve].</param>
        /// <returns>System.Object.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object DivideByPosition([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pCvToDivide, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint)), In] ref Array pPoints, [In] bool bExtendCurve);
        
        /// <summary>
        /// Divides the by select.
        /// </summary>
        /// <param name="pCvToDivide">The p cv to divide.</param>
        /// <param name="pCvBound">The p cv bound.</param>
        /// <param name="bExtendCurve">if set to <c>true</c> [b extend curve].</param>
        /// <returns>System.Object.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object DivideBySelect([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pCvToDivide, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCvBound, [In] bool bExtendCurve);
        
        /// <summary>
        /// Divides the by arc joints.
        /// </summary>
        /// <param name="indexArcJoints">The index arc joints.</param>
        /// <param name="pCvBound">The p cv bound.</param>
        /// <returns>System.Object.</returns>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object DivideByArcJoints([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array indexArcJoints, [In] ref Array pCvBound);
        
        /// <summary>
        /// Trims the extend.
        /// </summary>
        /// <param name="pCvs">The p cvs.</param>
        /// <param name="pPckPnts">The p pck PNTS.</param>
        /// <param name="eMode">The e mode.</param>
        /// <returns>TDHEvent.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDHEvent TrimExtend([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pCvs, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pPckPnts, [In] TD_TRIM_MODE eMode);
    }
}
