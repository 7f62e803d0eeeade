''' <summary>
''' Plugin form that a host opens with a command argument: once shown, it runs exactly one action
''' for that argument and then closes itself. For "main", "lock" and "unlock", Report queries the
''' NCDATA rows that match a chosen filter on every configured database connection. It writes a
''' plain-text report, a main HTML report and one linked HTML detail page per row into the temp
''' directory, then opens the main HTML file. Lock and unlock also write DataArchive and DataComment
''' back per row and finally refresh the affected files in the parent form. Load must run before
''' Shown because Report reads the settings that Load builds into clsGlobal and _Settings;
''' PluginHost, Plugin and Arg must be set before the form is shown.
''' </summary>
Public Class frmMain
    'Vom Host
    Private myHost As PluginIface.PluginDllIface.IPluginHost = Nothing
    ''' <summary>
    ''' Plugin whose Parent supplies the grid, the database connections and the current row; it must
    ''' be set before Shown, since GetParentForm reads Parent straight away.
    ''' </summary>
    Private myPlugin As PluginIface.PluginDllIface.IPlugin = Nothing

    'Vom Plugin
    'Hilfsvariablen
    Private _arg As String
    ''' <summary>
    ''' Built in Load from the all-user settings; Report reads the filter values, order columns,
    ''' report columns and connection list from it.
    ''' </summary>
    Private _Settings As clsAllUserSettings
    ''' <summary>
    ''' Cached in Shown and read later by Report and GetParentFormDr.
    ''' </summary>
    Private _pluginParent As PluginIface.IFrmData = Nothing
    ''' <summary>
    ''' Parent's filename, passed into GetFilterCommand to build the NCDATA query.
    ''' </summary>
    Private _Filename As String = String.Empty

    ''' <summary>
    ''' One report column. The defaults of width 30 and separator "|" stay in place whenever
    ''' GetDicCol cannot parse the width part of a setting; GetDicCol2 entries always keep them, and
    ''' only their caption is used.
    ''' </summary>
    Private Class MyCol
        Public Name As String = ""
        Public Caption As String = ""
        Public Seperator As String = "|"
        Public Length As Integer = 30
    End Class

#Region "Properties"
    Public Property PluginHost() As PluginIface.PluginDllIface.IPluginHost
        Get
            Return Me.myHost
        End Get
        Set(ByVal Value As PluginIface.PluginDllIface.IPluginHost)
            Me.myHost = Value
        End Set
    End Property

    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin
        Get
            Return Me.myPlugin
        End Get
        Set(ByVal Value As PluginIface.PluginDllIface.IPlugin)
            Me.myPlugin = Value
        End Set
    End Property

    Public Property Arg() As String
        Get
            Return Me._arg
        End Get
        Set(ByVal Value As String)
            Me._arg = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' After a Ctrl+Alt+F4 close, deletes the top-level files that the helper lists in the user's
    ''' document directory for the patterns "*.*" and "*.xml|*.dat".
    ''' </summary>
    Private Sub frmMain_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Try

            If clsGlobal.bolLayoutRemove = True Then
                Dim strFiles As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir, 0, EvteVik.enumFileSearchMode.TopDirectoryOnly, "*.*", "*.xml|*.dat")
                EvteVik.EvteVik.FilesDelete(strFiles, False, False, False, Nothing)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' All-user settings are always saved, but the size-updated per-user settings are saved only
    ''' when no removal was requested, so a Ctrl+Alt+F4 close does not write them back.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            clsGlobal.StA.Save()

            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            If clsGlobal.bolLayoutRemove = False Then
                clsGlobal.StU.Save()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub frmMain_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Only the exact combination of Ctrl, Alt and F4 sets the removal flag that both
            ' FormClosing and Disposed check.
            If e.KeyCode = Keys.F4 And e.Alt = True And e.Control = True Then
                clsGlobal.bolLayoutRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' StA must be created and given its defaults before clsAllUserSettings reads it, and StU must
    ''' exist before LayoutLoadSize restores the form size from it.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Waits, bucht das Setting für alle User
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsGlobal.SettingsDefault(clsGlobal.StA)
            _Settings = New clsAllUserSettings(clsGlobal.StA)

            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

            'Vom Plugin
            Me.Icon = My.Resources.icPlugin

            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the column count of band 0 of the parent's grid and the parent's "FullFileJob" file
    ''' to MyMsgBox.Show, then reports back to the host through Feedback.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs)
        Try
            MelneNor.MyMsgBox.Show(Me.myPlugin.Parent.objUltraGrid.DisplayLayout.Bands(0).Columns.Count, MsgBoxStyle.OkOnly, Me.myPlugin.Parent.objCamData.GetFile("FullFileJob"))

            Me.myHost.Feedback(Me.myPlugin, New PluginEventArgs(Me.PluginHost.ToString, Me.Plugin))
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The parent and its filename must be cached here before Report or FindReplace run, because
    ''' both read them.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Try
            Me._pluginParent = GetParentForm()
            Me._Filename = Me._pluginParent.FilenameGet

            'CmdLine from Plugin
            If (Me._arg = "main") Then
                ' The window title is looked up under the key "<form name>_Text_<arg>", and the
                ' given German text is used as the fallback.
                Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text_main", "Bericht")
                Me.Icon = My.Resources.icPlugin
                StatusText(Me.Text)
                ' The returned value is not checked, whether the report succeeds, is cancelled or
                ' fails.
                Me.Report(0)
            ElseIf (Me._arg = "lock") Then
                Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text_lock", "Bericht (sperren)")
                Me.Icon = My.Resources.icPluginLock
                StatusText(Me.Text)
                Me.Report(1)
            ElseIf (Me._arg = "unlock") Then
                Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text_unlock", "Bericht (entsperren)")
                Me.Icon = My.Resources.icPluginUnlock
                StatusText(Me.Text)
                Me.Report(2)
            ElseIf (Me._arg = "replace") Then
                Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text_replace", "Ersetzen")
                Me.Icon = My.Resources.icPluginReplace
                StatusText(Me.Text)
                Me.FindReplace()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' The form closes after every action, including cancelled dialogs and errors, so each
            ' instance handles exactly one command.
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' iFlag 0 only reports, 1 locks and 2 unlocks the matched rows. It returns 0 when a dialog is
    ''' cancelled, before any file or database change; 1 when it finishes; and -1 after it shows an
    ''' exception.
    ''' </summary>
    Public Function Report(iFlag As Integer) As Integer
        Try
            ' The bar starts at 0..1 and Maximum grows as work is found: one step per connection,
            ' per row in each pass and per file to refresh. Progress1BarNextValue wraps back to
            ' Minimum if Maximum is reached.
            ProgressBar1.Value = 0
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = 1

            'Job holen
            Dim dr As System.Data.DataRow = GetParentFormDr()
            ' Default filter used when the settings hold no filter values; the filter text then
            ' stays empty, which leaves the report title and heading empty.
            Dim strFilterValue As String = "$(Filename)=@(Filename)"
            Dim strFilterText As String = ""

            ' With exactly one filter value there is nothing to choose, so it is used without a
            ' dialog.
            If _Settings.lstFilterValues.Count = 1 Then
                'kein Dialog
                strFilterValue = _Settings.lstFilterValues(0)
                strFilterText = JalleLia.NcDataFilter.GetFilterToString(dr, strFilterValue)
            ElseIf _Settings.lstFilterValues.Count > 1 Then
                'Dialog
                Dim dlg = New dlgFilter
                dlg.ListBox1.Items.Clear()

                For Each strTemp In _Settings.lstFilterValues
                    dlg.ListBox1.Items.Add(JalleLia.NcDataFilter.GetFilterToString(dr, strTemp))
                Next

                If dlg.ListBox1.Items.Count > 0 Then
                    dlg.ListBox1.SelectedIndex = 0
                End If

                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' OK with no selection keeps the default filter and the empty text.
                    If dlg.ListBox1.SelectedIndex > -1 Then
                        strFilterValue = _Settings.lstFilterValues(dlg.ListBox1.SelectedIndex)
                        strFilterText = dlg.ListBox1.SelectedItem.ToString
                    End If
                Else
                    Return 0
                End If
                dlg = Nothing
            End If

            ' The parent's catalog, compared case-insensitively later to pick the rows that are
            ' refreshed in the parent.
            Dim TmpInitialCatalog As String = Me.myPlugin.Parent.dbDc.InitialCatalog

            Dim lST As New List(Of String)
            Dim strLockText As String = ""
            ' Lock and unlock use the same dialog for the note added to each comment; Cancel
            ' returns before anything is written.
            If iFlag = 1 Then
                Dim dlg = New dlgLock
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    strLockText = dlg.TextBox1.Text.Trim
                Else
                    Return 0
                End If
                dlg = Nothing
            ElseIf iFlag = 2 Then
                Dim dlg = New dlgLock
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    strLockText = dlg.TextBox1.Text.Trim
                Else
                    Return 0
                End If
                dlg = Nothing
            End If

            Dim strOrder As String = ""
            ' With no configured order the rows sort by Filename; otherwise the columns are
            ' joined, e.g. {"Machine","Filename"} gives "Machine, Filename".
            If _Settings.lstOrderBy.Count = 0 Then
                strOrder = "Filename"
            Else
                strOrder = Join(_Settings.lstOrderBy.ToArray, ", ")
            End If

            Dim username As String = Environment.UserName
            ' Fixed file names, so each run replaces the previous report; existing copies are
            ' deleted first.
            Dim txtFile As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "Report.txt")
            Dim htmlFile As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "Report.html")

            If (System.IO.File.Exists(txtFile) = True) Then
                EvteVik.EvteVik.FileDelete(txtFile, False)
            End If
            If (System.IO.File.Exists(htmlFile) = True) Then
                EvteVik.EvteVik.FileDelete(htmlFile, False)
            End If

            'Dapperle zu erst löschen
            Dim strFiles As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.TmpDir, 0, EvteVik.enumFileSearchMode.TopDirectoryOnly, "Report_*.html", "*.html")
            EvteVik.EvteVik.FilesDelete(strFiles, False, False, False, Nothing)

            Dim sb_txt_Main As New System.Text.StringBuilder
            Dim sb_html_Main As New System.Text.StringBuilder
            Dim sb_html_Sub As New System.Text.StringBuilder

            ' Report columns keyed by lower-case name; the key is also used to read each value
            ' from the NCDATA row.
            Dim dicCol As Dictionary(Of String, MyCol) = GetDicCol()

            'hier alle Spalten
            Dim length As Integer = GetDicColMaxLenth(dicCol) + dicCol.Count

            ' All visible grid columns in visible order; they are used for the detail page of each
            ' row.
            Dim dicCol2 As Dictionary(Of String, MyCol) = GetDicCol2()

            'TXT
            sb_txt_Main.AppendLine("")
            sb_txt_Main.AppendLine(strFilterText)
            ' With no report columns the width is 0, and the rule line is skipped instead of
            ' writing an empty line.
            If length > 0 Then
                sb_txt_Main.AppendLine("".PadRight(length, CType(".", Char)))
            End If

            'HTML
            sb_html_Main.AppendLine("<html>")
            sb_html_Main.AppendLine("<head>")
            sb_html_Main.Append("<font face=""Arial"">")
            sb_html_Main.Append("<title>" & strFilterText & "</title>")
            sb_html_Main.Append("</font>")
            sb_html_Main.Append("</head>")
            sb_html_Main.AppendLine("<body>")
            sb_html_Main.AppendLine("<h1>" & strFilterText & "</h1>")

            ' The filter query is built once from the parent's connection, then reused on every
            ' configured connection by rebinding its Connection.
            Dim cmdn As System.Data.IDbCommand = JalleLia.NcDataFilter.GetFilterCommand(Me._pluginParent.dbDc, Me._Filename, strFilterValue, strOrder, _Settings.lstDcs)
            Dim cmdm As System.Data.IDbCommand = myPlugin.Parent.DbPf.CreateCommand
            ' The whole MACHINE table is loaded per connection so each row's machine can be looked
            ' up in memory.
            cmdm.CommandText = "SELECT * FROM MACHINE"

            ProgressBar1.Maximum += _Settings.lstDcs.Count

            ' Each connection is disposed in Finally. An exception still leaves the loop and
            ' reaches the outer Catch, so the remaining connections are skipped and no report file
            ' is written.
            For Each dccls As BrariTro.BrariTroCls In _Settings.lstDcs
                Progress1BarNextValue()
                'Connect
                Dim conn As IDbConnection = dccls.Pf.CreateConnection()
                Try
                    conn.ConnectionString = dccls.CnnStr
                    If conn.State = Data.ConnectionState.Closed Then
                        conn.Open()
                    End If

                    cmdn.Connection = conn
                    BrariTro.clsDbPf.CommandFix(cmdn)
                    Dim dtn As New Data.DataTable("NCDATA")
                    dtn.Load(cmdn.ExecuteReader)

                    cmdm.Connection = conn
                    BrariTro.clsDbPf.CommandFix(cmdm)
                    Dim dtm As New Data.DataTable("MACHINE")
                    dtm.Load(cmdm.ExecuteReader)
                    ' The primary key on Machine is what lets Rows.Find look up each row's machine
                    ' later.
                    dtm.PrimaryKey = New DataColumn() {dtm.Columns("Machine")}

                    '###############################################################
                    If dtn.Rows.Count > 0 And iFlag > 0 Then

                        ProgressBar1.Maximum += dtn.Rows.Count

                        For Each drN As System.Data.DataRow In dtn.Rows
                            Progress1BarNextValue()

                            ' NZ turns a NULL comment into an empty string so the length check
                            ' below works.
                            Dim strDataComment As String = CStr(NZ(drN("DataComment"), ""))

                            Dim iDataArchive As Integer = 0
                            ' The new entry goes in front of any older comment, separated by CRLF,
                            ' so the newest entry comes first: "<now> LOCK <user> <note>" followed
                            ' by the previous text.
                            If iFlag = 1 Then
                                'Sperren
                                iDataArchive = 1
                                If strDataComment.Length = 0 Then
                                    strDataComment = CType(Now, String) & " LOCK " & username & " " & strLockText
                                Else
                                    strDataComment = CType(Now, String) & " LOCK " & username & " " & strLockText & vbCrLf & strDataComment
                                End If

                            ElseIf iFlag = 2 Then
                                'Entsperren
                                iDataArchive = 0
                                If strDataComment.Length = 0 Then
                                    strDataComment = CType(Now, String) & " UNLOCK " & username & " " & strLockText
                                Else
                                    strDataComment = CType(Now, String) & " UNLOCK " & username & " " & strLockText & vbCrLf & strDataComment
                                End If

                            End If
                            ' The in-memory row gets the same new values, so the report pass below
                            ' shows the updated state.
                            drN("DataArchive") = iDataArchive
                            drN("DataComment") = strDataComment

                            Dim cmdnu As IDbCommand = conn.CreateCommand
                            cmdnu.Connection = conn
                            ' Parameter names carry the @ prefix; the update matches on Filename,
                            ' so every NCDATA row with that Filename on this connection receives
                            ' the same values.
                            cmdnu.CommandText = "UPDATE NCDATA SET DataArchive=@DataArchive, DataComment=@DataComment WHERE Filename=@Filename"
                            Dim paramDA As IDbDataParameter = cmdnu.CreateParameter
                            paramDA.ParameterName = "@DataArchive"
                            paramDA.Value = iDataArchive
                            cmdnu.Parameters.Add(paramDA)
                            Dim paramDC As IDbDataParameter = cmdnu.CreateParameter
                            paramDC.ParameterName = "@DataComment"
                            paramDC.Value = strDataComment
                            cmdnu.Parameters.Add(paramDC)
                            Dim paramDD As IDbDataParameter = cmdnu.CreateParameter
                            paramDD.ParameterName = "@Filename"
                            paramDD.Value = drN("Filename")
                            cmdnu.Parameters.Add(paramDD)
                            BrariTro.clsDbPf.CommandFix(cmdnu)
                            cmdnu.ExecuteNonQuery()

                            If (iFlag > 0) Then
                                'Nur das Hauptverzeichnis
                                If dccls.InitialCatalog.ToLower = TmpInitialCatalog.ToLower Then
                                    lST.Add(CType(drN("Filename"), String))
                                End If
                            End If

                        Next
                        ' Marks the edited rows as unchanged; the database was already updated row
                        ' by row above.
                        dtn.AcceptChanges()
                    End If

                    ' A connection without matching rows adds no heading and no table to either
                    ' report.
                    If dtn.Rows.Count > 0 Then

                        'TXT
                        sb_txt_Main.AppendLine("")
                        sb_txt_Main.AppendLine("")
                        sb_txt_Main.AppendLine("")
                        If length > 0 Then
                            sb_txt_Main.AppendLine("".PadRight(length, CType("=", Char)))
                        End If
                        sb_txt_Main.AppendLine(dccls.InitialCatalog & " - " & "(" & dccls.CnnStrBrowsable & ")")
                        sb_txt_Main.AppendLine("")
                        sb_html_Main.AppendLine("<p></p>")
                        sb_html_Main.AppendLine("<h2>" & dccls.InitialCatalog & " - " & "(" & dccls.CnnStrBrowsable & ")" & "</h2>")
                        sb_html_Main.AppendLine("<p></p>")
                        '-----------------------------------------------------------------------------

                        'TXT
                        sb_txt_Main.AppendLine("")
                        For Each kvp As KeyValuePair(Of String, MyCol) In dicCol
                            ' Each caption is padded to its column width and followed by its
                            ' separator. PadRight never cuts, so with width 10 "Machine" gives
                            ' "Machine   " plus the separator, while a longer text widens only its
                            ' own line.
                            sb_txt_Main.Append(kvp.Value.Caption.PadRight(kvp.Value.Length, CType(" ", Char)) & kvp.Value.Seperator)
                        Next
                        sb_txt_Main.AppendLine("")
                        If length > 0 Then
                            sb_txt_Main.AppendLine("".PadRight(length, CType("-", Char)))
                        End If
                        'HTML
                        sb_html_Main.AppendLine("<table border=""1"" width=""100%"">")
                        sb_html_Main.AppendLine("<tr>")
                        For Each kvp As KeyValuePair(Of String, MyCol) In dicCol
                            sb_html_Main.AppendLine("<th>" & kvp.Value.Caption & "</th>")
                        Next
                        sb_html_Main.AppendLine("</tr>")

                        ' The report pass adds one more step per row on top of the update pass.
                        ProgressBar1.Maximum += dtn.Rows.Count

                        For Each drN As System.Data.DataRow In dtn.Rows
                            Progress1BarNextValue()

                            'Erster Link
                            Dim strJumpFile As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "Report_" & drN("Filename") & ".html")
                            sb_html_Sub = New System.Text.StringBuilder
                            sb_html_Sub.AppendLine("<html>")
                            sb_html_Sub.AppendLine("<head>")
                            sb_html_Sub.Append("<font face=""Arial"">")
                            sb_html_Sub.Append("<title>" & dccls.InitialCatalog & "_" & drN("Filename") & "</title>")
                            sb_html_Sub.Append("</font>")
                            sb_html_Sub.Append("</head>")
                            sb_html_Sub.AppendLine("<body>")
                            sb_html_Sub.AppendLine("<h1>" & dccls.InitialCatalog & "</h1>")
                            sb_html_Sub.AppendLine("<p></p>")

                            sb_html_Sub.AppendLine("<h2>" & strFilterText & "</h2>")
                            sb_html_Sub.AppendLine("<p></p>")
                            sb_html_Sub.AppendLine("<p></p>")

                            sb_html_Sub.AppendLine("<table border=""1"" width=""100%"">")
                            ' One table row per visible grid column: its caption as header and the
                            ' row's value as the cell. The lower-case key still finds the DataRow
                            ' column because DataRow name lookup falls back to case-insensitive
                            ' matching.
                            For Each kvp As KeyValuePair(Of String, MyCol) In dicCol2
                                sb_html_Sub.AppendLine("<tr>")
                                Dim strTemp = CType(NZ(drN(kvp.Key), ""), String)
                                ' Empty values become &nbsp; so the table cell is still drawn.
                                If strTemp.Length = 0 Then
                                    strTemp = "&nbsp;"
                                End If
                                sb_html_Sub.AppendLine("<th>" & kvp.Value.Caption & "</th>")
                                sb_html_Sub.AppendLine("<td>" & strTemp & "</td>")
                                sb_html_Sub.AppendLine("</tr>")
                            Next
                            sb_html_Sub.AppendLine("</table>")
                            sb_html_Sub.AppendLine("<p></p>")

                            ' Find returns Nothing when no MACHINE row matches, and that is passed
                            ' on as it is.
                            Dim drm As System.Data.DataRow = dtm.Rows.Find(drN("Machine"))
                            Dim camData As JalleLia.CamData = New JalleLia.CamData("049", drN, drm)
                            Dim camFiles As JalleLia.CamFiles = New JalleLia.CamFiles(camData, -1, EvteVik.enumFileSearchMode.TopDirectoryOnly)

                            'Das erste Bild im Unterverzeichnis
                            Dim ImageFile As String = ""
                            ' Only the first entry of the sorted image list is shown on the page.
                            Dim dic As Dictionary(Of String, JalleLia.CamFile) = camFiles.GetdicFileLikeSort("*.jpg;*.bmp;*.wmf", True)
                            If dic.Count > 0 Then
                                Dim kvp As KeyValuePair(Of String, JalleLia.CamFile) = dic.First
                                ImageFile = kvp.Value.FullName
                                sb_html_Sub.AppendLine("<h2>" & "Bild: " & ImageFile & "</h2>")
                                sb_html_Sub.AppendLine("<p></p>")
                                sb_html_Sub.AppendLine("<img src=""file:///" & Replace(ImageFile, "\", "/") & """></img>")
                                sb_html_Sub.AppendLine("<p></p>")
                            End If
                            'Alle Dateien im Unterverzeichnis
                            dic = camFiles.GetdicFileLikeNotZip("*.*")
                            ' Every file that the listing returns becomes a link on its own line.
                            If dic.Count > 0 Then
                                sb_html_Sub.AppendLine("<h2>" & "Dateien:" & "</h2>")
                                sb_html_Sub.AppendLine("<p></p>")
                                sb_html_Sub.AppendLine("<p>")
                                For Each kvp As KeyValuePair(Of String, JalleLia.CamFile) In dic
                                    sb_html_Sub.AppendLine("<a href=""file:///" & Replace(kvp.Value.FullName, "\", "/") & """>" & kvp.Value.FullName & "</a>")
                                    sb_html_Sub.AppendLine("<br>")
                                Next
                                sb_html_Sub.AppendLine("</p>")
                                sb_html_Sub.AppendLine("<p></p>")
                            End If

                            sb_html_Sub.AppendLine("</body>")
                            sb_html_Sub.AppendLine("</html>")

                            ' The detail page is written before the row's line in the main report,
                            ' which links to it.
                            System.IO.File.WriteAllText(strJumpFile, sb_html_Sub.ToString, System.Text.Encoding.UTF8)

                            'TXT
                            For Each kvp As KeyValuePair(Of String, MyCol) In dicCol
                                ' The text line pads values the same way as the captions, so
                                ' columns line up only while values fit their width.
                                Dim strTemp = CType(NZ(drN(kvp.Key), ""), String)
                                sb_txt_Main.Append(strTemp.PadRight(kvp.Value.Length, CType(" ", Char)) & kvp.Value.Seperator)
                            Next
                            sb_txt_Main.AppendLine("")
                            'HTML
                            Dim i As Integer = 0
                            sb_html_Main.AppendLine("<tr>")
                            For Each kvp As KeyValuePair(Of String, MyCol) In dicCol
                                Dim strTemp = CType(NZ(drN(kvp.Key), ""), String)
                                If strTemp.Length = 0 Then
                                    strTemp = "&nbsp;"
                                End If
                                If i = 0 Then
                                    strTemp = "<a href=""file:///" & Replace(strJumpFile, "\", "/") & """>" & strTemp & "</a>"
                                End If
                                sb_html_Main.AppendLine("<td>" & strTemp & "</td>")
                                i += 1
                            Next
                            sb_html_Main.AppendLine("</tr>")

                        Next
                        'HTML
                        sb_html_Main.AppendLine("</table>")
                    End If
                Finally
                    conn.Dispose()
                End Try
            Next

            sb_html_Main.AppendLine("</body>")
            sb_html_Main.AppendLine("</html>")

            ' The text file uses code page 1252 and the HTML files use UTF-8; only the HTML file
            ' is opened.
            System.IO.File.WriteAllText(txtFile, sb_txt_Main.ToString, System.Text.Encoding.GetEncoding(1252))
            System.IO.File.WriteAllText(htmlFile, sb_html_Main.ToString, System.Text.Encoding.UTF8)

            Dim pInfo As New ProcessStartInfo
            ' Shell execution opens the HTML file with the program associated with it; the process
            ' is not waited on.
            pInfo.UseShellExecute = True
            Dim p As New System.Diagnostics.Process
            pInfo.FileName = htmlFile
            p.StartInfo = pInfo
            p.Start()

            ' For lock and unlock, each collected file is refreshed in the parent after the report
            ' has opened.
            If iFlag > 0 Then
                ProgressBar1.Maximum += lST.Count
                For Each strFilename In lST
                    Progress1BarNextValue()
                    Me.myPlugin.Parent.DataRowRefresh(strFilename)
                Next
            End If

            Return 1
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Parses each setting of the form "Name=width;charcode", e.g. "BEnennung=29;124" gives width
    ''' 29 and the character with code 124 as the separator. Names missing from band 0 of the parent
    ''' grid are skipped. A malformed width part keeps the defaults, while a name listed twice makes
    ''' dic.Add throw into Report's Catch.
    ''' </summary>
    Private Function GetDicCol() As Dictionary(Of String, MyCol)
        Dim dic As New Dictionary(Of String, MyCol)
        For Each strTemp In _Settings.lstReportColumns
            Dim col As New MyCol
            Dim parts() As String = strTemp.Split(New Char() {CType("=", Char)}) 'BEnennung=29;124
            col.Name = parts(0) 'Bennenung
            If Me.myPlugin.Parent.objUltraGrid.DisplayLayout.Bands(0).Columns.Exists(col.Name) Then
                Try
                    col.Caption = Me.myPlugin.Parent.objUltraGrid.DisplayLayout.Bands(0).Columns(col.Name).Header.Caption
                    Dim lengthParts() As String = parts(1).Split(New Char() {CType(";", Char)})
                    col.Length = CType(lengthParts(0), Integer)
                    col.Seperator = ChrW(CType(lengthParts(1), Integer))
                Catch ex As Exception
                End Try
                dic.Add(col.Name.ToLower, col)
            End If
        Next
        Return dic
    End Function
    ''' <summary>
    ''' Sum of all column widths; an empty dictionary gives 0.
    ''' </summary>
    Private Function GetDicColMaxLenth(ByRef dic As Dictionary(Of String, MyCol)) As Integer
        Dim length As Integer = 0
        For Each kvp As KeyValuePair(Of String, MyCol) In dic
            length += kvp.Value.Length
        Next
        Return length
    End Function

    ''' <summary>
    ''' For each visible position 0..Count-1, takes the first non-hidden column placed at that
    ''' position, so the result follows the on-screen order. A position held only by hidden columns
    ''' adds nothing, and a second column sharing a position is skipped.
    ''' </summary>
    Private Function GetDicCol2() As Dictionary(Of String, MyCol)
        Dim dic As New Dictionary(Of String, MyCol)
        With Me.myPlugin.Parent.objUltraGrid.DisplayLayout.Bands(0)
            For i As Integer = 0 To .Columns.Count - 1
                For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In .Columns
                    If c.Header.VisiblePosition = i AndAlso c.Hidden = False Then
                        Dim col As New MyCol
                        col.Name = c.Key
                        col.Caption = c.Header.Caption
                        dic.Add(col.Name.ToLower, col)
                        Exit For
                    End If
                Next
            Next
        End With
        Return dic
    End Function

    ''' <summary>
    ''' Both Nothing and DBNull give DefaultValue, so values read from DataRows can be converted to
    ''' String without an exception.
    ''' </summary>
    Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        If IsNothing(Value) = True Then
            Return DefaultValue
        ElseIf IsDBNull(Value) = True Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Passes host and plugin on to the replace dialog; its result is not acted on here.
    ''' </summary>
    Public Sub FindReplace()
        Try
            Dim dic As Dictionary(Of String, MyCol) = GetDicCol2()

            Dim dlg As New dlgReplace
            dlg.PluginHost = Me.PluginHost
            dlg.Plugin = Me.Plugin

            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub StatusText(strText As String)
        Me.ToolStripStatusLabel1.Text = strText
    End Sub

    ''' <summary>
    ''' Advances the bar by one and wraps to Minimum once Maximum is reached; Refresh redraws it,
    ''' since the loops run on the UI thread without yielding.
    ''' </summary>
    Public Sub Progress1BarNextValue()
        With ProgressBar1
            If .Value < .Maximum Then
                .Value += 1
            Else
                .Value = .Minimum
            End If
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Reads the parent from the plugin, so Plugin must already be set.
    ''' </summary>
    Private Function GetParentForm() As PluginIface.IFrmData
        Return myPlugin.Parent
    End Function
    ''' <summary>
    ''' Uses the parent's current CamData row when there is one. Otherwise it clones the schema of
    ''' the parent's table and adds a row whose first two columns get a new Object and the string
    ''' "NULL", so the filter text still has a row to read.
    ''' </summary>
    Private Function GetParentFormDr() As System.Data.DataRow
        If Me._pluginParent.objCamData Is Nothing = False Then
            Return Me._pluginParent.objCamData.drD
        Else
            Dim dt As System.Data.DataTable = Me._pluginParent.DV.Table.Clone
            Return dt.Rows.Add(New Object() {New Object, "NULL"})
        End If
    End Function
End Class
