Imports System

<AttributeUsage(AttributeTargets.[Property], AllowMultiple:=False, Inherited:=True)>
Public Class LocalizedDisplayModeAttribute
  Inherits Attribute

  Private ReadOnly mode As String

  Public Sub New(mode As String)
    ' Nothing is stored as an empty mode.
    Me.mode = If(mode, "")
  End Sub

  Public Overrides Function Match(obj As Object) As Boolean

    Dim attrib As LocalizedDisplayModeAttribute = TryCast(obj, LocalizedDisplayModeAttribute)

    If attrib Is Nothing Then
      Return False
    End If

    ' The semicolon wrapping forces whole-entry matches: "A" matches "A;B" but not "AB".
    Dim opts As String = ";" & Me.mode & ";"
    Dim attOpts As String = ";" & attrib.mode & ";"
    ' .NET asks the property's attribute to match the filter, Mono asks the filter: GalsaRen's filter lists modes (a property's
    ' within it), GalsaRen2's is one mode (within a property's list), so under Mono either way matches.
    If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso opts.IndexOf(attOpts) > -1 Then Return True

    If attOpts.IndexOf(opts) = -1 Then
      Return False
    End If

    Return True

  End Function
End Class
