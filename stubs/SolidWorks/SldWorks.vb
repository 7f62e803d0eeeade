' Stand-in for SOLIDWORKS, the CAD host program that the programs reach by CreateObject("SldWorks.Application")
' (found by its ProgId like the Excel stand-in). No CAD runs: a document is its file, opened, created from a template
' or saved as a copy; like the one running SOLIDWORKS that CreateObject attaches to, every application object of a program
' shares its open documents. It has no window and no add-ins, and no command is ever running; a message to the user is
' a plain message box. A document's custom properties are kept in a side file "<file>.props.xml", each change at once.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SldWorks

  <ProgId("SldWorks.Application")>
  Public Class SldWorks
    Private Shared ReadOnly _Docs As New List(Of ModelDoc2)
    Private Shared _ActiveDoc As ModelDoc2
    Public Property Visible As Boolean
    Public Property FrameState As Integer = swWindowState_e.swWindowRestored
    Public ReadOnly Property Frame As New Frame

    Public ReadOnly Property ActiveDoc As ModelDoc2
      Get
        Return _ActiveDoc
      End Get
    End Property

    Private Shared _WorkingDirectory As String = ""

    Public Function GetCurrentWorkingDirectory() As String
      Return _WorkingDirectory
    End Function

    Public Function SetCurrentWorkingDirectory(CurrentWorkingDirectory As String) As Boolean
      _WorkingDirectory = CurrentWorkingDirectory
      Return True
    End Function

    Public Function GetProcessID() As Integer
      Return Process.GetCurrentProcess.Id
    End Function

    Public Sub GetRunningCommandInfo(ByRef CommandID As Integer, ByRef Title As String, ByRef IsUiActive As Boolean)
      CommandID = -1
      Title = ""
      IsUiActive = False
    End Sub

    Public Function GetCurrSolidWorksRegSubKey() As String
      Return "SolidWorks\SOLIDWORKS 2024"
    End Function

    ''' <summary>No add-in is loaded in the stand-in.</summary>
    Public Function GetAddInObject(ClsId As String) As Object
      Return Nothing
    End Function

    ''' <summary>The template folders: none are set.</summary>
    Public Function GetUserPreferenceStringValue(UserPreference As Integer) As String
      Return ""
    End Function

    ''' <summary>A message box with the buttons (swMessageBoxBtn_e 1 AbortRetryIgnore .. 6 YesNoCancel) and icon (swMessageBoxIcon_e
    ''' 1 warning .. 4 stop); the user's answer as swMessageBoxResult_e (1 abort, 2 ignore, 3 no, 4 ok, 5 retry, 6 yes, 7 cancel).</summary>
    Public Function SendMsgToUser2(Message As String, Icon As Integer, Buttons As Integer) As Integer
      Dim answer = MessageBox.Show(Message, "SOLIDWORKS", {MessageBoxButtons.AbortRetryIgnore, MessageBoxButtons.OK, MessageBoxButtons.OKCancel, MessageBoxButtons.RetryCancel,
                                   MessageBoxButtons.YesNo, MessageBoxButtons.YesNoCancel}(Buttons - 1), {MessageBoxIcon.Warning, MessageBoxIcon.Information, MessageBoxIcon.Question, MessageBoxIcon.Stop}(Icon - 1))
      Return {0, 4, 7, 1, 5, 2, 6, 3}(answer)
    End Function

    Public Function GetDocumentCount() As Integer
      Return _Docs.Count
    End Function

    Public Function GetDocuments() As Object()
      Return _Docs.ToArray
    End Function

    Public Function GetFirstDocument() As ModelDoc2
      Return _Docs.FirstOrDefault
    End Function

    Friend Function GetNext(doc As ModelDoc2) As ModelDoc2
      Return _Docs.ElementAtOrDefault(_Docs.IndexOf(doc) + 1)
    End Function

    ''' <summary>Opens a document from its file (Errors 2 swFileNotFoundError when it is missing).</summary>
    Public Function OpenDoc6(FileName As String, Type As Integer, Options As Integer, Configuration As String, ByRef Errors As Integer, ByRef Warnings As Integer) As ModelDoc2
      Errors = 0
      Warnings = 0
      Dim doc = _Docs.FirstOrDefault(Function(d) String.Equals(d.GetPathName, FileName, StringComparison.OrdinalIgnoreCase))
      If doc Is Nothing Then
        If Not File.Exists(FileName) Then
          Errors = 2
          Return Nothing
        End If
        doc = New ModelDoc2(Me, FileName, Path.GetFileName(FileName))
        _Docs.Add(doc)
      End If
      _ActiveDoc = doc
      Return doc
    End Function

    ''' <summary>A new document from a template: unsaved, titled after the template.</summary>
    Public Function NewDocument(TemplateName As String, PaperSize As Integer, Width As Double, Height As Double) As ModelDoc2
      Dim doc As New ModelDoc2(Me, "", Path.GetFileNameWithoutExtension(TemplateName) & _Docs.Count + 1) With {.Template = TemplateName}
      _Docs.Add(doc)
      _ActiveDoc = doc
      Return doc
    End Function

    Public Function ActivateDoc2(Name As String, Silent As Boolean, ByRef Errors As Integer) As ModelDoc2
      Dim doc = _Docs.FirstOrDefault(Function(d) String.Equals(d.GetTitle, Name, StringComparison.OrdinalIgnoreCase))
      Errors = If(doc Is Nothing, 1, 0)
      If doc IsNot Nothing Then _ActiveDoc = doc
      Return doc
    End Function
  End Class

  Public Class ModelView
    Public Property FrameState As Integer = swWindowState_e.swWindowRestored
    Public Property FrameLeft As Integer
    Public Property FrameTop As Integer
  End Class

  ''' <summary>The main frame: the stand-in has no window, its handle is 0.</summary>
  Public Class Frame
    Public Function GetHWnd() As Integer
      Return 0
    End Function

    Public Function GetHWndx64() As Long
      Return 0
    End Function
  End Class

  Public Class ModelDoc2
    Private ReadOnly _App As SldWorks
    Private _PathName As String
    Private _Title As String
    Friend Property Template As String

    Friend Sub New(app As SldWorks, strPathName As String, strTitle As String)
      _App = app
      _PathName = strPathName
      _Title = strTitle
      If File.Exists(strPathName & ".props.xml") Then
        For Each x In XElement.Load(strPathName & ".props.xml").Elements
          _CustomInfo(x.@Name) = New KeyValuePair(Of Integer, String)(CInt(x.@Type), x.Value)
        Next
      End If
    End Sub

    Public Function GetPathName() As String
      Return _PathName
    End Function

    Public Function GetTitle() As String
      Return _Title
    End Function

    Public Function GetNext() As ModelDoc2
      Return _App.GetNext(Me)
    End Function

    ''' <summary>True while a new document has no file yet.</summary>
    Public Function GetSaveFlag() As Boolean
      Return Template IsNot Nothing
    End Function

    ''' <summary>Writes the custom properties into the side file (the file itself is the document); a new document has no file to save to.</summary>
    Public Function Save3(Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
      Warnings = 0
      Errors = If(GetSaveFlag(), 1, 0)
      Return Errors = 0 AndAlso SaveCustomInfo()
    End Function

    Public Function Save() As Boolean
      Return Save3(swSaveAsOptions_e.swSaveAsOptions_Silent, 0, 0)
    End Function

    ''' <summary>Writes the document under a new name: a copy of its file or template.</summary>
    Public Function SaveAs4(Name As String, Version As Integer, Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
      File.Copy(If(Template, _PathName), Name, True)
      Template = Nothing
      _PathName = Name
      _Title = Path.GetFileName(Name)
      Errors = 0
      Warnings = 0
      Return SaveCustomInfo()
    End Function

    ''' <summary>The custom properties (configuration "" the document's own): name to type (swCustomInfoType_e) and text.</summary>
    Private ReadOnly _CustomInfo As New Dictionary(Of String, KeyValuePair(Of Integer, String))(StringComparer.OrdinalIgnoreCase)

    Public Function GetCustomInfoValue(Configuration As String, FieldName As String) As String
      Return If(_CustomInfo.ContainsKey(FieldName), _CustomInfo(FieldName).Value, "")
    End Function

    Public Function GetCustomInfoType3(Configuration As String, FieldName As String) As Integer
      Return If(_CustomInfo.ContainsKey(FieldName), _CustomInfo(FieldName).Key, 0)
    End Function

    Public Property CustomInfo2(Configuration As String, FieldName As String) As String
      Get
        Return GetCustomInfoValue(Configuration, FieldName)
      End Get
      Set(value As String)
        If _CustomInfo.ContainsKey(FieldName) Then _CustomInfo(FieldName) = New KeyValuePair(Of Integer, String)(_CustomInfo(FieldName).Key, value)
        SaveCustomInfo()
      End Set
    End Property

    Public Function AddCustomInfo3(Configuration As String, FieldName As String, FieldType As Integer, FieldValue As String) As Boolean
      If _CustomInfo.ContainsKey(FieldName) Then Return False
      _CustomInfo.Add(FieldName, New KeyValuePair(Of Integer, String)(FieldType, FieldValue))
      Return SaveCustomInfo()
    End Function

    Public Function DeleteCustomInfo2(Configuration As String, FieldName As String) As Boolean
      Return _CustomInfo.Remove(FieldName) AndAlso SaveCustomInfo()
    End Function

    ''' <summary>The custom properties as AppLink (075) reaches them.</summary>
    Public Function GetCustomInfoNames() As String()
      Return _CustomInfo.Keys.ToArray
    End Function

    Public Function GetCustomInfoType2(FieldName As String) As Integer
      Return GetCustomInfoType3("", FieldName)
    End Function

    Public Function AddCustomInfo2(FieldName As String, FieldType As Integer, FieldValue As Object) As Boolean
      Return AddCustomInfo3("", FieldName, FieldType, CStr(FieldValue))
    End Function

    Public Property CustomInfo(FieldName As String) As String
      Get
        Return GetCustomInfoValue("", FieldName)
      End Get
      Set(value As String)
        CustomInfo2("", FieldName) = value
      End Set
    End Property

    Private Function SaveCustomInfo() As Boolean
      If _PathName.Length > 0 Then
        Call New XElement("Properties", _CustomInfo.Select(Function(p) New XElement("Property", New XAttribute("Name", p.Key), New XAttribute("Type", p.Value.Key), p.Value.Value))).Save(_PathName & ".props.xml")
      End If
      Return True
    End Function

    ''' <summary>Writes the document under the name: a copy of its file or template (an empty file when it has none), with its properties.</summary>
    Public Function SaveAs(NewName As String) As Integer
      If File.Exists(If(Template, _PathName)) Then File.Copy(If(Template, _PathName), NewName, True) Else File.WriteAllBytes(NewName, New Byte() {})
      Template = Nothing
      _PathName = NewName
      _Title = Path.GetFileName(NewName)
      SaveCustomInfo()
      Return 0
    End Function

    ''' <summary>The document's one view, a window of no size.</summary>
    Public ReadOnly Property ActiveView As New ModelView

    Public Sub ViewZoomtofit2()
    End Sub

    Public Sub WindowRedraw()
    End Sub
  End Class

End Namespace
