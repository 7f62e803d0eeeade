' Attaches to, or starts, the application registered under _ProgId, then opens or activates
' _filePath in it. IvDocOpen drives the flow: GetIvApp fills the shared _ivApp, then the file is
' routed by its extension either to _scApp or to _ivApp's document collection. The Finally block
' releases both COM references, so every call gets the application again. Callers must set
' _filePath, _fileExtension and the path and timeout fields first.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports MelneNor

Partial Public Class PluginMSolidCam

#Region "Inventor"
  Private Shared Function GetIvApp() As Boolean
    Dim lApp As Type
    lApp = Type.GetTypeFromProgID(_ProgId)
    Try
      ' The first attempt attaches to an instance that is already running. Any failure drops into
      ' the Catch, which starts the program and waits for it.
      _ivApp = Marshal.GetActiveObject(_ProgId)
      _ivApp.Visible = True
      Return True
    Catch ex As Exception
      Try
        Dim sw As New Stopwatch
        ' One _timeoutMs budget covers all three waiting phases. The stopwatch is stopped and
        ' restarted but never reset, so elapsed time builds up across phases, while the
        ' _startupDelay sleep is not counted. For example, with 60000 ms, if input-idle takes
        ' 20000 ms, the later phases share only about 40000 ms.
        Dim lTimeOut As Int64 = _timeoutMs
        sw.Start()
        Dim p As Process = Process.Start(New ProcessStartInfo(_programPath) With {.WorkingDirectory = _workingDirectory})
        ' Each check waits up to 500 ms, then sleeps 500 ms more, so the timeout is tested about
        ' once a second.
        Do While p.WaitForInputIdle(500) = False
          If sw.ElapsedMilliseconds >= lTimeOut Then
            MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_Timeout", "Timeout by start process : '{0}'!", _programPath), vbCritical + vbSystemModal, My.Application.Info.AssemblyName)
            p.Dispose()
            Return False
          End If
          Thread.Sleep(500)
        Loop
        sw.Stop()
        p.Dispose()
        p = Nothing
        Thread.Sleep(_startupDelay)
        sw.Start()
        ' Polls every 500 ms until the new process registers itself and GetActiveObject succeeds.
        Do Until Not IsNothing(_ivApp)
          Try
            _ivApp = Marshal.GetActiveObject(_ProgId)
            _ivApp.Visible = True
            Exit Do
          Catch ex2 As Exception
            _ivApp = Nothing
          End Try
          If sw.ElapsedMilliseconds >= lTimeOut Then
            MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_TimeoutGetActiveObject", "Timeout by GetActiveObject : '{0}'!", _ProgId), vbCritical + vbSystemModal, My.Application.Info.AssemblyName)
            Return False
          End If
          Thread.Sleep(500)
        Loop
        sw.Stop()
        sw.Start()
        ' Registration alone is not enough, so this waits until Ready reports true before
        ' documents are touched.
        Do Until _ivApp.Ready
          If sw.ElapsedMilliseconds >= lTimeOut Then
            MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_TimeoutAppReady", "Timeout by App Ready : '{0}'!", _ProgId), vbCritical + vbSystemModal, My.Application.Info.AssemblyName)
            Return False
          End If
          Thread.Sleep(500)
        Loop
        sw.Stop()
        Return True
      Catch ex1 As Exception
        ' Rethrows so the error reaches IvDocOpen's handler, which shows it.
        Throw
      End Try
    End Try
  End Function
  Private Shared Sub ReleaseIvAppCOMReference()
    If _ivApp IsNot Nothing Then
      ' FinalReleaseComObject drops every reference the wrapper holds. The GC passes then clear
      ' leftover wrappers that could keep the process referenced.
      Marshal.FinalReleaseComObject(_ivApp)
      _ivApp = Nothing
      GC.Collect()
      GC.WaitForPendingFinalizers()
      GC.Collect()
    End If
  End Sub
  Private Shared Sub IvDocOpen()
    Try
      _inventorExtensions = New List(Of String)
      _inventorExtensions.AddRange({".ipt", ".dwg", ".iam", ".idw", ".ipn"})
      'Find Active Application
      If Not GetIvApp() Then Return
      AppActivate(_ivApp.Caption)
      If _ivApp.WindowState = 32515 Then _ivApp.WindowState = 32514 'Normale vensterweergave
      IvWorkingDirectorySet()
      'check files 
      If Not File.Exists(_filePath) Then
        ' For a missing file, a supported extension is retried as .ipt, then .iam, with the same
        ' base name. For example, C:\a\part.x becomes C:\a\part.ipt if that file exists. If
        ' neither exists, a new document is created instead.
        If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
          If File.Exists(Path.ChangeExtension(_filePath, ".ipt")) Then
            _fileExtension = ".ipt"
            _filePath = Path.ChangeExtension(_filePath, _fileExtension)
          ElseIf File.Exists(Path.ChangeExtension(_filePath, ".iam")) Then
            _fileExtension = ".iam"
            _filePath = Path.ChangeExtension(_filePath, _fileExtension)
          Else
            IvDocAdd()
            IvDocShow()
            Exit Sub
          End If
        ElseIf _inventorExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
          IvDocAdd()
          IvDocShow()
          Exit Sub
        Else
          MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_FileIsMissing", "File: '{0}' does not exists!", _filePath), vbCritical + vbSystemModal, My.Application.Info.AssemblyName)
          Exit Sub
        End If
      End If
      If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
        If Not GetScApp() Then Return
        ' Opens the file only when _scApp has no path or a different one, compared
        ' case-insensitively, so an already loaded file is just shown.
        If _scApp.Path Is Nothing Then
          _scApp.Open(_filePath)
          IvDocShow()
        ElseIf _scApp.Path.ToLower <> _filePath.ToLower Then
          _scApp.Open(_filePath)
          IvDocShow()
        Else
          IvDocShow()
        End If
      ElseIf _inventorExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
        Dim doc As Object = Nothing
        ' Matches open documents by full path, ignoring case. A match gets a view if it has none
        ' and is activated rather than opened a second time.
        For Each doc In _ivApp.Documents
          If doc.FullFileName.ToString.ToLower = _filePath.ToLower Then
            If doc.Views.Count = 0 Then doc.Views.Add()
            doc.Activate()
            IvSetProps(doc)
            IvDocShow()
            Exit Sub
          End If
        Next
        'new Document
        doc = _ivApp.Documents.Open(_filePath)
        IvSetProps(doc)
        IvDocShow()
      Else
        'lets experiment with the file type :)
        If _fileExtension.Length > 0 Then
          ' For any other non-empty extension, an open .ipt with the same base name is reused;
          ' otherwise the file itself is opened. It is then saved as that .ipt if no such file
          ' exists.
          Dim lDoc As Object = Nothing
          Dim lDocFound As Boolean = False
          Dim lPathIpt As String = Path.ChangeExtension(_filePath, ".ipt")
          For Each lDoc In _ivApp.Documents
            If lDoc.FullFileName.ToString.ToLower = lPathIpt.ToLower Then
              If lDoc.Views.Count = 0 Then lDoc.Views.Add()
              lDoc.Activate()
              lDocFound = True
              Exit For
            End If
          Next
          If lDocFound = False Then
            lDoc = _ivApp.Documents.Open(_filePath)
          End If
          IvSetProps(lDoc)
          If Not File.Exists(lPathIpt) Then lDoc.SaveAs(lPathIpt, False)
          IvDocShow()
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, vbCritical + vbSystemModal, My.Application.Info.AssemblyName)
    Finally
      ' Runs even after an early Return or Exit Sub, so no COM reference outlives the call.
      ReleaseScAppCOMReference()
      ReleaseIvAppCOMReference()
    End Try
  End Sub
#End Region

End Class
