' Toolbar commands for this form are dispatched here, and several modeless child dialogs are
' opened as single instances. Docked side panes host either the files control or plugin controls
' inside named panels. A clicked tool key is routed to a dialog, a grid action, a data reload or a
' pane. Each pane is created on first use in the bottom or right dock area, and its caption and
' icon are set from resources or plugin metadata. Hosted controls are found by name inside the
' pane's panel. On removal, each control's layout is saved before the control is taken out and
' disposed.
Imports System.Data.SqlClient
Imports EvteVik.EvteVik
Imports MelneNor
Imports BrariTro.clsDataConvert
Imports MelneNorSerializable
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports SolmeFen
Imports PluginIface
Imports GalbeVex
Imports MelneNorSettings

Partial Public Class frmNstCfg
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "Fields"

#End Region ' Fields

#Region "Form Event Handlers Tool, Menu"

    ''' <summary>
    ''' Pending edits are saved before any tool acts, so the dialogs, reloads and layout actions
    ''' work on stored data. _IsToolClick is true only while the handler runs, and Finally resets it
    ''' even after the early exit for an empty key or an exception.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            DataSave()
            _IsToolClick = True
            ' Keys are compared exactly, so case matters; only the plugin branches match by
            ' prefix.
            If e.Tool.Key = "" Then
                Exit Sub
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "TooldlgNstCfgOrdSelNew" Then
                NstCfgOrdSelNewShow()
            ElseIf e.Tool.Key = "TooldlgNstCfgOrdSel" Then
                NstCfgOrdSelShow()
            ElseIf e.Tool.Key = "TooldlgNstCfgShtSelNew" Then
                NstCfgOrdShtNewShow()
            ElseIf e.Tool.Key = "TooldlgNstCfgShtSel" Then
                NstCfgOrdShtShow()
            ElseIf e.Tool.Key = "TooldlgNstCut" Then
                NstCutShow()
            ElseIf e.Tool.Key = "ToolProgramCall" Then
                NstRun()
            ElseIf e.Tool.Key = "ToolSave" Then
                DataSave()
            ElseIf e.Tool.Key = "ToolSortOff" Then
                UltraGrid1.DisplayLayout.Bands(_BandIndex).SortedColumns.Clear()
            ElseIf e.Tool.Key = "ToolClose" Then
                Me.Close()
            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, _BandIndex)
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                ' For band 0 the grid dialog receives -1 instead of the band index; every other
                ' band passes its own index.
                If (_BandIndex = 0) Then
                    UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
                Else
                    UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, _BandIndex, clsGlobal.StU, clsGlobal.LayoutSave)
                End If

            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                ResetLayoutUg()
            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                SaveLayoutUg()
            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                DataLoad()
            ElseIf e.Tool.Key = "ToolFiles" Then
                ' The pane must exist before the control inside it can be found by name, so
                ' CtrlShow runs before CtrlUpdateByName.
                CtrlShow("CtlFiles")
                CtrlUpdateByName("CtlFiles")
            ElseIf e.Tool.Key.StartsWith("PluginCtl") Then
                CtrlShow(e.Tool.Key)
                CtrlUpdateByName(e.Tool.Key)
            ElseIf e.Tool.Key.StartsWith("PluginDll") Then
            ElseIf e.Tool.Key.StartsWith("PluginExe") Then
                PluginExeRun(e.Tool.Key)
            Else
                ' An unrecognised key is shown as text, so a tool with no branch is visible at run
                ' time.
                MsgBox(e.Tool.Key)
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            _IsToolClick = False
        End Try
    End Sub

#End Region ' Form Event Handlers Tool, Menu

