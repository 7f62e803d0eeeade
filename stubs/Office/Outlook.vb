' Stand-in for Microsoft Outlook, the host program that the programs reach by CreateObject("Outlook.Application")
' (found by its ProgId like the Excel stand-in) to show a new mail to the user. No Outlook runs: a mail that is
' displayed goes as an .eml file into the outbox of the message store of the Redemption stand-in (RDOSession.StoreDir).
' The programs start Outlook first by the name "outlook": the script "outlook" beside them stands in for that program.
' A mail template (.oft, a saved message) is read through the MsgReader package.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Outlook

  <ProgId("Outlook.Application")>
  Public Class Application
    ''' <summary>0 olMailItem: a new mail.</summary>
    Public Function CreateItem(ItemType As Integer) As MailItem
      If ItemType <> 0 Then Throw New COMException($"Item type {ItemType} is not a mail item")
      Return New MailItem
    End Function

    ''' <summary>A new mail with the template's subject, recipients (To/CC/BCC, their addresses) and plain-text body.</summary>
    Public Function CreateItemFromTemplate(TemplatePath As String, Optional InFolder As Object = Nothing) As MailItem
      Using tpl As New MsgReader.Outlook.Storage.Message(TemplatePath)
        Dim Recips = Function(t As MsgReader.Outlook.RecipientType) String.Join(";", tpl.Recipients.Where(Function(r) r.Type = t).Select(Function(r) If(r.Email, r.DisplayName)))
        Return New MailItem With {.Subject = If(tpl.Subject, ""), .Body = If(tpl.BodyText, ""), .To = Recips(MsgReader.Outlook.RecipientType.To),
                                  .CC = Recips(MsgReader.Outlook.RecipientType.Cc), .BCC = Recips(MsgReader.Outlook.RecipientType.Bcc)}
      End Using
    End Function
  End Class

  Public Class MailItem
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public Property HTMLBody As String = ""
    Public Property [To] As String = ""
    Public Property CC As String = ""
    Public Property BCC As String = ""
    Public Property ReadReceiptRequested As Boolean
    Public ReadOnly Property Recipients As New Redemption.RDORecipients

    Private _Mail As Redemption.RDOMail

    ''' <summary>Shows the mail: it is written into the outbox (shown again, its file is written anew).</summary>
    Public Sub Display(Optional Modal As Object = Nothing)
      If _Mail Is Nothing Then _Mail = New Redemption.RDOMail(Path.Combine(Redemption.RDOSession.StoreDir, "Outbox"))
      Dim mail As Redemption.RDOMail = _Mail
      mail.Subject = Subject
      mail.Body = Body
      mail.HTMLBody = HTMLBody
      mail.Recipients.Clear()
      mail.Recipients.AddRange(Recipients)
      For Each r In {[To], CC, BCC}.SelectMany(Function(s, i) s.Split(";"c).Where(Function(n) n.Trim.Length > 0).Select(Function(n) New Redemption.RDORecipient With {.Name = n.Trim, .Type = i + 1}))
        mail.Recipients.Add(r)
      Next
      mail.Save()
    End Sub
  End Class

End Namespace
