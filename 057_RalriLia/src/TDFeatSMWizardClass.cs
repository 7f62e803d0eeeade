/*
 * Exposes a native wizard feature object with four array properties, where each getter and setter
 * pair shares one DispId. Only RemFaces pins its elements to ISmartId dispatch objects. The other
 * three pass arrays with no declared element type.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(2)]
    [ComImport]
    [Guid("DCF749C3-FD46-4669-84B3-E0558723DE93")]
    public class TDFeatSMWizardClass : ITDFeatSMWizard, TDFeatSMWizard {
        
        // Methods
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern Array get_RemFaces();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern Array get_SMBendGroupData();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern Array get_SMIntRipGroupData();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern Array get_SMResPartData();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void set_RemFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pRemFaces);
        /// <summary>
        /// With no MarshalAs, the Array goes out as a SAFEARRAY whose element type follows the
        /// managed array's own element type. [In] means nothing is copied back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void set_SMBendGroupData([In] ref Array pSMBendGroupData);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void set_SMIntRipGroupData([In] ref Array pSMIntRipGroupData);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void set_SMResPartData([In] ref Array pSMResPartData);
    }
}
