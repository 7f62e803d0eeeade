/*
 * A runtime-forwarded COM bend helper. For the case picked by onFirst, each method returns a
 * default value plus an array of the allowed values, using GMBENDTWIST_STATUS for status and
 * GMBENDTWIST_CONTINUITY for continuity.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport]
	[Guid("45F742F0-FB41-11D7-8140-0050BAEEF105")]
	[ClassInterface(ClassInterfaceType.None)]
	public class GMBendHelperClass : IGMBendHelper, GMBendHelper
	{
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(4)]
		public virtual extern void PossibleStatus([In] bool onFirst, out GMBENDTWIST_STATUS defaultOption, out Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(5)]
		public virtual extern void PossibleContinuity([In] bool onFirst, out GMBENDTWIST_CONTINUITY defaultOption, out Array pVal);
	}
}
