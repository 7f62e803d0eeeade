/*
 * Declares a COM interface that reads a flag through IsBendRadiusDer's out parameter, while
 * SetBendradiusDer takes no value, so no call here clears that flag.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("F3CA42B9-F8D3-4C10-8B83-EEA104F44BE1")]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface ISMVRRipBendData
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void IsBendRadiusDer(out bool derrive_rad);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBendradiusDer();
    }
}
