/*
 * Dual COM interface whose setters take two faces, one length, one face or no argument, plus a
 * flag read through an out parameter.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E7B-A8FA-11D4-BE22-0050040DAC32"), TypeLibType((short) 0x1040)]
    public interface ITDFeatShaft
    {
        [DispId(11)]
        void SetFromTo([In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        [DispId(12)]
        void SetBlind([In, MarshalAs(UnmanagedType.Interface)] ILength pHeight);
        [DispId(13)]
        void SetUpToFace([In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        [DispId(14)]
        void SetUntilNext();
        [DispId(15)]
        void IsNormal(out bool norm);
        /// <summary>
        /// The flag's only setter here takes no argument, and this interface offers no call that
        /// passes a value for it.
        /// </summary>
        [DispId(0x10)]
        void SetNormalTrue();
        [DispId(0x11)]
        void SetThruNext();
    }
}
