/*
 * Declares managed views of COM interfaces for solid features and surface kinds, so that .NET code
 * can call into an unmanaged geometry component. None of the methods has a body: with ComImport
 * and MethodImplOptions.InternalCall, the runtime forwards each call to the COM object behind the
 * wrapper. The Guid on each interface is what the runtime asks for when a wrapper is cast to that
 * interface. Values cross the boundary as interface pointers, doubles, ints, enums and SAFEARRAYs.
 * Paired getters and setters share a DispId, and the member order inside each interface fixes its
 * vtable slots, so members must not be reordered, inserted or removed.
 */
namespace RalriLia
{
    #region Imports directives
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    using Scripting;
    #endregion

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("1ED48E63-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDSolPattern
    {
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetBiDirectionalFalse();

        /// <summary>
        /// The flag comes back through an out bool. For COM interfaces this is marshaled as
        /// VARIANT_BOOL by default, not as a four-byte BOOL.
        /// </summary>
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void IsBiDirectional(out bool bidir);

        /// <summary>
        /// All seven arguments are positional, and pStep comes before pDim here, while
        /// SetFirstFilled and SetSecondFilled take pDim first. Since both are ILength, swapping
        /// them still compiles but passes the wrong values. The two enums are passed as their
        /// underlying integer values.
        /// </summary>
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetSecondDirectionDatas([In] TD_PATTDIR_TYPE ptyp, [In] TD_PATTPLACE_MODE mode, [In][MarshalAs(UnmanagedType.Interface)] IAxis pAxis, [In][MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] int nCopy, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim);

        /// <summary>
        /// The getter and setter share DispId 20, and SpecialName with the get_/set_ prefixes marks
        /// them as one COM property.
        /// </summary>
        [SpecialName]
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        Array get_SuppCopiesIndexes();

        /// <summary>
        /// The array is passed by ref but marked [In], so it is marshaled only into the call, and
        /// any change the callee makes is not copied back into the caller's array.
        /// </summary>
        [SpecialName]
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_SuppCopiesIndexes([In] ref Array pVal);

        [DispId(21)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetSecondFixed([In] int nCopies, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep);

        [DispId(22)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetSecondFilled([In][MarshalAs(UnmanagedType.Interface)] ILength pDim, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep);

        [DispId(23)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetSecondFit([In] int nCopies, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim);

        [DispId(24)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetFirstFixed([In] int nCopies, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep);

        [DispId(25)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetFirstFilled([In][MarshalAs(UnmanagedType.Interface)] ILength pDim, [In][MarshalAs(UnmanagedType.Interface)] ILength pStep);

        [DispId(26)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetFirstFit([In] int nCopies, [In][MarshalAs(UnmanagedType.Interface)] ILength pDim);

        /// <summary>
        /// Marshaled as a SAFEARRAY of IDispatch pointers typed as ISmartId, so each element
        /// reaches managed code as a COM wrapper that must be cast before use.
        /// </summary>
        [SpecialName]
        [DispId(28)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        Array get_FirstCurves();

        /// <summary>
        /// Takes the same SAFEARRAY shape the getter returns, so an array read from get_FirstCurves
        /// can be handed back after editing.
        /// </summary>
        [SpecialName]
        [DispId(28)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_FirstCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))][In] ref Array pCurves);

        [SpecialName]
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        Array get_FirstSurfaces();

        [SpecialName]
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_FirstSurfaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))][In] ref Array pSurfs);

        [SpecialName]
        [DispId(33)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        Array get_SecondCurves();

        [SpecialName]
        [DispId(33)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_SecondCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))][In] ref Array pCurves);

