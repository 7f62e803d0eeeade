''' <summary>
''' The SAP call (/f CamInfo.xml /t template /g guid): a mail about the first record of CamInfo.xml, from the HTML
''' template SmtpDirTpl\template ($(ncdata_Column), $(dialog_Guid), $(dialog_Order), $(dialog_Ordernumber) are
''' filled in), to the recipient of the CAM field SmtpEmailToCamFld (by SmtpSendMode), from SmtpEmailFrom.
''' Send hands it to RdoSendMail.
''' </summary>
Public Class dlgSmtp
  Inherits System.Windows.Forms.Form
  Friend WithEvents tb_To As New TextBox With {.Location = New Point(12, 12), .Size = New Size(561, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
  Friend WithEvents tb_Subject As New TextBox With {.Location = New Point(12, 41), .Size = New Size(561, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
  Friend WithEvents tb_Body As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Location = New Point(12, 70), .Size = New Size(561, 252), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
  Friend WithEvents OK_Button As New Button With {.Location = New Point(417, 330), .Size = New Size(75, 25), .Text = "Senden", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
  Friend WithEvents Cancel_Button As New Button With {.Location = New Point(498, 330), .Size = New Size(75, 25), .Text = "Abbrechen", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}
  Private ReadOnly _xmlFile As String
  Private ReadOnly _Tpl As String
  Private ReadOnly _Guid As String
  ''' <summary>
  ''' The filled HTML that is sent. tb_Body only shows it read-only, so the user can change
  ''' recipients and subject but never the body.
  ''' </summary>
  Private _Body As String = ""

  Public Sub New(xmlFile As String, tpl As String, guid As String)
    _xmlFile = xmlFile
    _Tpl = tpl
    _Guid = guid
    Name = "dlgSmtp"
    ClientSize = New Size(585, 367)
    Controls.AddRange(New Control() {tb_To, tb_Subject, tb_Body, OK_Button, Cancel_Button})
    CancelButton = Cancel_Button
    StartPosition = FormStartPosition.CenterParent
  End Sub

  Private Sub dlgSmtp_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      ' {0} in the resource string becomes the template name.
      Text = clsGlobal.Rm.GetString("dlgSmtp_Text", "E-Mail - [{0}]", _Tpl)
      MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
      ' Any error of DataLoad (no XML, no ncdata rows) is shown here and leaves the fields empty,
      ' so Send then does nothing.
      DataLoad()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub dlgSmtp_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
  End Sub

  ''' <summary>Fills recipient, subject and body from the first record.</summary>
  Public Sub DataLoad()
    Dim ds As New DataSet
    ds.ReadXml(_xmlFile)
    Dim dtXml As DataTable = ds.Tables("ncdata")
    ' Only the first row of ncdata is used; any further rows are ignored.
    If dtXml Is Nothing OrElse dtXml.Rows.Count = 0 Then Throw New Exception(clsGlobal.Rm.GetString("msg_NoData", "Keine Daten in {0}", _xmlFile))
    Dim dr As DataRow = dtXml.Rows(0)
    Dim s = clsGlobal.Settings
    ' A setting that names a column missing from the XML gives an empty string instead of an
    ' error.
    Dim strOrder As String = If(dtXml.Columns.Contains(s.SmtpOrderFromCamFld), dr(s.SmtpOrderFromCamFld).ToString, "")
    Dim strOrdernumber As String = If(dtXml.Columns.Contains(s.SmtpOrdernumberFromCamFld), dr(s.SmtpOrdernumberFromCamFld).ToString, "")
    Dim strTo As String = If(dtXml.Columns.Contains(s.SmtpEmailToCamFld), dr(s.SmtpEmailToCamFld).ToString, "")
    ' In address-list mode the CAM value is a search text: the first hit's SmtpEmailTo column
    ' becomes the recipient; with no hit the raw value stays.
    If s.SmtpSendMode = clsSmtp.clsOutlookEmail.enumSendMode.smAddressList AndAlso strTo.Length > 0 Then
      Dim dt As DataTable = clsGlobal.GetDataTableAddressListFind(strTo, s.OALType, True)
      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then strTo = dt.Rows(0)(s.SmtpEmailTo).ToString
    End If
    tb_To.Text = strTo
    ' Trim drops the separator when one part is empty: order "A1" with no order number gives "A1".
    tb_Subject.Text = $"{strOrder} {strOrdernumber}".Trim

    Dim strFile As String = IO.Path.Combine(EvteVik.EvteVik.PathReplacePlaceholder(s.SmtpDirTpl), _Tpl)
    ' The template may be named without extension: "Offer" becomes "Offer.htm" only when "Offer"
    ' itself does not exist.
    If Not IO.File.Exists(strFile) AndAlso IO.File.Exists(strFile & ".htm") Then strFile &= ".htm"
    ' When neither file exists the built-in HtmlText() is used, so a mail is still produced.
    Dim strHtmlText As String = If(IO.File.Exists(strFile), clsGlobal.HtmlRead(strFile), clsGlobal.HtmlText())
    ' Every XML column is offered as placeholder ncdata_<column>, e.g. a column Kunde fills
    ' ncdata_Kunde.
    For Each col As DataColumn In dtXml.Columns
      strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "ncdata_" & col.ColumnName, dr(col.ColumnName).ToString())
    Next
    strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_Guid", _Guid)
    strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_Order", strOrder)
    strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_Ordernumber", strOrdernumber)
    _Body = strHtmlText
    tb_Body.Text = _Body
  End Sub

  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    ' The recipients are a list separated by ";" (039 keeps ";To;Cc;Cc" in the CAM field): the first address is To, the others Cc.
    Dim lstTo As List(Of String) = clsGlobal.StringToList(tb_To.Text).Select(Function(a) a.Trim).Where(Function(a) a.Length > 0).ToList
    ' No address left after trimming: the dialog stays open and nothing is sent.
    If lstTo.Count = 0 Then Exit Sub
    ' E.g. "a@x; b@y ;c@z" gives To "a@x" and Cc "b@y;c@z". The dialog closes only when
    ' RdoSendMail reports success; otherwise it stays open for another try.
    If clsGlobal.RdoSendMail(clsGlobal.Settings.SmtpEmailFrom, lstTo(0), String.Join(";", lstTo.Skip(1)), tb_Subject.Text, _Body) Then
      DialogResult = DialogResult.OK
      Close()
    End If
  End Sub
End Class
