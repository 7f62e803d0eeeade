/*
 * Declares a dual COM interface, extending ITDEntity, for an entity whose text, two points and
 * matrix are set together by SetData. It also reads back the reference matrix, two or four points,
 * and clones, moves, draws, updates and regenerates the object.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation), Guid("D3442087-C991-11D3-BDD6-00500400405B")]
	public interface ITDNote : ITDEntity
	{
		[DispId(3)]
		[return: MarshalAs(UnmanagedType.Interface)]
        IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);

		/// <summary>
		/// get_SmartId returns a late-bound IDispatch rather than a typed interface, and trick
		/// defaults to 0 when omitted.
		/// </summary>
		[DispId(5)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_SmartId([In] int trick = 0);

		[DispId(12)]
		void Update();

		[DispId(13)]
		void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);

		[DispId(14)]
		void Draw();

		[DispId(24)]
		bool isDeleted();

		[DispId(55)]
		void Regenerate();

		/// <summary>
		/// This interface has no separate setters, so changing only the text still means passing
		/// all five values.
		/// </summary>
		[DispId(56)]
		void SetData([In] bool isMLine, [In, MarshalAs(UnmanagedType.BStr)] string txt, [In, MarshalAs(UnmanagedType.Interface)] IPoint Origin, [In, MarshalAs(UnmanagedType.Interface)] IPoint endPt, [In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);

		[DispId(57)]
		void GetMatrix([MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

		[DispId(58)]
		void Get2InBtwPoints([MarshalAs(UnmanagedType.Interface)] out IPoint pUpperLeft, [MarshalAs(UnmanagedType.Interface)] out IPoint pUpperRight);

		[DispId(59)]
		void Get4CellPoints([MarshalAs(UnmanagedType.Interface)] out IPoint pLL, [MarshalAs(UnmanagedType.Interface)] out IPoint pUL, [MarshalAs(UnmanagedType.Interface)] out IPoint pUR, [MarshalAs(UnmanagedType.Interface)] out IPoint pLR);
	}
}
