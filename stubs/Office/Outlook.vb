' Stand-in for Microsoft Outlook, the host program that the programs reach by CreateObject("Outlook.Application")
' (found by its ProgId like the Excel stand-in) to show a new mail to the user. No Outlook runs: a mail that is
' displayed goes as an .eml file into the outbox of the message store of the Redemption stand-in (RDOSession.StoreDir).
' The programs start Outlook first by the name "outlook": the script "outlook" beside them stands in for that program.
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
  End Class

  Public Class MailItem
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public Property HTMLBody As String = ""
    Public ReadOnly Property Recipients As New Redemption.RDORecipients

    ''' <summary>Shows the mail: it is written into the outbox.</summary>
    Public Sub Display(Optional Modal As Object = Nothing)
      Dim mail As New Redemption.RDOMail(Path.Combine(Redemption.RDOSession.StoreDir, "Outbox")) With {.Subject = Subject, .Body = Body, .HTMLBody = HTMLBody}
      mail.Recipients.AddRange(Recipients)
      mail.Save()
    End Sub
  End Class

End Namespace
