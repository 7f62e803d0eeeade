' Loads data into the MDI child windows, connects to the data database, exports its tables to an
' XML file and imports such a file back into it, and opens the about, help, license and CodeMeter
' windows. Export runs DsToXmlWithDlg, then DsToXml on a MyTask, and DsToXml reads through
' GetDsFromDb. Import runs DsFromXmlWithDlg, then DsFromXml, which reads the current rows through
' GetDsFromDb, merges the file into them and writes them with DsUpdate; afterwards ToolDbDataLoad
' reloads every child window. Every database step uses _dbDc, so GetDbDc must run first. The
' _objTask field lets only one export or import run at a time.
Option Explicit On

Imports System.Data.Common
Imports System.Threading.Tasks

Imports SolmeFen
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports EvteVik
Imports MelneNorSettings


Partial Public Class frmMdi
    Inherits System.Windows.Forms.Form

#Region "Member variable"
#End Region


#Region "Data Load"
    ''' <summary>
    ''' Works in three phases: before-hooks run directly here, then every queued load task runs
    ''' together in one MyTask, then after-hooks run. A child is matched when its Name starts with
    ''' the prefix (IndexOf = 0), ignoring case. Machine windows have no queued work and load only
    ''' in the after phase.
    ''' </summary>
    Public Sub ToolDbDataLoad()
        Try
            FormText()
            UltraTbsMngToolsVisible()
            Dim objTask As MyTask = New MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataLoad", "Daten laden"))
            For Each frm As Form In MdiChildren
                If frm.Name.IndexOf("frmData", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Dim frmData As frmData = CType(frm, frmData)
                    ' The key is built from this form's Name, so with several data windows open
                    ' the last one's file name is kept.
                    StU.Item(Name & ".ActiveFilename", Nothing) = frmData.FilenameGet()

                    frmData.UltraTbsMngToolsEnabledDc()

                    ' Runs here, before the queued DataLoad task for the same window is added.
                    frmData.DataLoad_Before()
                    objTask.TaskAdd(New Task(Sub() frmData.DataLoad()))

                    For Each Col1 As Infragistics.Win.UltraWinGrid.UltraGridColumn In frmData.UltraGrid1.DisplayLayout.Bands(0).Columns
                        If Col1.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList _
                        Or Col1.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Then
                            ' One extra task per drop-down column, so a data window with three
                            ' such columns adds four tasks in total. Each task gets the shared
                            ' runner and its own column.
                            objTask.TaskAdd(New Task(Sub() frmData.DataLoadActionUgDropDownCell(objTask, Col1)))
                        End If
                    Next Col1

                ElseIf frm.Name.IndexOf("frmMachine", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    ' Nothing

                ElseIf frm.Name.IndexOf("frmNstCfg", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Dim frmNstCfg As frmNstCfg = CType(frm, frmNstCfg)
                    frmNstCfg.DataLoad_Before()
                    objTask.TaskAdd(New Task(Sub() frmNstCfg.DataLoad()))

                End If
            Next frm
            ' The after-hooks below follow this call, which gets TaskTimeoutDataLoad as its limit.
            objTask.Run(Me, TaskTimeoutDataLoad)
            objTask = Nothing

            For Each frm As Form In MdiChildren
                If frm.Name.IndexOf("frmData", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Dim frmData As frmData = CType(frm, frmData)
                    frmData.DataLoad_After()
                ElseIf frm.Name.IndexOf("frmMachine", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Dim frmMachine As frmMachine = CType(frm, frmMachine)
                    frmMachine.DataLoad()
                ElseIf frm.Name.IndexOf("frmNstCfg", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Dim frmNstCfg As frmNstCfg = CType(frm, frmNstCfg)
                    frmNstCfg.DataLoad_After()
                End If
            Next frm
        Catch ex As Exception
            ' An exception stops the loop, so windows after the failing one get neither their load
            ' nor their after-hook.
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Demo"
    ''' <summary>
    ''' Starts from the ElcMode setting, default False. The result becomes True when the connection
    ''' string contains the demo database name. If that check throws, for example when _dbDc is not
    ''' set, the setting's value is returned.
    ''' </summary>
    Private Function GetElcMode() As Boolean
        Dim ret As Boolean = CBool(StA.Item("ElcMode", False))
        Try
            If _dbDc.CnnStr.IndexOf(DbDemo(), StringComparison.CurrentCultureIgnoreCase) > -1 Then
                ret = True
            End If
        Catch ex As Exception
        End Try
        Return ret
    End Function
#End Region

#Region "DbDc"
    ''' <summary>
    ''' Builds the connection object from the DcCnn setting and caches its key, the table check and
    ''' the read-only state. On any failure the tables count as unchecked and the database as
    ''' read-only.
    ''' </summary>
    Public Sub GetDbDc()
        Try
            Dim CnnStr As String = CStr(StA.Item("DcCnn", ""))
            _dbDc = New BrariTroCls(CnnStr)
            _DcKey = _dbDc.DataCnnKey
            _dbDcCheckCnnTables = _dbDc.CheckCnnTables(True)
            IsDbReadOnly = _dbDc.IsDbReadOnly()
            DsFromZipDemo(True)
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            _dbDcCheckCnnTables = False
            IsDbReadOnly = True
        End Try
    End Sub
#End Region

#Region "Info..."
    Private Sub InfoShow()
        Try
            Dim frm As New dlgAboutBox
            dlgAboutBox.ShowDialog(Me)
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Help Web-Site"
    Private Sub Help2Show()
        Try
            Process.Start("http://www.vendor.example/camman")
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Help"
    Private Sub HelpShow()
        Try
            ' Opens the compiled help file from GetChmFile at the main window's topic anchor.
            Help.ShowHelp(Nothing, GetChmFile(), HelpNavigator.Topic, "1000_Camman_frmMdi.htm#Camman.frmMdi")
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "License"
    Private Sub LicenseShow()
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Only when the license dialog returns True are licenses checked again and the window
            ' title rebuilt. The Finally restores the cursor on every path.
            If clsLicense.License(Handle) = True Then
                clsLicense.CheckLicenses()
                FormText()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
#End Region

#Region "CodeMeter"
    Private Sub CodeMeterShow()
        Try
            Cursor.Current = Cursors.WaitCursor
            ' The CodeMeter data is shown in a grid built at runtime with adding, deleting and
            ' editing turned off. The OK button is hidden, so the dialog is closed through its
            ' other controls.
            Dim ds As New clsDsCodeMeter
            ds.Fill()
            Dim dlg As New dlgInfo
            dlg.Name = "dlgCodeMeter"
            dlg.Text = "CodeMeter"
            dlg.Icon = Rm.GetIcon("ToolCodeMeter")
            dlg.OK_Button.Visible = False

            Dim ug As New Infragistics.Win.UltraWinGrid.UltraGrid
            dlg.Panel1.Controls.Add(ug)
            ug.Dock = DockStyle.Fill
            ug.DataSource = ds.Tables(0).DefaultView
            ug.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
            ug.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
            ug.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
            ug.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            ug.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

            dlg.ShowDialog(Me)
            dlg.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
#End Region

#Region "DsToXmlWithDlg"
    Private Sub DsToXmlWithDlg()
        Try
            ' Check DC
            If _dbDc.CheckCnnTables(True) = False Then
                Return
            End If

            ' SaveFileDialog 
            Dim xmlFile As String = ""
            Dim dlg As New SaveFileDialog
            With dlg
                .Title = Rm.GetString("SFD_Text", "{0}- Datei speichern", "XML")
                .Filter = Rm.GetString("SFD_Filter", "Datei (*.{0})|*.{0}", "xml")
                ' On Cancel the dialog is disposed here, because the Return skips the Dispose
                ' below.
                If .ShowDialog() = DialogResult.Cancel Then dlg.Dispose() : Return
                xmlFile = .FileName
            End With
            dlg.Dispose()

            ' Write XML
            If _objTask Is Nothing Then
                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataSave", "Daten sichern"))
                Try
                    ' The lambda reads the field, so the task must run while _objTask is still
                    ' set; the Finally below clears it only after Run.
                    _objTask.TaskAdd(New Task(Sub() DsToXml(_objTask, xmlFile, True)))
                    _objTask.Run(Me, TaskTimeoutTask)
                    ' An empty ErrMsg counts as success.
                    If _objTask.ErrMsg.Length = 0 Then
                        MyMsgBox.Show(Rm.GetString("Msg_Ready", "Fertig"), MsgBoxStyle.Information, Nothing)
                    Else
                        MyMsgBox.Show(_objTask.ErrMsg, MsgBoxStyle.Critical, Nothing)
                    End If
                Finally
                    ' Clearing the field, also when Run throws, lets the next export, import or
                    ' save start.
                    _objTask = Nothing
                End Try
            End If

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "DsToXml"
    Private Function GetDsFromDb(ByVal objMyTask As MyTask) As DsNcData
        ' Outside a task Task.CurrentId is Nothing and CInt turns it into 0. The runner's indexer
        ' gives the progress arguments for this task id.
        Dim intTaskID As Integer = CInt(Task.CurrentId)
        Dim e As LorvotroProgressChangedEventArgs = Nothing
        If Not objMyTask Is Nothing Then
            e = objMyTask(intTaskID)
        End If

        ' Ds Init
        Dim ds As DsNcData = New DsNcData

        ' Db Open
        Dim cnn As DbConnection = _dbDc.Pf.CreateConnection()
        Try
            cnn.ConnectionString = _dbDc.CnnStr
            If cnn.State = ConnectionState.Closed Then
                cnn.Open()
            End If
            Dim cmd As DbCommand = _dbDc.Pf.CreateCommand()

            ' The nine tables are read in this order on one open connection. The first table that
            ' fails to fill stops the read.
            For Each strTableName As String In New String() {
                    "MACHINE",
                    "NCDATA",
                    "NESTASM",
                    "NESTCUT",
                    "NESTORD",
                    "NESTPRG",
                    "NESTPRGPRT",
                    "NESTMODE",
                    "SERIALNUMBER"
                }
                If Not e Is Nothing Then
                    e.ProgressText = String.Format("{0}_{1}", NameOf(GetDsFromDb), strTableName)
                    e.ProgressValue = 0
                End If

                Dim strCommandText = $"SELECT COUNT(*) FROM {strTableName}"
                ' NESTMODE rows with a null NESTMODE are left out of both the count and the
                ' select, so the progress maximum matches the rows filled.
                If strTableName = "NESTMODE" Then
                    strCommandText = strCommandText & $" WHERE NOT(NESTMODE IS NULL)"
                End If

                cmd.CommandText = strCommandText
                cmd.Connection = cnn
                clsDbPf.CommandFix(cmd)

                ' Progress Init
                Dim intCount As Integer = CInt(Val(cmd.ExecuteScalar()))
                If Not e Is Nothing Then
                    e.ProgressMax = intCount
                End If

                ' The column list comes from the DsNcData definition, so only the columns the
                ' typed table knows are read.
                strCommandText = $"SELECT {ds.GetStrDataColumns(strTableName, "")} FROM {strTableName}"
                If strTableName = "NESTMODE" Then
                    strCommandText = strCommandText & $" WHERE NOT(NESTMODE IS NULL)"
                End If
                Dim da As DbDataAdapter = _dbDc.Pf.CreateDataAdapter()
                ' A new command is made for the adapter. The next table's count then reuses this
                ' object with its text replaced.
                cmd = _dbDc.Pf.CreateCommand()
                cmd.CommandText = strCommandText
                cmd.Connection = cnn
                clsDbPf.CommandFix(cmd)
                da.SelectCommand = cmd
                ' A failed fill returns Nothing in place of a partial data set; callers check for
                ' Nothing.
                If MyTask.DataAdapterFill(objMyTask, da, ds.Tables(strTableName)) = False Then
                    ds = Nothing
                    Exit For
                End If
            Next strTableName
        Finally
            ' The Finally closes the connection whether the loop ends, exits early or throws.
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try

        If Not ds Is Nothing Then
            ' Values are normalised first, then AcceptChanges marks every row unchanged, so these
            ' edits are not taken as pending changes by a later merge or update.
            ClsDataExchange.DataSetSetDbNullAndDateTimeAndDatatype(ds)
            ds.AcceptChanges()
        End If

        Return ds
    End Function

    ''' <summary>
    ''' DsToXml
    ''' </summary>
    Private Sub DsToXml(ByVal objMyTask As MyTask, ByVal xmlFile As String, ByVal bolMsg As Boolean)
        Try
            Dim intTaskID As Integer = CInt(Task.CurrentId)
            Dim e As LorvotroProgressChangedEventArgs = Nothing
            If Not objMyTask Is Nothing Then
                e = objMyTask(intTaskID)
            End If

            ' If any table fails to read, no file is written.
            Dim ds As DsNcData = GetDsFromDb(objMyTask)
            If Not ds Is Nothing Then
                If Not e Is Nothing Then
                    e.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                    e.ProgressText = "DsToXml: " + xmlFile
                End If
                ' WriteXml with only a path writes the data without an inline schema.
                ds.WriteXml(xmlFile)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "DsFromXml..."
    ''' <summary>
    ''' Same flow as the export: check tables, pick a file, run one task under the _objTask guard.
    ''' The refresh and reload below run whether the import succeeded, failed or was skipped by the
    ''' guard.
    ''' </summary>
    Private Sub DsFromXmlWithDlg()
        Try
            ' Check DC
            If _dbDc.CheckCnnTables(True) = False Then
                Return
            End If

            ' OpenFileDialog 
            Dim xmlFile As String = ""
            Dim dlg As New OpenFileDialog
            With dlg
                .Title = Rm.GetString("OFD_Text", "{0}- Datei wählen", "XML")
                .Filter = Rm.GetString("OFD_Filter", "Datei (*.{0})|*.{0}", "xml")
                .CheckFileExists = True
                ' On Cancel the dialog is disposed here, because the Return skips the Dispose
                ' below.
                If .ShowDialog() = DialogResult.Cancel Then dlg.Dispose() : Return
                xmlFile = .FileName
            End With
            dlg.Dispose()

            If _objTask Is Nothing Then
                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataSave", "Daten sichern"))
                Try
                    _objTask.TaskAdd(New Task(Sub() DsFromXml(_objTask, xmlFile)))
                    _objTask.Run(Me, TaskTimeoutTask)
                    If _objTask.ErrMsg.Length = 0 Then
                        MyMsgBox.Show(Rm.GetString("Msg_Ready", "Fertig"), MsgBoxStyle.Information, Nothing)
                    Else
                        MyMsgBox.Show(_objTask.ErrMsg, MsgBoxStyle.Critical, Nothing)
                    End If
                Finally
                    _objTask = Nothing
                End Try
            End If

            ' Refresh
            DsNcDataMachineRefresh()
            ' Reloads every child window so they show what the import wrote.
            ToolDbDataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when reading the current data or any merge fails, and True after DsUpdate has
    ''' run. Exceptions go to DsFromXmlWithDlg, which catches them. The dialog's lambda ignores the
    ''' return value.
    ''' </summary>
    Private Function DsFromXml(ByVal objMyTask As MyTask, ByVal xmlFile As String) As Boolean
        Try
            ' Alt laden
            Dim dsOld As DsNcData = GetDsFromDb(objMyTask)
            If dsOld Is Nothing Then
                Return False
            End If

            Dim intTaskID As Integer = CInt(Task.CurrentId)
            Dim e As LorvotroProgressChangedEventArgs = Nothing
            If Not objMyTask Is Nothing Then
                ' Progress is set only when a runner is passed.
                e = objMyTask(intTaskID)
                e.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                e.ProgressText = "ReadXml"
                e.ProgressValue = 0
            End If

            ' Xml laden in Table
            Dim dsNew As DsNcData = New DsNcData()
            ' A file may hold records without their machines: the merge into the database's data
            ' checks the relations, the file alone is read without them.
            dsNew.EnforceConstraints = False
            ' The file is read into a fresh typed data set.
            MyTask.DataSetReadXml(objMyTask, xmlFile, dsNew)

            ' Wenn alle anderen verfügbar sind und NcData noch kein Datensatz enthält
            If dsNew.Tables.Contains("Data") AndAlso _
               dsNew.Tables.Contains("Electrode") AndAlso _
               dsNew.Tables.Contains("Extra") AndAlso _
               dsNew.Tables.Contains("Nest") AndAlso _
               dsNew.Tables("NcData").Rows.Count = 0 AndAlso _
               dsNew.Tables("Data").Rows.Count > 0 Then
                ' Data Tables Merge
                If Not e Is Nothing Then
                    e.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                    e.ProgressText = "DataTable Merge"
                    e.ProgressValue = 0
                End If

                ' The four merges run in this order, and the first failure ends the import before
                ' anything is written.
                If Not MyTask.DataTableMerge(objMyTask, dsNew.Tables("NcData"), dsNew.Tables("Data"), False) Then
                    Return False
                End If
                If Not MyTask.DataTableMerge(objMyTask, dsNew.Tables("NcData"), dsNew.Tables("Electrode"), False) Then
                    Return False
                End If
                If Not MyTask.DataTableMerge(objMyTask, dsNew.Tables("NcData"), dsNew.Tables("Extra"), False) Then
                    Return False
                End If
                If Not MyTask.DataTableMerge(objMyTask, dsNew.Tables("NcData"), dsNew.Tables("Nest"), False) Then
                    Return False
                End If
            End If

            ' Merge Ds
            If Not e Is Nothing Then
                e.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                e.ProgressText = "DataSet Merge"
                e.ProgressValue = 0
            End If
            ' The file's rows, including the folded NcData rows, are merged into dsOld; a failure
            ' returns before DsUpdate.
            If Not MyTask.DataSetMerge(objMyTask, dsOld, dsNew, False) Then
                Return False
            End If

            ' Update Db
            DsUpdate(objMyTask, dsOld)

            Return True

        Catch ex As Exception
            ' A bare Throw keeps the original stack trace for the caller's message.
            Throw   ' Error Handling was done in calling function DsFromXmlWithDlg
        End Try
    End Function
#End Region

End Class
