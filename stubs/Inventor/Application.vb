' Stand-in for Autodesk Inventor, the CAD host program that the CAD converter (018) and AppLink (075) reach by
' CreateObject/GetObject ("Inventor.Application"; Mono's CreateObject finds it by its ProgId beside the program). No CAD
' runs: an opened document is its file, SaveAs writes a copy of it (or of its template, or an empty file for a new one)
' under the name asked for, and the document's user-defined properties are kept in a side file "<file>.props.xml".
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Inventor.Application")>
Public Class Application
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
  Public Property WindowState As Integer = 32514
  Public ReadOnly Property Caption As String = "Autodesk Inventor"
  Public ReadOnly Property MainFrameHWND As Integer
    Get
      Return If(_Window Is Nothing, 0, _Window.Handle.ToInt32)
    End Get
  End Property
  Public ReadOnly Property Ready As Boolean = True
  Public ReadOnly Property Documents As New Documents
  Public ReadOnly Property DesignProjectManager As New DesignProjectManager

  Public Sub Quit()
  End Sub
End Class

''' <summary>The active project's template folder: "Templates" in the Inventor folder beside the program.</summary>
Public Class DesignProjectManager
  Public ReadOnly Property ActiveDesignProject As DesignProjectManager
    Get
      Return Me
    End Get
  End Property

  Public ReadOnly Property TemplatesPath As String
    Get
      Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Inventor", "Templates")
    End Get
  End Property
End Class

Public Class Documents
  Implements IEnumerable
  Private ReadOnly _List As New List(Of Document)

  Public Function Open(FullDocumentName As String) As Document
    If Not File.Exists(FullDocumentName) Then Throw New FileNotFoundException(FullDocumentName)
    Return Add(New Document(FullDocumentName))
  End Function

  ''' <summary>A new document of the type, from the template when one is given; unsaved until SaveAs.</summary>
  Public Function Add(DocumentType As Integer, Optional TemplateFileName As String = "", Optional CreateVisible As Boolean = True) As Document
    Dim doc As New Document(TemplateFileName)
    doc.FullFileName = ""
    Return Add(doc)
  End Function

  Private Function Add(doc As Document) As Document
    _List.Add(doc)
    Return doc
  End Function

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return _List.ToArray.GetEnumerator
  End Function
End Class

Public Class Document
  Private ReadOnly _Source As String
  Public Property FullFileName As String
  Public ReadOnly Property Views As New List(Of Object)
  Private ReadOnly _Props As PropertySet

  Friend Sub New(strSource As String)
    _Source = strSource
    FullFileName = strSource
    _Props = New PropertySet(Me, strSource)
  End Sub

  ''' <summary>"User Defined Properties" only.</summary>
  Public ReadOnly Property PropertySets(Index As String) As PropertySet
    Get
      Return _Props
    End Get
  End Property

  Public Sub Activate()
  End Sub

  ''' <summary>Writes the file (a copy of the opened file or template, else an empty file) and its properties.</summary>
  Public Sub SaveAs(FileName As String, SaveCopyAs As Boolean)
    If File.Exists(If(FullFileName, "")) OrElse File.Exists(If(_Source, "")) Then
      File.Copy(If(File.Exists(If(FullFileName, "")), FullFileName, _Source), FileName, True)
    Else
      File.WriteAllBytes(FileName, New Byte() {})
    End If
    _Props.Save(FileName)
    If Not SaveCopyAs Then FullFileName = FileName
  End Sub

  Public Sub Close(Optional SkipSave As Boolean = False)
  End Sub
End Class

''' <summary>The user-defined properties, read from the side file of the document or template; each change is written.</summary>
Public Class PropertySet
  Implements IEnumerable
  Private ReadOnly _Doc As Document
  Private ReadOnly _List As New List(Of [Property])

  Friend Sub New(doc As Document, strSource As String)
    _Doc = doc
    Dim strSide As String = strSource & ".props.xml"
    If Not String.IsNullOrEmpty(strSource) AndAlso File.Exists(strSide) Then
      For Each x In XElement.Load(strSide).Elements
        _List.Add(New [Property](Me, x.@Name, Convert.ChangeType(x.Value, Type.GetType(x.@Type), Globalization.CultureInfo.InvariantCulture)))
      Next
    End If
  End Sub

  ''' <summary>Throws for a missing property, as Inventor does.</summary>
  Public ReadOnly Property Item(Name As String) As [Property]
    Get
      Dim p = _List.FirstOrDefault(Function(x) x.Name = Name)
      If p Is Nothing Then Throw New COMException("The parameter is incorrect.")
      Return p
    End Get
  End Property

  Public Function Add(PropValue As Object, Name As String) As [Property]
    Dim p As New [Property](Me, Name, PropValue)
    _List.Add(p)
    Save(_Doc.FullFileName)
    Return p
  End Function

  Friend Sub Save(strFile As String)
    If String.IsNullOrEmpty(strFile) Then Return
    Call New XElement("Properties", _List.Select(Function(p) New XElement("Property", New XAttribute("Name", p.Name), New XAttribute("Type", p.Value.GetType.FullName),
                      Convert.ToString(p.Value, Globalization.CultureInfo.InvariantCulture)))).Save(strFile & ".props.xml")
  End Sub

  Friend Sub Changed()
    Save(_Doc.FullFileName)
  End Sub

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return _List.ToArray.GetEnumerator
  End Function
End Class

Public Class [Property]
  Private ReadOnly _Set As PropertySet
  Private _Value As Object
  Public ReadOnly Property Name As String

  Friend Sub New(ps As PropertySet, strName As String, value As Object)
    _Set = ps
    Name = strName
    _Value = value
  End Sub

  Public Property Value As Object
    Get
      Return _Value
    End Get
    Set(value As Object)
      _Value = value
      _Set.Changed()
    End Set
  End Property
End Class
