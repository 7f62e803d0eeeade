' Opens the file in _filePath through SolidCAM or SolidWorks, choosing the route by its extension.
' SwDocOpen fills the SolidWorks extension list, attaches to SolidWorks, brings it forward, sets
' the working directory, then deals with a missing file by trying a same-named .sldprt or .sldasm
' or by adding a new document. Extensions in _supportedExtensions go to SolidCAM. SolidWorks
' extensions are activated if already open, or else opened by document type. Any other non-empty
' extension is imported and saved as a part beside the source. The SolidCAM and SolidWorks
' references are released in Finally on every exit, including early returns and errors.
Imports System.IO
Imports MelneNor

Partial Public Class PluginMSolidCam

#Region "SolidWorks Documents"


#Region "SolidWorks Documents Open"
  Private Shared Sub SwDocOpen()
    Try
      _solidWorksExtensions = New List(Of String)
      _solidWorksExtensions.AddRange(New String() {".sldprt", ".prtdot", ".sldasm", ".asmdot", ".slddrw", ".drwdot"})
      ' Without a SolidWorks instance nothing else can run, so the method returns at once and the
      ' Finally block still releases references.
      If Not GetSwApp() Then Return
      AppActivate(_swApp.GetProcessID())
      ' Only frame state 2 is changed, to 1, before any document work; any other state is left as
      ' it is.
      If (_swApp.FrameState = 2) Then
        _swApp.FrameState = 1
      End If

      SwWorkingDirectorySet()
      ' For a supported extension, e.g. C:\a\b.xyz, C:\a\b.sldprt is tried before C:\a\b.sldasm,
      ' and the found file then takes the SolidWorks route below; if neither exists a new document
      ' is added instead.
      If Not File.Exists(_filePath) Then
        If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
          If File.Exists(Path.ChangeExtension(_filePath, ".sldprt")) Then
            _fileExtension = ".sldprt"
            _filePath = Path.ChangeExtension(_filePath, _fileExtension)
          ElseIf File.Exists(Path.ChangeExtension(_filePath, ".sldasm")) Then
            _fileExtension = ".sldasm"
            _filePath = Path.ChangeExtension(_filePath, _fileExtension)
          Else
            SwDocAdd()
            SwDocShow()
            Return
          End If
        ElseIf _solidWorksExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
          SwDocAdd()
          SwDocShow()
          Return
        Else
          MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_FileIsMissing", "File: '{0}' does not exists!", _filePath), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
          Return
        End If
      End If

      If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
        If Not GetScApp() Then Return
        Dim stp1 = GetSolidCamTemporaryFolder("SolidCAM")
        ' SolidCAM opens the file only when it has none loaded or holds a different path, compared
        ' case-insensitively through ToLower; the same file is just shown.
        If _scApp.Path Is Nothing Then
          _scApp.Open(_filePath)
          If Directory.Exists(stp1) Then
            ' For _filePath C:\a\b.xyz this builds stp1\b\b.sldasm, and properties are set only if
            ' that assembly exists.
            Dim fnp2 = Path.Combine(stp1, Path.GetFileNameWithoutExtension(_filePath) & "\" & Path.GetFileNameWithoutExtension(_filePath) & ".sldasm")
            If File.Exists(fnp2) Then SwDmSetProps2(fnp2)
          End If
          SwDocShow()

          Return
        ElseIf _scApp.Path.ToLower <> _filePath.ToLower Then
          _scApp.Open(_filePath)
          If Directory.Exists(stp1) Then
            Dim fnp2 = Path.Combine(stp1, Path.GetFileNameWithoutExtension(_filePath) & "\" & Path.GetFileNameWithoutExtension(_filePath) & ".sldasm")
            If File.Exists(fnp2) Then SwDmSetProps2(fnp2)
          End If
          SwDocShow()

          Return
        Else
          SwDocShow()

        End If
      ElseIf _solidWorksExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
        Dim longStatus As Integer
        Dim longErrors As Integer
        ' Open documents are walked through GetNext so an already open file is activated by its
        ' title rather than loaded a second time; StrComp with Text ignores case.
        Dim swDoc As Object = _swApp.GetFirstDocument()
        While swDoc IsNot Nothing
          If StrComp(_filePath, swDoc.GetPathName, CompareMethod.Text) = 0 Then
            Dim vt1 As String = swDoc.GetTitle()
            _swApp.ActivateDoc2(vt1, False, longStatus)
            SwSetProps(swDoc)
            SwDocShow()

            Return
          End If
          swDoc = swDoc.GetNext()
        End While

        ' Templates open with the same document type as their documents.
        If (StrComp(_fileExtension, ".sldprt", CompareMethod.Text) = 0) Or (StrComp(_fileExtension, ".prtdot", CompareMethod.Text) = 0) Then
          swDoc = _swApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocPART), 0, "", longErrors, longStatus)
          SwSetProps(swDoc)
          SwDocShow()

          Return
        ElseIf (StrComp(_fileExtension, ".sldasm", CompareMethod.Text) = 0) Or (StrComp(_fileExtension, ".asmdot", CompareMethod.Text) = 0) Then
          swDoc = _swApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocASSEMBLY), 0, "", longErrors, longStatus)
          SwSetProps(swDoc)
          SwDocShow()

          Return
        ElseIf (StrComp(_fileExtension, ".slddrw", CompareMethod.Text) = 0) Or (StrComp(_fileExtension, ".drwdot", CompareMethod.Text) = 0) Then
          swDoc = _swApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocDRAWING), 0, "", longErrors, longStatus)
          SwSetProps(swDoc)
          SwDocShow()

          Return
        End If
      ElseIf _fileExtension.Length > 0 Then
        Dim longStatus As Integer
        Dim longErrors As Integer
        Dim fnp2 = _filePath
        ' From here _filePath names the .sldprt target while fnp2 keeps the source, so an earlier
        ' conversion is found and reused instead of importing again.
        _filePath = Path.ChangeExtension(_filePath, ".sldprt")
        Dim swDoc As Object = _swApp.GetFirstDocument()
        While swDoc IsNot Nothing
          If StrComp(_filePath, swDoc.GetPathName, CompareMethod.Text) = 0 Then
            Dim vt1 As String = swDoc.GetTitle()
            _swApp.ActivateDoc2(vt1, False, longStatus)
            SwSetProps(swDoc)
            SwDocShow()

            Return
          End If
          swDoc = swDoc.GetNext()
        End While

        If File.Exists(_filePath) Then
          swDoc = _swApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocPART), 0, "", longErrors, longStatus)
          SwSetProps(swDoc)
          SwDocShow()

          Return
        Else
          ' Only .sat gets the "r" option; every other extension is loaded with "10 0", and the
          ' result is taken from ActiveDoc.
          Select Case _fileExtension
            Case ".sat"
              _swApp.LoadFile2(fnp2, "r")
              swDoc = _swApp.ActiveDoc

            Case Else
              _swApp.LoadFile2(fnp2, "10 0")
              swDoc = _swApp.ActiveDoc
          End Select

          SwSetProps(swDoc)
          ' Saving under the .sldprt path lets a later call open the part directly, without
          ' importing it again.
          swDoc.SaveAs(_filePath)

          SwDocShow()

        End If

      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)

    Finally
      ReleaseScAppCOMReference()
      ReleaseSwAppCOMReference()
    End Try
  End Sub


#End Region

#End Region

End Class
