' Stand-in for AutoCAD, the CAD host program that AppLink (075) reaches by CreateObject/GetObject("AutoCAD.Application")
' (Mono's CreateObject finds it by its ProgId beside the program). No CAD runs: a drawing is its file, SaveAs writes a
' copy of it (or of its template, or an empty file for a new one), and the drawing's custom properties
' (SummaryInfo) are kept in a side file "<file>.props.xml".
Imports System.IO
Imports System.Runtime.InteropServices

Namespace AutoCAD

  <ProgId("AutoCAD.Application")>
  Public Class AcadApplication
    Private _Window As Form

    ''' <summary>A visible application is a small window titled with its caption.</summary>
    Public Property Visible As Boolean
      Get
        Return _Window IsNot Nothing AndAlso _Window.Visible
      End Get
      Set(value As Boolean)
        If value AndAlso _Window Is Nothing Then _Window = New Form With {.Text = Caption, .Size = New Size(360, 200), .ShowInTaskbar = True}
        If _Window IsNot Nothing Then _Window.Visible = value
      End Set
    End Property
    Public Property WindowState As Integer = 1
    Public ReadOnly Property Caption As String = "AutoCAD"
    Public ReadOnly Property HWND As Integer
      Get
        Return If(_Window Is Nothing, 0, _Window.Handle.ToInt32)
      End Get
    End Property
    Public ReadOnly Property Documents As New AcadDocuments
    Public ReadOnly Property Preferences As New AcadPreferences

    Public Function GetAcadState() As AcadState
      Return New AcadState
    End Function
  End Class

  Public Class AcadState
    Public ReadOnly Property IsQuiescent As Boolean = True
  End Class

  ''' <summary>Preferences.Files: the template folder, "Template" in an "AutoCAD" folder beside the program.</summary>
  Public Class AcadPreferences
    Public ReadOnly Property Files As AcadPreferences
      Get
        Return Me
      End Get
    End Property

    Public ReadOnly Property TemplateDwgPath As String
      Get
        Return Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AutoCAD", "Template")).FullName
      End Get
    End Property
  End Class

  Public Class AcadDocuments
    Implements IEnumerable
    Private ReadOnly _List As New List(Of AcadDocument)

    Public Function Open(Name As String) As AcadDocument
      If Not File.Exists(Name) Then Throw New FileNotFoundException(Name)
      Dim doc As New AcadDocument(Name, Name)
      _List.Add(doc)
      Return doc
    End Function

    ''' <summary>A new drawing from the template when one is given; unsaved until SaveAs.</summary>
    Public Function Add(Optional TemplateName As Object = Nothing) As AcadDocument
      Dim doc As New AcadDocument(If(TemplateName Is Nothing, "", CStr(TemplateName)), "")
      _List.Add(doc)
      Return doc
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return _List.ToArray.GetEnumerator
    End Function
  End Class

  Public Class AcadDocument
    Private ReadOnly _Source As String
    Public Property FullName As String
    Public Property WindowState As Integer = 1
    Public ReadOnly Property SummaryInfo As AcadSummaryInfo

    Friend Sub New(strSource As String, strFullName As String)
      _Source = strSource
      FullName = strFullName
      SummaryInfo = New AcadSummaryInfo(Me, strSource)
    End Sub

    Public Sub Activate()
    End Sub

    Public Sub SaveAs(FullFileName As String)
      If File.Exists(_Source) Then File.Copy(_Source, FullFileName, True) Else File.WriteAllBytes(FullFileName, New Byte() {})
      FullName = FullFileName
      SummaryInfo.Save()
    End Sub
  End Class

  ''' <summary>The custom properties in their order, read from the side file of the drawing or template; each change is written.</summary>
  Public Class AcadSummaryInfo
    Private ReadOnly _Doc As AcadDocument
    Private ReadOnly _List As New List(Of KeyValuePair(Of String, String))

    Friend Sub New(doc As AcadDocument, strSource As String)
      _Doc = doc
      If File.Exists(strSource & ".props.xml") Then
        _List.AddRange(XElement.Load(strSource & ".props.xml").Elements.Select(Function(x) New KeyValuePair(Of String, String)(x.@Name, x.Value)))
      End If
    End Sub

    Public ReadOnly Property NumCustomInfo As Integer
      Get
        Return _List.Count
      End Get
    End Property

    Public Sub GetCustomByIndex(Index As Integer, ByRef pKey As String, ByRef pValue As String)
      pKey = _List(Index).Key
      pValue = _List(Index).Value
    End Sub

    ''' <summary>Only an existing key is set, as AutoCAD does.</summary>
    Public Sub SetCustomByKey(key As String, Value As String)
      Dim i = _List.FindIndex(Function(p) String.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase))
      If i < 0 Then Throw New COMException("Key not found")
      _List(i) = New KeyValuePair(Of String, String)(_List(i).Key, Value)
      Save()
    End Sub

    Friend Sub Save()
      If String.IsNullOrEmpty(_Doc.FullName) Then Return
      Call New XElement("Properties", _List.Select(Function(p) New XElement("Property", New XAttribute("Name", p.Key), p.Value))).Save(_Doc.FullName & ".props.xml")
    End Sub
  End Class

End Namespace
