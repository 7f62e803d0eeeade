/*
 * Declares a dual COM interface, extending ISmartId, for setting static and dynamic highlighting
 * and asking whether a handle exists.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("8596B052-BAD8-11D4-8B37-00D0B7547A05"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDMarker : ISmartId
	{
		[DispId(1)]
		void Highlight([In] TD_HIGHLIGHT_TYPE level);

		[DispId(2)]
		void DynamicHighlight([In] bool onoff);

		[DispId(3)]
		bool HasHandle
		{
			[DispId(3)]
			get;
		}

	}
}
