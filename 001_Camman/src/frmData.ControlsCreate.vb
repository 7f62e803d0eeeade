' Creates, captions, finds and tears down the controls hosted in the form's dockable panes.
' CtrlCreate turns a name into a new control, keeps it in a matching form field and initializes
' it. CtrlPaneLocalize gives a pane its icon and caption by key, and CtrlGet finds a pane's
' control inside its Panel. CtrlsRemove runs CtrlRemove on every pane. CtrlRemove saves each
' control's layout through CtrlLayoutSave before removing and disposing it, and CtrlLayoutSave
' also clears the field CtrlCreate set, so these fields track which controls are loaded. With
' Option Compare Text the string = comparisons ignore case, while StartsWith stays case-sensitive.
Option Compare Text

Imports MelneNor
Imports JalleLia
Imports EvteVik.EvteVik
Imports Infragistics.Win.UltraWinGrid
Imports PluginIface

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements IFrmData

#Region "DsRowFilter"
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Picks icon and caption from the pane key, compared without regard to case. A key that
    ''' matches no branch and does not start with "PluginCtl" keeps its current icon and Text.
    ''' </summary>
    Private Sub CtrlPaneLocalize(pane As Infragistics.Win.UltraWinDock.DockableControlPane)

        Try
            With pane
                If (.Key.ToLower = "QuadaVo".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolFindReplace")
                    .Text = Rm.GetString("QuadaVo_Text", "Suchen und Ersetzen")

                ElseIf (.Key.ToLower = "CtlRowFilter".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolRowFilter")
                    .Text = Rm.GetString("CtlRowFilter_Text", "RowFilter")

                ElseIf (.Key.ToLower = "PrilaTix".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolFilter")
                    .Text = Rm.GetString("PrilaTix_Text", "Filter")

                ElseIf (.Key.ToLower = "CtlFiles".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolFiles")
                    .Text = Rm.GetString("CtlFiles_Text", "Dateien")

                ElseIf (.Key.ToLower = "WebBrowser".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolWebBrowser")
                    .Text = Rm.GetString("WebBrowser_Text", "WebBrowser")

                ElseIf (.Key.ToLower = "CtlData".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolDetailView")
                    .Text = Rm.GetString("CtlData_Text", "Detail")

                ElseIf (.Key.ToLower = "TbMemo".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolMemoView")
                    .Text = Rm.GetString("TbMemo_Text", "Memo")

                ElseIf (.Key.ToLower = "CtlDnc".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolDnc")
                    .Text = Rm.GetString("CtlDnc_Text", "DNC")

                ElseIf (.Key.ToLower = "CtlNstAsm".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolNstAsm")
                    .Text = Rm.GetString("CtlNstAsm_Text", "Zusammenbauteile")

                ElseIf (.Key.ToLower = "CtlNstOrd".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolNstOrd")
                    .Text = Rm.GetString("CtlNstOrd_Text", "Auftragsteile")

                ElseIf (.Key.ToLower = "CtlNstPrt".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolNstPrt")
                    .Text = Rm.GetString("CtlNstPrt_Text", "Zusammenbauten zum Teil")

                ElseIf (.Key.ToLower = "CtlNstRel".ToLower) Then
                    .MdiChildIcon = Rm.GetIcon("ToolNstRel")
                    .Text = Rm.GetString("CtlNstRel_Text", "Beziehungen")

                ElseIf (.Key.StartsWith("PluginCtl")) Then
                    ' A plugin pane is only captioned from its registration when its full key is
                    ' in PluginCtlInfos. Otherwise it gets no icon and a "does not exist" caption
                    ' formatted with the key.
                    If (_pluginCtlServices.PluginCtlInfos.ContainsKey(.Key)) Then
                        Dim hIcon As IntPtr = _pluginCtlServices.
                                             PluginCtlInfos.Item(.Key).Image.GetHicon
                        ' Icon.FromHandle does not own the handle, so the pane gets a clone that
                        ' stays valid after the handle is destroyed on the next line.
                        .MdiChildIcon = CType(System.Drawing.Icon.FromHandle(hIcon).Clone, System.Drawing.Icon)
                        ' Off Windows the handle is no user32 icon and there is no DestroyIcon.
                        If Environment.OSVersion.Platform = PlatformID.Win32NT Then clsIcon.NativeMethods.DestroyIcon(hIcon)
                        .Text = _pluginCtlServices.PluginCtlInfos.Item(.Key).Caption

                    Else
                        .MdiChildIcon = Nothing
                        .Text = Rm.GetString("PluginCtlNotExists",
                                             "Erweiterungsmodul '{0}' existiert nicht!", .Key)
                    End If
                End If

                ' Runs for every key, matched or not, so the tab always shows the same caption as
                ' the pane.
                .TextTab = .Text
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "IFrmData"

    ''' <summary>
    ''' Sets a pane caption from outside the form. A caption ending in " - []" loses that suffix, so
    ''' "Detail - []" becomes "Detail". Replace drops every occurrence, not only the trailing one.
    ''' Errors, including a Nothing value, are shown in a message box and not passed to the caller.
    ''' </summary>
    Public Sub CtrlCaption(ctrlName As String, value As String) Implements IFrmData.CtrlCaption

        Try
            If (value.EndsWith(" - []")) Then
                value = value.Replace(" - []", "")
            End If
            CType(UltraDockManager1.PaneFromKey(ctrlName), Infragistics.Win.UltraWinDock.DockableControlPane).Text = value
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Ctrl..."
    ''' <summary>
    ''' The part before the first underscore selects the control type, so "CtlData_2" builds a
    ''' ctlData named "CtlData_2". Returns Nothing when no branch matches. That happens for unknown
    ''' prefixes, for the four Nst controls while clsNst.GetNstMode is false, and for plugin
    ''' prefixes that are not registered.
    ''' </summary>
    Private Function CtrlCreate(name As String) As System.Windows.Forms.Control
        Dim strPre As String, ctrl As System.Windows.Forms.Control

        Try
            strPre = ""
            If (name.IndexOf("_", StringComparison.CurrentCultureIgnoreCase) = -1) Then
                strPre = name
            Else
                strPre = name.Split("_"c)(0)
            End If

            ctrl = Nothing

            If (strPre.ToLower = "QuadaVo".ToLower) Then
                ctrl = New QuadaVo.QuadaVo
                ' Each branch stores the new instance in its field. A second control of the same
                ' type replaces the reference, and CtrlLayoutSave sets it back to Nothing.
                _QuadaVo = ctrl  ' zur Entladeprüfung
                With _QuadaVo
                    .Name = name
                    .Init(Me.Name, ComDocsAppDir, ComDocsAppUserDir, UltraGrid1, LayoutSave)
                End With

            ElseIf (strPre.ToLower = "GalsaRen".ToLower) Then
                ctrl = New PropertyGrid
                _GalsaRen = ctrl   ' zur Entladeprüfung
                With _GalsaRen
                    .Name = name
                End With

            ElseIf (strPre.ToLower = "GalsaRenAll".ToLower) Then
                ctrl = New PropertyGrid
                _GalsaRenAll = ctrl   ' zur Entladeprüfung
                With _GalsaRenAll
                    .Name = name
                End With

            ElseIf (strPre.ToLower = "CtlRowFilter".ToLower) Then
                ctrl = New ctlRowFilter
                _CtlRowFilter = ctrl  ' zur Entladeprüfung
                With _CtlRowFilter
                    .Name = name
                    .DsRowFilter = _DsRowFilter
                End With

            ElseIf (strPre.ToLower = "PrilaTix".ToLower) Then
                ctrl = New PrilaTix.PrilaTix
                _PrilaTix = ctrl   ' zur Entladeprüfung
                With _PrilaTix
                    .Name = name
                    .Init(Me.Name, ComDocsAppDir, ComDocsAppUserDir, UltraGrid1,
                          CInt(FontSize), LayoutSave)
                End With

            ElseIf (strPre.ToLower = "CtlFiles".ToLower) Then
                ctrl = New ctlFiles
                _CtlFiles = ctrl    ' zur Entladeprüfung
                With _CtlFiles
                    .Name = name
                    .ViewMode = ctlFiles.EnumViewMode.evmTreeView
                End With

            ElseIf (strPre.ToLower = "WebBrowser".ToLower) Then
                ctrl = New WebBrowser
                _WebBrowser = ctrl    ' zur Entladeprüfung
                With _WebBrowser
                    .Name = name
                    .Tag = ""
                End With

            ElseIf (strPre.ToLower = "CtlData".ToLower) Then    ' ctlData
                ctrl = New ctlData
                _CtlData = ctrl    ' zur Entladeprüfung
                With _CtlData
                    .Name = name
                    UGridCam.LoadColCellApperance(.UltraGrid1, clsGlobal.DsLayCols.DicLay)
                    BlToUg(.UltraGrid1)
                End With
                ' Spalten je nach Regel einfärben
                _CtlData.UltraGrid1.DrawFilter = _UGridUIElementDrawFilter

            ElseIf (strPre.ToLower = "TbMemo".ToLower) Then
                ctrl = New ctlTextBox
                _TbMemo = ctrl    ' zur Entladeprüfung
                With _TbMemo
                    .Name = name
                End With

            ElseIf (strPre.ToLower = "CtlDnc".ToLower) Then    ' ctlDnc
                ctrl = New ctlDnc(Me)
                _CtlDnc = ctrl    ' zur Entladeprüfung
                With _CtlDnc
                    .Name = name
                End With

            ElseIf (strPre.ToLower = "CtlNstAsm".ToLower) AndAlso clsNst.GetNstMode Then
                ctrl = New ctlNstAsm
                _CtlNstAsm = ctrl    ' zur Entladeprüfung
                With _CtlNstAsm
                    .Name = name
                End With

            ElseIf (strPre.ToLower = "CtlNstOrd".ToLower) AndAlso clsNst.GetNstMode Then
                ctrl = New ctlNstOrd
                _CtlNstOrd = ctrl    ' zur Entladeprüfung
                With _CtlNstOrd
                    .Name = name
                End With

            ElseIf (strPre.ToLower = "CtlNstPrt".ToLower) AndAlso clsNst.GetNstMode Then
                ctrl = New ctlNstPrt
                _CtlNstPrt = ctrl    ' zur Entladeprüfung
                With _CtlNstPrt
                    .Name = name
                End With

            ElseIf (strPre.ToLower = "CtlNstRel".ToLower) AndAlso clsNst.GetNstMode Then
                ctrl = New ctlNstRel
                _CtlNstRel = ctrl    ' zur Entladeprüfung
                With _CtlNstRel
                    .Name = name
                End With

            ElseIf (strPre.StartsWith("PluginCtl")) AndAlso
                   (_pluginCtlServices.PluginCtlInfos.ContainsKey(strPre)) Then
                ' The plugin's control is named by the prefix alone, so any suffix after the
                ' underscore is dropped. CtrlRemove later passes that name to PluginCtlClose. Init
                ' is called late-bound, so a plugin control without a matching Init fails at run
                ' time, and the exception is rethrown.
                ctrl = _pluginCtlServices.PluginCtlGet(strPre).Instance.MainInterface
                ctrl.Name = strPre
                ctrl.Tag = ""
                CObj(ctrl).Init(Me.Name, ComDocsAppUserDir)
            End If

            Return ctrl

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the child of the pane's Panel whose Name equals the pane key, ignoring case, or
    ''' Nothing. This only finds controls whose Name matches their pane key. CtrlCreate gives
    ''' non-plugin controls the full name and plugin controls only the prefix. A pane control that
    ''' is not a Panel raises an InvalidCastException, which is rethrown.
    ''' </summary>
    Private Function CtrlGet(name As String) As Control
        Dim pnl As Panel, colPane As Infragistics.Win.UltraWinDock.DockableControlPanesCollection

        Try
            colPane = UltraDockManager1.ControlPanes
            If (colPane.Exists(name)) AndAlso (Not colPane(name).Control Is Nothing) Then
                pnl = CType(colPane(name).Control, Panel)
                For Each ctrl As Control In pnl.Controls
                    If (ctrl.Name.ToLower = name.ToLower) Then
                        Return ctrl
                    End If
                Next
            End If
            colPane = Nothing

            Return Nothing

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub CtrlRemove(pane As Infragistics.Win.UltraWinDock.DockableControlPane)
        Dim pnl As Panel

        Try
            If (pane.Control Is Nothing) Then Exit Sub

            ' Plugin panels are told apart by their Panel name prefix, so only those also get
            ' PluginCtlClose.
            pnl = CType(pane.Control, Panel)
            If (pnl.Name.StartsWith("Panel_PluginCtl")) Then
                ' The children are copied into an ArrayList first, because removing from
                ' pnl.Controls while enumerating it would break the loop. Layout is saved before
                ' Remove and Dispose, since saving reads the live control.
                For Each ctrl As Control In New System.Collections.ArrayList(pnl.Controls)
                    CtrlLayoutSave(ctrl)
                    pnl.Controls.Remove(ctrl)
                    _pluginCtlServices.PluginCtlClose(ctrl.Name)
                    ctrl.Dispose()
                Next
            Else
                For Each ctrl As Control In New System.Collections.ArrayList(pnl.Controls)
                    CtrlLayoutSave(ctrl)
                    pnl.Controls.Remove(ctrl)
                    ctrl.Dispose()
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stops at the first pane whose removal throws and reports it in a message box, so later panes
    ''' keep their controls.
    ''' </summary>
    Private Sub CtrlsRemove()
        Try
            For Each pane As Infragistics.Win.UltraWinDock.DockableControlPane In UltraDockManager1.ControlPanes
                CtrlRemove(pane)
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Saves per-type state and clears the field CtrlCreate set for that type. The parameter is
    ''' Object, so SaveLayout and LayoutSave are bound at run time, and a control lacking the method
    ''' throws, which is rethrown. Types that match no branch are left untouched.
    ''' </summary>
    Private Sub CtrlLayoutSave(ByRef ctrl As Object)
        Dim strFileName As String

        Try
            strFileName = ""

            If (ctrl Is Nothing) Then Exit Sub

            If (TypeOf ctrl Is ctlTextBox) Then
                With CType(ctrl, ctlTextBox)
                    ' Settings keys have the form form.control.setting, for example
                    ' "frmData.TbMemo.SplitterDistance". DataMember is only written when
                    ' non-empty, so an empty one leaves the stored value unchanged.
                    StU.Item(Me.Name & "." & .Name & ".SplitterDistance") = .SplitContainer1.SplitterDistance
                    If (.DataMember.Length > 0) Then
                        StU.Item(Me.Name & "." & .Name & ".DataMember") = .DataMember
                    End If
                    StU.Item(Me.Name & "." & .Name & ".Font") = .TextBox1.Font
                End With
                _TbMemo = Nothing

            ElseIf (TypeOf ctrl Is ctlData) Then
                ' The grid layout file is written only when LayoutSave is on, but the field is
                ' cleared either way.
                If (LayoutSave) Then
                    ' The file name is built from the removed control's own name. A form named
                    ' "frmData" gives "frmData_CtlData.xml" in ComDocsAppUserDir.
                    strFileName = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, CType(ctrl, ctlData).Name))
                    CType(ctrl, ctlData).UltraGrid1.DisplayLayout.SaveAsXml(strFileName)
                End If

                _CtlData = Nothing

            ElseIf (TypeOf ctrl Is ctlRowFilter) Then
                ctrl.SaveLayout()
                _CtlRowFilter = Nothing

            ElseIf (TypeOf ctrl Is PrilaTix.PrilaTix) Then
                ctrl.SaveLayout()
                _PrilaTix = Nothing

            ElseIf (TypeOf ctrl Is QuadaVo.QuadaVo) Then
                ctrl.SaveLayout()
                _QuadaVo = Nothing

            ElseIf (TypeOf ctrl Is ctlFiles) Then
                ' ctlFiles exposes LayoutSave where the other controls use SaveLayout.
                ctrl.LayoutSave()
                _CtlFiles = Nothing

            ElseIf (TypeOf ctrl Is ctlDnc) Then
                ctrl.SaveLayout()
                _CtlDnc = Nothing

            ElseIf (TypeOf ctrl Is WebBrowser) Then
                ' Nothing is saved for the browser; only the field is cleared.
                _WebBrowser = Nothing

            ElseIf (TypeOf ctrl Is ctlNstAsm) Then
                ctrl.SaveLayout()
                _CtlNstAsm = Nothing

            ElseIf (TypeOf ctrl Is ctlNstOrd) Then
                ctrl.SaveLayout()
                _CtlNstOrd = Nothing

            ElseIf (TypeOf ctrl Is ctlNstPrt) Then
                ctrl.SaveLayout()
                _CtlNstPrt = Nothing

            ElseIf (TypeOf ctrl Is ctlNstRel) Then
                ctrl.SaveLayout()
                _CtlNstRel = Nothing

            ElseIf (ctrl.Name.StartsWith("PluginCtl")) Then
                ctrl.SaveLayout()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
