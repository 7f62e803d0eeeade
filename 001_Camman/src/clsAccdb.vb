' Creates an Access database by copying a template, and checks whether a database file is free of
' other users by looking for its lock file. Both routines report problems in message boxes instead
' of throwing.
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Guid
Imports System.Threading
Imports MelneNor
Imports EvteVik.EvteVik
Imports System.Data.OleDb


Public Class clsAccdb

  ' #########################################################################################
  ' access db
  ' #########################################################################################
  Public Shared Sub CreateDb(ByVal destFilename As String)
    Try
      'file mdb exists
      If File.Exists(destFilename) Then
        ' An existing database is never overwritten; the user is told and the call returns without
        ' copying.
        MyMsgBox.Show(clsGlobal.Rm.GetString("ACCDB_CREATEDB_FILEEXISTS", "Datenbank {0} existiert bereits!", destFilename), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
        Exit Sub
      End If
      FileDirectoryCreate(destFilename)
      Dim d As String = Path.GetExtension(destFilename)
      ' The template is picked by the target's extension, so a .accdb target copies
      ' Template\NcData10.accdb from the application folder; overwrite is off.
      File.Copy(Path.Combine(AppDir(), "Template\NcData10" & d), destFilename, False)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Shared Function IsDbClose(ByVal sMdbFile As String, ByVal bolMsg As Boolean) As Boolean
    Try
      ' A missing database counts as not closed, the same result as an open one.
      If Not File.Exists(sMdbFile) Then Return False
      Dim ldb As String = ""
      If sMdbFile.EndsWith(".mdb", StringComparison.CurrentCultureIgnoreCase) Then
        ldb = Path.ChangeExtension(sMdbFile, ".ldb")
      Else
        ldb = Path.ChangeExtension(sMdbFile, ".laccdb")
      End If
      If File.Exists(ldb) Then
        'Access Datenbank oeffnen!
        Dim dbeng As New Microsoft.Office.Interop.Access.Dao.DBEngine
        Dim dbdb As Microsoft.Office.Interop.Access.Dao.Database
        ' Opening and closing through DAO lets the engine remove a lock file that no active user
        ' holds; the short wait gives it time before the second check.
        dbdb = dbeng.OpenDatabase(sMdbFile)
        'now db is open and locked by access
        dbdb.Close()
        Application.DoEvents()
        Thread.Sleep(100)
      End If
      If File.Exists(ldb) Then
        If bolMsg Then MyMsgBox.Show(clsGlobal.Rm.GetString("Err_IsDbClose", "Die Datenbank: '{0}' ist geöffnet!", sMdbFile), MsgBoxStyle.Critical)
        Return False
      End If
      Return True
    Catch ex As Exception
      If bolMsg Then MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return False
    End Try

  End Function

End Class
