' Stand-in for Solid Edge, the CAD host program that AppLink (075) reaches by CreateObject/GetObject("SolidEdge.Application")
' (Mono's CreateObject finds it by its ProgId beside the program). No CAD runs: a document is its file, SaveAs2 writes
' a copy of it (or of its template, or an empty file for a new one). No templates are installed. The document's custom
' properties are kept in a side file "<file>.props.xml".
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SolidEdge

  <ProgId("SolidEdge.Application")>
  Public Class Application
    Public Property Visible As Boolean
    Public ReadOnly Property hWnd As Integer
    Public ReadOnly Property Documents As New Documents
    Public ReadOnly Property Templates As New List(Of Object)
  End Class

  Public Class Documents
    Implements IEnumerable
    Private ReadOnly _List As New List(Of Document)

    Public Function Open(Filename As String) As Document
      If Not File.Exists(Filename) Then Throw New FileNotFoundException(Filename)
      Return Add(Filename, Filename)
    End Function

    ''' <summary>A new document from the template when one is given; unsaved until SaveAs2.</summary>
    Public Function Add(Optional Template As Object = Nothing) As Document
      Return Add(If(Template Is Nothing, "", CStr(Template)), "")
    End Function

    Private Function Add(strSource As String, strFullName As String) As Document
      Dim doc As New Document(strSource) With {.FullName = strFullName}
      _List.Add(doc)
      Return doc
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return _List.ToArray.GetEnumerator
    End Function
  End Class

  Public Class Document
    Private ReadOnly _Source As String
    Public Property FullName As String
    Public ReadOnly Property Properties As PropertySets

    Friend Sub New(strSource As String)
      _Source = strSource
      Properties = New PropertySets(Me, strSource)
    End Sub

    Public Sub Activate()
    End Sub

    Public Sub SaveAs2(NewName As String)
      If File.Exists(_Source) Then File.Copy(_Source, NewName, True) Else File.WriteAllBytes(NewName, New Byte() {})
      FullName = NewName
      Properties.Save()
    End Sub
  End Class

  ''' <summary>The document's property sets: "Custom" only, read from the side file of the document or template; Save writes them.</summary>
  Public Class PropertySets
    Private ReadOnly _Doc As Document
    Private ReadOnly _Custom As New Properties

    Friend Sub New(doc As Document, strSource As String)
      _Doc = doc
      If File.Exists(strSource & ".props.xml") Then
        _Custom.List.AddRange(XElement.Load(strSource & ".props.xml").Elements.Select(Function(x) New [Property] With {.Name = x.@Name, .Value = x.Value}))
      End If
    End Sub

    Public ReadOnly Property Item(Index As String) As Properties
      Get
        Return _Custom
      End Get
    End Property

    Public Sub Save()
      If String.IsNullOrEmpty(_Doc.FullName) Then Return
      Call New XElement("Properties", _Custom.List.Select(Function(p) New XElement("Property", New XAttribute("Name", p.Name), p.Value))).Save(_Doc.FullName & ".props.xml")
    End Sub
  End Class

  Public Class Properties
    Implements IEnumerable
    Friend ReadOnly List As New List(Of [Property])

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.GetEnumerator
    End Function
  End Class

  Public Class [Property]
    Public Property Name As String
    Public Property Value As Object
  End Class

End Namespace
