' Declares a COM search interface. Its default SearchFields property is indexed by a property tag
' and gets or sets a value for that tag, and GetResults returns an RDOAddressEntries object.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Redemption
<ComImport, Guid("B5718B76-9CE9-4111-993E-8EE0D9977EA8"), TypeIdentifier>
Public Interface IRDOAddressListSearch
	<MethodImpl(MethodImplOptions.InternalCall), DispId(1610743808)>
	Function GetResults() As <MarshalAs(UnmanagedType.Interface)> RDOAddressEntries

	<DispId(1610743827)>
	Default Property SearchFields(<[In], MarshalAs(UnmanagedType.Struct)> PropTag As [Object]) As <MarshalAs(UnmanagedType.Struct)> [Object]
End Interface

End Namespace
