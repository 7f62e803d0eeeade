/*
 * Declares a COM-imported class with three array-valued properties, each read and written as a
 * safe array of dispatch pointers typed as ISmartId. Every member is extern and its body comes
 * from the runtime, so a call goes through the interop layer to the underlying COM object, not to
 * managed code. The getter and setter of each property share one DispId.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
    /// <summary>
    /// ComImport with this GUID binds creation and casts to the registered COM class.
    /// ClassInterfaceType.None generates no extra class interface, so callers reach the members
    /// through the listed interfaces.
    /// </summary>
    [ComImport, Guid("8905252D-A232-4274-AA8C-260D23C2B6AF"), ClassInterface(ClassInterfaceType.None)]
    public class TDFeatTMMoldSplitClass : ITDFeatTMMoldSplit, TDFeatTMMoldSplit
    {
        /// <summary>
        /// This getter and set_MoldParts share DispId 1, which makes them one dispatch property.
        /// </summary>
        [DispId(1), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        public extern virtual Array get_MoldParts();
        /// <summary>
        /// The array is passed by ref but marked In, so it is marshalled to the COM side only and
        /// nothing is marshalled back.
        /// </summary>
        [DispId(1), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void set_MoldParts([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pMoldParts);
        [DispId(2), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        public extern virtual Array get_PartingSkin();
        [DispId(2), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void set_PartingSkin([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pPartingSkin);
        /// <summary>
        /// DispId 4 pairs this getter with set_SlideCores below, and both directions use the same
        /// ISmartId safe-array marshalling.
        /// </summary>
        [DispId(4), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        public extern virtual Array get_SlideCores();
        [DispId(4), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void set_SlideCores([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSlideCores);
    }
}