        [SpecialName]
        [DispId(37)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        Array get_SecondSurfaces();

        [SpecialName]
        [DispId(37)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_SecondSurfaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))][In] ref Array pSurfs);
    }

    /// <summary>
    /// The ids here run SetThinFalse 5 and IsThin 6, while ITDSolRotSweep uses IsThin 5 and
    /// SetThinFalse 7. Each interface is a separate COM type with its own Guid, so its own ids and
    /// order must be kept.
    /// </summary>
    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("1ED48E61-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDSolPipeSweep
    {
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetThinFalse();

        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void IsThin(out bool thin);
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("1ED48E5D-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDSolRotSweep
    {
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void IsThin(out bool thin);

        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetThinFalse();
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("1ED48E5F-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDSolSpinedSweep
    {
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void IsThin(out bool thin);

        /// <summary>
        /// Returns the thickness values as a SAFEARRAY of ILength interface pointers, the same
        /// shape SetThickness accepts.
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetThickness([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] out Array pThickness);

        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetThinFalse();

        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetThickness([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))][In] ref Array pThickness);

        /// <summary>
        /// Unlike the thickness accessors, this array carries no MarshalAs element type, so the
        /// element type follows the interop default for an unannotated array.
        /// </summary>
        [SpecialName]
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        Array get_ThinSymmetric();

        [SpecialName]
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_ThinSymmetric([In] ref Array thinmiddle);

        /// <summary>
        /// GetCurveIndex and SetCurveIndex are plain methods, not a property pair, so each has its
        /// own DispId.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetCurveIndex(out Array pcv_Ind);

        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetCurveIndex([In] ref Array pcv_Ind);

        /// <summary>
        /// A property pair on DispId 12, returning and accepting SAFEARRAYs of ISmartId dispatch
        /// pointers.
        /// </summary>
        [SpecialName]
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc((short)64)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        Array get_Spines3d();

        [SpecialName]
        [TypeLibFunc((short)64)]
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_Spines3d([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))][In] ref Array pSpines3d);
    }

    /// <summary>
    /// Extends ITDGeomEntity in C#, so code holding an ITDSolid reference can also be used where
    /// the base interface type is expected.
    /// </summary>
    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("D3442091-C991-11D3-BDD6-00500400405B")]
    public interface ITDSolid : ITDGeomEntity
    {
        /// <summary>
        /// The target Document is passed in, and the copy comes back as an IObject interface
        /// pointer.
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IObject Clone([In][MarshalAs(UnmanagedType.Interface)] Document pDoc);

        /// <summary>
        /// The optional parameter defaults to 0, so C# callers may omit it. The result is marshaled
        /// as IDispatch and typed object, so callers must cast it.
        /// </summary>
        [SpecialName]
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In] int trick = 0);

        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Update();

        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetMove([In][MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Draw();

        /// <summary>
        /// PreserveSig is not set, so the COM HRESULT is checked by the runtime. A failing one is
        /// thrown as an exception, and the bool is the method's retval.
        /// </summary>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool isDeleted();

        [SpecialName]
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_FeatureCreator([In] int trick = 0);

        [DispId(51)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool isManifold();

        [DispId(52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool isOpen();

        /// <summary>
        /// A getter with an argument cannot be used as a C# property, so callers invoke
        /// get_FaceOrientation directly with the face.
        /// </summary>
        [SpecialName]
        [DispId(57)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool get_FaceOrientation([In][MarshalAs(UnmanagedType.Interface)] TDSurface Face);

        [DispId(62)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int SplitClosedFaces();
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("36ECBC23-F2DC-433E-B57A-5668B72CA173")]
    public interface ITDSrfCylinder
    {
        /// <summary>
        /// Both results come back through out parameters, with the centre arriving as a new IPoint
        /// wrapper.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetArcData(out double pRadius, [MarshalAs(UnmanagedType.Interface)] out IPoint pCentre);

        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetArcData([In] double dRadius, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPt);

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetVectors([MarshalAs(UnmanagedType.Interface)] out IVector pV1, [MarshalAs(UnmanagedType.Interface)] out IVector pV2);

        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetVectors([In][MarshalAs(UnmanagedType.Interface)] IVector pV1, [In][MarshalAs(UnmanagedType.Interface)] IVector pV2);

        /// <summary>
        /// Two doubles are returned. The interface itself does not fix their unit, so values read
        /// here should be passed back to SetAngles unchanged in meaning.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetAngles(out double pAng1, out double pAng2);

        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetAngles([In] double ang1, [In] double ang2);
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("A3DD66C2-3793-11D7-806B-0050BAEEF105")]
    public interface ITDSrfModified
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetModifiedData(out Array types);
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("0354D012-E768-47FF-AF46-F768F90F6BC8")]
    public interface ITDSrfNurbs
    {
        /// <summary>
        /// Every V value precedes its U counterpart: degrees, pole counts and knot arrays. The four
        /// ints share one type, so a swapped argument still compiles.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetNurbsData(out int nDegV, out int nDegU, out int nPV, out int nPU, out Array pPoles, out Array pKnotsV, out Array pKnotsU, out Array pWeights);

        /// <summary>
        /// The counts and arrays go across exactly as given, in the same V-then-U order that
        /// GetNurbsData returns. Each array is marked [In] so nothing is copied back.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetNurbsData([In] int nDegV, [In] int nDegU, [In] int nPV, [In] int nPU, [In] ref Array pPoles, [In] ref Array pKnotsV, [In] ref Array pKnotsU, [In] ref Array pWeights);
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("02A51748-3080-481A-A580-B3DE4702B1D3")]
    public interface ITDSrfOffset
    {
        /// <summary>
        /// Returns the offset distance together with the surface it is measured from, typed as
        /// TDSurface.
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetOffsetData(out double pOffset, [MarshalAs(UnmanagedType.Interface)] out TDSurface pBaseSrf);

        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetOffsetData([In] double dOffset, [In][MarshalAs(UnmanagedType.Interface)] TDSurface pBaseSrf);
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("0A7CC268-3ACC-497E-A4B8-D27D15C23DC9")]
    public interface ITDSrfPlane
    {
        /// <summary>
        /// Returns the two direction vectors and their two widths in U, V order, matching the
        /// argument order of SetPlaneUV.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetPlaneUV([MarshalAs(UnmanagedType.Interface)] out IVector pUDir, [MarshalAs(UnmanagedType.Interface)] out IVector pVDir, out double pWidthU, out double pWidthV);

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetPlaneUV([In][MarshalAs(UnmanagedType.Interface)] IVector pUDir, [In][MarshalAs(UnmanagedType.Interface)] IVector pVDir, [In] double widthU, [In] double widthV);
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("9F5118F8-4027-4223-B093-6E8203BAE1E3")]
    public interface ITDSrfRevolution
    {
        /// <summary>
        /// The axis is returned as a separate origin point and direction vector, the same pair
        /// SetRvAxis takes.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetRvAxis([MarshalAs(UnmanagedType.Interface)] out IPoint pOrig, [MarshalAs(UnmanagedType.Interface)] out IVector pDir);

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetRvAxis([In][MarshalAs(UnmanagedType.Interface)] IPoint pAxOrig, [In][MarshalAs(UnmanagedType.Interface)] IVector pAxDir);

        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetRvAngle(out double pAngSt, out double pAngEnd);

        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetRvAngle([In] double angSt, [In] double angEnd);
    }

    [ComImport]
    [TypeLibType((short)4160)]
    [Guid("36DAE026-F582-4688-A428-5CA38855CCBC")]
    public interface ITDSrfTabCyl
    {
        /// <summary>
        /// The direction and its start and end values come back together. SetTabCylAxis takes them
        /// in the same order.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetTabCylAxis([MarshalAs(UnmanagedType.Interface)] out IVector pDir, out double pStart, out double pEnd);

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetTabCylAxis([In][MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] double axisSt, [In] double axisEnd);
    }
}
