/*
 * Declares COM interfaces that the runtime binds to native objects, each reading and writing the
 * defining data of one kind of dimension or annotation. Each interface pairs a Get method, which
 * hands back values through out parameters, with a Set method that takes the same values as
 * inputs. Most also have an Unrel pair that carries explicit points, vectors, lengths and angles
 * in place of ISmartId values. The methods have no managed bodies: each call is forwarded to the
 * COM object behind the runtime callable wrapper.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// TypeLibType 0x1040 combines the dual and dispatchable flags, so members can be reached
    /// through the vtable or by DispId. Vtable calls follow declaration order, so reordering,
    /// inserting or removing members here misroutes calls to the native object.
    /// </summary>
    [ComImport, TypeLibType(0x1040), Guid("0CC5B6B6-5D11-4746-9978-65ACBE683DA2")]
    public interface ITDDimCustomLabel
    {
        /// <summary>
        /// The SafeArray holds VT_DISPATCH elements, so each item in pMidPts arrives as a COM
        /// object that must be cast to IPoint before use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void GetCustomLabelData(out IPoint pPtOfInterest, out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, 
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))]
            out Array pMidPts, out IMatrix pRefSys);
        /// <summary>
        /// pMidPts is passed by ref, so the array goes to the native side as a SafeArray of
        /// IDispatch pointers; every element should be an IPoint object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void SetCustomLabelData([In] IPoint pPtOfInterest, [In] IPoint pPosition, [In, MarshalAs(UnmanagedType.BStr)] string pText, 
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))]
            ref Array pMidPts, [In] IMatrix pRefSys);
    }

    /// <summary>
    /// The Get methods return the same fields that their matching Set methods take, so reading,
    /// changing one value and writing back keeps the rest.
    /// </summary>
    [ComImport, Guid("0F94CBD2-9C66-4C1C-8AAA-FBBCBC428579"), TypeLibType(0x1040)]
    public interface ITDDimDiameter
    {
        /// <summary>
        /// The reference system matrix is marked optional and marshalled as a plain interface
        /// pointer.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetDiameterData([In] ISmartId pRef1, [In] IPoint pPosition, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void GetDiameterData(out ISmartId pRef1, out IPoint pPosition, out IMatrix pRefSys);

        /// <summary>
        /// Unlike SetDiameterData, this overload describes the circle by an explicit center point
        /// and an ILength radius instead of an ISmartId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void SetDiameterDataUnrel([In] IPoint pCenter, [In] ILength dRadius, [In] IPoint pPosition, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetDiameterDataUnrel(out IPoint pCenter, out ILength dRadius, out IPoint pPosition,out IMatrix pRefSys);
    }

    /// <summary>
    /// The plain pair refers to two ISmartId values, while the Unrel pair describes the geometry by
    /// four points plus the placement point.
    /// </summary>
    [ComImport, Guid("430764AD-5E96-4FA5-811B-5FD4AE2A8598"), TypeLibType(0x1040)]
    public interface ITDDimDistance
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetDistanceData(out ISmartId pRef1, out ISmartId pRef2, out IPoint pPosition, out IVector pAlongDir, out IMatrix pRefSys);

        /// <summary>
        /// The direction vector and the reference matrix are both marked optional and marshalled as
        /// interface pointers.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetDistanceData([In] ISmartId pRef1, [In] ISmartId pRef2, [In] IPoint pPosition, [In, Optional, MarshalAs(UnmanagedType.Interface)] IVector pAlongDir, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

        /// <summary>
        /// Out parameters come back in the same order as the inputs of SetDistanceDataUnrel.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetDistanceDataUnrel(out IPoint fstPt, out IPoint sndPt, out IPoint fstLineSndPt, out IPoint sndLineSndPt, out IPoint pPosition, out IVector pAlongDir, out IMatrix pRefSys);

        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetDistanceDataUnrel([In] IPoint fstPt, [In] IPoint sndPt, [In] IPoint fstLineSndPt, [In] IPoint sndLineSndPt, [In] IPoint pPosition, [In, Optional, MarshalAs(UnmanagedType.Interface)] IVector pAlongDir, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
    }

    [Guid("E315071F-0ECA-4F52-8F44-44179939A7CE"), TypeLibType(0x1040), ComImport]
    public interface ITDDimEndFill
    {
        /// <summary>
        /// The references travel as a SafeArray of VT_DISPATCH elements typed as ISmartId, and the
        /// description is passed as a BSTR.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetData(
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            ref Array pRefs, [In, MarshalAs(UnmanagedType.BStr)] string pDescription, [In] IMatrix pRefSys);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetData(
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            out Array pRefs, [MarshalAs(UnmanagedType.BStr)] out string pDescription, out IMatrix pRefSys);
        /// <summary>
        /// Returns nineteen separate values, mostly in paired up and down variants, such as weld_up
        /// and weld_dw or width_up and width_dw. Argument order must match the native signature
        /// exactly, because these values are told apart only by position. On COM interfaces, bool
        /// out parameters marshal as VARIANT_BOOL by default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void GetDescriptionData(out bool double_mode, [MarshalAs(UnmanagedType.BStr)] out string std, [MarshalAs(UnmanagedType.BStr)] out string weld_up, [MarshalAs(UnmanagedType.BStr)] out string weld_dw, [MarshalAs(UnmanagedType.BStr)] out string suppl_up, [MarshalAs(UnmanagedType.BStr)] out string suppl_dw, out double width_up, out double width_dw, out  double thickness_up, out double thickness_dw, out bool mirror_up, out bool mirror_dw, out double f_a, out double f_z, out double f_z2, out double f_amp, out double size, out double Angle, out double Slant);
    }

    [TypeLibType(0x1040), Guid("BED139E0-D5D3-436E-9A24-52CCF5265FDC"), ComImport]
    public interface ITDDimLabel
    {
        /// <summary>
        /// The SafeArray holds VT_DISPATCH elements typed as IPoint; callers cast each element of
        /// pMidPts back to IPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void GetLabelData(out IPoint pPtOfInterest, out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, 
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))]
            out Array pMidPts, out IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void SetLabelData([In] IPoint pPtOfInterest, [In] IPoint pPosition, [In, MarshalAs(UnmanagedType.BStr)] string pText, 
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] 
            ref Array pMidPts, [In] IMatrix pRefSys);
        /// <summary>
        /// Has the same shape as GetLabelData, so the two results can be handled by the same code.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetLabelDataUnrel(out IPoint pPtOfInterest, out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText,
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))]
            out Array pMidPts, out IMatrix pRefSys);
        /// <summary>
        /// Has the same shape as SetLabelData; pMidPts is passed by ref as a SafeArray of IDispatch
        /// pointers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void SetLabelDataUnrel([In] IPoint pPtOfInterest, [In] IPoint pPosition, [In, MarshalAs(UnmanagedType.BStr)] string pText, 
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] 
            ref Array pMidPts, [In] IMatrix pRefSys);
        /// <summary>
        /// The DispId is 6, so callers that bind late must use that id and not the method's
        /// position in the interface. Along with the reference, this returns a flag that the native
        /// side sets.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetReference(out ISmartId pRefrence, out bool isRferenceFromModel);
    }

    [ComImport, Guid("B7616460-CF73-44EA-863B-CAF6BFD35388"), TypeLibType(0x1040)]
    public interface ITDDimLength
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void GetLengthData(out ISmartId pRef1, out IPoint pPosition, out IMatrix pRefSys);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetLengthData([In] ISmartId pRef1, [In] IPoint pPosition, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
        /// <summary>
        /// Returns a TD_LENGTH_TYPE value; callers can check it to choose between the arc and the
        /// line Unrel accessors below.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        TD_LENGTH_TYPE GetLengthType();
        /// <summary>
        /// Describes an arc by its center, an ILength radius and two IAngle values, plus the
        /// placement point and the reference matrix.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void GetArcLengthDataUnrel(out IPoint pCenter, out ILength dRadius, out IAngle pFstAng, out IAngle pSndAng, out IPoint pPosition, out IMatrix pRefSys);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetArcLengthDataUnrel([In] IPoint pCenter, [In] ILength dRadius, [In] IAngle pFstAng, [In] IAngle pSndAng, [In] IPoint pPosition, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetLineLengthDataUnrel(out IPoint pFst, out IPoint pSnd, out IPoint pPosition, out IMatrix pRefSys);
        /// <summary>
        /// Unlike GetLineLengthDataUnrel, the two end points are passed by reference with the In
        /// attribute, which changes how the call is marshalled.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetLineLengthDataUnrel([In] ref IPoint pFst, [In] ref IPoint pSnd, [In] IPoint pPosition, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
    }

    [TypeLibType(0x1040), Guid("6FB4892E-029A-45CF-9069-6FAF4C5F4C94"), ComImport]
    public interface ITDDimOrdinate
    {
        /// <summary>
        /// eTyp comes back as a TD_ORDINATE_TYPE value next to the datum, the reference direction
        /// and the second reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void GetOrdinateData(out ISmartId pDatum, out IVector pRefDir, out ISmartId pRef2, out IPoint pPosition, out TD_ORDINATE_TYPE eTyp, out IMatrix pRefSys);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetOrdinateData([In] ISmartId pDatum, [In] IVector pRefDir, [In] ISmartId pRef2, [In] IPoint pPosition, [In] TD_ORDINATE_TYPE eTyp, [In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
        /// <summary>
        /// The parameter order differs from GetOrdinateData: eTyp comes before pPosition here, so
        /// positional arguments cannot be copied between the two calls.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetOrdinateDataUnrel(out IPoint pDatum, out IVector pRefDir, out IPoint pPoint, out TD_ORDINATE_TYPE eTyp, out IPoint pPosition, out IMatrix pRefSys);
        /// <summary>
        /// Matches GetOrdinateDataUnrel in order and types, so its outputs can be passed straight
        /// back in.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetOrdinateDataUnrel([In] IPoint pDatum, [In] IVector pRefDir, [In] IPoint pPoint, [In] TD_ORDINATE_TYPE eTyp, [In] IPoint pPosition,[In, Optional, MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
    }
}
