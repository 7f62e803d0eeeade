' Converts one CAD source file into one output file for each requested extension, using a COM
' automation server through late binding. The two public entry points, SdConvertFiles and
' SwConvertFiles, load their settings into shared fields and then attach to or launch the
' application. They call SwConvertFile once per extension and can exit the application afterwards.
' All helpers share state through the fields (_SwApp, _ProgId, _Prg, _wrd, _Wt, _To), so an entry
' point must fill them before GetApp, GetSdApp or GetAppFromPrg run, and two overlapping calls
' would overwrite each other's values.
Imports SolidWorks.Interop.sldworks

Public Class clsSldWorks

  ''' <summary>
  ''' Late-bound application object read by every helper. GetApp or GetSdApp sets it, and a run that
  ''' reaches its end sets it back to Nothing.
  ''' </summary>
  Private Shared _SwApp As Object
  Private Shared _ProgId As String
  Private Shared _Prg As String
  Private Shared _wrd As String
  ''' <summary>
  ''' Milliseconds to sleep after a launched process reports input-idle, before polling for its COM
  ''' object.
  ''' </summary>
  Private Shared _Wt As Long
  ''' <summary>
  ''' Timeout in milliseconds, read only by GetSdApp; GetAppFromPrg uses its own local value of
  ''' 50000.
  ''' </summary>
  Private Shared _To As Long

  Private Shared _Close As Boolean
  Private Shared _Exts As String
  Private Shared _Args As String = ""

  ''' <summary>
  ''' Flags read by SwDocSaveDxfViews to choose the separator between the file name and the view
  ''' name.
  ''' </summary>
  Public Shared _DirType As Int32 = Nothing

  ''' <summary>
  ''' Reads the Sd* settings (with defaults), resolves the program path and uses its folder as the
  ''' working directory, then attaches through GetSdApp. Returns False if attaching times out; any
  ''' exception is shown in a critical message box and also returns False.
  ''' </summary>
  Public Shared Function SdConvertFiles(ByVal sFullFileSrc As String, ByVal sFullFileDstTpl As String, ByVal xExts As String()) As Boolean
    Try
      _ProgId = clsGlobal.SettingsA.Item("SdProgId", "SolidCAMCAD2012.Application")
      _Prg = clsGlobal.SettingsA.Item("SdPrg", "$(SdPath)\SolidCAME.exe")
      _Prg = EvteVik.EvteVik.PathReplacePlaceholder(_Prg)
      ' The replacement starts at position 1, replaces every occurrence (count -1) and ignores
      ' case.
      If _Prg.IndexOf("$(SdPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then _Prg = Replace(_Prg, "$(SdPath)", clsSolidCam.GetSdPath, 1, -1, CompareMethod.Text)
      _wrd = IO.Path.GetDirectoryName(_Prg)
      _Wt = clsGlobal.SettingsA.Item("SdWt", 100)
      _To = clsGlobal.SettingsA.Item("SdTo", 50000)
      _Close = clsGlobal.SettingsA.Item("SdClose", False)
  
      If Not GetSdApp() Then Return False
      '-------------------------------------------------
      For Each _Ext As String In xExts
        ' Extensions are passed without the dot, so a template "C:\out\part.tmp" with "step"
        ' becomes "C:\out\part.step".
        Dim _FullFileDst As String = IO.Path.ChangeExtension(sFullFileDstTpl, "." & _Ext)
        SwConvertFile(sFullFileSrc, _FullFileDst)
      Next
      '-------------------------------------------------
      If _Close Then
        ' The application is exited only when the SdClose setting is true; otherwise it stays open
        ' for the next run.
        Call _SwApp.ExitApp
      End If
      '-------------------------------------------------
      _SwApp = Nothing
      '-------------------------------------------------
      Return True
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Same flow as SdConvertFiles, with Sw* settings, attachment through GetApp, and the DCAM
  ''' add-in's events suppressed while the files are converted.
  ''' </summary>
  Public Shared Function SwConvertFiles(ByVal sFullFileSrc As String, ByVal sFullFileDstTpl As String, ByVal xExts As String()) As Boolean
    Try
      _ProgId = clsGlobal.SettingsA.Item("SwProgId", "SldWorks.Application")
      ' The placeholder default applies only when the key is absent; a present SwPrg key is used
      ' as stored.
      If Not clsGlobal.SettingsA.ContainsKey("SwPrg") Then
        _Prg = clsGlobal.SettingsA.Item("SwPrg", "$(SwPath)\SldWorks.exe")
      Else
        _Prg = clsGlobal.SettingsA.Item("SwPrg", "")
      End If
      ' $(SwPath) is replaced with the installation folder that GetPath finds in the registry.
      If _Prg.IndexOf("$(SwPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then _Prg = Replace(_Prg, "$(SwPath)", GetPath(), 1, -1, CompareMethod.Text)
      _Args = clsGlobal.SettingsA.Item("SwArgs", "")

      ' The working directory follows the same rule: it defaults to the installation folder only
      ' when SwWrd is not configured.
      If Not clsGlobal.SettingsA.ContainsKey("SwWrd") Then
        _wrd = clsGlobal.SettingsA.Item("SwWrd", "$(SwPath)")
      Else
        _wrd = clsGlobal.SettingsA.Item("SwWrd", "")
      End If
      If _wrd.IndexOf("$(SwPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then _wrd = Replace(_wrd, "$(SwPath)", GetPath(), 1, -1, CompareMethod.Text)

      _Wt = clsGlobal.SettingsA.Item("SwWt", 100)
      _Close = clsGlobal.SettingsA.Item("SwClose", False)

      _SwApp = GetApp()
      If _SwApp Is Nothing Then Return False
      ' Event suppression is switched off again both after the loop and in the Catch block, so a
      ' failed conversion does not leave the add-in ignoring events.
      clsDcam.DCAMAddInIgnoreEvents(_SwApp, True)

      For Each _Ext As String In xExts
        Dim _FullFileDst As String = IO.Path.ChangeExtension(sFullFileDstTpl, "." & _Ext)
        SwConvertFile(sFullFileSrc, _FullFileDst)
      Next

      clsDcam.DCAMAddInIgnoreEvents(_SwApp, False)

      If _Close Then
        Call _SwApp.ExitApp
      End If
      _SwApp = Nothing
      Return True
    Catch ex As Exception
      clsDcam.DCAMAddInIgnoreEvents(_SwApp, False)
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Opens the source according to its extension and saves or exports it according to the target's
  ''' extension. If the source file does not exist, nothing happens and no error is raised. Every
  ''' save branch ends by setting UserControl and closing the document by its title.
  ''' </summary>
  Private Shared Sub SwConvertFile(ByVal sFullFileSrc As String, ByVal sFullFileDst As String)
    Dim llErrors As Integer
    Dim llWarnings As Integer
    If IO.File.Exists(sFullFileSrc) Then
      Dim _DocSrc As ModelDoc2
      Dim _DocName As String
      Select Case IO.Path.GetExtension(sFullFileSrc).ToUpper
        Case ".SLDPRT", ".SLDASM"
          ' Parts and assemblies are both opened with the part document type; errors and warnings
          ' come back through the ByRef integers.
          _DocSrc = _SwApp.OpenDoc6(sFullFileSrc, CInt(SldWorks.swDocumentTypes_e.swDocPART), 0, "", llErrors, llWarnings)
        Case ".SLDDRW"
          _DocSrc = _SwApp.OpenDoc6(sFullFileSrc, CInt(SldWorks.swDocumentTypes_e.swDocDRAWING), 0, "", llErrors, llWarnings)
        Case ".SAT"
          _SwApp.LoadFile2(sFullFileSrc, "r")
          _DocSrc = _SwApp.ActiveDoc
        ' STEP files go through import data with configuration mapping enabled, and LoadFile4
        ' returns the document directly.
        Case ".STEP", ".STP"
          Dim _ImportStepData As ImportStepData = Nothing
          Dim _ImportStepStorage As Integer = 0
          _ImportStepData = _SwApp.GetImportFileData(sFullFileSrc)
          _ImportStepData.MapConfigurationData = True
          _DocSrc = _SwApp.LoadFile4(sFullFileSrc, "r", _ImportStepData, _ImportStepStorage)
        ' Any other extension is loaded with LoadFile2, and the resulting active document is taken
        ' as the source.
        Case Else
          _SwApp.LoadFile2(sFullFileSrc, "10 0")
          _DocSrc = _SwApp.ActiveDoc
      End Select

      ' .3DPDF and .DXFVIEWS are pseudo-extensions: the path is first rewritten to .pdf or .dxf,
      ' and then the matching exporter runs.
      Select Case IO.Path.GetExtension(sFullFileDst).ToUpper
        Case ".3DPDF"
          sFullFileDst = IO.Path.ChangeExtension(sFullFileDst, ".pdf")
          SwDocSave3DPdf(_SwApp, sFullFileDst)
          _DocName = _DocSrc.GetTitle
          _SwApp.UserControl = True
          Call _SwApp.QuitDoc(_DocName)
        Case ".DXFVIEWS"
          sFullFileDst = IO.Path.ChangeExtension(sFullFileDst, ".dxf")
          _DocSrc.GraphicsRedraw2()
          SwDocSaveDxfViews(_SwApp, sFullFileDst)
          _DocName = _DocSrc.GetTitle
          _SwApp.UserControl = True
          Call _SwApp.QuitDoc(_DocName)
        Case ".SLDPRT", ".SLDASM"
          ' The document is closed before the error check, so a failed save still throws only
          ' after the document is no longer open.
          llErrors = _DocSrc.SaveAs2(sFullFileDst, 0, True, True)
          _DocName = _DocSrc.GetTitle
          _SwApp.UserControl = True
          Call _SwApp.QuitDoc(_DocName)
          If llErrors <> 0 Then Throw New Exception("Error " & llErrors & " by save : '" & sFullFileDst & "'!")
        Case Else
          llErrors = _DocSrc.SaveAs2(sFullFileDst, 0, True, True)
          _DocName = _DocSrc.GetTitle
          _SwApp.UserControl = True
          Call _SwApp.QuitDoc(_DocName)
          If llErrors <> 0 Then Throw New Exception("Error " & llErrors & " by save : '" & sFullFileDst & "'!")
      End Select
    End If
  End Sub
  ''' <summary>
  ''' Attaches to a running instance by ProgID. If that fails, it launches the configured executable
  ''' and attaches again, or falls back to CreateObject when the executable does not exist. If the
  ''' second GetObject fails, the exception reaches the caller's Catch.
  ''' </summary>
  Private Shared Function GetApp() As Object
    Try
      Dim _App As Object = Nothing
      Try
        _App = GetObject(Nothing, _ProgId)
      Catch ex As Exception
        If IO.File.Exists(_Prg) Then
          GetAppFromPrg()
          _App = GetObject(Nothing, _ProgId)
        Else
          _App = CreateObject(_ProgId)
        End If
      End Try
      _App.visible = True
      Return _App

    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Starts the executable and waits in two phases, polling every 500 ms: first until the process
  ''' is input-idle, then until GetObject succeeds. On a timeout it shows a message and returns
  ''' without throwing, so GetApp's next GetObject decides the outcome.
  ''' </summary>
  Private Shared Sub GetAppFromPrg()
    Try
      Dim _Obj As Object = Nothing
      Dim _Stp As New System.Diagnostics.Stopwatch()
      Dim _To As Long = 50000
      Dim _Thr As System.Diagnostics.Process

      _Stp.Start()
      Dim _Prcs As New ProcessStartInfo(_Prg, Nothing)
      If IO.Directory.Exists(_wrd) Then
        _Prcs.WorkingDirectory = _wrd
      End If
      _Thr = Process.Start(_Prcs)
      While Not _Thr.WaitForInputIdle
        If _Stp.ElapsedMilliseconds >= _To Then
          MelneNor.MyMsgBox.Show("Timeout by start process : '" & _Prg & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
          Exit Sub
        End If
        System.Threading.Thread.Sleep(500)
      End While
      _Stp.Stop()

      _Thr.Dispose()
      _Thr = Nothing
    
      System.Threading.Thread.Sleep(_Wt)

      ' Start resumes the stopwatch instead of resetting it, so both phases share one 50000 ms
      ' budget: if launching took 20 s, attaching has 30 s left.
      _Stp.Start()
      While IsNothing(_Obj)
        Try
          _Obj = GetObject(Nothing, _ProgId)
          _Obj.Visible = True
          Exit While
        Catch ex As Exception
          _Obj = Nothing
        End Try
        If _Stp.ElapsedMilliseconds >= _To Then
          MelneNor.MyMsgBox.Show("Timeout by GetObject : '" & _ProgId & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
          Exit Sub
        End If
        System.Threading.Thread.Sleep(500)
      End While
      _Stp.Stop()
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Stores the instance directly in _SwApp. Returns False on either timeout, with messages taken
  ''' from the resource manager, and rethrows any other failure.
  ''' </summary>
  Private Shared Function GetSdApp() As Boolean
    Dim _Stp As System.Diagnostics.Stopwatch
    Dim _Thr As System.Diagnostics.Process
    '-------------------------------
    Try
      _SwApp = GetObject(Nothing, _ProgId)
      _SwApp.Visible = True
    Catch ex As Exception
      Try
        _Stp = New Stopwatch
        Dim _Tout As Long = _To
        _Stp.Start()
        _Thr = Process.Start(New ProcessStartInfo(_Prg, Nothing) With {.WorkingDirectory = _wrd})
        While Not _Thr.WaitForInputIdle
          If _Stp.ElapsedMilliseconds >= _Tout Then
             MelneNor.MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_Timeout", "Timeout by start process : '{0}'!" _
                                                    , _Prg), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
            Return False
          End If
          System.Threading.Thread.Sleep(500)
        End While
        _Stp.Stop()
        _Thr.Dispose()
        _Thr = Nothing
        Threading.Thread.Sleep(_Wt)
        _Stp.Start()
        ' As in GetAppFromPrg, the stopwatch keeps its elapsed time from the launch phase, so _To
        ' bounds launching and attaching together.
        While IsNothing(_SwApp)
          Try
            _SwApp = GetObject(Nothing, _ProgId)
            _SwApp.Visible = True
            Exit While
          Catch ex2 As Exception
            _SwApp = Nothing
          End Try

          If _Stp.ElapsedMilliseconds >= _Tout Then
            MelneNor.MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_TimeoutGetActiveObject", "Timeout by GetActiveObject : '{0}'!" _
                                                  , _ProgId), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
            Return False
          End If
          Threading.Thread.Sleep(500)
        End While
        _Stp.Stop()
        ' The launch path returns here, so UserControl below is set only when an already-running
        ' instance was attached.
        Return True
      Catch ex3 As Exception
        Throw
      End Try
    End Try
    '-------------------------------
    _SwApp.UserControl = True
    Return True
    '-------------------------------
  End Function

  ''' <summary>
  ''' Scans the 32-bit and 64-bit registry views under Software\SolidWorks\&lt;version&gt;\Setup and
  ''' reads the folder value. Returns the path of the last dictionary entry, or an empty string if
  ''' no version has a non-blank value.
  ''' </summary>
  Public Shared Function GetPath() As String
    'ProgramFiles(x86)\SolidWorks Corp\SolidWorks
    'ProgramFiles\SolidWorks Corp\SolidWorks

    Dim dic As New Dictionary(Of String, String)

    Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
    Dim subKey As Microsoft.Win32.RegistryKey
    Dim subsubKey As Microsoft.Win32.RegistryKey
    Dim subsubsubKey As Microsoft.Win32.RegistryKey
    Dim subsubsubKeyValue As String

    If Not key Is Nothing Then
      subKey = key.OpenSubKey("Software\SolidWorks", False)
      If Not subKey Is Nothing Then
        For Each VersionKeyName As String In subKey.GetSubKeyNames()
          subsubKey = subKey.OpenSubKey(VersionKeyName, False)
          If Not subsubKey Is Nothing Then
            subsubsubKey = subsubKey.OpenSubKey("Setup", False)
            If Not subsubsubKey Is Nothing Then
              subsubsubKeyValue = subsubsubKey.GetValue("SolidWorks Folder")
              If subsubsubKeyValue IsNot Nothing AndAlso subsubsubKeyValue.Trim.Length > 0 Then
                ' Entries are keyed by the key's full name, so when a key with the same name is
                ' found in the 64-bit view, its value replaces the 32-bit one.
                dic(subsubsubKey.Name) = EvteVik.EvteVik.PathPurge(subsubsubKeyValue)
              End If
              subsubsubKey.Close
            End If
            subsubKey.Close
          End If
        Next
        subKey.Close
      End If
      key.Close
    End If

    key = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
    If Not key Is Nothing Then
      subKey = key.OpenSubKey("Software\SolidWorks", False)
      If Not subKey Is Nothing Then
        For Each VersionKeyName As String In subKey.GetSubKeyNames()
          subsubKey = subKey.OpenSubKey(VersionKeyName, False)
          If Not subsubKey Is Nothing Then
            subsubsubKey = subsubKey.OpenSubKey("Setup", False)
            If Not subsubsubKey Is Nothing Then
              subsubsubKeyValue = subsubsubKey.GetValue("SolidWorks Folder")
              If subsubsubKeyValue IsNot Nothing AndAlso subsubsubKeyValue.Trim.Length > 0 Then
                dic(subsubsubKey.Name) = EvteVik.EvteVik.PathPurge(subsubsubKeyValue)
              End If
              subsubsubKey.Close
            End If
            subsubKey.Close
          End If
        Next
        subKey.Close
      End If
      key.Close
    End If

    If dic.Count = 0 Then
      Return ""
    Else
      Return dic.Item(dic.Keys(dic.Count - 1))
    End If
  End Function

  ''' <summary>
  ''' The save options come from the shared _SwApp's active document, while the export data comes
  ''' from the swApp parameter. Throws with the error code when SaveAs reports failure.
  ''' </summary>
  Public Shared Sub SwDocSave3DPdf(ByRef swApp As Object, ByVal sFullFileDst As String)

    Dim Options As Object
    Dim DefaultOptions As Object
    Dim Errors As Integer
    Dim Warnings As Integer
    Dim Status As Boolean

    DefaultOptions = _SwApp.ActiveDoc.Extension

    Options = swApp.GetExportFileData(1)
    Options.ExportAs3D = True
    Options.ViewPdfAfterSaving = False

    Status = DefaultOptions.SaveAs(sFullFileDst, 0, 0, Options, Errors, Warnings)
    If Not Status Then Throw New Exception("Error " & Errors & " by save : '" & sFullFileDst & "'!")
  End Sub

  ''' <summary>
  ''' Exports model views 1 through 6 of the active document, each to its own DXF file in the
  ''' destination folder. The active document must be a part, because for any other type the TryCast
  ''' gives Nothing and the export call fails.
  ''' </summary>
  Public Shared Sub SwDocSaveDxfViews(ByRef swApp As Object, ByVal sFullFileDst As String)

    Dim _SwMdlDx As Object
    Dim _SwPrtDx As PartDoc

    Dim _DirName As String = IO.Path.GetDirectoryName(sFullFileDst)
    Dim _FileName As String = IO.Path.GetFileNameWithoutExtension(sFullFileDst)
    Dim _Data As New System.Text.StringBuilder

    Dim _DstFdxName As String = String.Empty
    Dim _DstFdxPath As String = String.Empty
    Dim _SrcDxfPath As String = String.Empty
    Dim _Filter As Int32 = 3

    ' Export data array
    '---------------------------------------
    Dim _ExportData(11) As Double
    Dim _xExportData As Object
    '---------------------------------------
    Dim _ViewNames(0) As String
    Dim _xViewNames As Object
    Dim _xFlagNames As Object
    '---------------------------------------

    _ExportData(0) = 0.0#
    _ExportData(1) = 0.0#
    _ExportData(2) = 0.0#
    _ExportData(3) = 1.0#
    _ExportData(4) = 0.0#
    _ExportData(5) = 0.0#
    _ExportData(6) = 0.0#
    _ExportData(7) = 1.0#
    _ExportData(8) = 0.0#
    _ExportData(9) = 0.0#
    _ExportData(10) = 0.0#
    _ExportData(11) = 1.0#

    _xExportData = _ExportData

    '------------------------------
    _SwMdlDx = _SwApp.ActiveDoc

    With _SwMdlDx

      '------------------------------
      Dim _Ext As Object = .Extension
      '------------------------------
      _SrcDxfPath = .GetPathName
      _SwPrtDx = TryCast(_SwMdlDx, PartDoc)

      '------------------------------------------------------------------------------------------------------------
      _xViewNames = .GetModelViewNames

      Dim _Sp As String = "."
      ' And binds tighter than Or, so any nonzero _DirType selects "_": 0 gives ".", 2 gives "_".
      If (_DirType And 1) = 1 Or _DirType And -1 Then
        _Sp = "_"
      End If

      For Ix As Integer = 1 To 6
        ' Each view name is wrapped in a one-element array so that exactly one view is passed per
        ' export call.
        _ViewNames(0) = _xViewNames(Ix)
        _xFlagNames = _ViewNames
        ' Asterisks are removed from view names; with destination "C:\o\p.dxf", separator "." and
        ' view "*Front", the file is "C:\o\p.Front.dxf".
        _DstFdxName = _FileName & _Sp & _xViewNames(Ix).ToString.Replace("*", "") & ".dxf"
        _Data.AppendLine(_DstFdxName)
        _DstFdxPath = IO.Path.Combine(_DirName, _DstFdxName)

        _SwPrtDx.ExportToDWG2(_DstFdxPath,
                        _SrcDxfPath, _
                        _Filter,
                        True, _
                        _xExportData, _
                        False, False, 0, _xFlagNames
                        )
      Next
    End With

  End Sub


End Class