#Region "dlgNstCfgNew"

    ''' <summary>
    ''' Clearing the field lets the next NstCfgOrdSelNewShow build a fresh dialog instead of
    ''' touching a closed one. Because the field is bound through Handles, assigning Nothing also
    ''' detaches this handler.
    ''' </summary>
    Private Sub _DlgNstCfgOrdSelNew_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstCfgOrdSelNew.FormClosing
        Try
            _DlgNstCfgOrdSelNew.Owner = Nothing
            _DlgNstCfgOrdSelNew = Nothing
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps at most one instance through the field: the first call creates and shows it with this
    ''' form as owner, and later calls bring the open one to the front.
    ''' </summary>
    Public Sub NstCfgOrdSelNewShow()
        Try
            If _DlgNstCfgOrdSelNew Is Nothing Then
                _DlgNstCfgOrdSelNew = New dlgNstCfgOrdSelNew
                _DlgNstCfgOrdSelNew.Owner = Me
                _DlgNstCfgOrdSelNew.Show()
            Else
                _DlgNstCfgOrdSelNew.Activate()
                _DlgNstCfgOrdSelNew.Focus()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' dlgNstCfgNew

#Region "dlgNstCfgOrdSel"

    ''' <summary>
    ''' Clearing the field lets NstCfgOrdSelShow create a new dialog after this one closes.
    ''' </summary>
    Private Sub _DlgNstCfgOrdSel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstCfgOrdSel.FormClosing
        Try
            _DlgNstCfgOrdSel.Owner = Nothing
            _DlgNstCfgOrdSel = Nothing
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same single-instance pattern as NstCfgOrdSelNewShow, backed by _DlgNstCfgOrdSel.
    ''' </summary>
    Public Sub NstCfgOrdSelShow()
        Try
            If _DlgNstCfgOrdSel Is Nothing Then
                _DlgNstCfgOrdSel = New dlgNstCfgOrdSel
                _DlgNstCfgOrdSel.Owner = Me
                _DlgNstCfgOrdSel.Show()

            Else
                _DlgNstCfgOrdSel.Activate()
                _DlgNstCfgOrdSel.Focus()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' dlgNstCfgOrdSel

#Region "dlgNstCfgOrdShtNew"

    ''' <summary>
    ''' Clearing the field lets NstCfgOrdShtNewShow create a new dialog after this one closes.
    ''' </summary>
    Private Sub _DlgNstCfgShtSelNew_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstCfgShtSelNew.FormClosing
        Try
            _DlgNstCfgShtSelNew.Owner = Nothing
            _DlgNstCfgShtSelNew = Nothing
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Opens or re-activates the single dlgNstCfgShtSelNew instance held in _DlgNstCfgShtSelNew.
    ''' </summary>
    Public Sub NstCfgOrdShtNewShow()
        Try
            If _DlgNstCfgShtSelNew Is Nothing Then
                _DlgNstCfgShtSelNew = New dlgNstCfgShtSelNew
                _DlgNstCfgShtSelNew.Owner = Me
                _DlgNstCfgShtSelNew.Show()
            Else
                _DlgNstCfgShtSelNew.Activate()
                _DlgNstCfgShtSelNew.Focus()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' dlgNstCfgOrdShtNew

#Region "dlgNstCfgOrdSht"

    ''' <summary>
    ''' Clearing the field lets NstCfgOrdShtShow create a new dialog after this one closes.
    ''' </summary>
    Private Sub _DlgNstCfgShtSel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstCfgShtSel.FormClosing
        Try
            _DlgNstCfgShtSel.Owner = Nothing
            _DlgNstCfgShtSel = Nothing
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Opens or re-activates the single dlgNstCfgShtSel instance held in _DlgNstCfgShtSel.
    ''' </summary>
    Public Sub NstCfgOrdShtShow()
        Try
            If _DlgNstCfgShtSel Is Nothing Then
                _DlgNstCfgShtSel = New dlgNstCfgShtSel
                _DlgNstCfgShtSel.Owner = Me
                _DlgNstCfgShtSel.Show()
            Else
                _DlgNstCfgShtSel.Activate()
                _DlgNstCfgShtSel.Focus()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' dlgNstCfgOrdSht

#Region "dlgNstCut"

    ''' <summary>
    ''' Clearing the field lets NstCutShow create a new dialog after this one closes.
    ''' </summary>
    Private Sub _DlgNstCut_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstCut.FormClosing
        Try
            _DlgNstCut.Owner = Nothing
            _DlgNstCut = Nothing
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Opens or re-activates the single dlgNstCut instance held in _DlgNstCut.
    ''' </summary>
    Public Sub NstCutShow()
        Try
            If _DlgNstCut Is Nothing Then
                _DlgNstCut = New dlgNstCut
                _DlgNstCut.Owner = Me
                _DlgNstCut.Show()
            Else
                _DlgNstCut.Activate()
                _DlgNstCut.Focus()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' dlgNstCut

#Region "UltraDockManager"

    ''' <summary>
    ''' Shows the dock pane keyed by name, creating it first if needed. A new pane holds an empty
    ''' Panel named "Panel_" plus the key, and CtrlGet and CtrlRemove look inside that panel.
    ''' </summary>
    Private Sub CtrlShow(ByVal name As String)
        Try

            With UltraDockManager1
                .SuspendLayout()
                ' Layout and painting are suspended during the change, and the Finally block
                ' resumes them even if an exception is shown.
                .BeginUpdate()
                'Wenn Pane exisitiert, kann sie geöffnet und aktivert werden
                If (.ControlPanes.Exists(name)) Then

                    'Pane die aktiviert werden soll
                    Dim newPane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes(name)
                    CtrlPaneLocalize(newPane)
                    newPane.Show()
                    newPane.Activate()
                Else
                    ' _BottomAreaPane exists ?
                    Dim BottomAreaPane As Infragistics.Win.UltraWinDock.DockAreaPane = Nothing
                    ' Dock areas are created only on first demand and reused afterwards by key, so
                    ' repeated calls never add a second bottom or right area.
                    If (.DockAreas.Exists("DockAreaBottom")) Then
                        BottomAreaPane = .DockAreas("DockAreaBottom")
                    Else
                        BottomAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(DockedLocation.DockedBottom, "DockAreaBottom")
                        BottomAreaPane.ChildPaneStyle = ChildPaneStyle.HorizontalSplit
                        .DockAreas.Add(BottomAreaPane)
                    End If
                    ' _RightAreaPane exists ?
                    Dim RightAreaPane As Infragistics.Win.UltraWinDock.DockAreaPane = Nothing
                    If (.DockAreas.Exists("DockAreaRight")) Then
                        RightAreaPane = .DockAreas("DockAreaRight")
                    Else
                        RightAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(DockedLocation.DockedRight, "DockAreaRight")
                        RightAreaPane.ChildPaneStyle = ChildPaneStyle.VerticalSplit
                        .DockAreas.Add(RightAreaPane)
                    End If
                    ' The "Panel_" prefix matters: CtrlRemove treats panels starting with
                    ' "Panel_PluginCtl" as plugin hosts that must be closed through the plugin
                    ' services.
                    Dim pnl As New Panel
                    With pnl
                        .Name = "Panel_" & name
                        .Parent = Me
                    End With
                    Dim newPane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes.Add(name, pnl)
                    CtrlPaneLocalize(newPane)
                    ' Only CtlFiles goes to the right area; the image view branch and every other
                    ' key end up in the bottom area.
                    If (newPane.Key.ToLower = "CtlFiles".ToLower) Then
                        RightAreaPane.Panes.Add(newPane)
                    ElseIf (newPane.Key.ToLower = "PluginCtlImageView".ToLower) Then
                        BottomAreaPane.Panes.Add(newPane)
                    Else
                        BottomAreaPane.Panes.Add(newPane)
                    End If
                End If
            End With
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
            UltraDockManager1.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the pane caption and icon from its key: CtlFiles uses resource strings, and PluginCtl
    ''' keys use the registered plugin's image and caption. Any other key keeps its text, and only
    ''' the tab text is synchronised.
    ''' </summary>
    Private Sub CtrlPaneLocalize(ByVal pane As Infragistics.Win.UltraWinDock.DockableControlPane)
        Try
            With pane
                If (.Key.ToLower = "CtlFiles".ToLower) Then
                    .MdiChildIcon = clsGlobal.Rm.GetIcon("ToolFiles")
                    .Text = clsGlobal.Rm.GetString("CtlFiles_Text", "Dateien")
                ElseIf (.Key.StartsWith("PluginCtl")) Then
                    If _pluginCtlServices.PluginCtlInfos.ContainsKey(.Key) Then
                        ' GetHicon creates an unmanaged icon handle that the Icon from FromHandle
                        ' does not own. The clone gives the pane an icon that outlives the
                        ' temporary one, and the handle is then released explicitly.
                        Dim hIcon As IntPtr = _pluginCtlServices.PluginCtlInfos.Item(.Key).Image.GetHicon()
                        Using tmpIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
                            .MdiChildIcon = CType(tmpIcon.Clone(), System.Drawing.Icon)
                        End Using
                        ' Off Windows the handle is no user32 icon and there is no DestroyIcon.
                        If Environment.OSVersion.Platform = PlatformID.Win32NT Then clsIcon.NativeMethods.DestroyIcon(hIcon)
                        .Text = _pluginCtlServices.PluginCtlInfos.Item(.Key).Caption
                    Else
                        .MdiChildIcon = Nothing
                        ' An unregistered plugin key gets a formatted message as its caption
                        ' instead of failing, so the pane still shows and names the missing
                        ' module.
                        .Text = clsGlobal.Rm.GetString("PluginCtlNotExists", "Erweiterungsmodul '{0}' existiert nicht!", .Key)
                    End If
                End If
                ' The tab label always mirrors the caption set above.
                .TextTab = .Text
            End With
        Catch ex As System.Exception
            Throw
        Finally
        End Try
    End Sub

