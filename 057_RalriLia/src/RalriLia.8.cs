/*
 * Declares eight COM-imported classes whose members have no managed bodies. The runtime forwards
 * each extern member to the COM object named by the class's Guid, and each DispId gives the
 * dispatch identifier used for that call. Constructing one with new asks COM to create the class
 * registered under that Guid, so it fails if no such class is registered. Because ClassInterface
 * is None, no class interface is generated, and callers work through the two interfaces each class
 * implements. Every array property is read through a getter and written through a separate set_
 * method that shares the getter's DispId.
 */
#pragma warning disable 1591

namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The Guid is the class identifier COM uses when this type is instantiated, so changing it
    /// makes the wrapper create a different class or none. DispIds here differ from the same-named
    /// members of the other classes (IsBendRadiusDer is 2 here but 3 in TDFeatSMFlangeClass), so
    /// ids must be kept per class when copying declarations.
    /// </summary>
    [Guid("AD134C45-9878-11D5-9A55-000102538866")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMExtrFlangeClass : ITDFeatSMExtrFlange, TDFeatSMExtrFlange
    {
        
        /// <summary>
        /// Returns its answer through an out bool, so the caller's variable need not be assigned
        /// first. Every Is... member in this class works this way except IsMiterOn and
        /// IsFxdProfOrientOn, which use ref.
        /// </summary>
        [DispId(2)]
        public virtual extern void IsBendRadiusDer(out bool derrive_rad);

        [DispId(3)]
        public virtual extern void SetBendradiusDer();

        [DispId(4)]
        public virtual extern void IsBendRelDer(out bool bendrel_der);

        [DispId(5)]
        public virtual extern void IsBendrelOn(out bool bendRelEnable);

        [DispId(6)]
        public virtual extern void SetBendRelDer();

        /// <summary>
        /// Takes an enable flag together with an SMBendRelData object passed as a COM interface
        /// pointer. SetCornerReldata below follows the same flag-plus-data shape.
        /// </summary>
        [DispId(8)]
        public virtual extern void SetBendRelData([In()] bool bendRelEnable, [In()] [MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData);

        [DispId(10)]
        public virtual extern void SetCornerReldata([In()] bool corenerrelenable, [In()] [MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata);

        [DispId(11)]
        public virtual extern void IsCornerRelDer(out bool cornerrel_der);

        [DispId(12)]
        public virtual extern void IsCornerRelOn(out bool cornerrelenable);

        [DispId(13)]
        public virtual extern void SetCornerRelDer();

        [DispId(15)]
        public virtual extern void IsAllowanceDer(out bool allowance_der);

        [DispId(16)]
        public virtual extern void SetAllowanceDer();

        [DispId(17)]
        public virtual extern void IsThresholdRadiusDer(out bool derrive_thresholdrad);

        [DispId(19)]
        public virtual extern void SetThresholdRadiusDer();

        [DispId(25)]
        public virtual extern System.Array edges
        {
            // The getter yields a SAFEARRAY of IDispatch pointers typed as ISmartId, which arrives
            // as a System.Array of objects, so each element must be cast to ISmartId before use.
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
            [DispId(25)]
            get;
        }

        /// <summary>
        /// Writes edges under the getter's DispId. It is a method rather than a property setter
        /// because C# setters cannot take a ref parameter, and the array goes out with the same
        /// ISmartId SAFEARRAY marshaling the getter uses.
        /// </summary>
        [DispId(25)]
        public virtual extern void set_edges([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref System.Array pEdgeIds);

        [DispId(28)]
        public virtual extern void IsBendAlignTypeDer(out bool aligntype_der);

        [DispId(29)]
        public virtual extern void SetBendAlignTypeDer();

        [DispId(26)]
        public virtual extern void SetPlcTypeFull();

        /// <summary>
        /// SetD1D2, SetD1W and SetD2W each take two ILength interface pointers. No argument says
        /// which pair is meant, so the caller picks the pair by picking the method.
        /// </summary>
        [DispId(30)]
        public virtual extern void SetD1D2([In()] [MarshalAs(UnmanagedType.Interface)] ILength dist1, [In()] [MarshalAs(UnmanagedType.Interface)] ILength dist2);

        [DispId(31)]
        public virtual extern void SetD1W([In()] [MarshalAs(UnmanagedType.Interface)] ILength dist1, [In()] [MarshalAs(UnmanagedType.Interface)] ILength pWidth);

        [DispId(32)]
        public virtual extern void SetD2W([In()] [MarshalAs(UnmanagedType.Interface)] ILength dist2, [In()] [MarshalAs(UnmanagedType.Interface)] ILength pWidth);

        /// <summary>
        /// Unlike edges and Distances, this array has no MarshalAs attribute, so its element type
        /// is left to the interop marshaler's default handling of System.Array. The same holds for
        /// set_MitTransData.
        /// </summary>
        [DispId(37)]
        public virtual extern System.Array MitTransData
        {
            [DispId(37)]
            get;
        }

        [DispId(37)]
        public virtual extern void set_MitTransData([In()] ref System.Array pVal);

        [DispId(38)]
        public virtual extern void IsMitterGapDer(out bool mitGap_der);

        [DispId(39)]
        public virtual extern void SetMitterGapDer();

        /// <summary>
        /// Takes ref rather than out, so C# requires miterOn to be definitely assigned before the
        /// call. IsFxdProfOrientOn below has the same requirement.
        /// </summary>
        [DispId(40)]
        public virtual extern void IsMiterOn(ref bool miterOn);

        [DispId(41)]
        public virtual extern void SetMiterOn([In()] bool miterOn);

        [DispId(42)]
        public virtual extern void IsFxdProfOrientOn(ref bool FxdProfOrientOn);

        [DispId(43)]
        public virtual extern void SetFxdProfOrientOn([In()] bool FxdProfOrientOn);
        
        
        /// <summary>
        /// Marshaled like edges, but its SAFEARRAY elements are typed as ILength instead of
        /// ISmartId. Values read from it must be cast to ILength, and set_Distances writes them
        /// back by ref.
        /// </summary>
        [DispId(44)]
        public virtual extern System.Array Distances
        {
            [DispId(44)]
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))]
            get;
        }

        [DispId(44)]
        public virtual extern void set_Distances([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref System.Array pDists);
    }

    /// <summary>
    /// Shares most member names with TDFeatSMExtrFlangeClass but declares no array properties. It
    /// adds SetKW, the VirtualInterType pair and the FlangeCornerRel members. Shared names carry
    /// different DispIds, for example SetD1D2 is 35 here and 30 there.
    /// </summary>
    [Guid("170328F2-4528-11D5-AA02-00105A6E42BC")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMFlangeClass : ITDFeatSMFlange, TDFeatSMFlange
    {
        
        [DispId(3)]
        public virtual extern void IsBendRadiusDer(out bool derrive_rad);

        [DispId(4)]
        public virtual extern void SetBendradiusDer();
        
        [DispId(5)]
        public virtual extern void IsBendRelDer(out bool bendrel_der);

        [DispId(6)]
        public virtual extern void IsBendrelOn(out bool bendRelEnable);

        [DispId(7)]
        public virtual extern void SetBendRelDer();
        
        [DispId(9)]
        public virtual extern void SetBendRelData([In()] bool bendRelEnable, [In()] [MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData);

        [DispId(11)]
        public virtual extern void SetCornerReldata([In()] bool corenerrelenable, [In()] [MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata);

        [DispId(12)]
        public virtual extern void IsCornerRelDer(out bool cornerrel_der);

        [DispId(13)]
        public virtual extern void IsCornerRelOn(out bool cornerrelenable);

        [DispId(14)]
        public virtual extern void SetCornerRelDer();
        
        [DispId(16)]
        public virtual extern void IsAllowanceDer(out bool allowance_der);

        [DispId(17)]
        public virtual extern void SetAllowanceDer();
        
        [DispId(18)]
        public virtual extern void IsThresholdRadiusDer(out bool derrive_thresholdrad);

        [DispId(20)]
        public virtual extern void SetThresholdRadiusDer();
        
        [DispId(31)]
        public virtual extern void IsVirtualInterTypeDer(out bool vrtIntr_der);

        [DispId(32)]
        public virtual extern void SetVirtualInterTypeDer();
        
        [DispId(33)]
        public virtual extern void IsBendAlignTypeDer(out bool aligntype_der);
        
        [DispId(34)]
        public virtual extern void SetBendAlignTypeDer();
        
        [DispId(35)]
        public virtual extern void SetD1D2([In()] [MarshalAs(UnmanagedType.Interface)] ILength dist1, [In()] [MarshalAs(UnmanagedType.Interface)] ILength dist2);

        [DispId(36)]
        public virtual extern void SetD1W([In()] [MarshalAs(UnmanagedType.Interface)] ILength dist1, [In()] [MarshalAs(UnmanagedType.Interface)] ILength pWidth);

        [DispId(37)]
        public virtual extern void SetD2W([In()] [MarshalAs(UnmanagedType.Interface)] ILength dist2, [In()] [MarshalAs(UnmanagedType.Interface)] ILength pWidth);

        [DispId(46)]
        public virtual extern void SetKW();

        /// <summary>
        /// Has no Is prefix, unlike the other queries, but follows the same out bool pattern.
        /// </summary>
        [DispId(47)]
        public virtual extern void FlangeCornerRelDer(out bool fngcornerrelder);

        [DispId(48)]
        public virtual extern void SetFlangeCornerRelDer();

        /// <summary>
        /// Mirrors SetBendRelData and SetCornerReldata: an enable flag plus a data object, here an
        /// SMFlangeCornerRelData interface pointer.
        /// </summary>
        [DispId(51)]
        public virtual extern void SetFlangeCornerRelData([In()] bool fngcornerrelenab, [In()] [MarshalAs(UnmanagedType.Interface)] SMFlangeCornerRelData pFlangeCornerRelData);
    }

    [Guid("33BE57D5-2CDA-11D5-9E65-0010A4B7C7F5")]
    [ComConversionLoss()]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMRebendClass : ITDFeatSMRebend, TDFeatSMRebend
    {
        
        /// <summary>
        /// Takes no arguments and returns nothing. As with every extern member here, a failure
        /// reported by the COM object reaches the caller as an exception raised by the runtime, not
        /// as a return value.
        /// </summary>
        [DispId(4)]
        public virtual extern void PutAll();
    }

    /// <summary>
    /// Pairs a gap query and setter with one array property, RipEdgeData, which like MitTransData
    /// has no MarshalAs attribute.
    /// </summary>
    [Guid("71C2B147-519B-11D5-93DD-0001027DA835")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMRipEdgeClass : ITDFeatSMRipEdge, TDFeatSMRipEdge
    {
        
        /// <summary>
        /// pVal is passed by ref, so it must be assigned before the call, unlike the out-based
        /// queries of the flange and bend classes.
        /// </summary>
        [DispId(5)]
        public virtual extern void IsGapDer(ref bool pVal);

        [DispId(6)]
        public virtual extern void SetGapDer();
        
        [DispId(7)]
        public virtual extern System.Array RipEdgeData
        {
            [DispId(7)]
            get;
        }

        [DispId(7)]
        public virtual extern void set_RipEdgeData([In()] ref System.Array pVal);
    }

    [Guid("D6EA92F2-E7DE-11D5-A862-00010253889E")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMRipFaceClass : ITDFeatSMRipFace, TDFeatSMRipFace
    {
        
        /// <summary>
        /// The only array here. Its SAFEARRAY elements are ISmartId pointers, marshaled exactly as
        /// edges is in TDFeatSMExtrFlangeClass, so elements need casting to ISmartId.
        /// </summary>
        [DispId(1)]
        public virtual extern System.Array ripFaces
        {
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
            [DispId(1)]
            get;
        }

        [DispId(1)]
        public virtual extern void set_ripFaces([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref System.Array pVal);
    }

    [Guid("5F57C32E-55AB-4859-A68E-FCCCF4B81B85")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMRipVertexClass : ITDFeatSMRipVertex, TDFeatSMRipVertex
    {
        
        /// <summary>
        /// Two arrays, SMVRRipBendData under DispId 2 and SMVRRipEdgeData under DispId 3, each with
        /// default array marshaling. Each is written back through its own set_ method passed by
        /// ref.
        /// </summary>
        [DispId(2)]
        public virtual extern System.Array SMVRRipBendData
        {
            [DispId(2)]
            get;
        }

        [DispId(2)]
        public virtual extern void set_SMVRRipBendData([In()] ref System.Array pSMVRRipBendData);

        [DispId(3)]
        public virtual extern System.Array SMVRRipEdgeData
        {
            [DispId(3)]
            get;
        }

        [DispId(3)]
        public virtual extern void set_SMVRRipEdgeData([In()] ref System.Array pSMVRRipEdgeData);
    }

    /// <summary>
    /// Repeats the bend, corner and allowance members of TDFeatSMFlangeClass with the same DispIds
    /// through SetAllowanceDer (17). After that it diverges: IsThresholdRadiusDer is 23 here
    /// against 18 there, and SetBendAlignTypeDer is 27 against 34.
    /// </summary>
    [Guid("1C845F22-3AF9-11D5-A9FC-00105A6E42BC")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMSketchBendClass : ITDFeatSMSketchBend, TDFeatSMSketchBend
    {
        
        [DispId(3)]
        public virtual extern void IsBendRadiusDer(out bool derrive_rad);

        [DispId(4)]
        public virtual extern void SetBendradiusDer();
        
        [DispId(5)]
        public virtual extern void IsBendRelDer(out bool bendrel_der);

        [DispId(6)]
        public virtual extern void IsBendrelOn(out bool bendRelEnable);

        [DispId(7)]
        public virtual extern void SetBendRelDer();
        
        [DispId(9)]
        public virtual extern void SetBendRelData([In()] bool bendRelEnable, [In()] [MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData);

        [DispId(11)]
        public virtual extern void SetCornerReldata([In()] bool corenerrelenable, [In()] [MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata);

        [DispId(12)]
        public virtual extern void IsCornerRelDer(out bool cornerrel_der);

        [DispId(13)]
        public virtual extern void IsCornerRelOn(out bool cornerrelenable);

        [DispId(14)]
        public virtual extern void SetCornerRelDer();
        
        [DispId(16)]
        public virtual extern void IsAllowanceDer(out bool allowance_der);

        [DispId(17)]
        public virtual extern void SetAllowanceDer();
        
        [DispId(23)]
        public virtual extern void IsThresholdRadiusDer(out bool derrive_thresholdrad);

        [DispId(25)]
        public virtual extern void SetThresholdRadiusDer();
        
        [DispId(26)]
        public virtual extern void IsBendAlignTypeDer(out bool aligntype_der);

        [DispId(27)]
        public virtual extern void SetBendAlignTypeDer();
    }

    [Guid("71EE7B82-55A0-11D5-9A33-000102538866")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class TDFeatSMSketchRipClass : ITDFeatSMSketchRip, TDFeatSMSketchRip
    {
        
        /// <summary>
        /// A gap query shaped like the one in TDFeatSMRipEdgeClass, with a ref bool that must be
        /// assigned first, but its DispId is 2 here rather than 5.
        /// </summary>
        [DispId(2)]
        public virtual extern void IsGapDer(ref bool pVal);

        [DispId(3)]
        public virtual extern void SetGapDer();
        
        /// <summary>
        /// Both points go in as COM interface pointers.
        /// </summary>
        [DispId(8)]
        public virtual extern void SetRipPoints([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pPoint1, [In()] [MarshalAs(UnmanagedType.Interface)] IPoint pPoint2);

        /// <summary>
        /// Returns the two points through out parameters marked [Out], so the caller's variables
        /// need no prior value, and each comes back as an IPoint reference.
        /// </summary>
        [DispId(9)]
        public virtual extern void GetRipPoints([Out()] [MarshalAs(UnmanagedType.Interface)] out IPoint pPoint1, [Out()] [MarshalAs(UnmanagedType.Interface)] out IPoint pPoint2);
    }
}

#pragma warning restore 1591
