' Converts one CAD source file into several output formats by driving a COM automation server
' reached through a configurable ProgID. DcamConvertFiles loads settings into shared fields and
' obtains the server through GetApp, which may launch the program via GetAppFromPrg and poll
' IsDcamOpen. It then mutes the add-in's events and calls DcamConvertFile once per extension.
' GetPath supplies the install folder from the registry for the $(DcamPath) placeholder. The
' shared fields carry settings and the server reference from DcamConvertFiles to the private
' helpers, so those helpers rely on it having run first.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports MelneNor

Public Class clsDcam

  Private Shared _Args As String = ""
  ''' <summary>
  ''' Automation object for the server; set by GetApp and cleared to Nothing after a successful run.
  ''' </summary>
  Private Shared _DcamApp As Object
  Private Shared _ProgId As String
  Private Shared _Prg As String
  Private Shared _wrd As String
  ''' <summary>
  ''' Extra delay in milliseconds after the launched process becomes input-idle, read from DcamWt
  ''' with a default of 100.
  ''' </summary>
  Private Shared _Wt As Long
  Private Shared _To As Long
  ''' <summary>
  ''' When True, ExitApp shuts the server down after all formats are written.
  ''' </summary>
  Private Shared _Close As Boolean
  Private Shared _Exts As String

  ''' <summary>
  ''' Returns True when the server was obtained and the loop finished. Any exception, including a
  ''' failed save, shows a message box and returns False, and formats after the failing one are not
  ''' written.
  ''' </summary>
  Public Shared Function DcamConvertFiles(sFullFileSrc As String, sFullFileDstTpl As String, xExts() As String) As Boolean

    Try
      _ProgId = CStr(clsGlobal.SettingsA("DcamProgId", "EDMCAD_8.5.Application"))

      ' An absent key falls back to the placeholder path; a key that exists is read with an empty
      ' fallback instead.
      If Not clsGlobal.SettingsA.ContainsKey("DcamPrg") Then
        _Prg = CStr(clsGlobal.SettingsA("DcamPrg", "$(DcamPath)\edmcad.exe"))
      Else
        _Prg = CStr(clsGlobal.SettingsA("DcamPrg", ""))
      End If

      ' The placeholder is matched case-insensitively: "$(dcampath)\edmcad.exe" with GetPath
      ' returning "C:\D" becomes "C:\D\edmcad.exe", and if GetPath finds nothing it becomes
      ' "\edmcad.exe".
      If _Prg.IndexOf("$(DcamPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
        _Prg = Replace(_Prg, "$(DcamPath)", GetPath, , , CompareMethod.Text)
      End If

      _Args = CStr(clsGlobal.SettingsA("DcamArgs", ""))

      If Not clsGlobal.SettingsA.ContainsKey("DcamWrd") Then
        _wrd = CStr(clsGlobal.SettingsA("DcamWrd", "$(DcamPath)"))
      Else
        _wrd = CStr(clsGlobal.SettingsA("DcamWrd", ""))
      End If

      If _wrd.IndexOf("$(DcamPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
        _wrd = Replace(_wrd, "$(DcamPath)", GetPath, , , CompareMethod.Text)
      End If

      _Wt = CLng(clsGlobal.SettingsA("DcamWt", 100))
      _Close = CBool(clsGlobal.SettingsA("DcamClose", False))

      _DcamApp = GetApp()
      If _DcamApp Is Nothing Then
        Return False
      End If

      ' Events are muted around the whole batch and unmuted both after it and in the Catch, so the
      ' add-in does not react to the opens and saves made here.
      DCAMAddInIgnoreEvents(_DcamApp, True)
      For Each sExt In xExts
        ' Example: template "C:\out\a.tmp" with extensions dxf and step gives "C:\out\a.dxf" and
        ' then "C:\out\a.step"; each pass reopens the same source.
        Dim sFullFileDst As String = Path.ChangeExtension(sFullFileDstTpl, "." & sExt)
        DcamConvertFile(sFullFileSrc, sFullFileDst)
      Next

      DCAMAddInIgnoreEvents(_DcamApp, False)
      If _Close Then
        _DcamApp.ExitApp
      End If

      _DcamApp = Nothing
      Return True
    Catch ex As Exception
      DCAMAddInIgnoreEvents(_DcamApp, False)
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Opens the source in the server, saves it under sFullFileDst and closes it. A missing source is
  ''' skipped silently, so the caller still counts the run as a success.
  ''' </summary>
  Private Shared Sub DcamConvertFile(sFullFileSrc As String, sFullFileDst As String)

    If File.Exists(sFullFileSrc) = False Then
      Exit Sub
    End If

    Dim ierr As Integer : Dim iwarn As Integer : Dim thedoc : Dim title As String

    ' The opening call depends on the upper-cased extension. .SLDPRT opens as a part document,
    ' while .SAT and every other extension load through LoadFile2 with different option strings
    ' and take the active document.
    Select Case Path.GetExtension(sFullFileSrc).ToUpper
      Case ".SLDPRT"
        thedoc = _DcamApp.OpenDoc6(sFullFileSrc, CInt(SldWorks.swDocumentTypes_e.swDocPART), 0, "", ierr, iwarn)
      Case ".SAT"
        _DcamApp.LoadFile2(sFullFileSrc, "r")
        thedoc = _DcamApp.ActiveDoc
      Case Else
        _DcamApp.LoadFile2(sFullFileSrc, "10 0")
        thedoc = _DcamApp.ActiveDoc
    End Select
    ' ierr is reused, so the open error code is replaced by the save result checked below.
    ierr = thedoc.SaveAs2(sFullFileDst, 0, True, True)

    ' The title is read before the reference is dropped because QuitDoc closes the document by
    ' title. Closing happens before the error check, so a failed save does not leave the document
    ' open.
    title = thedoc.GetTitle
    thedoc = Nothing
    _DcamApp.UserControl = True
    _DcamApp.QuitDoc(title)

    If ierr <> 0 Then
      Throw New IOException("Save failed : '" & sFullFileDst & "' (" & ierr & ")")
    End If

    Return
  End Sub

  ''' <summary>
  ''' Prefers an already running instance. Otherwise it launches the configured program when that
  ''' file exists, or else tries creation without launching. Errors are rethrown to
  ''' DcamConvertFiles.
  ''' </summary>
  Private Shared Function GetApp() As Object

    Try
      Dim swApp As Object = Nothing

      If IsDcamOpen() = True _
      Then
        swApp = CreateObject(_ProgId)
      Else
        If File.Exists(_Prg) Then
          GetAppFromPrg()
          swApp = CreateObject(_ProgId)
        Else
          ' zunächst direkt ohne Start versuchen
          swApp = CreateObject(_ProgId)
        End If
      End If

      swApp.visible = True
      Return swApp

    Catch ex As Exception
      Throw
    End Try

  End Function

  ''' <summary>
  ''' Starts _Prg, waits until IsDcamOpen reports a window, then checks that the server can be
  ''' created. The object made here is local, and GetApp creates its own afterwards.
  ''' </summary>
  Private Shared Sub GetAppFromPrg()
    Try
      Dim swApp As Object = Nothing
      Dim sW As New Stopwatch
      ' Both wait phases share this 50 second budget: the stopwatch is stopped and restarted
      ' without a reset, so if startup took 20 s the polling phase gets 30 s.
      Dim lWt As Long = 50 * 1000 ' Millisekunden

      sW.Start()

      ' not yet running, load the program
      Dim psi As New ProcessStartInfo(_Prg, Nothing)
      If Directory.Exists(_wrd) Then
        psi.WorkingDirectory = _wrd
      End If
      Dim oProcess As Process = Process.Start(psi)

      ' InputIdle merkt sich den Status
      ' Wenn die dcam nach dem 1. Wait nach Start weiter aufpoppt, ist das kein Problem
      While Not oProcess.WaitForInputIdle()
        ' wait for load program
        If sW.ElapsedMilliseconds >= lWt Then
          MyMsgBox.Show("Timeout by start process : '" & _Prg & "'!",
                              MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal,
                              My.Application.Info.AssemblyName)
          ' On timeout a message is shown and the method returns normally, and GetApp then
          ' attempts creation anyway.
          Exit Sub
        End If
        Threading.Thread.Sleep(500)
      End While

      sW.Stop()

      oProcess.Dispose()
      oProcess = Nothing

      ' Warten bis Dcam gestartet und beim Application gemeldet ist
      Threading.Thread.Sleep(CInt(_Wt))

      sW.Start()

      While IsNothing(swApp)
        Try
          ' Erst wen die dcam gerichtig da ist, senst blockiert's
          If IsDcamOpen() = True Then
            Threading.Thread.Sleep(500)
            swApp = CreateObject(_ProgId)
            swApp.Visible = True
            Exit While
          End If
        Catch ex As Exception
          ' A failed creation is treated as not ready yet, and polling continues until the budget
          ' runs out.
          swApp = Nothing
        End Try
        If sW.ElapsedMilliseconds >= lWt Then
          MyMsgBox.Show("Timeout by GetObject : '" & _ProgId & "'!",
                              MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal,
                              My.Application.Info.AssemblyName)
          Exit Sub
        End If
        Threading.Thread.Sleep(500)
      End While

      sW.Stop()

    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Searches HKLM Software\DCAM in the 32-bit and then the 64-bit registry view for DCAMCUT* keys
  ''' with SolidWorks* subkeys. It collects each non-blank Location, cleaned by PathPurge and keyed
  ''' by full key name, and returns "" when none is found.
  ''' </summary>
  Public Shared Function GetPath() As String

    Dim dct As New Dictionary(Of String, String)

    Dim RegK32 = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
                                                        Microsoft.Win32.RegistryView.Registry32)
    If RegK32 IsNot Nothing Then
      Dim sK32 = "Software\DCAM"
      Dim DcamK32 = RegK32.OpenSubKey(sK32, False)
      If DcamK32 IsNot Nothing Then
        For Each sSubKey In DcamK32.GetSubKeyNames
          If sSubKey.StartsWith("DCAMCUT", StringComparison.CurrentCultureIgnoreCase) Then
            Dim RegK32Cut = DcamK32.OpenSubKey(sSubKey, False)
            If RegK32Cut IsNot Nothing Then
              For Each sK32Ver In RegK32Cut.GetSubKeyNames
                Dim RegK32Ver = RegK32Cut.OpenSubKey(sK32Ver, False)
                If sK32Ver.StartsWith("SolidWorks", StringComparison.CurrentCultureIgnoreCase) AndAlso RegK32Ver IsNot Nothing Then
                  Dim sPath As String = CStr(RegK32Ver.GetValue("Location"))
                  If sPath IsNot Nothing AndAlso sPath.Trim.Length > 0 Then
                    dct.Add(RegK32Ver.Name, EvteVik.EvteVik.PathPurge(sPath))
                  End If
                End If
                If RegK32Ver IsNot Nothing Then RegK32Ver.Close()
              Next
              RegK32Cut.Close()
            End If
          End If
        Next
        DcamK32.Close()
      End If
      RegK32.Close()
    End If

    Dim Regk64 = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
                                                        Microsoft.Win32.RegistryView.Registry64)
    If Regk64 IsNot Nothing Then
      Dim sK64 = "Software\DCAM"
      Dim DcamK64 = Regk64.OpenSubKey(sK64, False)
      If DcamK64 IsNot Nothing Then
        For Each sSubKey In DcamK64.GetSubKeyNames
          If sSubKey.StartsWith("DCAMCUT", StringComparison.CurrentCultureIgnoreCase) Then
            Dim RegK64Cut = DcamK64.OpenSubKey(sSubKey, False)
            If RegK64Cut IsNot Nothing Then
              For Each sK64Ver In RegK64Cut.GetSubKeyNames
                Dim RegK64Ver = RegK64Cut.OpenSubKey(sK64Ver, False)
                If sK64Ver.StartsWith("SolidWorks", StringComparison.CurrentCultureIgnoreCase) AndAlso RegK64Ver IsNot Nothing Then
                  Dim sPath As String = CStr(RegK64Ver.GetValue("Location"))
                  If sPath IsNot Nothing AndAlso sPath.Trim.Length > 0 Then
                    ' Unlike Add above, the indexer lets a key name already found in the 32-bit
                    ' view be overwritten by its 64-bit value instead of throwing.
                    dct(RegK64Ver.Name) = EvteVik.EvteVik.PathPurge(sPath)
                  End If
                End If
                If RegK64Ver IsNot Nothing Then RegK64Ver.Close()
              Next
              RegK64Cut.Close()
            End If
          End If
        Next
        DcamK64.Close()
      End If
      Regk64.Close()
    End If

    If dct.Count = 0 Then
      Return ""
    Else
      ' With several installations, the entry last in the dictionary's key order wins.
      Return dct(dct.Keys(dct.Count - 1))
    End If

  End Function

  ''' <summary>
  ''' True when any sldworks process has a main window title starting with DCAM. Per-process errors,
  ''' such as a process exiting mid-scan, are ignored.
  ''' </summary>
  Private Shared Function IsDcamOpen() As Boolean
    For Each Ip As Process In System.Diagnostics.Process.GetProcessesByName("sldworks")
      Try
        If Ip.MainWindowTitle.StartsWith("DCAM", StringComparison.CurrentCultureIgnoreCase) = True Then
          Return True
        End If
      Catch ex As Exception
      End Try
    Next
    Return False
  End Function

  ''' <summary>
  ''' Sets both ignore flags on the first add-in found among three class IDs tried in order. Nothing
  ''' happens if the app is Nothing or no add-in is found, and errors are shown rather than
  ''' rethrown, so callers keep going.
  ''' </summary>
  Public Shared Sub DCAMAddInIgnoreEvents(swApp As Object, bMode As Boolean)

    Try
      If swApp Is Nothing Then
        Exit Sub
      End If
      Dim swAddin As Object = Nothing

      swAddin = swApp.GetAddInObject("{A3305450-8E7A-11E8-B19B-9061AE53E6C4}")  'DCAM2022
      If swAddin Is Nothing Then
        swAddin = swApp.GetAddInObject("{6E8D1015-B096-11E6-A90F-005056C00008}") 'DCAM
      End If
      If swAddin Is Nothing Then
        swAddin = swApp.GetAddInObject("{00358B36-BCCB-11E4-A385-C01885D8F1D3}") 'DCC2018
      End If
      If swAddin IsNot Nothing Then
        swAddin.ignore_idle_event(bMode)
        swAddin.ignore_document_events(bMode)
      End If

    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