#End Region ' UltraDockManager

#Region "Control Funktions"

    ''' <summary>
    ''' Sets a pane caption on request through IFrmData. Every " - []" in the text is removed, so
    ''' "Order 5 - []" becomes "Order 5". A key with no pane fails inside the Try and is reported in
    ''' a message box.
    ''' </summary>
    Public Sub CtrlCaption(ByVal ctrlName As String, ByVal value As String) Implements PluginIface.IFrmData.CtrlCaption
        Try
            If value.EndsWith(" - []") Then
                value = value.Replace(" - []", "")
            End If
            Dim newPane As Infragistics.Win.UltraWinDock.DockableControlPane = CType(UltraDockManager1.PaneFromKey(ctrlName), Infragistics.Win.UltraWinDock.DockableControlPane)
            newPane.Text = value
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds the control for a pane name. The key is the part before the first underscore, so
    ''' "PluginCtlImageView_2" gives "PluginCtlImageView". Returns Nothing when the key is neither
    ''' CtlFiles nor a registered plugin.
    ''' </summary>
    Private Function CtrlCreate(ByVal name As String) As Control

        Dim key As String = ""

        Try
            Dim ctrl As Control = Nothing

            ' New Controls
            If (name.IndexOf("_", StringComparison.CurrentCultureIgnoreCase) = -1) Then
                key = name
            Else
                key = name.Split("_"c)(0)
            End If

            If (key.ToLower = "CtlFiles".ToLower) Then
                ctrl = New ctlFiles
                _CtlFiles = ctrl
                With _CtlFiles
                    ' ctlFiles keeps the full name, while a plugin control is named with the bare
                    ' key; CtrlGet matches against whichever name was set.
                    .Name = name
                    .ViewMode = ctlFiles.EnumViewMode.evmTreeView
                End With
            ElseIf (key.StartsWith("PluginCtl")) Then
                If _pluginCtlServices.PluginCtlInfos.ContainsKey(key) Then
                    ctrl = _pluginCtlServices.PluginCtlGet(key).Instance.MainInterface
                    ctrl.Name = key
                    ctrl.Tag = ""
                    ' Init is resolved at run time by late binding, so the plugin's main interface
                    ' must expose a matching Init method or this throws to the caller.
                    CObj(ctrl).Init(Me.Name, ComDocsAppUserDir())
                End If
            End If
            Return ctrl
        Catch ex As System.Exception
            Throw
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Finds a hosted control by searching the named pane's panel for a child whose name matches,
    ''' ignoring case. Returns Nothing when the pane or its control is absent, and the cast expects
    ''' the pane's control to be a Panel.
    ''' </summary>
    Private Function CtrlGet(ByVal name As String) As Control
        Try
            Dim UDLC As DockableControlPanesCollection = UltraDockManager1.ControlPanes
            If (UDLC.Exists(name)) AndAlso (UDLC(name).Control IsNot Nothing) Then
                Dim newPnl As System.Windows.Forms.Panel = CType(UDLC(name).Control, System.Windows.Forms.Panel)
                For Each newCtrl As Control In newPnl.Controls
                    If (newCtrl.Name.ToLower = name.ToLower) Then
                        Return newCtrl
                    End If
                Next
            End If
            Return Nothing
        Catch ex As System.Exception
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The children are copied to an array first, because removing from the Controls collection
    ''' while enumerating it would change the collection. With zero children, the bound Count - 1 is
    ''' -1, which gives an empty array.
    ''' </summary>
    Private Sub CtrlRemove(ByVal pane As Infragistics.Win.UltraWinDock.DockableControlPane)
        Try
            If (Not pane.Control Is Nothing) Then
                Dim newPnl As System.Windows.Forms.Panel = CType(pane.Control, System.Windows.Forms.Panel)
                Dim ctrls(newPnl.Controls.Count - 1) As Control
                newPnl.Controls.CopyTo(ctrls, 0)
                If newPnl.Name.StartsWith("Panel_PluginCtl") Then
                    For Each newCtrl As Control In ctrls
                        ' The layout is saved while the control is still alive. Plugin controls
                        ' are then closed through the plugin services before being disposed.
                        CtrlLayoutSave(newCtrl)
                        newPnl.Controls.Remove(newCtrl)
                        _pluginCtlServices.PluginCtlClose(newCtrl.Name)
                        newCtrl.Dispose()
                    Next
                Else
                    For Each newCtrl As Control In ctrls
                        CtrlLayoutSave(newCtrl)
                        newPnl.Controls.Remove(newCtrl)
                        newCtrl.Dispose()
                    Next
                End If
            End If
        Catch ex As System.Exception
            Throw
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Empties every dock pane through CtrlRemove. Unlike the single-pane helper, errors here are
    ''' shown to the user instead of being rethrown.
    ''' </summary>
    Private Sub CtrlsRemove()
        Try
            Dim enumerator As DockableControlPaneEnumerator = UltraDockManager1.ControlPanes.GetEnumerator()
            While enumerator.MoveNext()
                Dim pane As DockableControlPane = enumerator.Current
                CtrlRemove(pane)
            End While
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Calls ctlFiles.LayoutSave directly and SaveLayout on plugin controls by late binding. Other
    ''' controls and Nothing are ignored.
    ''' </summary>
    Private Sub CtrlLayoutSave(ByVal ctrl As Object)
        Try
            If (Not ctrl Is Nothing) Then
                If (TypeOf ctrl Is ctlFiles) Then
                    Dim ctlStQSt As ctlFiles = CType(ctrl, ctlFiles)
                    ctlStQSt.LayoutSave()
                ElseIf ctrl.Name.StartsWith("PluginCtl") Then
                    ctrl.SaveLayout()
                End If
            End If
        Catch ex As System.Exception
            Throw
        Finally

        End Try
    End Sub

    Private Sub CtrlLayoutLoad(ByVal ctrl As Object)
        Try
            If (Not ctrl Is Nothing) Then
                ' The control fills its host panel before its saved layout is applied.
                ctrl.Dock = DockStyle.Fill
                If (TypeOf ctrl Is ctlFiles) Then
                    Dim ctlStQSt As ctlFiles = CType(ctrl, ctlFiles)
                    ctlStQSt.LayoutLoad()
                ElseIf ctrl.Name.StartsWith("PluginCtl") Then
                    ctrl.LoadLayout()
                End If
            End If
        Catch ex As System.Exception
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' A name with no hosted control returns quietly, so updating a pane whose control was never
    ''' created is harmless.
    ''' </summary>
    Private Sub CtrlUpdateByName(ByVal name As String)
        Try
            Dim ctrl As Control = Me.CtrlGet(name)
            If (ctrl Is Nothing) Then
                Exit Sub
            End If
            Me.CtrlUpdate(ctrl)
        Catch ex As System.Exception
            Throw
        Finally
        End Try
    End Sub

#End Region

End Class
