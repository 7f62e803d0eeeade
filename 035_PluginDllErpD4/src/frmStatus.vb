' Lets the user pick a status number and write it into column Integer01 of table EXTRA for the
' records shown in the parent data form's grid. Load reads the settings into the shared StA and
' StU objects and restores the form size. Shown then calls DataLoad, which builds the choices from
' the grid column's value list and preselects the active row's status. OK collects filenames,
' updates each one in its own transaction and refreshes the parent grid. PluginHost and Plugin
' must be set before the form is shown, because DataLoad and OK read myPlugin.Parent.
Imports PluginIface.PluginDllIface
Imports EvteVik.EvteVik
Imports MelneNorResources
Imports EvteVik
Imports BrariTro
Imports MelneNorSettings
Imports GalbeVex
Imports MelneNor
Imports Infragistics.Win

''' <summary>
''' interface class for status form
''' </summary>
''' <remarks></remarks>
Public Class frmStatus
    ''' <summary>
    ''' host object
    ''' </summary>
    ''' <remarks></remarks>
    Private myHost As IPluginHost = Nothing
    ''' <summary>
    ''' plugin object
    ''' </summary>
    ''' <remarks></remarks>
    Private myPlugin As IPlugin = Nothing

    ''' <summary>
    ''' Property object is PluginHost object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PluginHost() As IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal value As IPluginHost)
            myHost = value
        End Set
    End Property

    ''' <summary>
    ''' Property object is Plugin object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Plugin() As IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal value As IPlugin)
            myPlugin = value
        End Set
    End Property

    ''' <summary>
    ''' After closing of Form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmStatus_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            If bolLayoutRemove Then
                Dim strFiles As List(Of String)
                ' Looks in ComDocsAppUserDir and all its subdirectories for files matching
                ' AsmName*.*, limited to the .xml and .dat extensions.
                strFiles = EvteVik.EvteVik.GetFileListSearchPatternLike(ComDocsAppUserDir, enumFileSearchMode.AllDirectories, enumFileSearchMode.AllDirectories, AsmName & "*.*", "*.xml;*.dat")
                Dim bolShowMsg As Boolean = False
                Dim bolRename As Boolean = False
                Dim bolDelete As Boolean = False
                Dim strFilesSkipped As List(Of String) = Nothing
                ' The three flags are all False, and the skipped list starts as Nothing; their
                ' values after the call are not used here.
                FilesDelete(strFiles, bolShowMsg, bolRename, bolDelete, strFilesSkipped)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Before closing of Form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmStatus_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            'Copy FormProperties begin
            StA.Save()
            ' The form size is written into StU before StU is saved. When bolLayoutRemove is set,
            ' StU is not saved, and the Disposed handler deletes the matching files instead.
            MyForm.LayoutSaveSize(CType(Me, Form), StU, LayoutSave)
            If Not bolLayoutRemove Then StU.Save()

            'save resx 
            RmI.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Keyboard reaction
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmStatus_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' Ctrl+Alt+F4 closes the form with bolLayoutRemove set, so that closing and disposing
            ' take the reset path.
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                bolLayoutRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    '''  Befor showing of form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmStatus_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            'Copy FormProperties begin
            StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile)
            ' Defaults are applied to the all-user settings right after they are created, the same
            ' way Plugin.AllUserSettings does it.
            clsAllUserSettings.SettingsDefault(StA)

            StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile)

            'Set text to formtitle for identical check
            Me.Text = RmI.GetString(Me.Name & "_Text", "Status") & " - []"

            'Set Form Icon Bit16
            Me.Icon = My.Resources.icPluginStatus

            ' The button texts are cleared so that only the images set just below are shown.
            OK_Button.Text = ""
            Cancel_Button.Text = ""

            OK_Button.Image = RmI.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = RmI.GetImage("Button_Cancel", Size16)

            ' This must come after StU is created above, because the stored size is read from it.
            MyForm.LayoutLoadSize(CType(Me, Form), StU)
            MyForm.CursorPosition(CType(Me, Form))
            'Copy FormProperties end

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' after showing the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmStatus_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' DataLoad runs only after Load has finished, so it can rely on the settings and button
        ' setup being in place.
        Try
            'Copy FormActivate Begin
            DataLoad()
            'Copy FormActivate End
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Accept button clicked -> Set All selected Rows, or if no Rows is selected the active Row - Status
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Try
            ' The chosen option's data value becomes the new status, e.g. choosing the entry "1 -
            ' Geändert" gives 1.
            Dim shoStatus As Short = CType(UltraOptionSet1.Value, Short)
            Dim strFiles As New List(Of String)

            ' Selected rows take priority. The active row is used only when nothing is selected,
            ' and only if it is a data row.
            If myPlugin.Parent.objUltraGrid.Selected.Rows.Count > 0 Then
                For Each objRow As UltraWinGrid.UltraGridRow In myPlugin.Parent.objUltraGrid.Selected.Rows
                    strFiles.Add(CType(objRow.Cells("Filename").Value, String))
                Next
            ElseIf Not myPlugin.Parent.objUltraGrid.ActiveRow Is Nothing Then
                If myPlugin.Parent.objUltraGrid.ActiveRow.IsDataRow Then
                    strFiles.Add(CType(myPlugin.Parent.objUltraGrid.ActiveRow.Cells("Filename").Value, String))
                End If
            End If
            ' With no filename collected, the database is not touched and the form just closes.
            If strFiles.Count > 0 Then
                ' The connection is built from the parent form's provider factory and connection
                ' string, so it updates the same database the grid shows.
                Dim objCnn As System.Data.Common.DbConnection = myPlugin.Parent.DbPf.CreateConnection
                objCnn.ConnectionString = myPlugin.Parent.dbDc.CnnStr
                If objCnn.State <> ConnectionState.Open Then objCnn.Open()
                Try
                    Dim objCmd As System.Data.Common.DbCommand = objCnn.CreateCommand
                    objCmd.CommandText = "UPDATE EXTRA SET " &
                        "Integer01=@Integer01 " &
                        "WHERE Filename=@Filename"
                    ' The parameters are created once with DBNull placeholders and reused. Their
                    ' values are set for each filename inside the loop.
                    objCmd.Parameters.Add(clsDbPf.CreateParameter(objCmd, "@Integer01",
                                                                  DbType.Int16, System.DBNull.Value))
                    objCmd.Parameters.Add(clsDbPf.CreateParameter(objCmd, "@Filename",
                                                                  DbType.String, 225, System.DBNull.Value))
                    clsDbPf.CommandFix(objCmd)
                    For Each strFilename As String In strFiles
                        objCmd.Parameters(0).Value = shoStatus
                        objCmd.Parameters(1).Value = strFilename
                        Dim objTrn As System.Data.Common.DbTransaction
                        ' Each filename gets its own ReadCommitted transaction. A failure rolls
                        ' back only that update and rethrows, so earlier filenames stay committed
                        ' and later ones are not attempted.
                        objTrn = objCnn.BeginTransaction(IsolationLevel.ReadCommitted)
                        Try
                            objCmd.Transaction = objTrn
                            objCmd.ExecuteNonQuery()
                            objTrn.Commit()
                        Catch ex As Exception
                            objTrn.Rollback()
                            Throw ex
                        End Try
                    Next
                Finally
                    ' Reached whether the updates succeed or fail.
                    If Not objCnn.State = ConnectionState.Closed Then objCnn.Close()
                End Try

                ' With one filename, only that grid row is reloaded. With two or more, all rows
                ' are refreshed in one call.
                If strFiles.Count = 1 Then
                    For Each strFilename As String In strFiles
                        myPlugin.Parent.DataRowRefresh(strFilename)
                    Next
                Else
                    myPlugin.Parent.DataRowsRefresh()
                End If
            End If

            ' Reached only when nothing above threw. After an error the message is shown and the
            ' form stays open.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel Button clicked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' load data from database
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DataLoad()
        Try
            ' Without a current record in objCamData, the option set is emptied and OK is
            ' disabled, so no update can be sent.
            If Not myPlugin.Parent.objCamData Is Nothing Then

                ' The grid's Integer01 column drives both the title, through its header caption,
                ' and the available choices, through its value list.
                Dim objColumn As UltraWinGrid.UltraGridColumn = Plugin.Parent.objUltraGrid.DisplayLayout.Bands(0).Columns("Integer01")

                Me.Text = objColumn.Header.Caption & " - [" & myPlugin.Parent.objCamData.Filename & "]"

                Dim objList As IValueList = objColumn.ValueList
                ' When the column has no value list, a fallback list with the values 0, 1 and 2 is
                ' used. Each localized text puts the number into the entry, e.g. "2 - Freigeben".
                If objList Is Nothing Then
                    'Den ValueList erzeugen
                    objList = New ValueList
                    With CType(objList, Infragistics.Win.ValueList)
                        .ValueListItems.Add(0, RmI.GetString("Status_0", "{0} - Neu", 0))
                        .ValueListItems.Add(1, RmI.GetString("Status_1", "{0} - Geändert", 1))
                        .ValueListItems.Add(2, RmI.GetString("Status_2", "{0} - Freigeben", 2))
                    End With
                End If

                Dim objUos As UltraWinEditors.UltraOptionSet = Me.UltraOptionSet1
                With objUos
                    .ItemSpacingHorizontal = 5
                    .ItemSpacingVertical = 5
                    .Items.Clear()
                    For intLfd As Integer = 0 To objList.ItemCount - 1
                        ' Entries whose value is DBNull are skipped, so only real status numbers
                        ' are offered.
                        If Not objList.GetValue(intLfd) Is System.DBNull.Value Then
                            .Items.Add(objList.GetValue(intLfd), objList.GetText(intLfd))
                        End If
                    Next
                End With

                ' Preselects the active data row's current status when it is not DBNull. Otherwise
                ' no option is set by this code.
                If Not Plugin.Parent.objUltraGrid.ActiveRow Is Nothing AndAlso Plugin.Parent.objUltraGrid.ActiveRow.IsDataRow Then
                    If Not Plugin.Parent.objUltraGrid.ActiveRow.Cells("Integer01").Value Is System.DBNull.Value Then
                        UltraOptionSet1.Value = Plugin.Parent.objUltraGrid.ActiveRow.Cells("Integer01").Value
                    End If
                End If
                OK_Button.Enabled = True
            Else
                UltraOptionSet1.Items.Clear()
                OK_Button.Enabled = False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
