/*
 * Dual COM interface exposing four array properties, each as a get_/set_ pair sharing one DispId.
 * Only the removed-face array fixes its element type, as ISmartId dispatch pointers.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("25E097A9-AE9E-48DD-9E48-8F301B3FFECE"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSMWizard
    {
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_RemFaces();
        [DispId(1)]
        void set_RemFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pRemFaces);
        /// <summary>
        /// The three group-data arrays declare no SafeArray element type, so callers get no element
        /// typing from these signatures.
        /// </summary>
        [DispId(2)]
        Array get_SMBendGroupData();
        [DispId(2)]
        void set_SMBendGroupData([In] ref Array pSMBendGroupData);
        [DispId(3)]
        Array get_SMIntRipGroupData();
        [DispId(3)]
        void set_SMIntRipGroupData([In] ref Array pSMIntRipGroupData);
        [DispId(4)]
        Array get_SMResPartData();
        [DispId(4)]
        void set_SMResPartData([In] ref Array pSMResPartData);
    }
}
