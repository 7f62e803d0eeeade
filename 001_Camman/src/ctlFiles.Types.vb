' Declares the delegates and enums for the file-list control, along with a handler that turns
' newly created file paths into ToolClick events. For each path, the first matching layout row
' names a machine or a plugin, and that name is raised to subscribers. Any exception is shown in a
' critical message box instead of propagating.
Option Strict On
Option Explicit On
Imports PrilaTix
Imports MelneNorNc
Imports BrariTro
Imports System.IO
Imports Camman.clsLayList
Imports SolmeFen.Job

Partial Public Class ctlFiles
    Inherits UserControl

    Public Delegate Sub RowUpdate2EventHandler(ByVal sender As Object, ByVal e As ctlFilesEventArgs)

    Public Delegate Sub RowUpdateEventHandler(ByVal sender As Object, ByVal e As ctlFilesEventArgs)

    Public Delegate Sub ToolClickEventHandler(ByVal sender As Object, ByVal e As ctlFilesEventArgs)

    Public Enum EnumClipboardPathCopy
        Non = 0
        Dir = 1
        File = 2
    End Enum
    Public Enum EnumViewMode
        evmTreeView = 0
        evmListView = 1
    End Enum
    Public Enum EnumNodeMode
        enmError = -1
        enmDir = 0
        enmDirDrop = 1
        enmDirZip = 2
        enmFileDrag = 3
        enmZipFileEntry = 4
    End Enum
    Public Enum EnumNodeSort
        enmDirError = 0
        enmFileError = 1
        enmDir = 2
        enmFile = 3
    End Enum
    Public Enum EnumNodeExpandMode
        enmCollapse = 0
        enmExpand = 1
    End Enum


    Private Sub EventAfterFileCreate(ByRef lstFilesNew As List(Of String))

        Try

            If lstFilesNew Is Nothing Then Exit Sub

            For Each sFile In lstFilesNew

                ' The whole method ends when "\~" appears after the first character, so later
                ' files in the list raise no event either; a match at index 0 does not stop it.
                If sFile.IndexOf("\~") > 0 Then
                    Exit Sub
                End If

                Dim lstDr As List(Of DataRow) = Nothing

                lstDr = LayCtlFilesGetDrs(sFile, True)

                ' Only the first row's EventAfterFileCreate value is used, and a blank value
                ' raises nothing.
                If lstDr IsNot Nothing AndAlso lstDr.Count > 0 Then

                    Dim sEventAfterFileCreate As String = lstDr(0).Item("EventAfterFileCreate").ToString.Trim

                    Dim sPlugIn As String = String.Empty

                    If sEventAfterFileCreate.Length > 0 Then

                        ' Rows.Find matches against the Machine table's primary key. A hit sends
                        ' "ToolProgramCall" with the value as the plugin. Otherwise the value is
                        ' prefixed, so "Abc" becomes "PluginExe_Abc", and it is sent as the event
                        ' name with an empty plugin.
                        If clsGlobal.DsNcDataMachine.Tables("Machine").Rows.Find(sEventAfterFileCreate) IsNot Nothing Then
                            sPlugIn = sEventAfterFileCreate
                            RaiseEvent ToolClick(Me, New ctlFilesEventArgs("ToolProgramCall", sFile, sPlugIn, "CtlFilesEventAfterFileCreate", False))

                        Else
                            sPlugIn = "PluginExe_" & sEventAfterFileCreate
                            RaiseEvent ToolClick(Me, New ctlFilesEventArgs(sPlugIn, sFile, "", "CtlFilesEventAfterFileCreate", False))
                        End If

                    End If

                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
End Class
