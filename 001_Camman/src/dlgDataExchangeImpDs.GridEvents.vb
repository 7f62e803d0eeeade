' Handlers for the import dialog's data grid and its dock panes. InitializeRow colours each row by
' its DataRow state, and MouseEnterElement shows a changed cell's original value as a tooltip.
' MouseUp commits the pending row edit and opens a context menu. The layout routines load and save
' the grid layout through MelneNor.UGrid. Both use the "NcData" table of _objDsDst and the two
' string fields below as file name and key.
Imports MelneNor
Imports EvteVik
Imports JalleLia
Imports MelneNorSerializable
Imports MelneNorSettings
Imports SolmeFen
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinGrid.DocumentExport
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Documents.Excel
Imports QuadaVo
Imports PrilaTix
Imports GalsaRen

Partial Public Class dlgDataExchangeImpDs

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' File name passed to both layout calls; _UgKeyT is the key passed alongside it.
    ''' </summary>
    Private _UgFilenameT As String
    Private _UgKeyT As String

#Region "Grid"
    ''' <summary>
    ''' Tints added rows Bisque/SeaShell and modified rows PowderBlue/AliceBlue, with the first of
    ''' each pair used on alternate rows. Unchanged rows, and rows with no list object, keep the
    ''' grid's default appearance.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)

        Dim oRow As UltraGridRow
        Dim oDataRow As DataRow
        Dim oDataColumn As DataColumn

        oRow = e.Row
        If oRow.ListObject Is Nothing Then

        Else
            ' The cast requires the grid to be bound to a DataView, since each list object must be
            ' a DataRowView.
            oDataRow = CType(oRow.ListObject, DataRowView).Row
            If oDataRow.RowState = DataRowState.Added Then
                If oRow.IsAlternate Then
                    oRow.Appearance.BackColor = Color.Bisque
                Else
                    oRow.Appearance.BackColor = Color.SeaShell
                End If

            ElseIf oDataRow.RowState = DataRowState.Modified Then
                If oRow.IsAlternate Then
                    oRow.Appearance.BackColor = Color.PowderBlue
                Else
                    oRow.Appearance.BackColor = Color.AliceBlue
                End If

                ' innerhalb einer Zeile: modifizierte Zellen einfärben
                For Each oDataColumn In oDataRow.Table.Columns
                    ' The Original version is read only in the Modified branch because added rows
                    ' have no Original version. Values are compared as text: Original 10 and
                    ' Current 12 give "10" <> "12", so that cell turns Tomato. Two DBNull values
                    ' both give an empty string and count as unchanged.
                    If oDataRow.Item(oDataColumn.ColumnName, DataRowVersion.Current).ToString <> oDataRow.Item(oDataColumn.ColumnName, DataRowVersion.Original).ToString Then
                        ' The colour is set on the normal, selected and active appearances so the
                        ' mark stays visible when the cell is selected or active.
                        oRow.Cells(oDataColumn.ColumnName).Appearance.ForeColor = Color.Tomato
                        oRow.Cells(oDataColumn.ColumnName).SelectedAppearance.ForeColor = Color.Tomato
                        oRow.Cells(oDataColumn.ColumnName).ActiveAppearance.ForeColor = Color.Tomato
                    End If
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles only panes that were not created automatically. A pane without a control gets an
    ''' empty Panel named "Panel_" plus its key. A pane that has a control but an empty key cannot
    ''' be closed and gets the localized "Optionen" caption.
    ''' </summary>
    Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs)

        Try

            If e.CreatedAutomatically = False Then

                If TypeOf e.Pane Is Infragistics.Win.UltraWinDock.DockableControlPane Then

                    Dim oDockableControlPane As Infragistics.Win.UltraWinDock.DockableControlPane

                    oDockableControlPane = CType(e.Pane, Infragistics.Win.UltraWinDock.DockableControlPane)

                    If oDockableControlPane.Control Is Nothing Then
                        Dim oPanel As New Panel
                        oPanel.Name = "Panel_" & oDockableControlPane.Key
                        oPanel.Parent = Me
                        oDockableControlPane.Control = oPanel
                    Else
                        If oDockableControlPane.Key.Length = 0 Then
                            oDockableControlPane.Settings.AllowClose = Infragistics.Win.DefaultableBoolean.False

                            oDockableControlPane.Text = clsGlobal.Rm.GetString("DockableControlPane_Options", "Optionen")

                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' When the mouse is over a changed cell in a modified row, the cell's tooltip shows its
    ''' original value.
    ''' </summary>
    Private Sub UltraGrid1_MouseEnterElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs)
        Dim oUltraGridCell As UltraGridCell
        Dim oUltraGridRow As UltraGridRow
        Dim oDataRow As DataRow


        Try
            ' GetContext returns Nothing for elements outside a cell, such as headers, so nothing
            ' happens there.
            oUltraGridCell = TryCast(e.Element.GetContext(GetType(UltraGridCell)), UltraGridCell)

            If oUltraGridCell IsNot Nothing Then

                oUltraGridRow = oUltraGridCell.Row

                ' IsDataRow excludes group-by and similar rows, which have no DataRowView behind
                ' them.
                If oUltraGridRow.IsDataRow Then
                    oDataRow = CType(oUltraGridRow.ListObject, DataRowView).Row
                    If oDataRow.RowState = DataRowState.Modified Then
                        ' modifizierte Zellen einfärben
                        If oDataRow.Item(oUltraGridCell.Column.Key, DataRowVersion.Current).ToString <> oDataRow.Item(oUltraGridCell.Column.Key, DataRowVersion.Original).ToString Then
                            ' Cell tips are switched on grid-wide at the first hover and stay on.
                            UltraGrid1.DisplayLayout.Override.TipStyleCell = TipStyle.Show
                            oUltraGridCell.ToolTipText = oDataRow.Item(oUltraGridCell.Column.Key, DataRowVersion.Original).ToString
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim oUGrid As UltraGrid
        Dim oElement As UIElement
        Dim cch As ColumnHeader
        Dim ccc As UltraGridCell

        Try

            oUGrid = CType(sender, UltraGrid)

            ' LastElementEntered is the element under the mouse when the button is released.
            oElement = oUGrid.DisplayLayout.UIElement.LastElementEntered
            If oElement Is Nothing Then Exit Sub

            cch = CType(oElement.GetContext(GetType(ColumnHeader)), ColumnHeader)
            ccc = CType(oElement.GetContext(GetType(UltraGridCell)), UltraGridCell)

            ' Releasing the mouse outside a cell commits the active row's edits to its DataRow.
            If ccc Is Nothing Then
                oUGrid.PerformAction(UltraGridAction.CommitRow)
            End If

            ' Right-clicking the row selector header, the row/column intersection or a row's cell
            ' area opens the "MenuPopupProperty" popup.
            If TypeOf oElement Is RowSelectorHeaderUIElement Or TypeOf oElement Is RowColRegionIntersectionUIElement Or TypeOf oElement Is RowCellAreaUIElement Then

                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Layout"
    ''' <summary>
    ''' Reloads the default layout with the dialog shown. UltraGridInit2 reapplies the display
    ''' settings only when the load reports success.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If ResetLayoutUg2(True) = True Then
                Call UltraGridInit2() ' Anzeigedetails wichtig: z.B. 
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Passes only the NcData table name and returns whatever DefaultLayoutLoad reports. showDlg is
    ''' passed straight through.
    ''' </summary>
    Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean

        Dim alTablename As New List(Of String)
        alTablename.Add(_objDsDst.Tables("NcData").TableName)
        Return MelneNor.UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, alTablename, showDlg)
    End Function

    ''' <summary>
    ''' Saves the grid layout with the same file name, key and table list that ResetLayoutUg2 loads
    ''' with.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Dim alTablename As List(Of String)

        Try

            alTablename = New List(Of String)
            alTablename.Add(_objDsDst.Tables("NcData").TableName)
            MelneNor.UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, alTablename)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
#End Region

End Class
