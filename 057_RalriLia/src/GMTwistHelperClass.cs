/*
 * A runtime-forwarded COM twist helper with the same shape and DispIds as the bend helper. For the
 * case picked by onFirst, each method returns a default plus an array of allowed values, using
 * GMBENDTWIST_STATUS and GMBENDTWIST_CONTINUITY.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[Guid("01030E70-FB42-11D7-8140-0050BAEEF105")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class GMTwistHelperClass : IGMTwistHelper, GMTwistHelper
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(4)]
		public virtual extern void PossibleStatus([In] bool onFirst, out GMBENDTWIST_STATUS defaultOption, out Array pVal);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void PossibleContinuity([In] bool onFirst, out GMBENDTWIST_CONTINUITY defaultOption, out Array pVal);
	}
}
