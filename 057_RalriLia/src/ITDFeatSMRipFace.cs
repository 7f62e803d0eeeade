/*
 * Wraps one COM property, DispId 1, as a get and set method pair that moves a SAFEARRAY of
 * IDispatch elements typed as ISmartId between managed code and the native object.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("2F408A51-E8BC-11D5-A863-00010253889E"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSMRipFace
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1), SpecialName][return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_ripFaces();
        /// <summary>
        /// The ref parameter is marked In, so the array is marshaled to the native side only.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_ripFaces([MarshalAs(UnmanagedType.SafeArray, SafeArrayUserDefinedSubType=typeof(ISmartId), SafeArraySubType=VarEnum.VT_DISPATCH), In] ref Array pVal);
    }
}
