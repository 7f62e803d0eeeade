' Compiled only when APP is neither 2 nor 4. CreateSpsMachine lets the user pick files and derives
' a machine name from each file through placeholder templates in the StA settings. It then inserts
' a MACHINE row for each name not yet in the database, using the same templates for the machine,
' pepscall and dnccall columns. FileParts supplies the path, name and extension those templates
' expand to. Errors are reported in a message box instead of being thrown to the caller.
#If APP <> 2 And APP <> 4 Then
Imports MelneNor
Imports BrariTro
Imports EvteVik
Imports MelneNorSettings


Public Class clsMachine
  Public Shared Sub CreateSpsMachine()
    Try
      Dim Dir As String = ""
      Dim Filt As String = ""
      Dim File As String = ""
      Dim Path As String = ""
      Dim FileName As String = ""
      Dim Extension As String = ""

      Dim salFiles() As String
      Dim Cmd As System.Data.Common.DbCommand = Nothing
      Dim Sql As String = ""
      Dim Wert As String = ""

      Dir = clsGlobal.Settings.MachineInitDir
      Filt = clsGlobal.Settings.MachineFilter
      Dim frm As OpenFileDialog = New OpenFileDialog
      With frm
        .InitialDirectory = Dir
        .Filter = Filt
        .Multiselect = True
        .CheckFileExists = True
        ' The dialog is owned by the host window handle taken from the command line. Cancelling
        ' returns before any database work starts.
        If frm.ShowDialog(New MelneNor.WindowWrapper(clsMain._Hwnd)) = Windows.Forms.DialogResult.OK Then
          salFiles = .FileNames
        Else
          Return
        End If
      End With

      If salFiles.Count = 0 Then Return

      ' One connection, built from the camera settings value DcCnn, serves every selected file.
      ' The Using block closes it after the loop or on an exception.
      Dim CamCnn As String = CStr(clsGlobal.StACam("DcCnn", ""))
      Dim PfC As New BrariTroCls(CamCnn)
      PfC.Init()
      Dim cn = PfC.Pf.CreateConnection
      cn.ConnectionString = PfC.CnnStr
      Using cn
      If cn.State = ConnectionState.Closed Then cn.Open()

      For Each File In salFiles
        FileParts(File, Path, FileName, Extension)
        ' Placeholders are replaced case-insensitively. For "C:\Nc\Mill.mpf", the default
        ' "$(filename)" gives "Mill", while "$(file)" and "$(machine)" both give the full path. An
        ' empty template falls back to the full path.
        Wert = CStr(clsGlobal.StA("MachineDefaultMachine", "$(filename)"))
        If Wert <> vbNullString Then
          Wert = Replace(Wert, "$(machine)", File, 1, -1, CompareMethod.Text)
          Wert = Replace(Wert, "$(filename)", FileName, 1, -1, CompareMethod.Text)
          Wert = Replace(Wert, "$(file)", File, 1, -1, CompareMethod.Text)
          Wert = Replace(Wert, "$(path)", Path, 1, -1, CompareMethod.Text)
          Wert = Replace(Wert, "$(extension)", Extension, 1, -1, CompareMethod.Text)
        Else
          Wert = File
        End If

        ' A name whose row count is not zero is skipped without notice. NZ turns a null scalar
        ' into 0.
        Sql = "SELECT COUNT(*) FROM MACHINE WHERE MACHINE = @MACHINE"
        Cmd = cn.CreateCommand
        Cmd.CommandText = Sql
        Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, "@MACHINE", DbType.String, 100, Wert))
        clsDbPf.CommandFix(Cmd)
        If CInt(clsCamman.NZ(Cmd.ExecuteScalar(), CInt(0))) = 0 Then   'Noch nicht vorhanden
          ' Because the count was zero, this query returns no rows. It only loads the column
          ' schema into dt, whose name "MACHINE" is then reused for the INSERT.
          Sql = "SELECT * FROM MACHINE WHERE MACHINE = @MACHINE"
          Cmd = cn.CreateCommand
          Cmd.CommandText = Sql
          Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, "@MACHINE", DbType.String, 100, Wert))
          clsDbPf.CommandFix(Cmd)
          Dim dt As New DataTable("MACHINE")
          dt.Load(Cmd.ExecuteReader())
          Dim colsI As New List(Of String)
          Dim parsI As New List(Of String)
          ' A fresh command keeps the lookup's @MACHINE parameter from being carried into the
          ' INSERT.
          Cmd = cn.CreateCommand    'Parameter ab hier neu übernehmen
          For Each dc As DataColumn In dt.Columns
            'DefaultValue
            If dc.ColumnName.ToLower = "machine" Then
              Wert = CStr(clsGlobal.StA("MachineDefault" & dc.ColumnName, "$(filename)"))
              If Wert <> vbNullString Then
                Wert = Replace(Wert, "$(machine)", File, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(filename)", FileName, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(file)", File, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(path)", Path, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(extension)", Extension, 1, -1, CompareMethod.Text)
                Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, "@" & dc.ColumnName, clsDbPf.GetDbType(dc.DataType), Wert))
              Else
                Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, "@" & dc.ColumnName, clsDbPf.GetDbType(dc.DataType), File))
              End If
              colsI.Add(dc.ColumnName)
              parsI.Add("@" & dc.ColumnName)

            ElseIf dc.ColumnName.ToLower = "pepscall" Then
              Wert = CStr(clsGlobal.StA("MachineDefault" & dc.ColumnName, """C:\Projects\Sample\Sample\bin\Debug\Sample.exe"" ""C:\Cam\SpsInfo.txt"""))
              If Wert <> vbNullString Then
                Wert = Replace(Wert, "$(machine)", File, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(filename)", FileName, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(file)", File, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(path)", Path, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(extension)", Extension, 1, -1, CompareMethod.Text)
                Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, "@" & dc.ColumnName, clsDbPf.GetDbType(dc.DataType), Wert))
                colsI.Add(dc.ColumnName)
                parsI.Add("@" & dc.ColumnName)
              End If

            ElseIf dc.ColumnName.ToLower = "dnccall" Then
              Wert = CStr(clsGlobal.StA("MachineDefault" & dc.ColumnName, "$(file)"))
              If Wert <> vbNullString Then
                Wert = Replace(Wert, "$(machine)", File, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(filename)", FileName, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(file)", File, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(path)", Path, 1, -1, CompareMethod.Text)
                Wert = Replace(Wert, "$(extension)", Extension, 1, -1, CompareMethod.Text)
                Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, "@" & dc.ColumnName, clsDbPf.GetDbType(dc.DataType), Wert))
                colsI.Add(dc.ColumnName)
                parsI.Add("@" & dc.ColumnName)
              End If

            Else
              Wert = CStr(clsGlobal.StA("MachineDefault" & dc.ColumnName, ""))
              If Wert <> vbNullString Then
                Cmd.Parameters.Add(clsDbPf.CreateParameter(Cmd, "@" & dc.ColumnName, clsDbPf.GetDbType(dc.DataType), Wert))
                colsI.Add(dc.ColumnName)
                parsI.Add("@" & dc.ColumnName)
              End If
            End If
          Next
          ' Column names come from the schema and the values stay parameterised. For the columns
          ' MACHINE and DNCCALL this gives "INSERT INTO MACHINE (MACHINE, DNCCALL)
          ' VALUES(@MACHINE, @DNCCALL)".
          Sql = "INSERT INTO " & dt.TableName & " (" & String.Join(", ", colsI.ToArray) & ") VALUES(" & String.Join(", ", parsI.ToArray) & ")"
          Cmd.CommandText = Sql
          clsDbPf.CommandFix(Cmd)
          Cmd.ExecuteNonQuery()
        End If
      Next
      End Using
    Catch ex As Exception
      ' An exception ends the whole loop, and rows inserted for earlier files remain, since no
      ' transaction is used.
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Splits at the last backslash or slash and last dot; Path gets no trailing backslash. "C:\Nc\Mill.mpf":
  ''' P=6, E=11, so Path "C:\Nc", FileName "Mill", Extension "mpf". Empty or blank input returns
  ''' False with all three empty.
  ''' </summary>
  Public Shared Function FileParts(ByVal File As String, ByRef Path As String, ByRef FileName As String, ByRef Extension As String) As Boolean
    Try
      Dim L, P As Long, E As Long
      L = Len(Trim(File))
      If L = 0 Then
        Path = ""
        FileName = ""
        Extension = ""
        Return False
      End If
      ' Taking the later of the last backslash and the last slash lets either separator end the
      ' directory part.
      P = Math.Max(InStrRev(File, "\", L, CompareMethod.Text), InStrRev(File, "/", L, CompareMethod.Text))
      E = InStrRev(File, ".", L, CompareMethod.Text)
      ' A dot before the last separator belongs to a directory. In "C:\a.b\Mill", E=5 < P=7, so E
      ' becomes 0 and the result is FileName "Mill" with no extension.
      If E < P Then E = 0
      If P = 0 Then
        Path = ""
      Else
        Path = Mid(File, 1, P - 1)
      End If
      If E = 0 Then
        ' "C:\x\.cfg" takes the other branch: P=5 and E=6, giving an empty FileName and Extension
        ' "cfg". A trailing dot yields an empty Extension, because Mid past the end returns "".
        FileName = Mid(File, P + 1)
        Extension = ""
      Else
        FileName = Mid(File, P + 1, E - (P + 1))
        Extension = Mid(File, E + 1)
      End If
      Return True
    Catch ex As Exception
      ' Any exception is shown and reported as False, leaving the ByRef outputs as far as they
      ' were set.
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

End Class
#End If
