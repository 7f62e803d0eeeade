' Before the "MenuPopupRows" popup menu drops down, decides whether its ToolSave and ToolEdit
' items are visible. The choice is made from four things read from the form each time the menu
' opens: whether the binding manager has a current row, the read-only flag, the edit mode, and
' whether that row has been modified. Any other dropdown is left untouched.
Option Compare Text
Option Strict On
Option Explicit On

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class frmData
    Inherits System.Windows.Forms.Form

    Implements PluginIface.IFrmData



    'PGAllUsersSettings.iniからの設定値を保持


#Region "ツールイベント関係"
    Private Sub UltraToolbarsManager1_BeforeToolDropdown(ByVal sender As System.Object, _
                                                         ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles _
        UltraToolbarsManager1.BeforeToolDropdown

        Try

            ' If the opening tool is not a PopupMenuTool, this cast throws, and the handler below
            ' reports the error.
            Dim popMenuTool As PopupMenuTool = CType(e.Tool, Infragistics.Win.UltraWinToolbars.PopupMenuTool)

            ' The key comparison is case-insensitive, so "menupopuprows" also matches.
            If e.Tool.Key.ToLower = "MenuPopupRows".ToLower Then

                ' Each tool is looked up first, so a menu without ToolSave or ToolEdit simply
                ' skips that item instead of failing on the indexer.
                Dim existsToolSave As Boolean = popMenuTool.Tools.Exists("ToolSave")
                Dim existsToolEdit As Boolean = popMenuTool.Tools.Exists("ToolEdit")

                ' A position of -1 means there is no current row, for example when the list is
                ' empty, so both items are hidden.
                If _bm.Position > -1 Then
                    ' With read-only data, Save is always hidden. In FreeEdit mode, Edit keeps
                    ' whatever visibility it already had.
                    If _dataReadOnly = True Then
                        If existsToolSave = True Then _
                            popMenuTool.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                        If _dataEditMode <> clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                            If existsToolEdit = True Then _
                                popMenuTool.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                        End If
                    Else
                        ' The bound list is expected to hold DataRowView items.
                        Dim drv As DataRowView = CType(_bm.Current, DataRowView)

                        ' Only a Modified row counts as changed. An Added or Unchanged row takes
                        ' the else branch.
                        If drv.Row.RowState = DataRowState.Modified Then
                            ' In FreeEdit mode, a changed row shows Save and hides Edit.
                            If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                If existsToolSave = True Then _
                                    popMenuTool.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                If existsToolEdit = True Then _
                                    popMenuTool.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            Else
                                ' In MultiEdit mode, both items are shown, so the user can save
                                ' and keep editing.
                                If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.MultiEdit Then
                                    If existsToolSave = True Then _
                                        popMenuTool.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                    If existsToolEdit = True Then _
                                        popMenuTool.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                Else
                                    ' In any other mode, a changed row still hides Save and offers
                                    ' Edit.
                                    If existsToolSave = True Then _
                                        popMenuTool.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                    If existsToolEdit = True Then _
                                        popMenuTool.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                End If
                            End If
                        Else
                            ' For an unmodified row outside FreeEdit, Edit is offered to start
                            ' editing and Save is hidden.
                            If _dataEditMode <> clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                If existsToolSave = True Then _
                                    popMenuTool.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                If existsToolEdit = True Then _
                                    popMenuTool.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                ' In FreeEdit mode with nothing changed, neither item is needed.
                                If existsToolSave = True Then _
                                    popMenuTool.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                If existsToolEdit = True Then _
                                    popMenuTool.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            End If
                        End If
                    End If
                Else
                    If existsToolSave = True Then _
                        popMenuTool.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    If existsToolEdit = True Then _
                        popMenuTool.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                End If
            End If

        Catch ex As Exception
            ' The full exception text is shown, and the menu still drops down with whatever
            ' visibility was set before the failure.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub


#End Region

End Class
