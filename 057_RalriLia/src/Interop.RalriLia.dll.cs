namespace RalriLia 
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    // Generated from typelib typed member SMBendData
    [Guid("5432A7C4-DB58-4E0B-8E49-331AD574F6EB")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMBendDataClass : RalriLia.ISMBendData, SMBendData
    {
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsBendRadiusDer([Out()] out bool derrive_rad);
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsThresholdRadiusDer([Out()] out bool derrive_thresholdrad);
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsBendRelDer([Out()] out bool bendrel_der);
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsCornerRelDer([Out()] out bool cornerrel_der);
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsAllowanceDer([Out()] out bool allowance_der);
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBendradiusDer();
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThresholdRadiusDer();
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBendRelDer();
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetCornerRelDer();
        
        // Member defined by dispatch interaface ISMBendData
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetAllowanceDer();
    }
    
    // Generated from typelib typed member SMBendGroupData
    [Guid("9A2A43E6-2EB2-4D31-8E15-EBE581D8D9C2")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMBendGroupDataClass : RalriLia.ISMBendGroupData, SMBendGroupData
    {
        
        // Member defined by dispatch interaface ISMBendGroupData
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        [SpecialName()]
        public virtual extern System.Array get_BendEntities();
        /// <summary>
        /// Setter half of the BendEntities property, sharing DispId 1 with get_BendEntities so COM
        /// treats the pair as one property. The array is marshalled as a SAFEARRAY of IDispatch
        /// whose elements must implement ISmartId. Entries of any other type fail in the marshaller
        /// before the call reaches the program. Although it is passed by ref, the [In] attribute
        /// means the array is only sent to the program, and changes made on the native side are not
        /// copied back into pBendEnts. Keep the ref modifier and the MarshalAs attribute exactly as
        /// they are. The runtime binds this method to a fixed vtable slot and marshalling shape, so
        /// changing the signature breaks the call at run time rather than at compile time.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName()]
        public virtual extern void set_BendEntities(
            [In()]
            [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
            ref System.Array pBendEnts);
    }
    
    // Generated from typelib typed member SMBendLine
    [Guid("1FFDF209-F6A7-4E69-9FB2-3ACD584FC0E0")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMBendLineClass : RalriLia.ISMBendLine, SMBendLine
    {
        
        // Member defined by dispatch interaface ISMBendLine
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RalriLia.ISmartId GetBendLine();
        
        // Member defined by dispatch interaface ISMBendLine
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetExtensionLengths(
            [MarshalAs(UnmanagedType.Interface)] out RalriLia.ILength pExtension0, 
            [MarshalAs(UnmanagedType.Interface)] out RalriLia.ILength pExtension1);
        
        // Member defined by dispatch interaface ISMBendLine
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetExtensionLengths(
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.ILength pExtensiont0, 
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.ILength pExtensiont1);
    }
    
    // Generated from typelib typed member SMBendRelData
    [Guid("5135C1D2-3584-11D5-93CA-0001027DA835")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMBendRelDataClass : RalriLia.ISMBendRelData, SMBendRelData
    {
        
        // Member defined by dispatch interaface ISMBendRelData
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsRemoveRemnantOn([Out()] out bool removermnt);
    }
    
    // Generated from typelib typed member SMIntRipGroupData
    [Guid("346D384D-F14D-410C-B468-E420BDE56502")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMIntRipGroupDataClass : RalriLia.ISMIntRipGroupData, SMIntRipGroupData
    {
        
        // Member defined by dispatch interaface ISMIntRipGroupData
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetIntRipGroupData(
            [Out()] out System.Array pSMRipByEdges, 
            [Out()] out System.Array pSMRipByProfs, 
            [Out()] out System.Array pSMRipByPts, 
            out RalriLia.TD_SM_INTRIP_GAP_TYPE pGapType, 
            [Out()] out bool gapDer, 
            [MarshalAs(UnmanagedType.Interface)] out RalriLia.ILength pGap);
        
        // Member defined by dispatch interaface ISMIntRipGroupData
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetIntRipGroupData(
            [In()] 
            ref System.Array pSMRipByEdges, 
            [In()] 
            ref System.Array pSMRipByProfs, 
            [In()] 
            ref System.Array pSMRipByPts, 
            [In()] RalriLia.TD_SM_INTRIP_GAP_TYPE GapType, 
            [In()] bool gapDer, 
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.ILength pGap);
    }
    
    // Generated from typelib typed member SMResPartData
    [Guid("CA554001-3F2D-4D0B-BE4B-130AA6735B55")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMResPartDataClass : RalriLia.ISMResPartData, SMResPartData
    {
        
        // Member defined by dispatch interaface ISMResPartData
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsCornerRelDer([Out()] out bool cornerrel_der);
        
        // Member defined by dispatch interaface ISMResPartData
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetCornerRelDer();
    }
    
    // Generated from typelib typed member SMRipTwoPointsData
    [Guid("B959D4D6-2008-4960-8F34-D451D19D8BE7")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMRipTwoPointsDataClass : RalriLia.ISMRipTwoPointsData, 
        SMRipTwoPointsData
    {
        
        // Member defined by dispatch interaface ISMRipTwoPointsData
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetRipPoints(
            [MarshalAs(UnmanagedType.Interface)] out RalriLia.ISmartId pt1_Sid, 
            [MarshalAs(UnmanagedType.Interface)] out RalriLia.ISmartId pt2_Sid);
        
        // Member defined by dispatch interaface ISMRipTwoPointsData
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetRipPoints(
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.ISmartId pt1_Sid, 
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.ISmartId pt2_Sid);
    }
    
    // Generated from typelib typed member SMSolProperties
    [Guid("272DBAF4-05A2-4212-A536-F48638BCA6D6")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMSolPropertiesClass : RalriLia.ISMSolProperties, SMSolProperties
    {
        
        // Member defined by dispatch interaface ISMSolProperties
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsNormalsidefaceOn([Out()] out bool NormalSideFace);
        
        // Member defined by dispatch interaface ISMSolProperties
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetCornerReldata(
            [In()] bool cornerrel, 
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.SMCornerRelData pcornerReldata);
        
        // Member defined by dispatch interaface ISMSolProperties
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBendRelData(
            [In()] bool bendrel, 
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.SMBendRelData pbendRelData);
        
        // Member defined by dispatch interaface ISMSolProperties
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsCornerRelOn([Out()] out bool cornerrelenable);
        
        // Member defined by dispatch interaface ISMSolProperties
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsBendrelOn([Out()] out bool bendRelEnable);
        
        // Member defined by dispatch interaface ISMSolProperties
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool IsProcessBendEnable();
        
        // Member defined by dispatch interaface ISMSolProperties
        [DispId(25)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetFlangeCornerRelData(
            [In()] bool fngcornerrelenab, 
            [In()]
            [MarshalAs(UnmanagedType.Interface)] RalriLia.SMFlangeCornerRelData pFlangeCornerRelData);
    }
    
    // Generated from typelib typed member SMVRRipBendData
    [Guid("0C0A7199-767F-4947-A52A-C696AF556567")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMVRRipBendDataClass : RalriLia.ISMVRRipBendData, SMVRRipBendData
    {
        
        // Member defined by dispatch interaface ISMVRRipBendData
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsBendRadiusDer([Out()] out bool derrive_rad);
        
        // Member defined by dispatch interaface ISMVRRipBendData
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBendradiusDer();
    }
    
    // Generated from typelib typed member SMVRRipEdgeData
    [Guid("8B609EB3-7D77-4772-B378-28C10E6DCC02")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SMVRRipEdgeDataClass : RalriLia.ISMVRRipEdgeData, SMVRRipEdgeData
    {
        
        // Member defined by dispatch interaface ISMVRRipEdgeData
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsRipGapDer([Out()] out bool derrive_gap);
        
        // Member defined by dispatch interaface ISMVRRipEdgeData
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetRipGapDer();
    }
    
    // Generated from typelib typed member SOConfTable
    [Guid("168E9A5C-0715-11D5-AE52-0001027DA838")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SOConfTableClass : RalriLia.ISOConfTable, SOConfTable
    {
        
        // Member defined by dispatch interaface ISOConfTable
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void delConfiguration([In()] int iCnf);
        
        // Member defined by dispatch interaface ISOConfTable
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void addConfiguration([In()] ref System.Array values);
        
        // Member defined by dispatch interaface ISOConfTable
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName()]
        public virtual extern string get_CnfName([In()] int iCnf);
        /// <summary>
        /// Setter half of the indexed CnfName property, sharing DispId 8 with get_CnfName. The
        /// index iCnf comes first, and the new name comes last as a BStr, matching the COM
        /// convention for parameterized property puts where the value is always the final argument.
        /// Swapping the parameter order or dropping the MarshalAs attribute changes the native
        /// signature. Either change makes the call pass the wrong arguments or fail. This wrapper
        /// does not check iCnf against the number of configurations, so any range rule and any
        /// out-of-range error come from the program itself. The same index is used by get_CnfName,
        /// delConfiguration and SetParValues. Deleting a configuration through delConfiguration can
        /// therefore change which row a given index refers to in later calls. Re-read indices after
        /// removing a configuration rather than reusing ones cached before the delete.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [SpecialName()]
        public virtual extern void set_CnfName(
            [In()] int iCnf, 
            [In()]
            [MarshalAs(UnmanagedType.BStr)] 
            string CnfName);
        
        // Member defined by dispatch interaface ISOConfTable
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName()]
        public virtual extern string get_ParName([In()] int iPar);
        
        // Member defined by dispatch interaface ISOConfTable
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [TypeLibFunc(((short)(64)))]
        public virtual extern void SetParValues(
            [In()] int iCnf, 
            [In()] 
            ref System.Array pVal);
    }
    
    // Generated from typelib typed member SODimRef
    [Guid("168E9A5A-0715-11D5-AE52-0001027DA838")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    public class SODimRefClass : RalriLia.ISODimRef, SODimRef
    {
        
        // Member defined by dispatch interaface ISODimRef
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int isAVariable();
        
        // Member defined by dispatch interaface ISODimRef
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int isAnExpression();
        
        // Member defined by dispatch interaface ISODimRef
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern RalriLia.IMatrix getDatumSystem();
    }
}
