/*
 * Dual COM interface with two array properties. One pairs an array of ISmartId faces with an array
 * of ILength thicknesses, and the other holds an array of removed faces.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E79-A8FA-11D4-BE22-0050040DAC32"), TypeLibType((short) 0x1040)]
    public interface ITDFeatShell
    {
        /// <summary>
        /// The getter returns the thicknesses and hands back the faces through an out array, so one
        /// call yields both arrays.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        Array get_DifferentThickness([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array faces);
        /// <summary>
        /// The setter takes both arrays in one call, faces before thicknesses, each passed by ref
        /// but marshaled in only.
        /// </summary>
        [DispId(2)]
        void set_DifferentThickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array faces, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array Thick);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_RemovedFaces();
        [DispId(3)]
        void set_RemovedFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array faces);
    }
}
