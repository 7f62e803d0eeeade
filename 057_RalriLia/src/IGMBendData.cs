/*
 * Declares a COM bend-data interface whose only member is a Continuity property indexed by the
 * onFirst flag.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("E9483EFE-A777-49DC-9F1B-3A3C407F4898")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IGMBendData
    {
        /// <summary>
        /// The SpecialName get_/set_ methods share DispId 3 and form one parameterized COM
        /// property, which C# cannot declare as an ordinary property.
        /// </summary>
        [SpecialName]
        [DispId(3)]
        GMBENDTWIST_CONTINUITY get_Continuity([In] bool onFirst);

        [SpecialName]
        [DispId(3)]
        void set_Continuity([In] bool onFirst, [In] GMBENDTWIST_CONTINUITY pVal);
    }
}
