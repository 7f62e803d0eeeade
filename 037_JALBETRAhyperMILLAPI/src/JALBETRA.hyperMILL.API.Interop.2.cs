/*
 * Declares managed views of COM interfaces for milling areas, origins, point and polyline
 * entities, tags and a script runner, so .NET code can call objects that come back from other COM
 * calls. Each is a ComImport dual interface: early-bound calls go through vtable slots in
 * declaration order, and the DispIds serve late-bound IDispatch callers. Collections share one
 * pattern of Count plus GetItem(int), while IMillingAreaSet creates, renames, removes and looks up
 * entries by UUID string. Strings cross as BSTRs and loose values as VARIANTs, and no method uses
 * PreserveSig, so a failing HRESULT surfaces as an exception.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
	/// <summary>
	/// The Guid must match the IID the COM object answers in QueryInterface, or casting a returned
	/// object to this interface fails.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[Guid("37BDD8FF-DC04-4578-AE0F-10DC8064FADD")]
	[ComImport]
	public interface IMillingArea
	{
		/// <summary>
		/// The property and its getter carry the same DispId, so late-bound and early-bound reads
		/// reach the same member.
		/// </summary>
		[DispId(1)]
		string Name
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(2)]
		string UUID
		{
			[DispId(2)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// Property names are free-form strings, so a typo is not caught by the compiler; what an
		/// unknown name returns is up to the COM object.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetProperty([In][MarshalAs(UnmanagedType.BStr)] string propName);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetProperty([In][MarshalAs(UnmanagedType.BStr)] string propName, [In][MarshalAs(UnmanagedType.BStr)] string propVal);

		/// <summary>
		/// The result is a VARIANT unpacked into object, so callers must check its runtime type
		/// before casting; the meaning of mode is not fixed by this declaration.
		/// </summary>
		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object GetCfgParameters([In] int mode);

		/// <summary>
		/// The VARIANT is passed by reference, so the callee may replace the value, and the
		/// caller's variable can hold something else after the call.
		/// </summary>
		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetCfgParameters([In][MarshalAs(UnmanagedType.Struct)] ref object pParameters);

		/// <summary>
		/// A selection is looked up by property name, the same kind of string key that GetProperty
		/// uses.
		/// </summary>
		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		ISurfaceSelection GetSurfaceSelection([In][MarshalAs(UnmanagedType.BStr)] string propName);
	}

	/// <summary>
	/// Members are declared in vtable order, so reordering or inserting one shifts every later slot
	/// and breaks early-bound calls.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[Guid("DFA6FC09-3720-45D4-A97F-46E9CD1078C3")]
	[ComImport]
	public interface IMillingAreaSet
	{
		/// <summary>
		/// The collection comes back as an interface pointer, so later changes made through Rename,
		/// CreateMillingArea or Remove go to the COM object, and callers should not assume a fixed
		/// snapshot.
		/// </summary>
		[DispId(1)]
		IMillingAreas MillingAreas
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Entries are addressed by UUID rather than by index, because an index from IMillingAreas
		/// can shift once entries are added or removed.
		/// </summary>
		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Rename([In][MarshalAs(UnmanagedType.BStr)] string UUID, [In][MarshalAs(UnmanagedType.BStr)] string newName);

		/// <summary>
		/// Takes no arguments, so a caller sets the name and parameters afterwards through
		/// IMillingArea.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IMillingArea CreateMillingArea();

		/// <summary>
		/// Returns a bare IDispatch as object; casting it to a concrete interface such as
		/// IMillingArea performs a QueryInterface, which throws InvalidCastException if the object
		/// does not support it.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object GetObjectFromUUID([In][MarshalAs(UnmanagedType.BStr)] string UUID);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Remove([In][MarshalAs(UnmanagedType.BStr)] string UUID);
	}

	/// <summary>
	/// Read-only collection: a caller loops from the count over GetItem, and the index base is
	/// decided by the COM object, not by this declaration.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[Guid("CF31772D-6A2E-4D02-BE76-A3FDCB8ED771")]
	[ComImport]
	public interface IMillingAreas
	{
		[DispId(1)]
		int Count
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IMillingArea GetItem([In] int item);
	}

	/// <summary>
	/// Same Count plus GetItem pattern as IMillingAreas, but items come back untyped, so each one
	/// must be cast to the interface it actually supports.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[Guid("8706C4AD-D425-4FEF-8791-A3BF7E186C19")]
	[ComImport]
	public interface IObjects
	{
		[DispId(1)]
		int Count
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object GetItem([In] int item);
	}

	/// <summary>
	/// Has the same members and DispIds as IMillingArea apart from GetSurfaceSelection, so code
	/// handling both can share one property and parameter routine written against each interface
	/// separately.
	/// </summary>
	[Guid("CA5AFD35-39AB-497B-8500-A46F7B331141")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface IOrigin
	{
		[DispId(1)]
		string Name
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(2)]
		string UUID
		{
			[DispId(2)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetProperty([In][MarshalAs(UnmanagedType.BStr)] string propName);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetProperty([In][MarshalAs(UnmanagedType.BStr)] string propName, [In][MarshalAs(UnmanagedType.BStr)] string propVal);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object GetCfgParameters([In] int mode);

		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetCfgParameters([In][MarshalAs(UnmanagedType.Struct)] ref object pParameters);
	}

	/// <summary>
	/// Typed collection of IOrigin, read with Count and GetItem like the other collections.
	/// </summary>
	[Guid("B903C8C3-6616-4A82-A70B-2AF4A2346393")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface IOrigins
	{
		[DispId(1)]
		int Count
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IOrigin GetItem([In] int item);
	}

	/// <summary>
	/// COM interop does not carry inherited members into a derived ComImport vtable, so the full
	/// member list is declared here in slot order even though the interface names ICadEntity as its
	/// base.
	/// </summary>
	[Guid("9283B419-2236-443D-98EA-A2B918B5FE96")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface IPLine : ICadEntity
	{
		/// <summary>
		/// A numeric type code for telling entity kinds apart after a generic GetItem; its values
		/// are not defined in this declaration.
		/// </summary>
		[DispId(1)]
		int IsATypeOf
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(2)]
		string DisplayId
		{
			[DispId(2)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(3)]
		string Name
		{
			[DispId(3)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// Colour comes back as three out doubles rather than a struct, so all three variables must
		/// be supplied on each call.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetColour(out double r, out double g, out double b);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetColour([In] double r, [In] double g, [In] double b);

		[DispId(6)]
		string Layer
		{
			[DispId(6)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetLayer([In][MarshalAs(UnmanagedType.BStr)] string Name);

		/// <summary>
		/// The bool marshals by default as a COM VARIANT_BOOL; changes go through SetVisibility
		/// since the property has only a getter.
		/// </summary>
		[DispId(8)]
		bool Visibility
		{
			[DispId(8)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(9)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetVisibility([In] bool show_hide);

		/// <summary>
		/// The marshaller is told a fixed size of 16 doubles for the matrix; the element order it
		/// expects is set by the COM object.
		/// </summary>
		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Transform([In][MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Erase();

		/// <summary>
		/// Clone is a property getter, so every read asks the COM object for a new entity rather
		/// than returning a cached one.
		/// </summary>
		[DispId(12)]
		ICadEntity Clone
		{
			[DispId(12)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(13)]
		bool IsValid
		{
			[DispId(13)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}
	}

	/// <summary>
	/// Same slot layout and DispIds as IPLine; only the IID differs, which is how the two kinds are
	/// distinguished through QueryInterface.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[Guid("0C25699B-9BA4-4005-AA90-B2AA26157553")]
	[ComImport]
	public interface IPoint : ICadEntity
	{
		[DispId(1)]
		int IsATypeOf
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(2)]
		string DisplayId
		{
			[DispId(2)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(3)]
		string Name
		{
			[DispId(3)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetColour(out double r, out double g, out double b);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetColour([In] double r, [In] double g, [In] double b);

		[DispId(6)]
		string Layer
		{
			[DispId(6)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetLayer([In][MarshalAs(UnmanagedType.BStr)] string Name);

		[DispId(8)]
		bool Visibility
		{
			[DispId(8)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(9)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetVisibility([In] bool show_hide);

		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Transform([In][MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Erase();

		[DispId(12)]
		ICadEntity Clone
		{
			[DispId(12)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(13)]
		bool IsValid
		{
			[DispId(13)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}
	}

	/// <summary>
	/// Tag members start at DispId 1 to 3, then jump to 10 for the point-specific calls, leaving
	/// the ids in between unused.
	/// </summary>
	[Guid("E2F879A0-AB7E-4386-8078-A143F7902CAE")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface IPointTag : ITag
	{
		[DispId(1)]
		string key
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(2)]
		int IsATypeOf
		{
			[DispId(2)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(3)]
		ITagClass TagClass
		{
			[DispId(3)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// The caller must allocate a three-element array; [Out] on a by-value array makes the
		/// marshaller copy the callee's values back into it.
		/// </summary>
		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetPoint([Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] coord);

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetPoint([In][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] coord);
	}

	/// <summary>
	/// Tag classes describe a keyword, description, visibility and default value that tags of this
	/// kind share.
	/// </summary>
	[Guid("7A53F717-0D13-4D6E-89F2-8D9131804F9C")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface IPointTagClass : ITagClass
	{
		[DispId(1)]
		string KeyWord
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetKeyword([In][MarshalAs(UnmanagedType.BStr)] string KeyWord);

		[DispId(3)]
		bool Visibility
		{
			[DispId(3)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetVisibility([In] bool Visibility);

		[DispId(5)]
		int IsATypeOf
		{
			[DispId(5)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(6)]
		string description
		{
			[DispId(6)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetDescription([In][MarshalAs(UnmanagedType.BStr)] string KeyWord);

		/// <summary>
		/// Works like GetPoint: pass a caller-allocated array of three doubles, and the default
		/// point is written into it.
		/// </summary>
		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void DefaultValue([Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] point);

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetDefaultValue([In][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] point);
	}

	/// <summary>
	/// Only a file path string crosses the boundary; errors raised while running the file reach the
	/// caller as an exception from the failed HRESULT.
	/// </summary>
	[Guid("0942566D-F429-4DB7-A4CC-7F9FE0B4FA23")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface IPythonScriptExecutor
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ExecutePythonScript([In][MarshalAs(UnmanagedType.BStr)] string pythonFile);
	}

	[Guid("842FA20E-5D06-49AA-8F77-991776F576AE")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface IRGBTag : ITag
	{
		[DispId(1)]
		string key
		{
			[DispId(1)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(2)]
		int IsATypeOf
		{
			[DispId(2)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(3)]
		ITagClass TagClass
		{
			[DispId(3)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Caller-allocated three-element array filled in place, mirroring GetColour on entities
		/// but using an array instead of out parameters.
		/// </summary>
		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ColourValue([Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] rgb);

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetColourValue([In][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] rgb);
	}
}
