/*
 * Dual COM interface with one action and a flag that arrives as the method's return value, rather
 * than through the ref or out parameters used elsewhere.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("33BE57D2-2CDA-11D5-9E65-0010A4B7C7F5"), ComConversionLoss, TypeLibType((short) 0x1040)]
    public interface ITDFeatSMUnbend
    {
        [DispId(4)]
        void PutAll();
        [DispId(7)]
        bool IsNormalSideFaceDer();
        [DispId(8)]
        void SetNormalSideFaceDer();
    }
}
