''' <summary>
''' Holds the host and plugin references that Plugin.MainInterface assigns right after constructing
''' the form. When the shared clsGlobal.bolLayoutRemove flag is set, disposal lists the files in the
''' ComDocsAppUserDir directory that match the given patterns and deletes them with trash, secure
''' delete and cancel-on-exception all turned off. Any exception during this cleanup is shown with
''' its full text in a message box and not rethrown.
''' </summary>
Public Class frmMain

    Inherits Form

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

    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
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

End Class
