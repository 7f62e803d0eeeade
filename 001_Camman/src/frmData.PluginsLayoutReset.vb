' Runs DLL and EXE plugins against the current data record, enforces the demo record limit, and
' restores default toolbar, dock and grid layouts for this form. Both plugin runners take the same
' path: optional file-lock, archive and release checks on _objCamData, then
' SqlSelectVisibleColumns with DataRowRefresh2 so the current row is fresh before the plugin sees
' it. PluginExeRun also resolves placeholders in path, arguments, target file and template, writes
' CamInfo.xml, and picks a launch mode from CallMode. ResetLayout rebuilds toolbars and dock panes
' from a stored control list, and the grid routines load or save default layouts for the main grid
' and the detail grid. Option Compare Text makes every `=` string comparison here
' case-insensitive.
Option Compare Text

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports BrariTro.clsDbFunc
Imports EvteVik
Imports MelneNorResources.clsRm
Imports MelneNorSettings.MelneNorSettings
Imports Infragistics.Documents.Excel
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports ExcelExport = Infragistics.Win.UltraWinGrid.ExcelExport

Partial Public Class frmData
  Inherits System.Windows.Forms.Form
  Implements PluginIface.IFrmData

#Disable Warning BC42105
#Enable Warning BC42105
#Disable Warning BC42105
#Enable Warning BC42105

  ''' <summary>
  ''' Runs a DLL plugin modally. Its "check" parameter is a bit mask: 4 = file lock, 1 = archive
  ''' prompt, 2 = release prompt. For example, check = 6 tests the lock and the release state but
  ''' skips the archive prompt. The checks run only when a record is loaded.
  ''' </summary>
  Private Sub PluginDllRun(ByVal key As String, ByVal calledBy As String)
    Try
      If _pluginDllServices.PluginDllInfos.ContainsKey(key) Then
        Dim objPlugin As PluginDll = _pluginDllServices.PluginDllGet(key)
        Try

          Dim iChecks As Integer = 0
          ' Parameters are looked up under the same key as the plugin itself; a missing "check"
          ' entry leaves iChecks at 0, so no checks run.
          If objPlugin.Instance.Parameters(key).ContainsKey("check") Then _
            iChecks = CType(objPlugin.Instance.Parameters(key)("check"), Integer)
          Dim bolStop As Boolean = False
          If iChecks > 0 Then
            If _objCamData IsNot Nothing Then

              ' The lock test comes first. A lock fault, or a file held by another user, stops the
              ' run silently without a prompt.
              If bolStop = False AndAlso (iChecks And 4) = 4 Then
                Select Case _objDataEdit.FileLockGet(_objCamData.Filename, True, "")
                  Case enumFileLock.Fault, enumFileLock.OtherUser
                    bolStop = True
                End Select
              End If
              ' The archive prompt needs both the global DataArchive setting and a nonzero
              ' DataArchive value on the record. DefaultButton2 makes Cancel the default, and
              ' Cancel stops the run.
              If bolStop = False AndAlso (iChecks And 1) = 1 AndAlso
               CBool(clsGlobal.StA($"DataArchive", False)) AndAlso CInt(_objCamData.GetVal($"DataArchive", 0)) Then
                If MyMsgBox.Show(clsGlobal.Rm.GetString($"Msg_DataArchiveStatusEdit", "Der Datensatz ({1}) ist {2}!{0}Trotzdem bearbeiten?", vbCrLf, _objCamData.Filename, clsGlobal.GetLayColCaption($"DataArchive")), MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.OkCancel, clsGlobal.Rm.GetString($"Msg_Question", "Frage")) = MsgBoxResult.Cancel Then
                  bolStop = True
                End If
              End If
              ' The release prompt appears only when the setting is on and the record's Released
              ' value is 0.
              If bolStop = False AndAlso (iChecks And 2) = 2 AndAlso
               CBool(clsGlobal.StA($"DataReleased", False)) AndAlso CInt(_objCamData.GetVal($"Released", 0)) = 0 Then
                If MyMsgBox.Show(clsGlobal.Rm.GetString($"Msg_DataReleased", "Datensatz ist nicht freigegeben!", vbCrLf, _objCamData.Filename), MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.OkCancel, clsGlobal.Rm.GetString($"Msg_Question", "Frage")) = MsgBoxResult.Cancel Then
                  bolStop = True
                End If
              End If
            Else
              bolStop = False
            End If
          End If

          If bolStop = False Then
            If SqlSelectVisibleColumns() Then
              DataRowRefresh2()
            End If
            Dim args As Object() = Nothing
            ' The configured parameter string is passed as a one-element array; when it is empty,
            ' Main receives Nothing.
            If _pluginDllServices.PluginDllInfos(key).Parameter.Length > 0 Then args = {_pluginDllServices.PluginDllInfos(key).Parameter}
            ' Main runs first; Parent and CalledBy are assigned only after it returns, just before
            ' the dialog opens.
            objPlugin.Instance.Main(args)

            'eigene Referenzen an Plugin übergeben
            objPlugin.Instance.Parent = Me
            objPlugin.Instance.CalledBy = calledBy

            ' Modal and owned by this form, so control returns here only after the plugin dialog
            ' closes.
            objPlugin.Instance.MainInterface.ShowDialog(Me)
          End If

        Finally
          ' The plugin is closed on every path, including a cancelled check and an exception.
          _pluginDllServices.PluginDllClose(key)
        End Try
      End If
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Launches an external plugin program. _InAction stays True for the whole run and is reset in
  ''' Finally, including on early Exit Sub. strFullFile2 supplies an explicit file for the
  ''' CtlFilesEventAfterFileCreate and CtlFileDirPcDir callers.
  ''' </summary>
  Private Sub PluginExeRun(ByVal key As String, ByVal calledBy As String, Optional ByVal strFullFile2 As String = "")
    Try
      _InAction = True
      If _pluginExeServices.PluginExeInfos.ContainsKey(key) Then
        If SqlSelectVisibleColumns() Then
          DataRowRefresh2()
        End If
        '---[Begin] CtrlFiles Referenzen -----------------------------------
        Dim strFullFile As String
        Dim cam_files As List(Of String)
        ' When _CtlFiles is Nothing, strFullFile and cam_files stay Nothing and are passed to
        ' ReplaceParams as such.
        If _CtlFiles IsNot Nothing Then
          If calledBy = "CtlFilesEventAfterFileCreate" AndAlso strFullFile2.Length > 0 Then
            strFullFile = strFullFile2
            cam_files = New List(Of String)({strFullFile2})
          Else
            strFullFile = _CtlFiles.ActiveCamFile2
            cam_files = _CtlFiles.SelFilesWithZip
          End If
        End If
        '---[End] CtrlFiles Referenzen -------------------------------------

        Dim objPlugin As PluginExeInfo = _pluginExeServices.PluginExeInfos(key)
        Dim strPath As String = objPlugin.Path
        Dim strArguments As String = objPlugin.Parameter
        Dim strFullFile3 As String = objPlugin.FullFile
        Dim strTemplate As String = objPlugin.Template
        Dim hwnd As IntPtr = IntPtr.Zero

        ' Lock and archive checks apply only when the arguments reference CamInfo.xml,
        ' "$(FullFile" (which also matches $(FullFileDir)), or $(Filename). A lock fault or a
        ' Cancel aborts without launching.
        If _objCamData IsNot Nothing AndAlso (strArguments.IndexOf("CamInfo.xml", StringComparison.CurrentCultureIgnoreCase) > -1 Or
          strArguments.IndexOf("$(FullFile", StringComparison.CurrentCultureIgnoreCase) > -1 Or
          strArguments.IndexOf("$(Filename)", StringComparison.CurrentCultureIgnoreCase) > -1) Then
          Select Case _objDataEdit.FileLockGet(_objCamData.Filename, True, "")
            Case enumFileLock.Fault, enumFileLock.OtherUser
              Exit Sub
          End Select
          If CBool(clsGlobal.StA($"DataArchive", False)) AndAlso CInt(_objCamData.GetVal($"DataArchive", 0)) Then
            If MyMsgBox.Show(clsGlobal.Rm.GetString($"Msg_DataArchiveStatusEdit", "Der Datensatz ({1}) ist {2}!{0}Trotzdem bearbeiten?", vbCrLf, _objCamData.Filename, clsGlobal.GetLayColCaption($"DataArchive")), MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.OkCancel, clsGlobal.Rm.GetString($"Msg_Question", "Frage")) = MsgBoxResult.Cancel Then Exit Sub
          End If
        End If
        ' Without a record, only generic placeholders are resolved. With a record, ReplaceParams
        ' also gets the active file and the selected files.
        If _objCamData Is Nothing Then
          strPath = EvteVik.EvteVik.PathReplacePlaceholder(strPath)
          strArguments = EvteVik.EvteVik.PathReplacePlaceholder(strArguments)
          strFullFile3 = EvteVik.EvteVik.PathReplacePlaceholder(strFullFile3)
          strTemplate = EvteVik.EvteVik.PathReplacePlaceholder(strTemplate)
        Else
          strPath = _objCamData.ReplaceParams(strPath, "", strFullFile, cam_files)
          strArguments = _objCamData.ReplaceParams(strArguments, "", strFullFile, cam_files)
          strFullFile3 = _objCamData.ReplaceParams(strFullFile3, "", strFullFile, cam_files)
          strTemplate = _objCamData.ReplaceParams(strTemplate, "", strFullFile, cam_files)
        End If

        ' The parent handle is kept in hwnd so the window can be re-enabled after a waiting
        ' launch.
        If strArguments.IndexOf("$(hwnd)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          hwnd = ParentForm.Handle
          strArguments = Replace(strArguments, "$(hwnd)", hwnd.ToString, , , CompareMethod.Text)
        End If
        If strArguments.IndexOf("$(processid)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          strArguments = Replace(strArguments, "$(processid)", Process.GetCurrentProcess.Id.ToString, , , CompareMethod.Text)
        End If
        ' Example: key "PluginExe_Export" becomes "Export". A key without the prefix is inserted
        ' unchanged, and the prefix test ignores case.
        If strArguments.IndexOf("$(addinkey)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          Dim keytrim As String = key
          If keytrim.StartsWith("PluginExe_", StringComparison.CurrentCultureIgnoreCase) Then
            keytrim = keytrim.Substring("PluginExe_".Length)
          End If
          strArguments = Replace(strArguments, "$(addinkey)", keytrim, , , CompareMethod.Text)
        End If

        ' The target file is overridden by the caller: CtlFileDirPcDir uses the passed path, and
        ' CtlFiles uses the active file from the files control.
        If calledBy = "CtlFileDirPcDir" And strFullFile2.Length > 0 Then
          strFullFile3 = strFullFile2

        ElseIf calledBy = "CtlFiles" AndAlso strFullFile IsNot Nothing Then
          strFullFile3 = strFullFile

        End If

        ' $(FullFile) and $(FullFileDir) can only be filled when a record is loaded; otherwise the
        ' launch is abandoned.
        If strArguments.IndexOf("$(FullFile)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          If _objCamData Is Nothing Then Exit Sub

          strArguments = Replace(strArguments, "$(FullFile)", strFullFile3, , , CompareMethod.Text)
        End If
        If strArguments.IndexOf("$(FullFileDir)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          If _objCamData Is Nothing Then Exit Sub

          Dim strDir As String = ""
          ' The target's directory is created before its name is substituted. An empty target file
          ' yields an empty directory string.
          If strFullFile3.Length > 0 Then
            EvteVik.EvteVik.FileDirectoryCreate(strFullFile3)
            strDir = IO.Path.GetDirectoryName(strFullFile3)
          End If
          strArguments = Replace(strArguments, "$(FullFileDir)", strDir, , , CompareMethod.Text)
        End If
        strArguments = clsCmdPs.ReplaceMatch(strArguments)
        ' The template is copied only when both names are set, the target does not exist yet and
        ' the template does exist, so an existing file is never overwritten here.
        If Not strFullFile3.Length = 0 AndAlso Not strTemplate.Length = 0 Then
          If Not File.Exists(strFullFile3) Then
            If File.Exists(strTemplate) Then
              EvteVik.EvteVik.FileCopy(New List(Of String)({strTemplate, strFullFile3}), True, True)
            End If
          End If
        End If
        ' Without a record, CamInfo.xml is not written. So any reference to it, or any placeholder
        ' "$(" still left unresolved, aborts the launch.
        If _objCamData Is Nothing Then
          If strArguments.IndexOf("CamInfo.xml", StringComparison.CurrentCultureIgnoreCase) > -1 Or
           strArguments.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            Exit Sub
          End If
        Else
          If _CtlFiles IsNot Nothing Then
            ' CamInfo is written from the grid. The selected files are included only when the
            ' files control exists.
            clsCamInfo.Write(strArguments, UltraGrid1, _CtlFiles.SelFiles, _cnnStr)
          Else
            clsCamInfo.Write(strArguments, UltraGrid1, Nothing, _cnnStr)
          End If
        End If

        Dim ProcessWindowStyle As ProcessWindowStyle = clsProcess.GetWindowStyle(objPlugin.WinStyle)
        ' CallMode 0 (ShellNew) and 1 (ShellOpen) return at once with no refresh. Mode 2 stores
        ' the active filename, waits, then reloads machine data and the parent's database data.
        ' Any other mode waits and then refreshes rows.
        Select Case objPlugin.CallMode
          Case 0
            clsGlobal.Pro.ShellNew(strPath, strArguments, ProcessWindowStyle)
          Case 1
            clsGlobal.Pro.ShellOpen(strPath, strArguments, ProcessWindowStyle)
          Case 2
            'New
            clsGlobal.StU(Me.Name & ".ActiveFilename", Nothing) = FilenameGet()

            clsGlobal.Pro.ShellWait(strPath, strArguments, ProcessWindowStyle)

            ' The parent window is re-enabled only when $(hwnd) was used, since hwnd stays Zero
            ' otherwise.
            If Not hwnd = IntPtr.Zero Then WinApi.EnableWindow(hwnd)

            clsGlobal.DsNcDataMachine = Nothing
            clsGlobal.DsNcDataMachineRefresh()

            ' ParentForm must be a frmMdi; otherwise the cast throws and the Catch below reports
            ' it.
            DirectCast(ParentForm, frmMdi).ToolDbDataLoad()
          Case Else
            clsGlobal.Pro.ShellWait(strPath, strArguments, ProcessWindowStyle)

            If Not hwnd = IntPtr.Zero Then WinApi.EnableWindow(hwnd)

            ' _InAction is cleared before the refresh calls so they run outside the in-action
            ' state.
            _InAction = False

            ' When the program received CamInfo.xml it may have changed several selected rows, so
            ' all selected rows are refreshed; otherwise only the current row is refreshed.
            If strArguments.IndexOf("CamInfo.xml", StringComparison.CurrentCultureIgnoreCase) = -1 Then
              DataRowRefresh2()
            Else
              DataRowsRefreshSelected()
            End If
            DataRefresh()
        End Select
      End If
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    Finally
      _InAction = False
    End Try
  End Sub
  ''' <summary>
  ''' Returns False when a CAM license exists or the NCDATA row count is within _DemoCount. For
  ''' example, with a limit of 50, 50 rows returns False and 51 shows the demo message and returns
  ''' True. Any exception also returns True, so the caller treats errors as locked.
  ''' </summary>
  Private Function DemoLocked() As Boolean
    Dim Value As Boolean

    Try
      If clsGlobal.LicenseCam Then Return False

      ' A connection is created from the provider factory and opened only if it is still closed.
      Dim dbcnn As DbConnection = _dbDc.Pf.CreateConnection()
      dbcnn.ConnectionString = _dbDc.CnnStr
      If dbcnn.State = ConnectionState.Closed Then dbcnn.Open()

      Dim dbcmd As DbCommand = _dbDc.Pf.CreateCommand()
      With dbcmd
        .Connection = dbcnn
        .CommandText = $"SELECT COUNT(*) FROM NCDATA"
      End With
      ' The command passes through CommandFix for the provider before it executes.
      clsDbPf.CommandFix(dbcmd)
      Dim reccount As Integer = CInt(dbcmd.ExecuteScalar())
      If dbcnn.State = ConnectionState.Open Then dbcnn.Close()

      If reccount <= _DemoCount Then Return False
      MyMsgBox.Show(clsGlobal.Rm.GetString($"Msg_Demo", "CAMMAN läuft im DEMO-Modus! Die Anzahl von {0} zulässigen Einträgen ist überschritten! Die Funktion wird abgebrochen!", _DemoCount), MsgBoxStyle.Information, Nothing)
      Value = True
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
      Value = True
    End Try

    Return Value
  End Function

  ''' <summary>
  ''' Restores the default arrangement. Toolbars are reset only when the ribbon is hidden; dock
  ''' panes are always closed and reopened from the stored control list. bolCtrlUpdate also
  ''' refreshes each shown control.
  ''' </summary>
  Private Sub ResetLayout(ByVal bolCtrlUpdate As Boolean)
    Try
      If Not MelneNor.UTbsMng.RibbonVisible(UltraToolbarsManager1) Then
        With UltraToolbarsManager1
          ' Events stay off during the update so visibility and position changes do not trigger
          ' toolbar handlers.
          .EventManager.AllEventsEnabled = False
          .BeginUpdate()
          ' Every toolbar is first hidden and docked at the top; the named toolbars below are then
          ' shown and repositioned selectively.
          Dim enu As ToolbarsCollection.ToolbarEnumerator = .Toolbars.GetEnumerator
          Do While enu.MoveNext
            Dim Toolbar As UltraToolbar = enu.Current
            Toolbar.Visible = False
            Toolbar.Reposition(DockedPosition.Top, 0, True)
          Loop

          Dim strKey As String
          strKey = "TbPlugIns"
          If .Toolbars.Exists(strKey) Then
            ' CBool of the tool count hides the plugin toolbar when it has no tools (0 gives
            ' False).
            .Toolbars(strKey).Visible = CBool(.Toolbars(strKey).Tools.Count)
            .Toolbars(strKey).Reposition(DockedPosition.Left, 0, True)
          End If
          strKey = "TbBarDataExchange"
          If .Toolbars.Exists(strKey) Then
            .Toolbars(strKey).Visible = True
            .Toolbars(strKey).Reposition(DockedPosition.Left, 0, True)
          End If
          strKey = "TbBar"
          If .Toolbars.Exists(strKey) Then
            .Toolbars(strKey).Visible = True
            .Toolbars(strKey).Reposition(DockedPosition.Right, 0, True)
          End If
          strKey = "TbBarElc"
          If .Toolbars.Exists(strKey) Then
            ' The elc toolbar shows only for the elc data form type.
            .Toolbars(strKey).Visible = (_objNcDataFormType = enumCamDataType.elc)
            .Toolbars(strKey).Reposition(DockedPosition.Left, 0, True)
          End If
          Dim bolNstMode As Boolean = clsNst.GetNstMode
          strKey = "TbBarNst"
          If .Toolbars.Exists(strKey) Then
            .Toolbars(strKey).Visible = bolNstMode
            .Toolbars(strKey).Reposition(DockedPosition.Left, 0, True)
          End If

          .EndUpdate()
          .EventManager.AllEventsEnabled = True
        End With
      End If

      With UltraDockManager1
        .BeginUpdate()
        .DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.DockImmediately
        .DefaultGroupSettings.TabLocation = Infragistics.Win.UltraWinDock.Location.BelowContainer
        ' All panes are closed and Panel_ panels removed before the dock layout is re-initialised,
        ' so the controls are re-created from a clean state.
        Dim enuPane As Infragistics.Win.UltraWinDock.DockableControlPaneEnumerator = .ControlPanes.GetEnumerator()
        Do While enuPane.MoveNext
          enuPane.Current.Close()
        Loop
        UltraDockManagerInitLayout()

        PanelsClear()

        ' The control list is stored per form name. The default list uses the WebView2 plugin on
        ' Windows 11 when that tool exists, and WebBrowser otherwise.
        Dim str As String = CStr(clsGlobal.StL($"DefaultControls_{Me.Name}", ""))
        If str.Length = 0 Then
          If MelneNor.Common.IsWindows11OrGreater AndAlso UltraToolbarsManager1.Tools.Exists("PluginCtlWebView2") Then
            str = $"CtlData;CtlFiles;PluginCtlWebView2;PluginCtlPepsView"
          Else
            str = $"CtlData;CtlFiles;WebBrowser;PluginCtlPepsView"
          End If
        End If
        Dim lststr As New Generic.List(Of String)
        ' Entries are separated by ";" and unknown names are skipped. For example, "CtlData;Foo"
        ' shows only CtlData.
        lststr.AddRange(str.Split(CType(";", Char)))
        For Each s In lststr
          If s = $"CtlData" Then
            CtrlShow($"CtlData")
            If bolCtrlUpdate Then CtrlUpdateByName($"CtlData")
          ElseIf s = $"CtlDnc" Then
            CtrlShow($"CtlDnc")
            If bolCtrlUpdate Then CtrlUpdateByName($"CtlDnc")
          ElseIf s = $"TbMemo" Then
            CtrlShow($"TbMemo")
            If bolCtrlUpdate Then CtrlUpdateByName($"TbMemo")
          ElseIf s = $"CtlFiles" Then
            CtrlShow($"CtlFiles")
            If bolCtrlUpdate Then CtrlUpdateByName($"CtlFiles")
          ElseIf s = $"WebBrowser" Then
            CtrlShow($"WebBrowser")
            If bolCtrlUpdate Then CtrlUpdateByName($"WebBrowser")
          ElseIf s = $"CtlNstAsm" Then
            CtrlShow($"CtlNstAsm")
            If bolCtrlUpdate Then CtrlUpdateByName($"CtlNstAsm")
          ElseIf s = $"CtlNstOrd" Then
            CtrlShow($"CtlNstOrd")
            If bolCtrlUpdate Then CtrlUpdateByName($"CtlNstOrd")
          ElseIf s = $"CtlNstPrt" Then
            CtrlShow($"CtlNstPrt")
            If bolCtrlUpdate Then CtrlUpdateByName($"CtlNstPrt")
          ElseIf s = $"CtlNstRel" Then
            CtrlShow($"CtlNstRel")
            If bolCtrlUpdate Then CtrlUpdateByName($"CtlNstRel")
          ElseIf s.StartsWith("PluginCtl", StringComparison.CurrentCultureIgnoreCase) AndAlso _pluginCtlServices.PluginCtlInfos.ContainsKey(s) AndAlso UltraToolbarsManager1.Tools.Exists(s) Then
            CtrlShow(s)
            If bolCtrlUpdate Then CtrlUpdateByName(s)
          End If
        Next

        .EndUpdate()
      End With
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    Finally
      ' Repeated in Finally so an exception partway through cannot leave either manager suspended
      ' or toolbar events switched off.
      UltraToolbarsManager1.EndUpdate()
      UltraToolbarsManager1.EventManager.AllEventsEnabled = True
      UltraDockManager1.EndUpdate()
    End Try
  End Sub
  ''' <summary>
  ''' Loads the main grid's default layout with a dialog. Only when loading succeeds are the grid,
  ''' its columns, its dropdowns and the read-only state set up again.
  ''' </summary>
  Private Sub ResetLayoutUg()
    Try
      If ResetLayoutUg2(True) Then
        UltraGridInit2()
        UltraGridColInit()
        DataLoadUgDropDown(UltraGrid1)

        ' Only FreeEdit mode leaves the data editable; every other mode is read-only.
        If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
          DataReadOnly = False
        Else
          DataReadOnly = True
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean
    ' The layout key combines _strucUgKeyT with the data form type, so each data type keeps its
    ' own default layout under the "NcData" band.
    Return UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, clsCamman.GetUgKeyFromStruc(_strucUgKeyT, _objNcDataFormType), New List(Of String)({"NcData"}), showDlg)
  End Function
  ''' <summary>
  ''' Save counterpart of ResetLayoutUg2, using the same file, key and band list, so a later reset
  ''' reloads what is stored here.
  ''' </summary>
  Private Sub SaveLayoutUg()
    Try
      UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, clsCamman.GetUgKeyFromStruc(_strucUgKeyT, _objNcDataFormType), New List(Of String)({"NcData"}))

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Same as ResetLayoutUg, but for the detail grid inside CtlData; nothing happens until that
  ''' control exists.
  ''' </summary>
  Private Sub ResetLayoutUgDetail()
    Try
      If _CtlData Is Nothing Then Exit Sub
      If ResetLayoutUgDetail2(True) Then
        _CtlData.UltraGridInit2()
        BlToUg(_CtlData.UltraGrid1)
        UltraGridColInitCtl(_CtlData.UltraGrid1, _objDs.Tables(0))
        DataLoadUgDropDown(_CtlData.UltraGrid1)

        If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
          DataReadOnly = False
        Else
          DataReadOnly = True
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Function ResetLayoutUgDetail2(showDlg As Boolean) As Boolean
    Dim Value As Boolean = UGrid.DefaultLayoutLoad(_UgFilenameD, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, _CtlData.UltraGrid1, clsCamman.GetUgKeyFromStruc(_strucUgKeyD, _objNcDataFormType), New List(Of String)({"NcData"}), showDlg)
    ' When called without a dialog and no default layout loads, the grid falls back to
    ' UGrid.ToggleLayout with 10.
    If Not showDlg And Value = False Then UGrid.ToggleLayout(_CtlData.UltraGrid1, 10)
    Return Value
  End Function
  Private Sub SaveLayoutUgDetail()
    Try
      If _CtlData Is Nothing Then Exit Sub
      UGrid.DefaultLayoutSave(_UgFilenameD, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, _CtlData.UltraGrid1, clsCamman.GetUgKeyFromStruc(_strucUgKeyD, _objNcDataFormType), New List(Of String)({"NcData"}))
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Iterates from the end so removing a control does not shift the indices still to be visited.
  ''' </summary>
  Private Sub PanelsClear()
    Dim cnt As Integer = Controls.Count - 1
    For i As Integer = cnt To 0 Step -1
      Dim ctrl As Control = Controls(i)
      If TypeOf ctrl Is Panel AndAlso ctrl.Name.StartsWith("Panel_") Then
        Controls.Remove(ctrl)
      End If
    Next
  End Sub

#Region "DlgCamCadLog"
  ''' <summary>
  ''' Clears the owner and the field when the log dialog closes, so this form keeps no reference to
  ''' a closed dialog.
  ''' </summary>
  Private Sub _DlgCamCadLog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles _DlgCamCadLog.FormClosing
    Try
      _DlgCamCadLog.Owner = Nothing
      _DlgCamCadLog = Nothing
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Member"
#End Region

End Class
