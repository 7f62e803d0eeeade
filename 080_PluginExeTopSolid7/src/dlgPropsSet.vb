''' <summary>
''' Shows an editable grid of property rows and saves the user's settings for them to an XML file.
''' DataLoad builds candidate rows from the layout columns and from the columns of the MACHINE
''' table. It then overlays the values saved in the file and loads the TopSolid parameter lists.
''' UltraGridInit binds the grid and turns those lists into drop-downs, so Load must run DataLoad
''' first. OK and the create button go through DataSave, which asks whether to write pending edits.
''' FormClosing stores the grid layout that UltraGridInit reads back on the next open.
''' </summary>
Public Class dlgPropsSet

#Region "Private-Declarations"
    ''' <summary>
    ''' Dataset bound to the grid: created in Load, filled by DataLoad, written by DataSave and
    ''' disposed in FormClosing.
    ''' </summary>
    Private _objDs As clsDsPropsSet = Nothing
    Private _StU As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' Path of the props-set XML file: read by DataLoad and written by DataSave.
    ''' </summary>
    Private _fnp As String
    ''' <summary>
    ''' Parameter lists for the two drop-down columns. It stays Nothing if DataLoad fails before
    ''' creating it, and UltraGridInit then leaves those columns as plain cells.
    ''' </summary>
    Private _objDsTsPara As clsDsTsPara = Nothing
#End Region


#Region "Form-Event-Handlers"
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' The dialog stays open only when DataSave returns False and edits are still pending,
            ' which is the Cancel answer or a failed save. Answering No rejects the changes, so
            ' HasChanges is False and the form closes even though DataSave returned its default
            ' False.
            If Not DataSave() AndAlso _objDs IsNot Nothing AndAlso _objDs.HasChanges Then
                Exit Sub
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Closes without saving; any unsaved edits are dropped when FormClosing disposes the dataset.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub dlgPropsSet_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Stores the window size and filter-row height before the layout file is written.
            clsFrm.LayoutSaveSize(Me)

            With clsGlobal.StU
                If clsGlobal.LayoutSave Then
                    .Item(Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End With

            If clsGlobal.LayoutSave Then
                ' Same per-user file name, built from form and grid name, that UltraGridInit
                ' checks when the form opens.
                Dim fnp As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(fnp)
            End If

            _objDs.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub dlgPropsSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Icon = clsGlobal.RmI.GetIcon(Name)
            Me.Text = clsGlobal.RmI.GetString(Name & "_Text", "TopSolid7 Eigenschaften")
            OK_Button.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)
            btn_TsUserPropCreate.Image = clsGlobal.RmI.GetImage("btn_TsUserPropCreate", clsGlobal.Size16)
            btn_TsTpl.Image = clsGlobal.RmI.GetImage("TplDir", clsGlobal.Size16)

            clsFrm.LayoutLoadSize(Me)
            clsFrm.CursorPosition(Me)

            ' The file path and the dataset must exist before DataLoad, which uses both. DataLoad
            ' must finish before UltraGridInit binds the grid and builds drop-downs from
            ' _objDsTsPara.
            _fnp = clsGlobal.CamCadPropsSetFile

            _objDs = New clsDsPropsSet
            _objDs.Localize()

            DataLoad()

            UltraGridInit()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


#Region "Infragistics-Event-Handlers"
    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' In VB "=" binds tighter than And, so this tests Ctrl held together with the A key,
            ' giving Ctrl+A select-all.
            If e.Control And e.KeyCode = Windows.Forms.Keys.A Then
                MelneNor.UGrid.SelectAll(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub UltraGrid1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim objUiE As Infragistics.Win.UIElement = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.UIElement.LastElementEntered

            If objUiE Is Nothing Then
                Exit Sub
            End If

            Dim objCH As Infragistics.Win.UltraWinGrid.ColumnHeader = objUiE.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))

            ' A left or middle click on a row selector commits the cell being edited, so moving
            ' between rows does not leave a half-finished edit.
            If TypeOf objUiE Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                If Not e.Button = System.Windows.Forms.MouseButtons.Right Then
                    UltraGrid1.UpdateData()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        Try
            ' An edit that was undone or committed clears the error mark the Error handler may
            ' have set on the cell.
            MelneNor.UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            MelneNor.UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        Try
            ' The same cleanup for a row whose pending changes were cancelled.
            MelneNor.UGrid.SetUgError(e.Row, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
    End Sub


    Private Sub UltraGrid1_CellChange(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        Try
            If Not e.Cell.IsDataCell Then
                Exit Sub
            End If

            ' Clears the mark as soon as the typed value equals the original again. Any exception
            ' here is swallowed without a message.
            If e.Cell.DataChanged Then
                If e.Cell.Value.Equals(e.Cell.OriginalValue) Then
                    MelneNor.UGrid.SetUgError(e.Cell, "")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub UltraGrid1_Error(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        Try
            ' Puts the error text on the failing cell, or on the row when no cell is given.
            ' Setting Cancel stops the grid's own error dialog, so the red marks set up in
            ' UltraGridInit are the only feedback.
            If e.DataErrorInfo.Cell IsNot Nothing Then
                MelneNor.UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
            ElseIf e.DataErrorInfo.Row IsNot Nothing Then
                MelneNor.UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
            End If
            e.Cancel = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Uses the saved XML layout when one exists, otherwise builds a default layout. Both paths
    ''' then apply the same read-only columns and drop-downs, so a stored layout cannot make those
    ''' columns editable.
    ''' </summary>
    Private Sub UltraGridInit()
        Try
            Dim cfn As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))

            If System.IO.File.Exists(cfn) Then
                With UltraGrid1
                    .Text = ""
                    ' Binding comes before LoadFromXml so the stored layout applies to the bound
                    ' band and its columns.
                    .SetDataBinding(_objDs, "PropsSet")
                    .DisplayLayout.LoadFromXml(cfn)

                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StACam)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

                    .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True

                    ' The rows are fixed by DataLoad, so adding and deleting rows is re-disabled
                    ' even if the saved layout allowed it.
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True

                    .DisplayLayout.Bands(0).Columns("Name").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                End With
            Else
                With UltraGrid1
                    .Text = ""

                    ' One band with columns laid out side by side, since PropsSet is a flat table.
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                    ' These settings give the red cell text and red row selector that the Error
                    ' handler relies on.
                    .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                    .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                    .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red

                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True

                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All

                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement

                    .DisplayLayout.Override.SelectTypeCol = CType(Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag, Infragistics.Win.UltraWinGrid.SelectType)

                    .DisplayLayout.Override.AllowColMoving = CType(Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup, Infragistics.Win.UltraWinGrid.AllowColMoving)
                    .DisplayLayout.Override.AllowColSizing = CType(Infragistics.Win.UltraWinGrid.AllowColSizing.Free, Infragistics.Win.UltraWinGrid.AllowColSizing)
                    .DisplayLayout.Override.AllowColSwapping = CType(Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed, Infragistics.Win.UltraWinGrid.AllowColSwapping)
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinGroup
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free

                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                    ' *** Filter ***
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.DropDownListAndEdit
                    ' Filter row cells match on substring and re-filter at every cell value
                    ' change.
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange


                    MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StACam)

                    .SetDataBinding(_objDs, "PropsSet")
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

                End With
            End If

            ' These columns come from the data sources, so cells can be activated and copied but
            ' not edited. Only the columns not listed here take user input.
            With UltraGrid1
                .DisplayLayout.Bands(0).Columns("Name").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Table").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Caption").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Datatype").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("TsUserPropExists").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly

                ' Each cell shows TsParaFriendlyName but stores TsParaName. DropDownValidate
                ' rejects values that are not in the list.
                If _objDsTsPara IsNot Nothing AndAlso _objDsTsPara.Tables.Contains("TsPrjPara") Then
                    Dim objUDD As New Infragistics.Win.UltraWinGrid.UltraDropDown
                    objUDD.DataSource = _objDsTsPara.Tables("TsPrjPara")
                    objUDD.DisplayMember = "TsParaFriendlyName"
                    objUDD.ValueMember = "TsParaName"
                    .DisplayLayout.Bands(0).Columns("TsPrjParaName").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                    .DisplayLayout.Bands(0).Columns("TsPrjParaName").ValueList = objUDD
                End If

                ' Same drop-down for document parameters, built only when the TsDocPara table was
                ' loaded.
                If _objDsTsPara IsNot Nothing AndAlso _objDsTsPara.Tables.Contains("TsDocPara") Then
                    Dim objUDD As New Infragistics.Win.UltraWinGrid.UltraDropDown
                    objUDD.DataSource = _objDsTsPara.Tables("TsDocPara")
                    objUDD.DisplayMember = "TsParaFriendlyName"
                    objUDD.ValueMember = "TsParaName"
                    .DisplayLayout.Bands(0).Columns("TsDocParaName").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                    .DisplayLayout.Bands(0).Columns("TsDocParaName").ValueList = objUDD
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds all candidate rows, overlays the values saved in _fnp, and drops saved rows that
    ''' are no longer candidates. It then loads the TopSolid parameter lists, either from their
    ''' cached file or from a live connection.
    ''' </summary>
    Private Sub DataLoad()
        Try
            Me.UseWaitCursor = True

            _objDs.Clear()
            Dim ObjDtbl As System.Data.DataTable = _objDs.Tables("PropsSet")

            Dim objDsNcData As New JalleLia.DsNcData
            objDsNcData.Localize()

            Dim objDsLayCols As New JalleLia.DsLayCols
            objDsLayCols.DataLoad()
            For Each ObjDrow As System.Data.DataRow In objDsLayCols.Tables("LayCol").Rows
                ' Values are added by position: key in upper case as Name, the fixed table tag
                ' NCDATA, then caption and datatype.
                ObjDtbl.Rows.Add(ObjDrow("Key").ToString.ToUpper, "NCDATA", ObjDrow("Caption"), ObjDrow("Datatype"))
            Next

            If objDsNcData IsNot Nothing AndAlso objDsNcData.Tables.Contains("MACHINE") Then
                For Each objDC As System.Data.DataColumn In objDsNcData.Tables("MACHINE").Columns
                    If Not objDC.ColumnName.ToUpper = "MACHINE" Then
                        ' A column of type String with MaxLength 50 becomes "String (50)".
                        ' MaxLength -1 means no limit, so only "String" is shown.
                        Dim strDatatype As String = String.Format("{0}", objDC.DataType.Name)
                        If objDC.MaxLength > -1 Then
                            strDatatype = String.Format("{0} ({1})", objDC.DataType.Name, objDC.MaxLength)
                        End If
                        ObjDtbl.Rows.Add(objDC.ColumnName.ToUpper, "MACHINE", objDC.Caption, strDatatype)
                    End If
                Next
            End If

            ' Marks every candidate row Unchanged, so after the merge only rows from the file that
            ' matched no candidate are in the Added state.
            _objDs.AcceptChanges()

            Dim objDsPropsSet As New clsDsPropsSet
            If System.IO.File.Exists(_fnp) Then
                objDsPropsSet.ReadXml(_fnp)
            End If
            ' With preserveChanges False, values from the file overwrite the matching candidate
            ' rows, so the user's saved settings win.
            _objDs.Merge(objDsPropsSet, False)

            For Each ObjDRow As System.Data.DataRow In ObjDtbl.Rows
                ' AcceptChanges before Delete makes Delete only mark the row as Deleted. Deleting
                ' an Added row would remove it from the collection during this For Each.
                If ObjDRow.RowState = System.Data.DataRowState.Added Then
                    ObjDRow.AcceptChanges()
                    ObjDRow.Delete()
                End If
            Next

            '*** Caption vom CamCad holen ... ***
            For Each ObjDRow As System.Data.DataRow In ObjDtbl.Rows
                If ObjDRow.RowState = System.Data.DataRowState.Deleted Then
                    Continue For
                End If
                ' Refreshes the caption from the current layout columns, so a caption stored in
                ' the file does not override it. Rows with no matching key keep their caption.
                Dim objDrCc As System.Data.DataRow = objDsLayCols.Tables("LayCol").Rows.Find(ObjDRow("Name"))
                If objDrCc IsNot Nothing Then
                    ObjDRow("Caption") = objDrCc("Caption")
                End If
            Next

            ' Removes the rows marked Deleted and sets the baseline, so HasChanges in DataSave
            ' reflects only edits made in the grid.
            ObjDtbl.AcceptChanges()

            Try
                _objDsTsPara = New clsDsTsPara
                _objDsTsPara.Localize()
                Dim strFnp As String = clsGlobal.DsTsParaFile()
                ' A cached parameter file takes priority. Only without it does the code connect,
                ' fill the lists, mark existing user properties in _objDs and write the cache.
                ' Nothing is filled when TopSolid reports it is busy.
                If System.IO.File.Exists(strFnp) Then
                    _objDsTsPara.ReadXml(strFnp)
                Else
                    Dim obj As New clsTopSolid7
                    obj.TsConnect()
                    Try
                        If Not obj.TsIsBusy Then
                            obj.FillDsTsPara(_objDsTsPara)
                            obj.TsUserPropsExists(_objDs)
                            _objDsTsPara.WriteXml(strFnp)
                        End If
                    Finally
                        ' Disconnects even when filling or writing fails.
                        obj.TsDisconnect()
                    End Try
                End If
                btn_TsUserPropCreate.Enabled = True
            Catch ex As Exception
                ' The create button is only usable when the parameter step succeeded. The error is
                ' rethrown so the outer handler reports it.
                btn_TsUserPropCreate.Enabled = False
                Throw ex
            End Try

        Catch ex As Exception
            ' SystemModal keeps the message in front while the form is still loading.
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when there is nothing to save or the save succeeded, and False on Cancel, on an
    ''' error, or after No discarded the edits.
    ''' </summary>
    Private Function DataSave() As Boolean
        Try
            ' Commits the cell being edited first, so HasChanges includes it.
            UltraGrid1.UpdateData()

            If _objDs Is Nothing Then
                Return True
            End If
            If Not _objDs.HasChanges Then
                Return True
            End If

            Me.UseWaitCursor = True
            Select Case MelneNor.MyMsgBox.Show(clsGlobal.RmI.GetString("Msg_Save", "Änderungen speichern?"), MsgBoxStyle.YesNoCancel, clsGlobal.RmI.GetString("Msg_Question", "Frage"))
                Case MsgBoxResult.Yes
                    EvteVik.EvteVik.FileDirectoryCreate(_fnp)
                    ' IgnoreSchema writes only the data. Reading it back in DataLoad relies on the
                    ' schema that clsDsPropsSet already defines.
                    _objDs.WriteXml(_fnp, System.Data.XmlWriteMode.IgnoreSchema)
                    ' Resets the baseline so a second DataSave call finds no changes and does not
                    ' ask again.
                    _objDs.AcceptChanges()
                    Return True
                Case MsgBoxResult.No
                    ' Restores the loaded values. No Return follows, so the function yields its
                    ' default False.
                    _objDs.RejectChanges()
                Case MsgBoxResult.Cancel
                    Return False
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            Me.UseWaitCursor = False
        End Try
    End Function


    ''' <summary>
    ''' The properties are created from the current dataset, so unsaved edits must be settled first.
    ''' A No, a Cancel or a failed save stops here.
    ''' </summary>
    Private Sub btn_TsUserPropCreate_Click(sender As Object, e As EventArgs) Handles btn_TsUserPropCreate.Click
        Try
            If Not DataSave() Then
                Exit Sub
            End If

            Me.UseWaitCursor = True

            Dim objTs As New clsTopSolid7
            objTs.TsConnect()
            Try
                ' The nested Finally blocks end journaling and disconnect even if creating the
                ' properties throws.
                objTs.StartJournaling()
                Try
                    objTs.TsUserPropsCreate(_objDs)
                Finally
                    objTs.EndJournaling()
                End Try
            Finally
                objTs.TsDisconnect()
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub


    Private Sub btn_TsTpl_Click(sender As Object, e As EventArgs) Handles btn_TsTpl.Click
        Try
            ' Opens the template dialog modally with this form as owner; its result is not used.
            Dim dlg As New dlgTpl
            dlg.ShowDialog(Me)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
