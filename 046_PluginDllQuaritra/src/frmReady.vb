''' <summary>
''' Runs a one-shot status update for the parent's current file and then closes. Load creates the
''' all-user and user settings stores in clsGlobal, applies defaults to the all-user store, titles
''' the form with the file name, hides OK and restores the layout. Shown calls RsReady, which in one
''' transaction sets DATAARCHIVE to 1 and sets INTEGER02 to the ready status unless the row holds
''' the error status; it rolls back and rethrows on failure, which leaves the form open behind a
''' message box. On success the parent row is refreshed and the form closes, saving settings, layout
''' and missing strings; Ctrl+Alt+F4 also sets the layout-removal flag.
''' </summary>
Public Class frmReady

    Private myHost As PluginIface.PluginDllIface.IPluginHost = Nothing
    Private myPlugin As PluginIface.PluginDllIface.IPlugin = Nothing

    Public Property PluginHost() As PluginIface.PluginDllIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPluginHost)
            myHost = value
        End Set
    End Property

    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPlugin)
            myPlugin = value
        End Set
    End Property

    Private Sub frmReady_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try

            If clsGlobal.bolLayoutRemove Then
                Dim strFiles As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir(), Nothing, EvteVik.enumFileSearchMode.fsmFilesOnly, "*.*", "*.xml|*.dat")
                Dim bolFileMoveToTrash As Boolean = False
                Dim bolFileSecureDelete As Boolean = False
                Dim bolCancelWithException As Boolean = False
                Dim strErrorFiles As List(Of String) = Nothing
                EvteVik.EvteVik.FilesDelete(strFiles, bolFileMoveToTrash, bolFileSecureDelete, bolCancelWithException, strErrorFiles)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmReady_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            clsGlobal.StA.Save()
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            clsGlobal.RmI.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmReady_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try

            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                clsGlobal.bolLayoutRemove = True
                Me.Close()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmReady_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())

            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "{0} abschießen", myPlugin.Parent.objCamData.Filename)
            Me.Icon = My.Resources.icPlugin
            Me.KeyPreview = True

            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)

            OK_Button.Visible = False

            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmReady_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try

            RsReady()

            myPlugin.Parent.DataRowRefresh(myPlugin.Parent.objCamData.Filename)
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub RsReady()
        Try

            Dim dbCmd0 As Common.DbCommand
            Dim dbCmd1 As Common.DbCommand

            Dim dbCnn As Common.DbConnection = myPlugin.Parent.DbCnn
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            dbCmd0 = dbCnn.CreateCommand
            dbCmd0.CommandType = CommandType.Text
            dbCmd0.CommandText = "UPDATE NCDATA SET DATAARCHIVE=@DATAARCHIVE WHERE FILENAME=@FILENAME"
            dbCmd0.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd0, "@DATAARCHIVE", DbType.Int16, 1))
            dbCmd0.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd0, "@FILENAME", DbType.String, 225, myPlugin.Parent.objCamData.Filename))
            BrariTro.clsDbPf.CommandFix(dbCmd0)

            dbCmd1 = dbCnn.CreateCommand
            dbCmd1.CommandType = CommandType.Text
            dbCmd1.CommandText = "UPDATE NCDATA SET INTEGER02=@INTEGER02_1 WHERE INTEGER02<>@INTEGER02_2 AND FILENAME=@FILENAME"
            dbCmd1.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd1, "@INTEGER02_1", DbType.Int16, clsGlobalPlugin.enumDataStatus.edsReady))
            dbCmd1.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd1, "@INTEGER02_2", DbType.Int16, clsGlobalPlugin.enumDataStatus.edsError))
            dbCmd1.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd1, "@FILENAME", DbType.String, 225, myPlugin.Parent.objCamData.Filename))
            BrariTro.clsDbPf.CommandFix(dbCmd1)

            Dim dbTrn As Common.DbTransaction = Nothing

            dbTrn = dbCnn.BeginTransaction

            dbCmd0.Transaction = dbTrn
            dbCmd1.Transaction = dbTrn
            Try
                dbCmd0.ExecuteNonQuery()
                dbCmd1.ExecuteNonQuery()
                dbTrn.Commit()
            Catch ex As Exception
                dbTrn.Rollback()
                Throw
            End Try

            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try

            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
