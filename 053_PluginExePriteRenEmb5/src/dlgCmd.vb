''' <summary>
''' A dialog that lists entries loaded through clsDsCmd and turns the chosen one into a CSV export.
''' It reads a template file, queries the NCDATA rows whose FILENAME equals the "filename" entry of
''' CmdDic, and fills the template's $(...) placeholders with column values. The result is written
''' as CamEmb5.csv into the selected entry's CsvDir. CmdDic must be assigned before the form loads,
''' because Load reads it directly. The OK button, a double-click on the list, and Shown (when the
''' list holds exactly one entry) all go through Run, and closing stores the window size and
''' selected index for the next Load.
''' </summary>
Public Class dlgCmd

    Private _dsCmd As clsDsCmd
    Private _CmdDic As Dictionary(Of String, String)

    Private _Filename As String = ""

    Public Property CmdDic As Dictionary(Of String, String)
        Get
            Return _CmdDic
        End Get
        Set(value As Dictionary(Of String, String))
            _CmdDic = value
        End Set
    End Property

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Run()
    End Sub
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgCmd_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            ' The index is saved under the form's name so that Load can restore it on the next
            ' opening.
            clsGlobal.StU(Me.Name & ".ListBox1.SelectedIndex") = ListBox1.SelectedIndex
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgCmd_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Without a "filename" key, _Filename keeps its initial value, and both the title and
            ' the query in Run use it.
            If _CmdDic.ContainsKey("filename") Then _Filename = _CmdDic("filename")
            Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "CAMMAN -> EMB5 - [{0}]", {_Filename})
            Me.Icon = My.Resources.icPlugin
            Me.OK_Button.Text = ""
            Me.Cancel_Button.Text = ""
            Me.OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Me.Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
            Dim I As Integer
            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)
            _dsCmd = New clsDsCmd
            _dsCmd.DataLoad(clsGlobal.DsCmdFile)
            _dsCmd.Localize()
            With ListBox1
                .Font = New Font(.Font.FontFamily, 12)
                .Items.Clear()
                .DataSource = _dsCmd.Tables(0)
                .DisplayMember = "Caption"
                .ValueMember = "Key"
            End With
            'Selected
            I = CInt(clsGlobal.StU(Me.Name & ".ListBox1.SelectedIndex", -1))
            ' The stored index is range-checked before use: with 3 items a stored 5 or -1 becomes
            ' 0, a stored 2 is kept, and an empty list gets no selection.
            If ListBox1.Items.Count = 0 Then
                I = -1
            ElseIf 0 <= I And I < ListBox1.Items.Count Then
                'OK
            Else
                I = 0
            End If
            If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = I
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        Try
            Run()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Run()
        Dim Cn As Common.DbConnection = Nothing
        Dim Cmd As Common.DbCommand = Nothing
        Try
            ' With nothing selected, Run returns without writing a file or closing the dialog.
            If ListBox1.SelectedIndex = -1 Then Exit Sub
            ' The code page comes from the settings (1252 if unset), and the same encoding is used
            ' both to read the template and to write the output.
            Dim En As Text.Encoding = System.Text.Encoding.GetEncoding(clsGlobal.StA("CsvEn", 1252))

            Dim Tp As String = CStr(clsGlobal.StA("CsvTpl", Nothing))
            ' The target folder comes from the CsvDir column of the selected row, which the list
            ' exposes as a DataRowView through its DataSource.
            Dim Fi As String = EvteVik.EvteVik.PathCombine(CType(ListBox1.SelectedItem, DataRowView).Row("CsvDir").ToString, "CamEmb5.csv")

            Tp = EvteVik.EvteVik.PathReplacePlaceholder(Tp)
            Fi = EvteVik.EvteVik.PathReplacePlaceholder(Fi)
            Dim Content As String = IO.File.ReadAllText(Tp, En)

            Dim Cnn As String = CStr(clsGlobal.StACam("DcCnn", ""))
            Dim Dc As New BrariTro.BrariTroCls(Cnn)
            Dc.Init()
            Cn = Dc.Pf.CreateConnection
            Cn.ConnectionString = Dc.CnnStr
            Dim Sql As String = ""
            If Cn.State = ConnectionState.Closed Then Cn.Open()

            ' Fill from Camman
            Sql = "SELECT * " &
                 "FROM NCDATA " &
                 "WHERE FILENAME = @FILENAME"

            Cmd = Cn.CreateCommand
            Cmd.CommandText = Sql
            ' The file name is passed as a typed parameter of size 225 rather than concatenated
            ' into the SQL.
            Cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(Cmd, "@FILENAME", DbType.String, 225, _Filename))
            BrariTro.clsDbPf.CommandFix(Cmd)

            Dim Dt As New DataTable("NCDATA")
            Dt.Load(Cmd.ExecuteReader)
            Dt.AcceptChanges()

            'Ersetzungen vorbereiten
            Dim LiIrs As New List(Of clsItemReplace)
            ' Each match is the text between "$(" and the next ")", without the delimiters, so
            ' "$(X)" yields "X", and each match becomes one clsItemReplace.
            Dim Pt As String = "(?<=\$\()(.*?)(?=\))"
            Dim Ma As Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(Content, Pt)
            For Each M As Text.RegularExpressions.Match In Ma
                LiIrs.Add(New clsItemReplace(M.Value))
            Next

            ' StrOut is set from the template once and is not reset per row, so each row works on
            ' the text already changed by the rows before it.
            Dim StrOut As String = Content
            Dim Val As String = ""
            For Each R As DataRow In Dt.Rows
                For Each Ir As clsItemReplace In LiIrs
                    If R.Table.Columns.Contains(Ir.Field) Then
                        Val = R(Ir.Field).ToString.Trim
                        ' Semicolons become commas so that a value cannot add extra CSV fields.
                        Val = Val.Replace(";", ",")
                        ' Double columns get dots as decimal separators ("12,5" becomes "12.5"),
                        ' and the item is switched to Normal, which lasts for all later rows
                        ' because LiIrs is shared.
                        If R.Table.Columns(Ir.Field).DataType Is GetType(Double) Then
                            Val = Val.Replace(",", ".")
                            Ir.ReplaceType = enumReplaceType.Normal
                        End If
                        If Ir.ReplaceType = enumReplaceType.StrFromLine Then
                            ' CRLF is reduced to CR before splitting, so "A\r\nB" gives ["A","B"],
                            ' and AryIndex 1 selects "B"; a StrFromLineLength of 0 leaves the line
                            ' uncut.
                            Val = Val.Replace(vbCrLf, vbCr)
                            Dim ArU() As String = Val.Split(vbCr)
                            If ArU.Length > Ir.AryIndex Then
                                Val = ArU(Ir.AryIndex)
                                If Ir.StrFromLineLength > 0 And Val.Length > Ir.StrFromLineLength Then
                                    Val = Val.Substring(0, Ir.StrFromLineLength)
                                End If
                            Else
                                Val = ""
                            End If
                            StrOut = StrOut.Replace(Ir.Find, Val)
                        ElseIf Ir.ReplaceType = enumReplaceType.StrToLine Then
                            ' CChar uses only the first character of StrToLineSeparator, and an
                            ' AryIndex past the last part gives an empty value.
                            Dim ArU() As String = Val.Split(CChar(Ir.StrToLineSeparator))
                            If ArU.Length > Ir.AryIndex Then
                                Val = ArU(Ir.AryIndex)
                            Else
                                Val = ""
                            End If
                            StrOut = StrOut.Replace(Ir.Find, Val)
                        Else
                            StrOut = StrOut.Replace(Ir.Find, Val)
                        End If

                    Else
                        ' Placeholders that name no NCDATA column are replaced with an empty
                        ' string.
                        StrOut = StrOut.Replace(Ir.Find, "")
                    End If

                Next
            Next

            ' The folder is created first, and any existing file is deleted before the new text is
            ' written.
            EvteVik.EvteVik.FileDirectoryCreate(Fi)
            If IO.File.Exists(Fi) Then EvteVik.EvteVik.FileDelete(Fi, False)
            IO.File.WriteAllText(Fi, StrOut, En)
            ' The OK result is set only after the write succeeds; on any exception a message is
            ' shown and the dialog stays open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Command and connection are disposed whether Run succeeds, fails or exits early.
            If Cmd IsNot Nothing Then Cmd.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Sub

    Private Sub dlgCmd_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' With a single entry that Load selected, the export starts as soon as the dialog
            ' appears.
            If ListBox1.Items.Count = 1 AndAlso ListBox1.SelectedIndex = 0 Then Run()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
