/*
 * Wraps a native COM curve object. It covers the entity operations shared with the component
 * wrapper, under the same dispatch IDs, plus parameter-interval, evaluation, arc-length,
 * conversion, extension and projection calls. Everything runs natively, so the native curve alone
 * interprets any parameter value passed here.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("D344207C-C991-11D3-BDD6-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDCurveClass : ITDCurve, TDCurve, ISmartId, ITDEntity2
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void Update();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetMove([In] [MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void Draw();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern bool isDeleted();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(50)]
        public virtual extern void Ends([MarshalAs(UnmanagedType.Interface)] out IPoint pStart, [MarshalAs(UnmanagedType.Interface)] out IPoint pEnd);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        public virtual extern void Reverse();

        /// <summary>
        /// Together with GetInterval under DISPID 57, these move the pair t0, t1: by value going
        /// in, and through out parameters coming back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(56)]
        public virtual extern void SetInterval([In] double t0, [In] double t1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(57)]
        public virtual extern void GetInterval(out double t0, out double t1);

        /// <summary>
        /// All three outputs are marked Optional with null defaults, which late-bound callers may
        /// skip. C# callers still pass out variables for each.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(58)]
        public virtual extern void Evaluate([In] double par, [Optional] [DefaultParameterValue(null)] [MarshalAs(UnmanagedType.Interface)] out IPoint pPt, [Optional] [DefaultParameterValue(null)] [MarshalAs(UnmanagedType.Interface)] out IVector pTan, [Optional] [DefaultParameterValue(null)] [MarshalAs(UnmanagedType.Interface)] out IVector pDer2);

        /// <summary>
        /// The mode is an enum passed by value and pData goes as IDispatch. pFeedback returns as an
        /// IDispatch object that callers must cast.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(60)]
        public virtual extern void ConvertToNurbs([In] CONVTONURBS_MODE mode, [In] [MarshalAs(UnmanagedType.IDispatch)] object pData, [MarshalAs(UnmanagedType.IDispatch)] out object pFeedback);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(64)]
        public virtual extern void ExtendTangent([In] TD_CV_END tMode, [In] [MarshalAs(UnmanagedType.Interface)] ILength pLen);

        /// <summary>
        /// Both arc-length accessors take arguments, so they are called as methods. This one takes
        /// one double, dlen, and returns a double, while the next takes the two doubles tinf and
        /// tsup.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(65)]
        public virtual extern double get_ParamByArcLength([In] double dlen);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(66)]
        public virtual extern double get_ArcLengthByParam([In] double tinf, [In] double tsup);

        /// <summary>
        /// dProjPointPar carries Optional with a default of 0 for late-bound callers. onlyInside,
        /// bGuess and dGuessPointPar are all sent by value, and the projected point returns through
        /// an out IPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(67)]
        public virtual extern void NormProject([In] [MarshalAs(UnmanagedType.Interface)] IPoint pPoint, [In] bool onlyInside, [In] bool bGuess, [In] double dGuessPointPar, [MarshalAs(UnmanagedType.Interface)] out IPoint pProjectedPoint, [Optional] [DefaultParameterValue(0d)] out double dProjPointPar);
    }
}
