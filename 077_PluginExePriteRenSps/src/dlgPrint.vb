' Builds a Word print document from NC files when the dialog is shown, then closes the dialog. It
' copies the Word settings from clsGlobal.Settings into the shared clsWord properties and collects
' the files with the configured extension from a search folder, or falls back to _PrintFile. It
' calls clsWord.PrintDocumentCreate once per file, then saves and activates Word. The other
' members read counts from the INI file named by WordSpsFile and move that file into the temp
' folder. They also copy one reference record per table (DATA, ELECTRODE, NEST, EXTRA) to a target
' filename, merging INI values, inside one transaction built by GetCmdIns or GetCmdUpd.
Imports System.IO

Public Class dlgPrint
    ''' <summary>
    ''' The caller sets this before showing the dialog, because Load and Shown both read it. 0 gives
    ''' the "without winding data" title and Print1 settings; any other value gives the "with
    ''' winding data" title and Print2 settings.
    ''' </summary>
    Public _PrintMode As Integer = 0
    ''' <summary>
    ''' Fallback file used only when the search folder yields no files; double quotes are stripped
    ''' from it before use.
    ''' </summary>
    Public _PrintFile As String = ""


    ''' <summary>
    ''' Saves the window size on every close; an exception is only shown, so it never cancels the
    ''' close.
    ''' </summary>
    Private Sub dlgPrint_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The title's resource key is the form Name plus a suffix, with the German text as the default
    ''' when the key is missing.
    ''' </summary>
    Private Sub dlgPrint_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try


            If _PrintMode = 0 Then
                Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text1", "SPS - Drucken ohne Wickeldaten")
            Else
                Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text2", "SPS - Drucken mit Wickeldaten")
            End If

            Me.Icon = My.Resources.icPlugin

            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)

            MelneNor.MyForm.CursorPosition(Me)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shown does all the work and then closes the form itself. If GetWordApp fails, Exit Sub
    ''' returns early and leaves the dialog open, but the Finally block still resets the cursor,
    ''' status text and progress bar.
    ''' </summary>
    Private Sub dlgPrint_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Me.UseWaitCursor = True

            ' These shared clsWord properties are assigned before GetWordApp and the document
            ' calls below. pDocTemplate is overwritten again with the Print1 or Print2 template
            ' once files are found.
            clsWord.pWordClass = clsGlobal.Settings.WordClass
            clsWord.pReferenceFilename = clsGlobal.Settings.WordReferenceFilename
            clsWord.pDocTemplate = clsGlobal.Settings.WordTemplate
            clsWord.pTempFolder = clsGlobal.Settings.WordTempFolder
            ' Boolean settings become 1 or 0 integer flags for clsWord.
            clsWord.pDocReadOnly = If(clsGlobal.Settings.WordReadOnly, 1, 0)
            clsWord.pCreateDateMode = clsGlobal.Settings.WordCreateDateMode
            ' clsWord acts on 1 only.
            clsWord.pDelete = If(clsGlobal.Settings.WordDelete, 1, 0)


            Dim sSearchDir As String
            Dim sExtension As String

            Dim SortArray() As String = {}
            Dim Count As Long
            Dim y As Long
            Dim sFn As String
            Dim fn As String
            Dim FilenameSingle As String
            Dim PrintMode As Integer
            Dim SpsAllFilename As String

            ' Stays Nothing unless the _PrintFile fallback is taken; the loop below uses it to
            ' choose its branch.
            SpsAllFilename = Nothing

            sSearchDir = clsGlobal.Settings.MachineDefaultMachineExtra03
            sExtension = clsGlobal.Settings.MachineDefaultNcFileExtension


            ' Maps the dialog mode to the value passed to PrintDocumentCreate: 0 gives 1, anything
            ' else gives 2.
            If _PrintMode = 0 Then
                ' Drucken ohne Wickeldaten
                PrintMode = 1
            Else
                ' Drucken mit Wickeldaten
                PrintMode = 2
            End If


            ' A missing folder leaves SortArray empty, so only the fallback can supply a file.
            If Directory.Exists(sSearchDir) Then
                SortArray = System.IO.Directory.GetFiles(sSearchDir, "*." & sExtension)
            End If

            ' _PrintFile is ignored whenever the folder holds at least one matching file.
            If SortArray.Count = 0 Then
                If _PrintFile.Length > 0 Then
                    SpsAllFilename = _PrintFile
                    ' Hochkommata entfernen

                    SpsAllFilename = Replace(SpsAllFilename, Chr(34), Nothing, 1, -1, CompareMethod.Text)
                    ' VB treats Nothing as an empty string here, so a _PrintFile made only of
                    ' quotes is dropped. A value such as "job1" in quotes becomes job1 and becomes
                    ' the single entry.
                    If SpsAllFilename <> Nothing Then
                        SortArray = {SpsAllFilename}
                    End If
                End If
            End If

            If SortArray.Count > 0 Then

                ' Chooses the output document path and template by mode; pDocFile is then closed,
                ' deleted and recreated.
                If PrintMode = 1 Then
                    clsWord.pDocFile = clsGlobal.Settings.Print1File
                    clsWord.pDocTemplate = clsGlobal.Settings.Print1Template
                Else
                    clsWord.pDocFile = clsGlobal.Settings.Print2File
                    clsWord.pDocTemplate = clsGlobal.Settings.Print2Template
                End If

                sFn = clsCamman.CCapFld("filename")


                ' Without a Word instance nothing is created and no source file is deleted.
                If Not clsWord.GetWordApp() Then Exit Sub

                ' Closes the document in Word first, so the file is not held open when it is
                ' deleted and recreated below.
                clsWord.DocumentClose(clsWord.pDocFile)

                If File.Exists(clsWord.pDocFile) Then
                    File.Delete(clsWord.pDocFile)
                End If

                clsWord.DocumentNew(clsWord.pDocFile)


                ' Progress runs from 0 to 2*Count+1, and each file adds one step. With 3 files the
                ' maximum is 7, the loop sets 1, 2 and 3, and the end sets 4.
                Count = SortArray.Count

                ToolStripStatusLabel1.Text = clsGlobal.Rm.GetString("msg_140", "Dateien laden ...")
                ProgressBar1.Minimum = 0
                ProgressBar1.Maximum = 2 * Count + 1
                ProgressBar1.Value = 0

                ' The third argument to PrintDocumentCreate is False for the first file only and
                ' True for every later file.
                For Each FilenameSingle In SortArray
                    ' Folder branch: only the name without extension is passed, and the source
                    ' file is deleted after its page is created.
                    If SpsAllFilename = Nothing Then
                        y += 1
                        ProgressBar1.Value = y

                        fn = Path.GetFileNameWithoutExtension(FilenameSingle)

                        ToolStripStatusLabel1.Text = clsGlobal.Rm.GetString("msg_122", "erstelle Druckvorschau {0} von {1} ({2}='{3}')", y, Count, sFn, fn)

                        clsWord.PrintDocumentCreate(fn, PrintMode, y > 1)
                        ' Deletion comes after PrintDocumentCreate, so a file is removed only once
                        ' its call returned. An exception stops the loop and leaves the remaining
                        ' files in place.
                        File.Delete(FilenameSingle)
                    Else
                        y += 1
                        ProgressBar1.Value = y

                        ' Fallback branch: the full quote-stripped path is passed and the file is
                        ' kept.
                        fn = SpsAllFilename
                        ToolStripStatusLabel1.Text = clsGlobal.Rm.GetString("msg_122", "erstelle Druckvorschau {0} von {1} ({2}='{3}')", y, Count, sFn, fn)

                        clsWord.PrintDocumentCreate(fn, PrintMode, y > 1)
                    End If
                Next

                ProgressBar1.Value = Count + 1

                ' Saves the document once after all files are added, then brings Word to the
                ' front.
                clsWord.pDoc.save()

                clsWord.WordAppActivate()
            Else
                ' Shown when neither the folder nor _PrintFile gave a file to print.
                MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("msg_123", "Ausgelagerte Dateien fehlen für die Druckvorschau!"), MsgBoxStyle.Information, clsGlobal.Rm.GetString("msg_100", "Information"))
            End If

            Me.Close()
            Exit Sub

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Runs on every exit, including the early Exit Sub and exceptions.
            Me.UseWaitCursor = False
            ToolStripStatusLabel1.Text = ""
            ProgressBar1.Value = 0
        End Try
    End Sub


    ''' <summary>
    ''' Probes the INI sections "1", "2", ... for Key until a lookup returns Nothing, then returns
    ''' the count of consecutive hits. If sections 1 and 2 have the key but 3 does not, the loop
    ''' ends at Count=3 and returns 2. If section 1 lacks it, the result is 0.
    ''' </summary>
    Function GetSpsCount(Key As String) As Long
        Dim Count As Long

        Do
            Count += 1
        Loop Until MelneNorIniFile.MelneNorIniFile.GetINIValue(clsGlobal.Settings.WordSpsFile, Count.ToString, Key) = Nothing
        Return Count - 1

    End Function
    ''' <summary>
    ''' Moves the INI file into clsWord.pTempFolder, replacing any copy already there; without that
    ''' folder the INI file is deleted. pTempFolder is the value last assigned to clsWord, which
    ''' Shown sets from the settings.
    ''' </summary>
    Sub SpsFileMove()
        Dim sps As String
        Dim sps2 As String

        sps = clsGlobal.Settings.WordSpsFile

        If Directory.Exists(clsWord.pTempFolder) Then
            sps2 = clsWord.pTempFolder & "\" & Path.GetFileName(clsGlobal.Settings.WordSpsFile)
            If File.Exists(sps2) Then
                File.Delete(sps2)
            End If
            File.Move(sps, sps2)
        Else
            File.Delete(sps)
        End If

    End Sub
    ''' <summary>
    ''' Copies the rows for fnRef into rows for fn in four tables. It inserts when fn has no DATA
    ''' row and updates otherwise, and returns True only after the commit. Any failure is shown in a
    ''' message box and returns False.
    ''' </summary>
    Function CopyRecordset(fn As String, fnRef As String, Section As String, CreateDate As Date) As Boolean
        Dim dbCnn As System.Data.Common.DbConnection = Nothing
        Try
            ' The connection string is read under the key DcCnn; dbMig1 supplies both the
            ' connection object and its CnnStr.
            Dim dbCnnStr As String = clsGlobal.StACam("DcCnn", "")
            Dim dbMig1 As New BrariTro.BrariTroCls(dbCnnStr)
            dbMig1.Init()

            dbCnn = dbMig1.Pf.CreateConnection()
            dbCnn.ConnectionString = dbMig1.CnnStr


            Dim DataCommand As String = ""
            Dim ElectrodeCommand As String = ""
            Dim NestCommand As String = ""
            Dim ExtraCommand As String = ""

            Dim dbCmd1 As System.Data.Common.DbCommand = Nothing
            Dim dbCmd2 As System.Data.Common.DbCommand = Nothing
            Dim dbCmd3 As System.Data.Common.DbCommand = Nothing
            Dim dbCmd4 As System.Data.Common.DbCommand = Nothing
            Dim dbCmd5 As System.Data.Common.DbCommand = Nothing
            Dim dbCmd6 As System.Data.Common.DbCommand = Nothing
            Dim dbCmd7 As System.Data.Common.DbCommand = Nothing

            Dim dbCmd8 As System.Data.Common.DbCommand = Nothing

            Dim dt1 As New DataTable("DATA")
            Dim dt2 As New DataTable("ELECTRODE")
            Dim dt3 As New DataTable("NEST")
            Dim dt4 As New DataTable("EXTRA")
            Dim ColList As New List(Of String)
            Dim ParList As New List(Of String)

            Dim t1 As System.Data.Common.DbTransaction = Nothing

            Dim RecordCountDc As Integer

            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If


            ' The count uses the target name fn, while the four loads below use the reference name
            ' fnRef. Only this DATA count decides insert or update for all four tables.
            DataCommand = "SELECT COUNT(*) FROM DATA WHERE FILENAME = @FILENAME"
            dbCmd7 = dbCnn.CreateCommand()
            dbCmd7.CommandText = DataCommand
            dbCmd7.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd7, "@FILENAME", Data.DbType.String, 225, fn))
            BrariTro.clsDbPf.CommandFix(dbCmd7)

            RecordCountDc = clsCamman.NZ(dbCmd7.ExecuteScalar(), 0)


            DataCommand = "SELECT * FROM DATA WHERE FILENAME = @FILENAME"
            dbCmd1 = dbCnn.CreateCommand()
            dbCmd1.CommandText = DataCommand
            dbCmd1.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd1, "@FILENAME", Data.DbType.String, 225, fnRef))
            BrariTro.clsDbPf.CommandFix(dbCmd1)

            ' Only Rows(0) of each loaded table is used later. An empty table makes Rows(0) throw
            ' inside GetCmdIns or GetCmdUpd, before the transaction starts, so nothing is written.
            dt1.Load(dbCmd1.ExecuteReader)

            ElectrodeCommand = "SELECT * FROM ELECTRODE WHERE FILENAME = @FILENAME"
            dbCmd2 = dbCnn.CreateCommand()
            dbCmd2.CommandText = ElectrodeCommand
            dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd2, "@FILENAME", Data.DbType.String, 225, fnRef))
            BrariTro.clsDbPf.CommandFix(dbCmd2)

            dt2.Load(dbCmd2.ExecuteReader)

            NestCommand = "SELECT * FROM NEST WHERE FILENAME = @FILENAME"
            dbCmd3 = dbCnn.CreateCommand()
            dbCmd3.CommandText = NestCommand
            dbCmd3.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd3, "@FILENAME", Data.DbType.String, 225, fnRef))
            BrariTro.clsDbPf.CommandFix(dbCmd3)

            dt3.Load(dbCmd3.ExecuteReader)

            ExtraCommand = "SELECT * FROM EXTRA WHERE FILENAME = @FILENAME"
            dbCmd4 = dbCnn.CreateCommand()
            dbCmd4.CommandText = ExtraCommand
            dbCmd4.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd4, "@FILENAME", Data.DbType.String, 225, fnRef))
            BrariTro.clsDbPf.CommandFix(dbCmd4)

            dt4.Load(dbCmd4.ExecuteReader)

            ' New command objects replace the query commands, which already carry text and an
            ' @FILENAME parameter. The builders add every parameter to these fresh ones.
            dbCmd1 = dbCnn.CreateCommand()
            dbCmd2 = dbCnn.CreateCommand()
            dbCmd3 = dbCnn.CreateCommand()
            dbCmd4 = dbCnn.CreateCommand()

            ' Insert also writes FILENAME and PROGRAMNUMBER as fn. Update leaves both unchanged
            ' and matches rows by FILENAME = fn.
            If RecordCountDc = 0 Then
                '####### insert #######

                GetCmdIns(fnRef, fn, dbCmd1, dt1, Section, CreateDate)
                GetCmdIns(fnRef, fn, dbCmd2, dt2, Section, CreateDate)
                GetCmdIns(fnRef, fn, dbCmd3, dt3, Section, CreateDate)
                GetCmdIns(fnRef, fn, dbCmd4, dt4, Section, CreateDate)

            Else

                '####### Update #######

                GetCmdUpd(fnRef, fn, dbCmd1, dt1, Section, CreateDate)
                GetCmdUpd(fnRef, fn, dbCmd2, dt2, Section, CreateDate)
                GetCmdUpd(fnRef, fn, dbCmd3, dt3, Section, CreateDate)
                GetCmdUpd(fnRef, fn, dbCmd4, dt4, Section, CreateDate)

            End If


            ' The transaction starts only after all four commands are built, so an error while
            ' building them writes nothing.
            t1 = dbCnn.BeginTransaction()
            ' Assoziieren Sie die Transaktion mit dem Befehl, um 
            ' eine lokale Transaktion durchzuführen.
            dbCmd1.Transaction = t1
            dbCmd2.Transaction = t1
            dbCmd3.Transaction = t1
            dbCmd4.Transaction = t1

            ' Im folgenden try-block-Abschnitt wird die Transaktion gesteuert.
            Try
                ' Run the command(s).   
                dbCmd1.ExecuteNonQuery()
                dbCmd2.ExecuteNonQuery()
                dbCmd3.ExecuteNonQuery()
                dbCmd4.ExecuteNonQuery()

                ' Commit the transaction.
                t1.Commit()

            Catch ex As Exception

                ' Any failing statement rolls back all four and rethrows to the outer Catch, which
                ' shows the error and returns False.
                t1.Rollback()
                Throw
            End Try

            ' The success path closes the connection; the failure path disposes it instead.
            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If

            Return True
        Catch ex As Exception
            If dbCnn IsNot Nothing Then dbCnn.Dispose()
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    Private Sub GetCmdIns(fnRef As String, fn As String, ByRef dbCmd2 As System.Data.Common.DbCommand, ByRef dt1 As System.Data.DataTable, Section As String, CreateDate As Date)
        ' INSERT INTO DATA (f1, f2, f3) VALUES(@f1,@f2,@f3)

        Dim ColList As New List(Of String)
        Dim ParList As New List(Of String)
        Dim dr1 As DataRow
        Dim fval As String
        Dim ColCaption As String
        Dim cmd As String

        For Each dc1 As DataColumn In dt1.Columns
            ColList.Add(dc1.ColumnName)
            ParList.Add("@" & dc1.ColumnName)
        Next


        dr1 = dt1.Rows(0)
        ColCaption = ""
        fval = ""

        cmd = "INSERT INTO " & dt1.TableName & " (" & String.Join(", ", ColList.ToArray) & ") VALUES(" & String.Join(", ", ParList.ToArray) & ")"


        dbCmd2.CommandText = cmd

        'Fill empty Array with Parameters and Values
        For Each dc1 As DataColumn In dt1.Columns
            ' The file name and program number columns both receive the target name fn, not the
            ' reference row's value.
            If dc1.ColumnName.ToLower = "filename" Then
                dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), fn))

            ElseIf dc1.ColumnName.ToLower = "programnumber" Then
                dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), fn))


            ElseIf dc1.ColumnName.ToLower = "createdate" Then
                ' The creation date starts from the reference row's value and may be replaced
                ' below according to pCreateDateMode.
                Dim p1 = BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), dr1(dc1.ColumnName))

                If fnRef.ToLower <> fn.ToLower Then
                    p1.Value = dr1(dc1.ColumnName)
                End If

                ' Date_Ini_File_CopyRow uses the INI value, else CreateDate, else the row value.
                ' Date_File_CopyRow uses CreateDate, else the row value. Any other mode uses the
                ' INI value, else the row value. A CreateDate whose OLE Automation value is not
                ' positive, such as an unset Date, is skipped.
                If clsWord.pCreateDateMode = clsAllUserSettings.enumWordCreateDateMode.Date_Ini_File_CopyRow Then
                    ColCaption = clsCamman.CCapFld(dc1.ColumnName)
                    ' The INI key is CCapFld of the column name, looked up in the section passed
                    ' as Section; a missing value becomes an empty string.
                    fval = clsCamman.NZ(MelneNorIniFile.MelneNorIniFile.GetINIValue(clsGlobal.Settings.WordSpsFile, Section, ColCaption), "")
                    If fval.Length = 0 Then
                        If CreateDate.ToOADate > 0 Then p1.Value = CreateDate
                    Else
                        ' Date.Parse uses the current culture; text it cannot parse throws and
                        ' aborts the whole copy.
                        p1.Value = Date.Parse(fval)
                    End If

                ElseIf clsWord.pCreateDateMode = clsAllUserSettings.enumWordCreateDateMode.Date_File_CopyRow Then
                    If CreateDate.ToOADate > 0 Then p1.Value = CreateDate
                Else
                    ColCaption = clsCamman.CCapFld(dc1.ColumnName)
                    fval = clsCamman.NZ(MelneNorIniFile.MelneNorIniFile.GetINIValue(clsGlobal.Settings.WordSpsFile, Section, ColCaption), "")
                    If fval.Length > 0 Then p1.Value = Date.Parse(fval)
                End If
                dbCmd2.Parameters.Add(p1)


            ElseIf dc1.ColumnName.ToLower = "number" Then
                ' Copied unchanged from the reference row; no INI value can override it.
                dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), dr1(dc1.ColumnName)))
            Else
                ' Other columns take the reference row's value, and a non-empty INI value replaces
                ' it after conversion by the column's type. An Integer column with INI text "12"
                ' gets 12. Types not listed, such as Decimal, receive the raw string.
                Dim p1 As System.Data.Common.DbParameter = BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), dr1(dc1.ColumnName))

                If StrComp(fnRef, fn, CompareMethod.Text) <> 0 Then
                    p1.Value = dr1(dc1.ColumnName)
                End If

                ColCaption = clsCamman.CCapFld(dc1.ColumnName)
                fval = clsCamman.NZ(MelneNorIniFile.MelneNorIniFile.GetINIValue(clsGlobal.Settings.WordSpsFile, Section, ColCaption), "")
                If fval.Length > 0 Then
                    If dc1.DataType Is GetType(Boolean) Then
                        p1.Value = CBool(fval)

                    ElseIf dc1.DataType Is GetType(Date) Then
                        p1.Value = Date.Parse(fval)

                    ElseIf dc1.DataType Is GetType(Double) Then
                        p1.Value = CDbl(fval)

                    ElseIf dc1.DataType Is GetType(Integer) Then
                        p1.Value = CInt(fval)

                    ElseIf dc1.DataType Is GetType(Long) Then
                        p1.Value = CLng(fval)
                    Else
                        p1.Value = fval

                    End If
                End If
                dbCmd2.Parameters.Add(p1)

            End If

        Next

        ' CommandFix runs only after all parameters are present on the command.
        BrariTro.clsDbPf.CommandFix(dbCmd2)

    End Sub
    Private Sub GetCmdUpd(fnRef As String, fn As String, ByRef dbCmd2 As System.Data.Common.DbCommand, ByRef dt1 As System.Data.DataTable, Section As String, CreateDate As Date)
        ' UPDATE DATA SET f1=@f1, f2=@f2, f3=@f3 WHERE FILENAME=@FILENAME

        Dim ColList As New List(Of String)
        Dim dr1 As DataRow
        Dim fval As String
        Dim ColCaption As String
        Dim cmd As String

        For Each dc1 As DataColumn In dt1.Columns
            If dc1.ColumnName.ToLower <> "filename" AndAlso dc1.ColumnName.ToLower <> "programnumber" Then
                ColList.Add(dc1.ColumnName & " = @" & dc1.ColumnName)
            End If
        Next

        dr1 = dt1.Rows(0)
        ColCaption = ""
        fval = ""


        cmd = "UPDATE " & dt1.TableName & " SET " & String.Join(", ", ColList.ToArray) & " WHERE FILENAME = @FILENAME"


        dbCmd2.CommandText = cmd

        For Each dc1 As DataColumn In dt1.Columns
            If dc1.ColumnName.ToLower <> "filename" AndAlso dc1.ColumnName.ToLower <> "programnumber" Then
                ' Creation date and other values follow the same rules as in GetCmdIns.
                If dc1.ColumnName.ToLower = "createdate" Then
                    Dim p1 = BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), dr1(dc1.ColumnName))

                    If fnRef.ToLower <> fn.ToLower Then
                        p1.Value = dr1(dc1.ColumnName)
                    End If

                    If clsWord.pCreateDateMode = clsAllUserSettings.enumWordCreateDateMode.Date_Ini_File_CopyRow Then
                        ColCaption = clsCamman.CCapFld(dc1.ColumnName)
                        fval = clsCamman.NZ(MelneNorIniFile.MelneNorIniFile.GetINIValue(clsGlobal.Settings.WordSpsFile, Section, ColCaption), "")
                        If fval.Length = 0 Then
                            If CreateDate.ToOADate > 0 Then p1.Value = CreateDate
                        Else
                            p1.Value = Date.Parse(fval)
                        End If

                    ElseIf clsWord.pCreateDateMode = clsAllUserSettings.enumWordCreateDateMode.Date_File_CopyRow Then
                        If CreateDate.ToOADate > 0 Then p1.Value = CreateDate
                    Else
                        ColCaption = clsCamman.CCapFld(dc1.ColumnName)
                        fval = clsCamman.NZ(MelneNorIniFile.MelneNorIniFile.GetINIValue(clsGlobal.Settings.WordSpsFile, Section, ColCaption), "")
                        If fval.Length > 0 Then p1.Value = Date.Parse(fval)
                    End If
                    dbCmd2.Parameters.Add(p1)


                ElseIf dc1.ColumnName.ToLower = "number" Then
                    dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), dr1(dc1.ColumnName)))
                Else
                    Dim p1 As System.Data.Common.DbParameter = BrariTro.clsDbPf.CreateParameter(dbCmd2, "@" & dc1.ColumnName, BrariTro.clsDbPf.GetDbType(dc1.DataType), dr1(dc1.ColumnName))

                    If StrComp(fnRef, fn, CompareMethod.Text) <> 0 Then
                        p1.Value = dr1(dc1.ColumnName)
                    End If

                    ColCaption = clsCamman.CCapFld(dc1.ColumnName)
                    fval = clsCamman.NZ(MelneNorIniFile.MelneNorIniFile.GetINIValue(clsGlobal.Settings.WordSpsFile, Section, ColCaption), "")
                    If fval.Length > 0 Then
                        If dc1.DataType Is GetType(Boolean) Then
                            p1.Value = CBool(fval)

                        ElseIf dc1.DataType Is GetType(Date) Then
                            p1.Value = Date.Parse(fval)

                        ElseIf dc1.DataType Is GetType(Double) Then
                            p1.Value = CDbl(fval)

                        ElseIf dc1.DataType Is GetType(Integer) Then
                            p1.Value = CInt(fval)

                        ElseIf dc1.DataType Is GetType(Long) Then
                            p1.Value = CLng(fval)
                        Else
                            p1.Value = fval
                        End If
                    End If
                    dbCmd2.Parameters.Add(p1)


                End If
            End If
        Next

        ' @FILENAME is added last, after all SET parameters, and carries the target name fn.
        dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd2, "@FILENAME", BrariTro.clsDbPf.GetDbType(GetType(String)), fn))
        BrariTro.clsDbPf.CommandFix(dbCmd2)

    End Sub

End Class
