Namespace PluginExeMelneTec
''' <summary>
''' The mail call (/f CamInfo.xml /t table /g group): a mail about the first record of the table of CamInfo.xml to the
''' addresses of its CAM field SmtpEmailsFromCamFld (";"-separated: the first is the recipient, the others go in copy),
''' from SmtpEmailFrom, with an HTML template of SmtpDirTpl ($(ncdata_Column), $(dialog_Group), $(dialog_Order),
''' $(dialog_Ordernumber) are filled in; without a template the default notice). Sent by SMTP (SmtpSendMode 0) or
''' through Redemption, the mail is kept as HTML in the order folder (OrdSubDir of the machine's job folder) and the
''' record gets the addresses, a memo line and status 1 in the fields SmtpEmailsFromCamFld, SmtpMemoToCamFld and
''' SmtpStatusToCamFld of the database.
''' </summary>
Public Class dlgSmtp
    Inherits System.Windows.Forms.Form
    Friend WithEvents cb_Tpl As New ComboBox With {.Location = New Point(12, 12), .Size = New Size(561, 23), .DropDownStyle = ComboBoxStyle.DropDownList, .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents tb_To As New TextBox With {.Location = New Point(12, 41), .Size = New Size(561, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents tb_Subject As New TextBox With {.Location = New Point(12, 70), .Size = New Size(561, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents tb_Body As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Location = New Point(12, 99), .Size = New Size(561, 223), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents OK_Button As New Button With {.Location = New Point(417, 330), .Size = New Size(75, 25), .Text = "Senden", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents Cancel_Button As New Button With {.Location = New Point(498, 330), .Size = New Size(75, 25), .Text = "Abbrechen", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}
    Private ReadOnly _xmlFile As String
    Private ReadOnly _Table As String
    Private ReadOnly _Group As String
    Private _dr As DataRow
    Private _Body As String = ""

    Public Sub New(xmlFile As String, tableName As String, groupName As String)
        _xmlFile = xmlFile
        _Table = tableName
        _Group = groupName
        Name = "dlgSmtp"
        ClientSize = New Size(585, 367)
        Controls.AddRange(New Control() {cb_Tpl, tb_To, tb_Subject, tb_Body, OK_Button, Cancel_Button})
        CancelButton = Cancel_Button
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub dlgSmtp_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Text = clsGlobal.Rm.GetString("dlgSmtp_Text", "E-Mail - [{0}]", _Table)
            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            Dim ds As New DataSet
            ds.ReadXml(_xmlFile)
            Dim dt As DataTable = ds.Tables(_Table)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Throw New Exception(clsGlobal.Rm.GetString("msg_NoData", "Keine Daten in {0}", _xmlFile))
            _dr = dt.Rows(0)
            tb_To.Text = Field(clsGlobal.Settings.SmtpEmailsFromCamFld)
            tb_Subject.Text = String.Format("{0} {1}", Field(clsGlobal.Settings.SmtpOrderFromCamFld), Field(clsGlobal.Settings.SmtpOrdernumberFromCamFld)).Trim
            With cb_Tpl
                .DisplayMember = "Name"
                .ValueMember = "Path"
                .DataSource = clsGlobal.GetDataTableSmtpTpl(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.SmtpDirTpl))
            End With
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub dlgSmtp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
    End Sub

    Private Sub cb_Tpl_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cb_Tpl.SelectionChangeCommitted
        DataLoad()
    End Sub

    ''' <summary>The value of a field of the record; "" when the table has no such column.</summary>
    Private Function Field(strColumn As String) As String
        If String.IsNullOrEmpty(strColumn) OrElse Not _dr.Table.Columns.Contains(strColumn) Then Return ""
        Return _dr(strColumn).ToString
    End Function

    ''' <summary>The body: the chosen template (or the default notice) filled with the record.</summary>
    Private Sub DataLoad()
        Dim strFile As String = If(cb_Tpl.SelectedValue, "").ToString
        Dim strHtmlText As String = If(IO.File.Exists(strFile), clsGlobal.HtmlRead(strFile), clsGlobal.HtmlText())
        For Each col As DataColumn In _dr.Table.Columns
            strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "ncdata_" & col.ColumnName, _dr(col.ColumnName).ToString())
        Next
        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_Group", _Group)
        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_Order", Field(clsGlobal.Settings.SmtpOrderFromCamFld))
        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_Ordernumber", Field(clsGlobal.Settings.SmtpOrdernumberFromCamFld))
        _Body = strHtmlText
        tb_Body.Text = _Body
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            Dim lst As List(Of String) = clsGlobal.StringToList(tb_To.Text.Trim)
            If lst.Count = 0 Then Exit Sub
            Dim s = clsGlobal.Settings
            Dim bolSent As Boolean
            If s.SmtpSendMode = 0 Then
                bolSent = clsGlobal.SmtpSendMail(s.SmtpEmailFrom, lst(0), lst.Skip(1).ToList, tb_Subject.Text, _Body)
            Else
                bolSent = clsGlobal.RdoSendMail(s.SmtpEmailFrom, lst(0), String.Join(";", lst.Skip(1)), tb_Subject.Text, _Body)
            End If
            If Not bolSent Then Exit Sub

            Dim strFilename As String = Field("Filename")
            Dim strFile As String = clsGlobal.GetOrdFileEmail(clsGlobal.GetDataTableOrdM(s.DcCnn, strFilename), strFilename, Field(s.SmtpOrderFromCamFld), ".html")
            If strFile IsNot Nothing Then clsGlobal.HtmlWrite(strFile, _Body)
            clsGlobal.GetDataTableQrdRowUpdate(s.DcCnn, strFilename, s.SmtpEmailsFromCamFld, tb_To.Text.Trim, s.SmtpMemoToCamFld, String.Format("{0:g} {1}: {2}", Now, tb_Subject.Text, tb_To.Text.Trim), s.SmtpStatusToCamFld, 1)
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub
End Class
End Namespace
