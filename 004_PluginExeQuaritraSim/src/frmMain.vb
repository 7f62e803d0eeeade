' Shows the rows of the Transfer table in a grid, lets the user add simulated transfer entries and
' writes the grid's changes back to the database. On load, the settings stores are opened, the
' import folder is resolved and DataLoad fills the grid while building the adapter whose commands
' DataUpdata later reuses. The add button fills new rows from a dialog, numbers their version per
' Objekt and copies template files into the import folder under relative paths stored in the row.
' Save and OK push pending changes through DataUpdata, which reloads the grid afterwards, and
' closing stores the layout and user settings.
Imports System.Data.Common
Imports System.IO
Imports MelneNor
Imports BrariTro
Imports EvteVik
Imports MelneNorSettings

Public Class frmMain
    Private _objDs As DataSet = Nothing
    ''' <summary>
    ''' Rebuilt by each DataLoad with builder-generated commands; DataUpdata needs it set before it
    ''' runs.
    ''' </summary>
    Private _objDa As DbDataAdapter = Nothing
    ''' <summary>
    ''' Recreated from the DcCnn setting on every DataLoad and supplies the provider factory and
    ''' connection string.
    ''' </summary>
    Private _dbDc As BrariTroCls = Nothing
    ''' <summary>
    ''' Root folder for the copied template files, resolved once at load.
    ''' </summary>
    Private _Dir As String = ""
    ''' <summary>
    ''' One shared instance, so the row counts drawn in btn_Add vary across clicks.
    ''' </summary>
    Private _Random As New Random


    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The layout is written into StU first, so StU.Save persists it together with the
            ' other user settings.
            MyForm.LayoutSave(Me, StU, LayoutSave)
            StU.Save()
            _objDa = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Icon = My.Resources.icPlugin
            StU = New MelneNorSettings.MelneNorSettings(EvteVik.UserSettingsFile)
            StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam) 'getrenntes Product Settings File verwenden
            StAQuaritra = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileQuaritra)
            ' Falls back to a default containing a placeholder when the Folder key is absent; the
            ' next step resolves that placeholder.
            _Dir = CStr(StAQuaritra("Folder", "$(ComDocsAppPath)\PluginExeQuaritraSim\Sample\Import"))
            _Dir = PathReplacePlaceholder(_Dir)
            ' Layout is restored before the grid is filled, so it still applies if DataLoad
            ' throws.
            MyForm.LayoutLoad(Me, StU)
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub DataUpdata()
        Try
            ' This is the same table instance DataLoad bound, so the adapter writes exactly what
            ' the grid shows.
            Dim _dt As DataTable = UltraGrid1.DataSource

            If (_dt Is Nothing) Then
                Exit Sub
            End If

            ' GetChanges is Nothing when no row was added, modified or deleted, so no connection
            ' is opened when there is nothing to write.
            If (_dt.GetChanges Is Nothing) Then
                Exit Sub
            End If

            ' The builder's commands were created against DataLoad's connection; they are pointed
            ' at this fresh one, which the Using block disposes after the update.
            Using _dbCnn As DbConnection = _dbDc.Pf.CreateConnection()
                _dbCnn.ConnectionString = _dbDc.CnnStr
                _objDa.DeleteCommand.Connection = _dbCnn
                _objDa.InsertCommand.Connection = _dbCnn
                _objDa.UpdateCommand.Connection = _dbCnn
                ' Update marks each grid row unchanged once it is written, so a failure leaves only
                ' the rows not written pending. The reload then gives new rows the keys the
                ' database generated.
                _objDa.Update(_dt)
                DataLoad()
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Add_Click(sender As Object, e As EventArgs) Handles btn_Add.Click
        Try
            Dim ImportDir As String = _Dir
            ' Template files are looked up in a folder named after this assembly under
            ' ComDocsAppDir.
            Dim PluginexeDir As String = Path.Combine(ComDocsAppDir, My.Application.Info.AssemblyName)
            Dim TmpFile As String = ""
            Dim ZielFile As String = ""

            ' New rows go only into this grid table; they reach the database on Save or OK.
            Dim dt As DataTable = UltraGrid1.DataSource

            Dim row As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

            ' Every column starts as DBNull so the copy loops below can read any column name from
            ' the dictionary without a missing key.
            For Each col As DataColumn In dt.Columns
                row.Add(col.ColumnName, DBNull.Value)
            Next

            Dim myDialog As dlgAdd = New dlgAdd

            ' Cancelling the dialog leaves the table and the import folder untouched.
            If myDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            row("Modus") = myDialog._Modus
            row("Objekt") = myDialog._Objekt
            row("Name") = myDialog._Name
            row("GruppeUebertragen") = myDialog._GruppeUebertragen

            ' All rows created by one click share this GUID, the PDMID and the version.
            row("GruppeID") = System.Guid.NewGuid()
            ' PDMID is the first 14 of the GUID's 32 hex digits, uppercased with dashes removed.
            row("PDMID") = row("GruppeID").ToString.Replace("-", "").ToUpper.Substring(0, 14)

            ' Version aufzählen
            Dim dr_temp As DataTable = dt.Copy
            ' Filtering a copy keeps the grid's own view unchanged. Example: existing versions 1
            ' and 3 for the chosen Objekt give maxVersion 3 and the new row gets 4; with no match
            ' it gets 1.
            Dim maxVersion As Integer = 0
            ' Single quotes are doubled so an Objekt containing an apostrophe stays a valid filter
            ' literal.
            dr_temp.DefaultView.RowFilter = "Objekt = '" & row("Objekt").ToString.Replace("'", "''") & "'"
            dr_temp.DefaultView.Sort = "Version" + " DESC"

            For z As Integer = 0 To dr_temp.DefaultView.Count - 1
                If maxVersion < CInt(dr_temp.DefaultView(z).Item("Version")) Then maxVersion = CInt(dr_temp.DefaultView(z).Item("Version"))
            Next
            row("Version") = CStr(maxVersion + 1).PadLeft(row("Version").ToString.Length, "0"c)


            row("DatumExport") = Now
            row("CammanID") = DBNull.Value
            row("DatumImport") = DBNull.Value


            ' Modus 1 creates one row per contour number, each with its own upper, lower and
            ' parameter file.
            If CInt(row("Modus")) = 1 Then ' Peps erzeugen
                ' Random.Next excludes its upper bound, so i is between 1 and 4.
                Dim i = _Random.Next(1, 5)


                For j As Integer = 1 To i
                    row("PepsKonturNummer") = j

                    ' Example: Objekt A, version 2, contour 3 gives A\2\1\A_2_3_o.mi relative to
                    ' the import folder.
                    row("PepsKonturOben") = $"{row("Objekt").ToString}\{row("Version").ToString}\{row("Modus").ToString}\{row("Objekt").ToString}_{row("Version").ToString}_{j}_o.mi"
                    row("PepsKonturUnten") = $"{row("Objekt").ToString}\{row("Version").ToString}\{row("Modus").ToString}\{row("Objekt").ToString}_{row("Version").ToString}_{j}_u.mi"
                    row("PepsParameter") = $"{row("Objekt").ToString}\{row("Version").ToString}\{row("Modus").ToString}\{row("Objekt").ToString}_{row("Version").ToString}_{j}.txt"

                    TmpFile = Path.Combine(PluginexeDir, "TmpO.mi")
                    ZielFile = Path.Combine(ImportDir, row("PepsKonturOben").ToString)
                    ' A missing template is skipped without error, and an existing target file is
                    ' overwritten.
                    If File.Exists(TmpFile) Then
                        If Not Directory.Exists(Path.GetDirectoryName(ZielFile)) Then Directory.CreateDirectory(Path.GetDirectoryName(ZielFile))
                        File.Copy(TmpFile, ZielFile, True)
                    End If

                    TmpFile = Path.Combine(PluginexeDir, "TmpU.mi")
                    ZielFile = Path.Combine(ImportDir, row("PepsKonturUnten").ToString)
                    If File.Exists(TmpFile) Then
                        If Not Directory.Exists(Path.GetDirectoryName(ZielFile)) Then Directory.CreateDirectory(Path.GetDirectoryName(ZielFile))
                        File.Copy(TmpFile, ZielFile, True)
                    End If

                    TmpFile = Path.Combine(PluginexeDir, "Tmp.txt")
                    ZielFile = Path.Combine(ImportDir, row("PepsParameter").ToString)
                    If File.Exists(TmpFile) Then
                        If Not Directory.Exists(Path.GetDirectoryName(ZielFile)) Then Directory.CreateDirectory(Path.GetDirectoryName(ZielFile))
                        File.Copy(TmpFile, ZielFile, True)
                    End If

                    ' ID is not copied, leaving it to whatever value the table's schema gives a
                    ' new row.
                    Dim dr As DataRow = dt.NewRow
                    For Each col As DataColumn In dt.Columns
                        Select Case col.ColumnName
                            Case "ID"
                            Case Else
                                dr(col.ColumnName) = row(col.ColumnName)
                        End Select
                    Next
                    ' The dictionary is reused, so the next contour overwrites only the contour
                    ' fields and keeps the shared ones.
                    dt.Rows.Add(dr)
                Next

            ElseIf (CInt(row("Modus")) = 2) Then '3D-Step erzeugen

                ' Modus 2 yields a single row with one STEP file of the form
                ' Objekt\Version\2\Objekt_Version.stp.
                row("Stepdatei") = $"{row("Objekt").ToString}\{row("Version").ToString}\{row("Modus").ToString}\{row("Objekt").ToString}_{row("Version").ToString}.stp"
                TmpFile = Path.Combine(PluginexeDir, "Tmp.stp")
                ZielFile = Path.Combine(ImportDir, row("Stepdatei").ToString)
                If File.Exists(TmpFile) Then
                    If Not Directory.Exists(Path.GetDirectoryName(ZielFile)) Then Directory.CreateDirectory(Path.GetDirectoryName(ZielFile))
                    File.Copy(TmpFile, ZielFile, True)
                End If

                Dim dr As DataRow = dt.NewRow
                For Each col As DataColumn In dt.Columns
                    Select Case col.ColumnName
                        Case "ID"
                        Case Else
                            dr(col.ColumnName) = row(col.ColumnName)
                    End Select
                Next
                dt.Rows.Add(dr)

            ElseIf (CInt(row("Modus")) = 3 Or CInt(row("Modus")) = 4) Then '3D-Step erzeugen
                row("Stepdatei") = $"{row("Objekt").ToString}\{row("Version").ToString}\{row("Modus").ToString}\{row("Objekt").ToString}_{row("Version").ToString}.stp"
                TmpFile = Path.Combine(PluginexeDir, "Tmp.stp")
                ZielFile = Path.Combine(ImportDir, row("Stepdatei").ToString)
                If File.Exists(TmpFile) Then
                    If Not Directory.Exists(Path.GetDirectoryName(ZielFile)) Then Directory.CreateDirectory(Path.GetDirectoryName(ZielFile))
                    File.Copy(TmpFile, ZielFile, True)
                End If

                Dim dr As DataRow = dt.NewRow
                For Each col As DataColumn In dt.Columns
                    Select Case col.ColumnName
                        Case "ID"
                        Case Else
                            dr(col.ColumnName) = row(col.ColumnName)
                    End Select
                Next
                dt.Rows.Add(dr)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Save_Click(sender As Object, e As EventArgs) Handles btn_Save.Click
        Try
            DataUpdata()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Load_Click(sender As Object, e As EventArgs) Handles btn_Load.Click
        Try
            ' A reload binds a new table, so unsaved grid changes are discarded.
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_OK_Click(sender As Object, e As EventArgs) Handles btn_OK.Click
        Try
            ' DataUpdata handles its own errors; a failed save leaves changes pending, so the form stays open.
            DataUpdata()
            If CType(UltraGrid1.DataSource, DataTable)?.GetChanges Is Nothing Then Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Cancel_Click(sender As Object, e As EventArgs) Handles btn_Cancel.Click
        Try
            ' Closing raises FormClosing, which stores the layout and settings.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DataLoad()
        ' The connection string comes from the DcCnn entry in StACam; the empty fallback is passed
        ' on unchanged.
        Dim connection As String = CStr(StACam("DcCnn", ""))
        _dbDc = New BrariTroCls(connection)
        ' Init runs before Pf and CnnStr are read below.
        _dbDc.Init()
        Dim cnn As DbConnection = _dbDc.Pf.CreateConnection()
        cnn.ConnectionString = _dbDc.CnnStr
        Dim cmd As DbCommand = cnn.CreateCommand()
        ' Selecting all columns lets the builder derive insert, update and delete commands from
        ' the table's columns and key.
        cmd.CommandText = "SELECT * FROM Transfer"
        _objDa = _dbDc.Pf.CreateDataAdapter
        Dim builder As DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder()
        ' OverwriteChanges makes the generated update and delete match rows by key only, so rows
        ' changed elsewhere are overwritten instead of raising a concurrency error.
        builder.ConflictOption = ConflictOption.OverwriteChanges
        builder.DataAdapter = _objDa
        With _objDa
            ' AddWithKey brings the primary key into the filled table so updated and deleted rows
            ' can be matched.
            .MissingSchemaAction = MissingSchemaAction.AddWithKey
            .SelectCommand = cmd
            ' Commands are generated up front so DataUpdata can rebind their connections directly.
            .InsertCommand = builder.GetInsertCommand()
            .UpdateCommand = builder.GetUpdateCommand()
            .DeleteCommand = builder.GetDeleteCommand()

            Dim objDt As DataTable = New DataTable()
            ' Fill opens and closes the still-closed connection itself.
            .Fill(objDt)
            ' Replacing the data source drops any unsaved rows of the previous table.
            UltraGrid1.DataSource = objDt
        End With

    End Sub
End Class
