' Declares an enumerable COM item collection. Add takes an optional type argument and returns the
' new RDOMail, and the default _Item property reads one RDOMail by an index object.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Redemption
<ComImport, Guid("F8408EB8-6B65-4704-810C-29795E67C0DD"), TypeIdentifier>
Public Interface IRDOItems
	Inherits System.Collections.IEnumerable

	<MethodImpl(MethodImplOptions.InternalCall), DispId(4)>
	Function Add(<[In], [Optional], MarshalAs(UnmanagedType.Struct)> ByVal [Type] As [Object]) As <MarshalAs(UnmanagedType.Interface)> RDOMail

	<DispId(0)>
	Default ReadOnly Property _Item(<[In], MarshalAs(UnmanagedType.Struct)> Index As [Object]) As <MarshalAs(UnmanagedType.Interface)> RDOMail

End Interface

End Namespace
