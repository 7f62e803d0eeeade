' Brings the controls docked on this form into line with the current record and its files: it
' restores saved layouts, refreshes content, and resets content, choosing handling by control type
' or name. Record data and files come from _objCamData and _objCamFiles, and _objCamFiles is
' loaded lazily through GetCamFiles on first need. For the web browser and the plugin controls,
' the control's Tag holds the full name of the file last shown, so that repeated updates move on
' from it. The private methods rethrow errors to their caller, while the public Nst and CamCadLog
' methods report errors in a message box and push captions and filenames to the files pane, the
' web browser and every plugin whose key contains "View". Option Compare Text makes = and Like
' comparisons case-insensitive in this file, but not String methods such as Contains or
' StartsWith.
Option Compare Text

Imports System.Data
Imports System.IO
Imports System.Management
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock
Imports PrilaTix
Imports QuadaVo
Imports MelneNor
Imports MelneNor.Dir
Imports MelneNor.Text

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

    ''' <summary>
    ''' Restores the saved layout or initial state of one hosted control. The first branch whose
    ''' type or name matches does its work and exits. A control that matches no branch is left as it
    ''' is, apart from the docking. ctrl is ByRef so that the caller sees any reference reassigned
    ''' below.
    ''' </summary>
    Private Sub CtrlLayoutLoad(ByRef ctrl As Object)
        Try
            'Styling For All ---------------
            Try
                ' ctrl is typed Object, so this call is late-bound. If the object has no Dock
                ' member, or ctrl is Nothing, the exception is swallowed here, which is why the
                ' Nothing check can come after it.
                ctrl.Dock = DockStyle.Fill
            Catch ex As Exception
            End Try
            ' --------------------------------
            If ctrl Is Nothing Then Exit Sub
            If TypeOf ctrl Is ctlTextBox Then
                Dim ctl = DirectCast(ctrl, ctlTextBox)
                ' Settings keys are built as "<form name>.<control name>.<setting>". For a control
                ' "T1" on a form named "F", the key is "F.T1.SplitterDistance", and 10 is used
                ' when no value is stored.
                ctl.SplitContainer1.SplitterDistance = StU(Name & "." & ctl.Name & ".SplitterDistance", 10)

                ' Without a stored DataMember the control binds to the "DataComment" member.
                Dim strDataMember As String = StU(Name & "." & ctl.Name & ".DataMember", "DataComment")
                ' BlToCtl takes a Control, so the cast copy is passed and then assigned back to
                ' the ByRef ctrl, keeping the caller's reference in step with whatever BlToCtl
                ' leaves in it.
                Dim controlArg = DirectCast(ctrl, Control)
                BlToCtl(controlArg, strDataMember)
                ctrl = controlArg

                ' Hack
                ctl.ColumnComboBoxDataSource(DsLayCols.Tables("LayCol"), strDataMember)

                ' The font is only replaced when a key is stored, so the designer font stays
                ' otherwise. The current font is passed only as the fallback value.
                If StU.ContainsKey(Name & "." & ctl.Name & ".Font") Then
                    ctl.TextBox1.Font = StU(Name & "." & ctl.Name & ".Font", ctl.TextBox1.Font)
                End If
                ctl = Nothing
                Exit Sub
            End If

            If TypeOf ctrl Is ctlData Then
                ' The grid layout file lives in the user documents directory as "<form name>_<name
                ' of _CtlData>.xml". For form "F" and _CtlData "D1" that is "F_D1.xml". The name
                ' comes from the _CtlData field, not from ctl.
                Dim strLayoutFullFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, Me._CtlData.Name))
                Dim ctl = DirectCast(ctrl, ctlData)

                If IO.File.Exists(strLayoutFullFilename) Then
                    ' A saved XML layout is applied, then the update behaviour is set after it so
                    ' that the loaded file cannot change it. OnUpdate commits row changes only
                    ' when the grid is told to update, and RetainDataAndActivation keeps the
                    ' edited values and the active row when a row update is cancelled.
                    ctl.UltraGrid1.DisplayLayout.LoadFromXml(strLayoutFullFilename)
                    ctl.UltraGrid1.UpdateMode = UpdateMode.OnUpdate
                    ctl.UltraGrid1.RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                Else
                    ' Hack: Init LayoutGripAll
                    ctl.UltraGridInit()
                    ' With no saved layout the grid is initialised and the detail layout is reset
                    ' instead.
                    ResetLayoutUgDetail2(False)
                End If

                ' Whatever the layout file said, band 0 is forced to column layout, with labels on
                ' top shown with the cell data. The label settings are only touched when the style
                ' had to be switched.
                If ctl.UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle <> RowLayoutStyle.ColumnLayout Then
                    ctl.UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout
                    ctl.UltraGrid1.DisplayLayout.Bands(0).RowLayoutLabelPosition = LabelPosition.Top
                    ctl.UltraGrid1.DisplayLayout.Bands(0).RowLayoutLabelStyle = RowLayoutLabelStyle.WithCellData
                End If

                JalleLia.UGridCam.LoadColCellApperance(ctl.UltraGrid1, DsLayCols.DicLay)

                ctl.UltraGrid1.Text = ""
                BlToUg(ctl.UltraGrid1)

                ' Column setup is driven by the first table of _objDs, so _objDs must hold at
                ' least one table at this point.
                UltraGridColInitCtl(ctl.UltraGrid1, _objDs.Tables(0))
                ' Load All DropDowns
                DataLoadUgDropDown(ctl.UltraGrid1)
                ' A non-empty FilenameGet() calls UgEmptyRow with False; an empty one calls it
                ' with True.
                If FilenameGet().Length > 0 Then
                    ctl.UgEmptyRow(False)
                Else
                    ctl.UgEmptyRow(True)
                End If

                ' With no data rows the filter row becomes active, so the grid still has an active
                ' row; otherwise the first row does.
                If ctl.UltraGrid1.Rows.Count = 0 Then
                    ctl.UltraGrid1.ActiveRow = ctl.UltraGrid1.Rows.FilterRow
                Else
                    ctl.UltraGrid1.ActiveRow = ctl.UltraGrid1.Rows(0)
                End If
                ctl.UgRegionSize()
                ' The layout path reads the DataReadOnly property, whereas CtrlUpdate applies the
                ' _dataReadOnly field.
                ctl.DataReadOnly = Me.DataReadOnly
                ctl.UGridToolTipInit()
                ctl = Nothing
                Exit Sub
            End If
            ' Row filter controls have no layout to restore.
            If TypeOf ctrl Is ctlRowFilter Then
                Exit Sub
            End If
            If TypeOf ctrl Is PrilaTix.PrilaTix Then
                ' Late-bound call, since ctrl is Object; the same holds for the QuadaVo branch
                ' below.
                ctrl.LoadLayout()
                Exit Sub
            End If
            If TypeOf ctrl Is QuadaVo.QuadaVo Then
                ctrl.LoadLayout()
                Exit Sub
            End If
            If TypeOf ctrl Is ctlFiles Then
                DirectCast(ctrl, ctlFiles).LayoutLoad()
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstAsm Then
                Dim ctl = DirectCast(ctrl, ctlNstAsm)

                ' Each Nst control is initialised before its read-only flag is applied; ctlNstRel
                ' below only gets Init.
                ctl.Init()
                ctl.DataReadOnly = Me.DataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstOrd Then
                Dim ctl = DirectCast(ctrl, ctlNstOrd)

                ctl.Init()

                ctl.DataReadOnly = Me.DataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstPrt Then
                Dim ctl = DirectCast(ctrl, ctlNstPrt)

                ctl.Init()

                ctl.DataReadOnly = Me.DataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstRel Then
                Dim ctl = DirectCast(ctrl, ctlNstRel)

                ctl.Init()
                Exit Sub
            End If
            ' Plugin controls are recognised only by the "PluginCtl" name prefix, not by type.
            ' Their layout is loaded late-bound.
            If CBool(ctrl.Name.StartsWith("PluginCtl")) Then
                ctrl.LoadLayout()
                Exit Sub
            End If
        Catch ex As Exception
            ' Throw without an argument keeps the original stack trace for the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A name that CtrlGet cannot resolve is silently ignored.
    ''' </summary>
    Private Sub CtrlUpdateByName(ctrlName As String)
        Try
            Dim ctrl = CtrlGet(ctrlName)
            If ctrl Is Nothing Then Exit Sub
            CtrlUpdate(ctrl)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes one control from the current record and files. Checks run in order and the first
    ''' match exits, so the QuadaVo and name-based PropertyGrid checks take precedence over the type
    ''' checks after them. A control named "GalsaRen" or "GalsaRenAll" that is not a PropertyGrid
    ''' makes DirectCast throw InvalidCastException, which is rethrown.
    ''' </summary>
    Private Sub CtrlUpdate(ctrl As Control)
        Try
            If TypeOf ctrl Is QuadaVo.QuadaVo Then
                Exit Sub
            End If
            If ctrl.Name.ToLower = "GalsaRen".ToLower Then
                Dim ctl = DirectCast(ctrl, PropertyGrid)

                Exit Sub
            End If
            If ctrl.Name.ToLower = "GalsaRenAll".ToLower Then
                Dim ctl = DirectCast(ctrl, PropertyGrid)

                ' The "GalsaRenAll" grid always inspects the form's UltraGrid1. "GalsaRen" is left
                ' unchanged on update.
                ctl.SelectedObject = UltraGrid1
                Exit Sub
            End If
            If TypeOf ctrl Is ctlRowFilter Then
                Dim ctl = DirectCast(ctrl, ctlRowFilter)

                Exit Sub
            End If
            If TypeOf ctrl Is PrilaTix.PrilaTix Then
                Dim ctl = DirectCast(ctrl, PrilaTix.PrilaTix)

                Exit Sub
            End If
            If TypeOf ctrl Is ctlFiles Then
                ' Files are only loaded when a record exists and they were not loaded yet, so
                ' later updates reuse _objCamFiles.
                If _objCamData IsNot Nothing And _objCamFiles Is Nothing Then
                    ' Camfiles Lazy loading
                    GetCamFiles()
                End If
                If IsNothing(_objCamFiles) Then
                    ' The caption gets a " - [<files name>]" suffix only when files are loaded,
                    ' for example "Dateien - [P1]".
                    CtrlCaption(ctrl.Name, Rm.GetString("CtlFiles_Text", "Dateien"))
                Else
                    CtrlCaption(ctrl.Name, Rm.GetString("CtlFiles_Text", "Dateien") & String.Format(" - [{0}]", _objCamFiles.Filename))
                End If

                Dim ctl = DirectCast(ctrl, ctlFiles)
                ' Assigned even when _objCamFiles is Nothing, which empties the files pane.
                ctl.CamFiles = _objCamFiles
                ctl.SetFilenamePrefix(_objCamData)

                Exit Sub
            End If
            If TypeOf ctrl Is WebBrowser Then
                Dim strFullFilename As String = ""
                If _objCamData IsNot Nothing And _objCamFiles Is Nothing Then
                    ' CamFiles Lazy loading
                    GetCamFiles()
                End If

                ' The browser is cleared on every update, so it stays empty when no file is found
                ' below.
                clsWebBrowser.WebBrowserClear(DirectCast(ctrl, WebBrowser))
                With DirectCast(ctrl, WebBrowser)
                    If Not IsNothing(_objCamFiles) Then
                        ' hack
                        Dim strWebBroserExts As String = CStr(StA("WebBrowserExts", Nothing))
                        Dim dicCamFilesWebBrowser = _objCamFiles.GetdicFileLikeSort(strWebBroserExts, False)
                        If dicCamFilesWebBrowser.Count > 0 Then
                            ' Tag must not be Nothing, because ToString is called on it. With an
                            ' empty Tag, or a Tag that is not a key of the dictionary, the first
                            ' entry is shown. Otherwise GetDicNextKey supplies the file that
                            ' follows the stored key, so each update can move on to another file.
                            If .Tag.ToString.Length = 0 OrElse Not dicCamFilesWebBrowser.ContainsKey(.Tag) Then
                                strFullFilename = dicCamFilesWebBrowser.First.Value.FullName
                            Else
                                strFullFilename = JalleLia.CamFiles.GetDicNextKey(dicCamFilesWebBrowser, .Tag)
                            End If

                            ' The browser opens the path returned by GetWebBrowserFile for the
                            ' chosen file, using the form's copy timeout.
                            .Navigate(MelneNor.MyWebBrowser.GetWebBrowserFile(strFullFilename, _WebBrowserFileCopyTimeout, False))
                            ' Remembering the file shown is what lets the next update step on from
                            ' it.
                            .Tag = strFullFilename
                        Else
                            ' An empty Tag makes the next update start again at the first matching
                            ' file.
                            .Tag = ""
                        End If
                    Else
                        .Tag = ""
                    End If
                End With
                ' The caption is set on every path. With no file it reads "WebBrowser - []".
                CtrlCaption(ctrl.Name, Rm.GetString("WebBrowser_Text", "WebBrowser") & String.Format(" - [{0}]", strFullFilename))

                Exit Sub
            End If

            If TypeOf ctrl Is ctlData Then
                Dim ctl = DirectCast(ctrl, ctlData)
                ' Any open cell edit is ended before the read-only flag is applied.
                ctl.DataExitEditMode()

                ctl.DataReadOnly = _dataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlTextBox Then
                Dim ctl = DirectCast(ctrl, ctlTextBox)
                ctl.DataExitEditMode()

                ctl.DataReadOnly = _dataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlDnc Then
                ' The caption shows the files name when files are loaded. DataLoad is only called
                ' when there are files; without them the DNC control keeps its content.
                If IsNothing(_objCamFiles) Then
                    CtrlCaption(ctrl.Name, Rm.GetString("CtlDnc_Text", "DNC"))
                Else
                    CtrlCaption(ctrl.Name, Rm.GetString("CtlDnc_Text", "DNC") & String.Format(" - [{0}]", _objCamFiles.Filename))
                End If

                If Not IsNothing(_objCamFiles) Then

                    Dim ctl = DirectCast(ctrl, ctlDnc)
                    ctl.DataLoad()
                End If
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstAsm Then
                Dim ctl = DirectCast(ctrl, ctlNstAsm)
                ' Nst controls end editing, reload their data, then take the form's read-only
                ' flag. ctlNstRel only reloads.
                ctl.DataExitEditMode()

                ctl.DataLoad()
                ctl.DataReadOnly = _dataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstOrd Then
                Dim ctl = DirectCast(ctrl, ctlNstOrd)
                ctl.DataExitEditMode()

                ctl.DataLoad()
                ctl.DataReadOnly = _dataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstPrt Then
                Dim ctl = DirectCast(ctrl, ctlNstPrt)
                ctl.DataExitEditMode()

                ctl.DataLoad()
                ctl.DataReadOnly = _dataReadOnly
                Exit Sub
            End If
            If TypeOf ctrl Is ctlNstRel Then
                Dim ctl = DirectCast(ctrl, ctlNstRel)

                ctl.DataLoad()
                Exit Sub
            End If


            ' Plugins
            If ctrl.Name.StartsWith("PluginCtl") Then
                ' Plugin controls pick their file the same way as the web browser, using the
                ' extension list registered for this control name, and hand the filename to the
                ' plugin instance instead of navigating. Each path without a file, whether no
                ' record, no files or no match, clears Tag.
                Dim strFullFilename As String = ""
                If _objCamData IsNot Nothing Then
                    If _objCamFiles Is Nothing Then
                        ' Camfiles Lazy loading
                        GetCamFiles()
                    End If
                    If Not IsNothing(_objCamFiles) Then
                        ' hack
                        Dim strExtensions = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Extensions
                        Dim dicCamFiles = _objCamFiles.GetdicFileLikeSort(strExtensions, False)
                        If dicCamFiles.Count > 0 Then
                            ' Same Tag rule as the browser: empty or unknown starts at the first
                            ' entry, otherwise GetDicNextKey chooses the file.
                            If ctrl.Tag.ToString.Length = 0 OrElse Not dicCamFiles.ContainsKey(ctrl.Tag) Then
                                strFullFilename = dicCamFiles.First.Value.FullName
                            Else
                                strFullFilename = JalleLia.CamFiles.GetDicNextKey(dicCamFiles, ctrl.Tag)
                            End If

                            ctrl.Tag = strFullFilename
                        Else
                            ctrl.Tag = ""
                        End If
                    Else
                        ctrl.Tag = ""
                    End If
                Else
                    ctrl.Tag = ""
                End If

                ' The registered caption wins; an empty one falls back to the plugin instance's
                ' own caption.
                Dim pi = _pluginCtlServices.PluginCtlGet(ctrl.Name)
                Dim strCaption = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Caption
                If strCaption.Length = 0 Then strCaption = pi.Instance.Caption

                CtrlCaption(ctrl.Name, strCaption & String.Format(" - [{0}]", strFullFilename))
                ' For LicenseFirmCodeType 3 and Country "DE" the parameter string is
                ' "/firmcodetype 3 /country DE". Unlike the Nst and CamCad updates, no "/open" is
                ' appended here.
                pi.Instance.Parameter = "/firmcodetype " & CStr(LicenseFirmCodeType) & _
                    " /country " & clsGlobal.Country

                pi.Instance.Filename = strFullFilename
                pi = Nothing
                Exit Sub
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Resets every hosted control across all dock panes, for example when no record is loaded.
    ''' Each pane's Control must be a Panel, otherwise DirectCast throws. Grid, text box, row
    ''' filter, QuadaVo and PrilaTix controls keep their content.
    ''' </summary>
    Private Sub CtrlsClear()
        Try
            Dim cps As DockableControlPaneEnumerator = UltraDockManager1.ControlPanes.GetEnumerator()
            While cps.MoveNext()
                Dim cp = cps.Current
                Dim pnl = DirectCast(cp.Control, Panel)
                For Each ctrl As Control In pnl.Controls
                    If TypeOf ctrl Is QuadaVo.QuadaVo Then
                        Continue For
                    End If
                    If ctrl.Name.ToLower = "GalsaRen".ToLower Then
                        Dim ctl = DirectCast(ctrl, PropertyGrid)
                        ' Unlike CtrlUpdate, which leaves "GalsaRen" alone, clearing detaches both
                        ' property grids.
                        ctl.SelectedObject = Nothing
                        Continue For
                    End If
                    If ctrl.Name.ToLower = "GalsaRenAll".ToLower Then
                        Dim ctl = DirectCast(ctrl, PropertyGrid)

                        ctl.SelectedObject = Nothing
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlRowFilter Then
                        Dim ctl = DirectCast(ctrl, ctlRowFilter)

                        Continue For
                    End If
                    If TypeOf ctrl Is PrilaTix.PrilaTix Then
                        Dim ctl = DirectCast(ctrl, PrilaTix.PrilaTix)

                        Continue For
                    End If
                    If TypeOf ctrl Is ctlFiles Then
                        CtrlCaption(ctrl.Name, Rm.GetString("CtlFiles_Text", "Dateien"))
                        DirectCast(ctrl, ctlFiles).CamFiles = Nothing
                        Continue For
                    End If
                    If TypeOf ctrl Is WebBrowser Then
                        ' Same caption form as an update without a file, "WebBrowser - []", and
                        ' the browser is sent to a blank page.
                        CtrlCaption(ctrl.Name, Rm.GetString("WebBrowser_Text", "WebBrowser") & String.Format(" - [{0}]", ""))
                        DirectCast(ctrl, WebBrowser).Navigate("about:blank")
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlData Then
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlTextBox Then
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlDnc Then
                        Dim ctl = DirectCast(ctrl, ctlDnc)
                        ctl.Clear()
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlNstAsm Then
                        Dim ctl = DirectCast(ctrl, ctlNstAsm)
                        ctl.Clear()
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlNstOrd Then
                        Dim ctl = DirectCast(ctrl, ctlNstOrd)
                        ctl.Clear()
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlNstPrt Then
                        Dim ctl = DirectCast(ctrl, ctlNstPrt)
                        ctl.Clear()
                        Continue For
                    End If
                    If TypeOf ctrl Is ctlNstRel Then
                        Dim ctl = DirectCast(ctrl, ctlNstRel)

                        ctl.Clear()
                        Continue For
                    End If
                    If CBool(ctrl.Name.StartsWith("PluginCtl")) Then
                        ' The plugin gets an empty filename and the base parameters, and its Text
                        ' is reset to the instance caption. Its Tag is not cleared here, so the
                        ' next CtrlUpdate can still step on from the last file.
                        Dim strFullFilename As String = ""
                        Dim pi = _pluginCtlServices.PluginCtlGet(ctrl.Name)
                        Dim strCaption = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Caption
                        If strCaption.Length = 0 Then strCaption = pi.Instance.Caption

                        CtrlCaption(ctrl.Name, strCaption & String.Format(" - [{0}]", strFullFilename))
                        pi.Instance.Parameter = "/firmcodetype " & CStr(LicenseFirmCodeType) & _
                            " /country " & clsGlobal.Country
                        pi.Instance.Filename = strFullFilename
                        ctrl.Text = pi.Instance.Caption
                        pi = Nothing
                        Continue For
                    End If
                Next
            End While
        Catch ex As Exception
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Shows the given files in the files pane, the web browser and every "View" plugin, with each
    ''' caption prefixed by strText and "/". For strText "N" and a files name "P1" the files pane
    ''' reads "N/Dateien - [P1]". The form's own _objCamData and _objCamFiles are neither read nor
    ''' changed. Errors go to a message box instead of propagating.
    ''' </summary>
    Public Sub NstCtrlsUpdate(strText As String, ByRef objCamData As JalleLia.CamData, ByRef objCamFiles As JalleLia.CamFiles)
        Try
            If _CtlFiles IsNot Nothing Then
                With _CtlFiles
                    .CamFiles = objCamFiles
                    ' The prefix is set from objCamData even when objCamFiles is Nothing.
                    .SetFilenamePrefix(objCamData)
                End With
                If IsNothing(objCamFiles) Then
                    CtrlCaption(_CtlFiles.Name, strText & "/" & Rm.GetString("CtlFiles_Text", "Dateien"))
                Else
                    CtrlCaption(_CtlFiles.Name, strText & "/" & Rm.GetString("CtlFiles_Text", "Dateien") & String.Format(" - [{0}]", objCamFiles.Filename))
                End If
            End If
            If _WebBrowser IsNot Nothing Then
                If IsNothing(objCamFiles) Then
                    CtrlCaption(_WebBrowser.Name, strText & "/" & Rm.GetString("WebBrowser_Text", "WebBrowser") & String.Format(" - [{0}]", ""))
                Else
                    CtrlCaption(_WebBrowser.Name, strText & "/" & Rm.GetString("WebBrowser_Text", "WebBrowser") & String.Format(" - [{0}]", objCamFiles.Filename))
                End If
                clsWebBrowser.WebBrowserClear(_WebBrowser)
                With _WebBrowser
                    ' Hack
                    Dim strWebBroserExts As String = CStr(StA("WebBrowserExts", Nothing))
                    If Not IsNothing(objCamFiles) Then
                        ' Unlike CtrlUpdate, the browser always shows the first match and ignores
                        ' Tag, so there is no stepping through files here.
                        Dim dicCamFilesWebBrowser = objCamFiles.GetdicFileLikeSort(strWebBroserExts, True)
                        If dicCamFilesWebBrowser.Count > 0 Then
                            .Navigate(MelneNor.MyWebBrowser.GetWebBrowserFile(dicCamFilesWebBrowser.First.Value.FullName, _WebBrowserFileCopyTimeout, False))
                        End If
                    End If
                End With
            End If

            ' Plugins
            For Each kvp In _pluginCtlServices.PluginCtls
                ' String.Contains is ordinal and not affected by Option Compare Text, so only keys
                ' containing "View" with that exact casing are served.
                If kvp.Key.Contains("View") = False Then
                    Continue For
                End If

                Dim strFullFilename As String = ""
                ' The extensions here come from the plugin instance's Extentions property, not
                ' from the registered PluginCtlInfos entry that CtrlUpdate uses.
                Dim strHack = kvp.Value.Instance.Extentions
                If Not IsNothing(objCamFiles) Then
                    Dim dicCamFiles = objCamFiles.GetdicFileLikeSort(strHack, True)
                    If dicCamFiles.Count > 0 Then
                        strFullFilename = dicCamFiles.First.Value.FullName
                    End If
                End If

                With kvp.Value
                    CtrlCaption(.Instance.Name, strText & "/" & kvp.Value.Instance.Caption & String.Format(" - [{0}]", strFullFilename))
                    ' " /open" is appended only on this update path and in CamCadLogCtrlsUpdate;
                    ' the clear paths leave it out.
                    .Instance.Parameter = "/firmcodetype " & CStr(LicenseFirmCodeType) & _
                            " /country " & clsGlobal.Country & _
                            " /open"
                    .Instance.Filename = strFullFilename
                End With
            Next

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try


    End Sub

    ''' <summary>
    ''' Undoes NstCtrlsUpdate: the files pane and browser captions lose their bracket suffix, and
    ''' each "View" plugin gets an empty filename, "[]" in its caption and parameters without "
    ''' /open".
    ''' </summary>
    Public Sub NstCtrlsClear(strText As String)
        Try
            If _CtlFiles IsNot Nothing Then
                CtrlCaption(_CtlFiles.Name, strText & "/" & Rm.GetString("CtlFiles_Text", "Dateien"))
                _CtlFiles.CamFiles = Nothing
            End If
            If _WebBrowser IsNot Nothing Then
                CtrlCaption(_WebBrowser.Name, strText & "/" & Rm.GetString("WebBrowser_Text", "WebBrowser"))
                _WebBrowser.Navigate("about:blank")
            End If

            For Each kvp In _pluginCtlServices.PluginCtls
                If kvp.Key.Contains("View") = False Then
                    Continue For
                End If

                With kvp.Value
                    CtrlCaption(.Instance.Name, strText & "/" & kvp.Value.Instance.Caption & String.Format(" - [{0}]", ""))
                    .Instance.Parameter = "/firmcodetype " & CStr(LicenseFirmCodeType) & _
                            " /country " & clsGlobal.Country
                    .Instance.Filename = ""
                End With
            Next

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try

    End Sub


    ''' <summary>
    ''' Sends one log file to each "View" plugin whose registered extension pattern accepts the
    ''' file's extension. Plugins that do not match keep whatever they showed before.
    ''' </summary>
    Public Sub CamCadLogCtrlsUpdate(strText As String, strFullFilename As String)
        Try


            ' Nst-Camcad-Logs (Plugins)
            For Each kvp In _pluginCtlServices.PluginCtls
                If kvp.Key.Contains("View") = False Then
                    Continue For
                End If
                ' GetExtension keeps the dot, so "C:\L\a.log" gives ".log". The value is the same
                ' on every pass.
                Dim strExt = Path.GetExtension(strFullFilename)
                ' CamCad
                Dim strHack = pluginCtlServices.PluginCtlInfos(kvp.Key).Extensions

                ' The test is delegated to StrLikeVal against the plugin's registered extension
                ' list.
                If Not StrLikeVal(strExt, strHack) Then Continue For

                With kvp.Value
                    CtrlCaption(.Instance.Name, strText & "/" & kvp.Value.Instance.Caption & String.Format(" - [{0}]", strFullFilename))
                    .Instance.Parameter = "/firmcodetype " & CStr(LicenseFirmCodeType) & _
                            " /country " & clsGlobal.Country & _
                            " /open"
                    .Instance.Filename = strFullFilename
                End With
            Next

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try


    End Sub
    ''' <summary>
    ''' Resets every "View" plugin regardless of extension, giving each an empty filename and "[]"
    ''' in its caption.
    ''' </summary>
    Public Sub CamCadLogCtrlsClear(strText As String)
        Try
            ' Nst-Camcad-Logs (Plugins)
            For Each kvp In _pluginCtlServices.PluginCtls
                If kvp.Key.Contains("View") = False Then
                    Continue For
                End If

                With kvp.Value
                    CtrlCaption(.Instance.Name, strText & "/" & kvp.Value.Instance.Caption & String.Format(" - [{0}]", ""))
                    .Instance.Parameter = "/firmcodetype " & CStr(LicenseFirmCodeType) & _
                            " /country " & clsGlobal.Country
                    .Instance.Filename = ""
                End With
            Next

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Before a pane closes or hides, each PrilaTix control in it has its row filter cleared, and
    ''' the form's filter-removal handler is run with an empty string and the clear result, as if
    ''' the filter had been removed on that control. e.Cancel is never set, so the close or hide
    ''' goes ahead.
    ''' </summary>
    Private Sub UltraDockManager1_BeforePaneButtonClick(sender As Object,
                                                        e As Infragistics.Win.UltraWinDock.CancelablePaneButtonEventArgs) _
                                Handles UltraDockManager1.BeforePaneButtonClick
        Try
            If e.Button = Infragistics.Win.UltraWinDock.PaneButton.Close Or
                e.Button = Infragistics.Win.UltraWinDock.PaneButton.Hide Then
                ' The pane must be a DockableControlPane whose Control is a Panel, otherwise
                ' DirectCast throws and the error is shown in the message box.
                Dim pnl = DirectCast(DirectCast(e.Pane, Infragistics.Win.UltraWinDock.DockableControlPane).Control, Panel)
                For Each ctrl As Control In pnl.Controls
                    If TypeOf ctrl Is PrilaTix.PrilaTix Then
                        Dim blRowFilterClear = DirectCast(ctrl, PrilaTix.PrilaTix).RowFilterClear()
                        _PrilaTix_FilterRemove(ctrl, New FilterRemoveEventArgs(String.Empty, blRowFilterClear))
                    End If
                Next
            End If


        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try


    End Sub

End Class
