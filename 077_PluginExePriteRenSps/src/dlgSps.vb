' Imports the data of every numbered section of an SPS INI file as soon as the dialog is shown.
' For each section it looks up machine settings through clsCamman. It then copies the DATA,
' ELECTRODE, NEST and EXTRA rows of a reference file onto the section's electrode file name,
' overlaying values from that INI section, and has clsWord create a document. CopyRecordset reads
' the reference rows, lets GetCmdIns or GetCmdUpd build one statement per table and runs the four
' statements in one transaction. Only when every section succeeds is the INI file moved or deleted
' and the dialog closed.
Imports System.Data.Common
Imports System.IO
Imports MelneNor
Imports MelneNor.MyForm
Imports BrariTro
Imports MelneNorIniFile.MelneNorIniFile

Public Class dlgSps

    Private Sub dlgSps_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) _
        Handles MyBase.FormClosing

        Try
            ' A failure to save the layout is only reported; e.Cancel is not set, so the dialog
            ' still closes.
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgSps_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' The resource key is the form's Name plus "_Text", so renaming the form changes which
            ' text is looked up; the German string is the fallback.
            Text = clsGlobal.Rm.GetString(Name & "_Text", "SPS - CAMMAN 7.0 Schnittstelle")
            Icon = My.Resources.icPlugin

            ' Restores the size stored by LayoutSaveSize in FormClosing, then places the dialog at
            ' the mouse cursor.
            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The whole import runs inside Shown, so the dialog is already visible while it works. Every
    ''' early Return leaves the dialog open and skips SpsFileMove, so the SPS file stays where it
    ''' was. The Finally block still resets the wait cursor on those paths.
    ''' </summary>
    Private Sub dlgSps_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim Electrodefile As String
        Dim KeySearch As String
        Dim KeyFn As String
        Dim fn As String
        Dim SpsCount As Integer
        Dim mc As String
        Dim machine As String
        Dim dnccall As String
        Dim CreateFile As Date
        Dim ncdirectory As String
        Dim pepsdirectory As String

        Try
            Me.UseWaitCursor = True

            ' clsWord holds these values in shared properties; they must be set before the loop
            ' because CreateSpsDoc and the create-date handling in GetCmdIns and GetCmdUpd read
            ' them.
            clsWord.pWordClass = clsGlobal.Settings.WordClass
            clsWord.pReferenceFilename = clsGlobal.Settings.WordReferenceFilename
            clsWord.pDocTemplate = clsGlobal.Settings.WordTemplate
            clsWord.pTempFolder = clsGlobal.Settings.WordTempFolder
            ' Boolean settings are handed to clsWord as 1 or 0.
            clsWord.pDocReadOnly = If(clsGlobal.Settings.WordReadOnly, 1, 0)
            clsWord.pCreateDateMode = clsGlobal.Settings.WordCreateDateMode
            clsWord.pDelete = If(clsGlobal.Settings.WordDelete, 1, 0)

            ' Filenamen finden
            KeySearch = clsCamman.CCapFld("Filename")
            ' KeyFn is the INI key name whose value in each section is the reference file name; a
            ' section without it stops the import.
            KeyFn = clsWord.pReferenceFilename

            clsGlobal.Settings.WordSpsFile = clsGlobal.Settings.WordSpsFile

            ' GetSpsCount returns a Long, which is narrowed implicitly into the Integer SpsCount.
            SpsCount = GetSpsCount(KeySearch)


            Electrodefile = ""
            fn = ""
            ncdirectory = ""
            pepsdirectory = ""
            mc = ""
            machine = ""
            dnccall = ""

            If SpsCount > 0 Then

                ProgressBar1.Minimum = 0
                ' Each section takes two steps plus one final step: with SpsCount = 3 the maximum
                ' is 7, section 1 sets 1 and then 2, section 3 sets 5 and then 6, and the end sets
                ' 7.
                ProgressBar1.Maximum = 2 * SpsCount + 1
                ProgressBar1.Value = 0

                ' 1 bis SpsCount
                For i As Integer = 1 To SpsCount

                    ' Odd value = section started, even value = section finished.
                    ProgressBar1.Value = 2 * i - 1

                    ' This value becomes the target file name in CopyRecordset and is also passed
                    ' to CreateSpsDoc.
                    Electrodefile = GetINIValue(clsGlobal.Settings.WordSpsFile, CStr(i), KeySearch)

                    ToolStripStatusLabel1.Text = clsGlobal.Rm.GetString("msg_120", "SPS Datenimport {0} von {1} ({2}='{3}')", i, SpsCount,
                                                              KeySearch, Electrodefile)

                    fn = GetINIValue(clsGlobal.Settings.WordSpsFile, CStr(i), KeyFn)

                    ' In Visual Basic a string compared with Nothing equals it when empty, so an
                    ' empty value is rejected as well as a missing one.
                    If fn Is Nothing OrElse fn = Nothing Then
                        Call MyMsgBox.Show(clsGlobal.Rm.GetString("msg_111", "{0} fehlt!", KeyFn), MsgBoxStyle.Information,
                                           clsGlobal.Rm.GetString("msg_100", "Information"))
                        Return
                    End If

                    ' mc and machine are passed in empty and are afterwards used as the lookup
                    ' arguments for every machine column below; a False result aborts the whole
                    ' import.
                    If clsCamman.GetMachine(fn, mc, machine) = False Then
                        Call MyMsgBox.Show(clsGlobal.Rm.GetString("msg_111", "{0} fehlt!", "machine"), MsgBoxStyle.Information,
                                           clsGlobal.Rm.GetString("msg_100", "Information"))
                        Return
                    End If

                    ' dnccall is used here only as a file path whose timestamp may serve as the
                    ' create date.
                    dnccall = clsCamman.MachineColumnValueGet("dnccall", mc, machine, fn)
                    ' Each entry starts at the default Date. When neither file exists it stays
                    ' there, which the ToOADate > 0
                    ' checks ignore.
                    CreateFile = Nothing
                    ' The dnccall file takes precedence over the mc file; the chosen timestamp
                    ' reaches GetCmdIns and GetCmdUpd as CreateDate.
                    If File.Exists(dnccall) Then
                        ' Die Datei dinccall existiert, der Eintrag steht also in der sqlite User-Datenbank
                        CreateFile = File.GetLastWriteTime(dnccall)
                    ElseIf File.Exists(mc) Then
                        ' Die Datei dinccall existiert nicht, nehme Änderungstag der Quell-Datenbank
                        CreateFile = File.GetLastWriteTime(mc)
                    End If

                    ncdirectory = clsCamman.MachineColumnValueGet("ncdirectory", mc, machine, fn)
                    ' Empty and missing values both abort, because of the Nothing comparison.
                    If ncdirectory = Nothing Then
                        Call MyMsgBox.Show(clsGlobal.Rm.GetString("msg_111", "{0} fehlt!", "ncdirectory"), MsgBoxStyle.Information,
                                           clsGlobal.Rm.GetString("msg_100", "Information"))
                        Return
                    End If

                    pepsdirectory = clsCamman.MachineColumnValueGet("pepsdirectory", mc, machine, fn)
                    If pepsdirectory = Nothing Then
                        Call MyMsgBox.Show(clsGlobal.Rm.GetString("msg_111", "{0} fehlt!", "pepsdirectory"), MsgBoxStyle.Information,
                                           clsGlobal.Rm.GetString("msg_100", "Information"))
                        Return
                    End If

                    ' The extension is stored in the global settings rather than a local, so each
                    ' section overwrites the value left by the previous one.
                    clsGlobal.Settings.MachineDefaultNcFileExtension = clsCamman.MachineColumnValueGet("ncfileextension", mc, machine, fn)
                    If clsGlobal.Settings.MachineDefaultNcFileExtension = Nothing Then
                        Call MyMsgBox.Show(clsGlobal.Rm.GetString("msg_111", "{0} fehlt!", "ncfileextension"), MsgBoxStyle.Information,
                                           clsGlobal.Rm.GetString("msg_100", "Information"))
                        Return
                    End If

                    ' The section number is passed so that the overlay values come from the same
                    ' INI section as this electrode file.
                    If CopyRecordset(Electrodefile, fn, i.ToString, CreateFile) = False Then
                        Return
                    End If

                    ' The document is created only after the database rows for this section were
                    ' committed.
                    If clsWord.CreateSpsDoc(ncdirectory, pepsdirectory, Electrodefile) = False Then
                        Return
                    End If

                    ProgressBar1.Value = 2 * i

                Next

            End If

            ' Also reached when SpsCount is 0, so a file without numbered sections is moved or
            ' deleted at once.
            SpsFileMove()
            ProgressBar1.Value = ProgressBar1.Maximum

            ' Closing raises FormClosing, which saves the layout.
            Me.Close()


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Counts consecutive sections "1", "2", … in the SPS file that carry Key, stopping at the
    ''' first gap. With sections 1, 2 and 4 it returns 2, so section 4 is never imported.
    ''' </summary>
    Public Function GetSpsCount(Key As String) As Long
        Dim i As Long

        i = 0
        ' An empty value counts as missing, so it ends the count just like an absent section.
        Do Until GetINIValue(clsGlobal.Settings.WordSpsFile, (i + 1).ToString, Key) = Nothing
            i = i + 1
        Loop

        GetSpsCount = i
    End Function

    ''' <summary>
    ''' Disposes of the processed SPS file: it is moved into clsWord.pTempFolder when that folder
    ''' exists, otherwise it is deleted.
    ''' </summary>
    Public Sub SpsFileMove()


        Dim Fn As String
        Dim Fn2 As String

        Fn = clsGlobal.Settings.WordSpsFile

        If Directory.Exists(clsWord.pTempFolder) Then

            ' Only the file name is kept and joined with a backslash, so the file lands directly
            ' in the temp folder.
            Fn2 = clsWord.pTempFolder & "\" & Path.GetFileName(clsGlobal.Settings.WordSpsFile)

            ' File.Move fails when the target already exists, so an older copy with the same name
            ' is removed first.
            If File.Exists(Fn2) Then File.Delete(Fn2)
            File.Move(Fn, Fn2)
        Else
            File.Delete(Fn)
        End If

    End Sub


    ''' <summary>
    ''' fn is the target (electrode) file name and fnRef the reference file name whose rows are
    ''' copied. Section selects the INI section used for overlay values. CreateDate is the file
    ''' timestamp from the caller, or the default Date when none was found. Returns False after
    ''' showing the error, which makes the caller stop.
    ''' </summary>
    Public Function CopyRecordset(fn As String, fnRef As String, Section As String, CreateDate As Date) As Boolean

        Dim DbCnnStr As String
        Dim DbC As BrariTroCls
        Dim DbCnn As DbConnection

        ' Referenz-Tabelle
        Dim strSqlSel1 As String
        Dim strSqlSel2 As String
        Dim strSqlSel3 As String
        Dim strSqlSel4 As String
        ' insert or update
        Dim dbCmd5 As DbCommand
        Dim dbCmd6 As DbCommand
        Dim dbCmd7 As DbCommand
        Dim dbCmd8 As DbCommand
        ' Referenz-Tabelle
        Dim dbCmd1 As DbCommand
        Dim dbCmd2 As DbCommand
        Dim dbCmd3 As DbCommand
        Dim dbCmd4 As DbCommand

        Dim dt1 As DataTable
        Dim dt2 As DataTable
        Dim dt3 As DataTable
        Dim dt4 As DataTable

        Dim lstFields As List(Of String)
        Dim lstValues As List(Of String)


        Dim dbTx As DbTransaction
        Dim cnt As Integer


        Try

            ' Parameter
            DbCnnStr = CStr(clsGlobal.StACam("DcCnn", ""))

            ' Datenbank öffnen
            DbC = New BrariTroCls(DbCnnStr)
            DbC.Init()
            DbCnn = DbC.Pf.CreateConnection()
            ' The provider factory in DbC.Pf creates the connection, so the provider type comes
            ' from the configured connection string rather than from this code.
            DbCnn.ConnectionString = DbC.CnnStr

            ' Variablen initialisieren
            strSqlSel1 = ""
            strSqlSel2 = ""
            strSqlSel3 = ""
            strSqlSel4 = ""

            dbCmd1 = Nothing
            dbCmd2 = Nothing
            dbCmd3 = Nothing
            dbCmd4 = Nothing
            dbCmd5 = Nothing
            dbCmd6 = Nothing
            dbCmd7 = Nothing
            dbCmd8 = Nothing

            ' These DataTable names are used by GetCmdIns and GetCmdUpd as the SQL table names, so
            ' they must match the database tables.
            dt1 = New DataTable("DATA")
            dt2 = New DataTable("ELECTRODE")
            dt3 = New DataTable("NEST")
            dt4 = New DataTable("EXTRA")

            lstFields = New List(Of String)
            lstValues = New List(Of String)
            dbTx = Nothing


            '************************************************
            ' DB-Commands fertig machen und ausführen
            ' Daten aus DATA Referenz
            '************************************************

            If DbCnn.State = ConnectionState.Closed Then DbCnn.Open()


            strSqlSel1 = "SELECT COUNT(*) FROM DATA WHERE FILENAME = @FILENAME"

            dbCmd5 = DbCnn.CreateCommand()
            dbCmd5.CommandText = strSqlSel1
            dbCmd5.Parameters.Add(clsDbPf.CreateParameter(dbCmd5, "@FILENAME", DbType.String, 225, fn))
            clsDbPf.CommandFix(dbCmd5)
            ' Only DATA is checked for the target file name, and this single count decides between
            ' insert and update for all four tables. NZ turns a null scalar into 0.
            cnt = CInt(clsCamman.NZ(dbCmd5.ExecuteScalar(), 0))

            strSqlSel1 = "SELECT * FROM DATA WHERE FILENAME = @FILENAME"

            dbCmd1 = DbCnn.CreateCommand()
            dbCmd1.CommandText = strSqlSel1
            ' The four reference queries use fnRef, whereas the count above used fn.
            dbCmd1.Parameters.Add(clsDbPf.CreateParameter(dbCmd1, "@FILENAME", DbType.String, 225, fnRef))
            clsDbPf.CommandFix(dbCmd1)
            dt1.Load(dbCmd1.ExecuteReader())


            strSqlSel2 = "SELECT * FROM ELECTRODE WHERE FILENAME = @FILENAME"

            dbCmd2 = DbCnn.CreateCommand()
            dbCmd2.CommandText = strSqlSel2
            dbCmd2.Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@FILENAME", DbType.String, 225, fnRef))
            clsDbPf.CommandFix(dbCmd2)
            dt2.Load(dbCmd2.ExecuteReader())


            strSqlSel3 = "SELECT * FROM NEST WHERE FILENAME = @FILENAME"

            dbCmd3 = DbCnn.CreateCommand()
            dbCmd3.CommandText = strSqlSel3
            dbCmd3.Parameters.Add(clsDbPf.CreateParameter(dbCmd3, "@FILENAME", DbType.String, 225, fnRef))
            clsDbPf.CommandFix(dbCmd3)
            dt3.Load(dbCmd3.ExecuteReader())

            strSqlSel4 = "SELECT * FROM EXTRA WHERE FILENAME = @FILENAME"

            dbCmd4 = DbCnn.CreateCommand()
            dbCmd4.CommandText = strSqlSel4
            dbCmd4.Parameters.Add(clsDbPf.CreateParameter(dbCmd4, "@FILENAME", DbType.String, 225, fnRef))
            clsDbPf.CommandFix(dbCmd4)
            dt4.Load(dbCmd4.ExecuteReader())

            ' dbCmd5 is replaced here, so the count command is no longer used; the four fresh
            ' commands receive their text and parameters from GetCmdIns or GetCmdUpd.
            dbCmd5 = DbCnn.CreateCommand()
            dbCmd6 = DbCnn.CreateCommand()
            dbCmd7 = DbCnn.CreateCommand()
            dbCmd8 = DbCnn.CreateCommand()

            ' With no DATA row for fn every table gets an INSERT, otherwise every table gets an
            ' UPDATE keyed on fn.
            If cnt = 0 Then
                GetCmdIns(fnRef, fn, dbCmd5, dt1, Section, CreateDate)
                GetCmdIns(fnRef, fn, dbCmd6, dt2, Section, CreateDate)
                GetCmdIns(fnRef, fn, dbCmd7, dt3, Section, CreateDate)
                GetCmdIns(fnRef, fn, dbCmd8, dt4, Section, CreateDate)

            Else
                GetCmdUpd(fnRef, fn, dbCmd5, dt1, Section, CreateDate)
                GetCmdUpd(fnRef, fn, dbCmd6, dt2, Section, CreateDate)
                GetCmdUpd(fnRef, fn, dbCmd7, dt3, Section, CreateDate)
                GetCmdUpd(fnRef, fn, dbCmd8, dt4, Section, CreateDate)
            End If

            ' Transaction beginnen
            dbTx = DbCnn.BeginTransaction()

            ' Transaction über alle Commands setzen
            dbCmd5.Transaction = dbTx
            ' All four statements share one transaction, so either all tables change for this file
            ' name or none do.
            dbCmd6.Transaction = dbTx
            dbCmd7.Transaction = dbTx
            dbCmd8.Transaction = dbTx

            Try
                ' Command Text ausführen
                dbCmd5.ExecuteNonQuery()
                dbCmd6.ExecuteNonQuery()
                dbCmd7.ExecuteNonQuery()
                dbCmd8.ExecuteNonQuery()
                dbTx.Commit()
            Catch ex As Exception
                ' The rollback undoes the statements already run, and the rethrow hands the error
                ' to the outer Catch, which reports it and returns False.
                dbTx.Rollback()
                Throw
            End Try

            If (DbCnn.State = ConnectionState.Open) Then
                DbCnn.Close()
            End If

            CopyRecordset = True

        Catch ex As Exception
            ' This catches everything from opening the connection through parse errors in the
            ' parameter builders; the connection is closed before returning False.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            If DbCnn IsNot Nothing AndAlso DbCnn.State = ConnectionState.Open Then
                DbCnn.Close()
            End If
            CopyRecordset = False
        End Try

    End Function

    ''' <summary>
    ''' Builds an INSERT that copies the first reference row of dt1 under the name fn. Each column
    ''' keeps the reference value unless the rules for filename, programnumber, createdate or the
    ''' INI overlay replace it. CommandFix is applied once all parameters are attached.
    ''' </summary>
    Private Sub GetCmdIns(fnRef As String, fn As String, ByRef dbCmd2 As DbCommand, ByRef dt1 As DataTable,
                          Section As String, CreateDate As Date)


        Dim lstFields As New List(Of String)
        Dim lstValues As New List(Of String)

        Dim row1 As DataRow

        Dim Key As String
        Dim SpsValue As String

        Dim Sql As String


        ' Columns aufnehmen
        For Each col1 As DataColumn In dt1.Columns
            lstFields.Add(col1.ColumnName)
            ' Placeholders are the column names with "@", so each parameter added below must carry
            ' exactly the same name.
            lstValues.Add("@" + col1.ColumnName)
        Next

        ' Only the first reference row is copied; an empty table makes Rows(0) throw, which
        ' CopyRecordset reports as a failure.
        row1 = dt1.Rows(0)

        Key = ""
        SpsValue = ""

        ' Insert-Command
        Sql = "INSERT INTO " & dt1.TableName & " (" & String.Join(", ", lstFields.ToArray()) & ") " &
              "VALUES(" & String.Join(", ", lstValues.ToArray()) & ")"
        ' For column list FILENAME, NUMBER, X the text is "INSERT INTO DATA (FILENAME, NUMBER, X)
        ' VALUES(@FILENAME, @NUMBER, @X)".
        dbCmd2.CommandText = Sql


        ' Parameter fn setzen
        For Each col1 As DataColumn In dt1.Columns

            ' Both filename and programnumber receive the target name fn, not a value from the
            ' reference row or the INI file.
            If col1.ColumnName.ToLower = "filename" Then
                ' Eintrag Original Quelle 1
                ' Mit diesem Eintrag dann wieder DATA füllen
                dbCmd2.Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName, clsDbPf.GetDbType(col1.DataType), fn))

            ElseIf col1.ColumnName.ToLower = "programnumber" Then
                ' Eintrag Datensatz Original Quelle 1
                dbCmd2.Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName, clsDbPf.GetDbType(col1.DataType), fn))

            ElseIf col1.ColumnName.ToLower = "createdate" Then
                ' Create Datum

                Dim obj As DbParameter
                ' The reference row's create date is the starting value; the mode below may
                ' replace it.
                obj = clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName, clsDbPf.GetDbType(col1.DataType), row1(col1.ColumnName))

                ' Wenn nicht FnOriginal 1 gleich FN Datensatz, dann mit Daten aus Originaldatei 1 füllen
                If fnRef.ToLower <> fn.ToLower Then
                    obj.Value = row1(col1.ColumnName)
                End If

                ' The INI-file mode prefers the INI value and falls back to CreateDate. The file
                ' mode uses only CreateDate. Any other mode uses only the INI value. In every mode
                ' the reference value remains when nothing applies.
                Select Case clsWord.pCreateDateMode
                    Case clsAllUserSettings.enumWordCreateDateMode.Date_Ini_File_CopyRow
                        ' Createdate aus Sps-Datei

                        ' Key = Spalte in CAMMAN
                        Key = clsCamman.CCapFld(col1.ColumnName)
                        ' Sps-Wert suchen 
                        SpsValue = clsCamman.NZ(GetINIValue(clsGlobal.Settings.WordSpsFile, Section, Key), "")

                        ' Example: INI value empty and CreateDate from the dnccall file → that
                        ' timestamp. CreateDate at the default Date has ToOADate 0 → the reference
                        ' date stays.
                        If SpsValue.Length = 0 Then
                            If CreateDate.ToOADate > 0 Then
                                obj.Value = CreateDate
                            End If
                        Else
                            ' Parsed with the current culture; text that does not parse throws and
                            ' fails the whole section.
                            obj.Value = DateTime.Parse(SpsValue)
                        End If

                    Case clsAllUserSettings.enumWordCreateDateMode.Date_File_CopyRow
                        ' Creadate vom Quell 1-Dokument an CreateDate übergeben
                        If CreateDate.ToOADate > 0 Then
                            obj.Value = CreateDate
                        End If

                    Case Else
                        ' Key = Spalte in CAMMAN
                        Key = clsCamman.CCapFld(col1.ColumnName)
                        ' Sps-Wert suchen 
                        SpsValue = clsCamman.NZ(GetINIValue(clsGlobal.Settings.WordSpsFile, Section, Key), "")

                        If SpsValue.Length > 0 Then
                            obj.Value = DateTime.Parse(SpsValue)
                        End If

                End Select

                ' Datum Parameter setzen
                dbCmd2.Parameters.Add(obj)

            ElseIf col1.ColumnName.ToLower = "number" Then
                ' Eintrag Original Quelle 1
                dbCmd2.Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName, clsDbPf.GetDbType(col1.DataType),
                                                              row1(col1.ColumnName)))
            Else
                ' ProgramNumber, FileName und Number nicht überschreiben

                ' Key = Spalte in CAMMAN
                Key = clsCamman.CCapFld(col1.ColumnName)
                ' Sps-Wert suchen 
                SpsValue = clsCamman.NZ(GetINIValue(clsGlobal.Settings.WordSpsFile, Section, Key), "")


                ' Eintrag Original Quelle 1
                Dim Obj As DbParameter

                ' Every other column starts with the reference value and is overwritten only when
                ' the INI section has a non-empty value for the column's mapped key.
                Obj = clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName,
                                              clsDbPf.GetDbType(col1.DataType),
                                              row1(col1.ColumnName))


                ' Wenn nicht Fn Orginal 1 gleich FN Datensatz, dann mit Daten aus Originaldatei 1 füllen
                If StrComp(fnRef, fn, CompareMethod.Text) <> 0 Then
                    Obj.Value = row1(col1.ColumnName)
                End If

                If SpsValue.Length > 0 Then
                    ' The INI text is converted by column type: "12" for an Int32 column becomes
                    ' 12, and "True" for a Boolean column becomes True. Types not listed here,
                    ' such as Decimal, receive the raw string.
                    If col1.DataType Is GetType(Boolean) Then
                        ' boolean
                        Obj.Value = CBool(SpsValue)

                    ElseIf col1.DataType Is GetType(Date) Then
                        ' datetime
                        Obj.Value = DateTime.Parse(SpsValue)

                    ElseIf col1.DataType Is GetType(Double) Then

                        ' CDbl follows the current culture, so "1,5" reads as 1.5 under a German
                        ' culture; a value that does not convert throws.
                        Obj.Value = CDbl(SpsValue)

                    ElseIf col1.DataType Is GetType(Int32) Then

                        Obj.Value = CInt(SpsValue)

                    ElseIf col1.DataType Is GetType(Long) Then

                        Obj.Value = CLng(SpsValue)

                    Else
                        ' String
                        Obj.Value = SpsValue
                    End If
                End If
                dbCmd2.Parameters.Add(Obj)
            End If
        Next

        clsDbPf.CommandFix(dbCmd2)

    End Sub

    ''' <summary>
    ''' Builds an UPDATE that writes the reference row's values, overlaid with INI values, onto
    ''' every row of dt1's table whose FILENAME equals fn. filename and programnumber are left out
    ''' of the SET list, so an existing program number is kept.
    ''' </summary>
    Private Sub GetCmdUpd(fnRef As String, fn As String, ByRef dbCmd2 As DbCommand, ByRef dt1 As DataTable,
                          Section As String, CreateDate As Date)


        Dim lstFields As New List(Of String)

        Dim row1 As DataRow

        Dim Key As String
        Dim SpsValue As String

        Dim Sql As String


        ' Columns aufnehmen
        For Each col1 As DataColumn In dt1.Columns
            ' The SET list and the parameter loop below apply the same exclusion, so placeholders
            ' and parameters stay in step.
            If Not col1.ColumnName.ToLower = "filename" AndAlso Not col1.ColumnName.ToLower = "programnumber" Then
                lstFields.Add(col1.ColumnName & " = @" & col1.ColumnName)
            End If
        Next

        ' As in GetCmdIns, an empty reference table throws here and fails the section.
        row1 = dt1.Rows(0)

        Key = ""
        SpsValue = ""

        ' Update-Command
        Sql = "UPDATE " & dt1.TableName & " SET " & String.Join(", ", lstFields.ToArray()) & " " &
              "WHERE FILENAME = @FILENAME"
        ' For columns FILENAME, NUMBER, X the text is "UPDATE DATA SET NUMBER = @NUMBER, X = @X
        ' WHERE FILENAME = @FILENAME".
        dbCmd2.CommandText = Sql


        ' Parameter fn setzen
        For Each col1 As DataColumn In dt1.Columns

            If Not col1.ColumnName.ToLower = "filename" AndAlso Not col1.ColumnName.ToLower = "programnumber" Then


                ' Same create-date rules as in GetCmdIns: the reference value first, then replaced
                ' according to pCreateDateMode.
                If col1.ColumnName.ToLower = "createdate" Then
                    ' Create Datum

                    Dim obj As DbParameter
                    obj = clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName, clsDbPf.GetDbType(col1.DataType), row1(col1.ColumnName))

                    ' Wenn nicht FnOriginal 1 gleich FN Datensatz, dann mit Daten aus Originaldatei 1 füllen
                    If fnRef.ToLower <> fn.ToLower Then
                        obj.Value = row1(col1.ColumnName)
                    End If

                    Select Case clsWord.pCreateDateMode
                        Case clsAllUserSettings.enumWordCreateDateMode.Date_Ini_File_CopyRow
                            ' Createdate aus SPS-Datei

                            ' Key = Spalte in CAMMAN
                            Key = clsCamman.CCapFld(col1.ColumnName)
                            ' Sps-Wert suchen 
                            SpsValue = ""
                            SpsValue = clsCamman.NZ(GetINIValue(clsGlobal.Settings.WordSpsFile, Section, Key), "")

                            ' An empty INI value falls back to CreateDate only when it is not the
                            ' default Date, whose ToOADate is 0.
                            If SpsValue.Length = 0 Then
                                If CreateDate.ToOADate > 0 Then
                                    obj.Value = CreateDate
                                End If
                            Else
                                obj.Value = DateTime.Parse(SpsValue)
                            End If

                        Case clsAllUserSettings.enumWordCreateDateMode.Date_File_CopyRow
                            ' Creadate vom Quell 1-Dokument an CreateDate übergeben
                            If CreateDate.ToOADate > 0 Then
                                obj.Value = CreateDate
                            End If

                        Case Else
                            ' Key = Spalte in CAMMAN
                            Key = clsCamman.CCapFld(col1.ColumnName)
                            ' Sps-Wert suchen 
                            SpsValue = ""
                            SpsValue = clsCamman.NZ(GetINIValue(clsGlobal.Settings.WordSpsFile, Section, Key), "")

                            ' Only a non-empty INI value replaces the reference date; an
                            ' unparsable one throws.
                            If SpsValue.Length > 0 Then
                                obj.Value = DateTime.Parse(SpsValue)
                            End If

                    End Select

                    ' Parameter setzen
                    dbCmd2.Parameters.Add(obj)

                ElseIf col1.ColumnName.ToLower = "number" Then
                    ' Eintrag Original Quelle 1
                    dbCmd2.Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName, clsDbPf.GetDbType(col1.DataType),
                                                                  row1(col1.ColumnName)))
                Else
                    ' ProgramNumber, FileName und Number nicht überschreiben

                    ' Key = Spalte in CAMMAN
                    Key = clsCamman.CCapFld(col1.ColumnName)
                    ' Sps-Wert suchen
                    SpsValue = clsCamman.NZ(GetINIValue(clsGlobal.Settings.WordSpsFile, Section, Key), "")

                    ' Eintrag Original Quelle 1
                    Dim Obj As DbParameter

                    ' The reference value is the default; a non-empty INI value for the mapped key
                    ' replaces it after type conversion.
                    Obj = clsDbPf.CreateParameter(dbCmd2, "@" & col1.ColumnName, clsDbPf.GetDbType(col1.DataType),
                                                  row1(col1.ColumnName))

                    ' Wenn nicht Fn Orginal 1 gleich FN Datensatz, dann mit Daten aus Originaldatei 1 füllen
                    If StrComp(fnRef, fn, CompareMethod.Text) <> 0 Then
                        Obj.Value = row1(col1.ColumnName)
                    End If

                    If SpsValue.Length > 0 Then
                        ' The same conversion rules as in GetCmdIns apply: Boolean, Date, Double,
                        ' Int32 and Long are converted, and everything else stays a string.
                        If col1.DataType Is GetType(Boolean) Then
                            ' boolean

                            Obj.Value = CBool(SpsValue)

                        ElseIf col1.DataType Is GetType(Date) Then
                            ' datetime

                            Obj.Value = DateTime.Parse(SpsValue)

                        ElseIf col1.DataType Is GetType(Double) Then

                            Obj.Value = CDbl(SpsValue)

                        ElseIf col1.DataType Is GetType(Int32) Then

                            Obj.Value = CInt(SpsValue)

                        ElseIf col1.DataType Is GetType(Long) Then

                            Obj.Value = CLng(SpsValue)

                        Else
                            ' String

                            Obj.Value = SpsValue

                        End If
                    End If
                    dbCmd2.Parameters.Add(Obj)
                End If
            End If
        Next

        ' @FILENAME is added after all SET parameters, matching its position at the end of the
        ' text. This matters where a provider binds parameters by position. It carries the target
        ' fn, so the update hits the target's rows and not the reference rows.
        dbCmd2.Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@FILENAME", clsDbPf.GetDbType(GetType(String)), fn))

        clsDbPf.CommandFix(dbCmd2)


    End Sub

End Class
