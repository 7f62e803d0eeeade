' Fills a caller-supplied DataTable, on a background thread, with address-book entries read
' through a Redemption RDO session, starting from one entry and descending into its members. When
' the form is shown, a marquee starts and the worker runs DtAddressFill. That method logs on,
' picks the GAL (or the personal address book if there is no GAL), finds the starting entry from
' _Index and hands it to the recursive DtAddressFillEntry. Progress reports carry the running row
' count. When the worker ends, the form stores any error or cancellation in _MsgError, sets
' DialogResult to OK or Cancel, and closes itself.
Imports System.ComponentModel
Imports System.IO

Public Class LorvotroFrmTask

    ''' <summary>
    ''' Filled in place by the worker. It must already contain every column written in
    ''' DtAddressFillEntry, or the first missing column throws and the run ends with Cancel.
    ''' </summary>
    Public _Dt As DataTable = Nothing
    ''' <summary>
    ''' Key of the starting entry: an item index into the GAL's AddressEntries, or a name to resolve
    ''' when falling back to the personal address book.
    ''' </summary>
    Public _Index As String = String.Empty
    ''' <summary>
    ''' Stays empty on OK; after a Cancel result it holds the error message or "Processing
    ''' cancelled.".
    ''' </summary>
    Public _MsgError As String = String.Empty


    Private Sub LorvotroFrmTask_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Outlook Emails"
            Cancel_Button.Font = New System.Drawing.Font(Me.Font.FontFamily, 14, FontStyle.Bold)
            Cancel_Button.ForeColor = System.Drawing.Color.Tomato
            ' ProgressChanged later replaces this zero with the current row count.
            ProgressBar1.Text = "Outlook Emails: " & 0.ToString

            ' Both flags are needed: ReportProgress throws without WorkerReportsProgress, and
            ' CancelAsync throws without WorkerSupportsCancellation.
            With Me.BackgroundWorker1
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
            End With

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub LorvotroFrmTask_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            With ProgressBar1
                .Style = ProgressBarStyle.Marquee
                .Refresh()
            End With
            ' Starting the worker in Shown rather than Load lets the form and marquee appear
            ' before the work begins.
            BackgroundWorker1.RunWorkerAsync()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            ' CancelAsync only sets CancellationPending, so work stops at the next check in
            ' DtAddressFillEntry and an address-book call already in progress finishes first.
            If BackgroundWorker1.IsBusy Then
                BackgroundWorker1.CancelAsync()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            Dim bw As BackgroundWorker = CType(sender, BackgroundWorker)

            DtAddressFill(bw, _Dt, _Index)

            ' DtAddressFill simply returns when cancelled, so e.Cancel must be set here for
            ' RunWorkerCompleted to see Cancelled.
            If bw.CancellationPending Then
                e.Cancel = True
            End If
        Catch ex As Exception
            ' The BackgroundWorker catches this and passes it to RunWorkerCompleted as e.Error.
            Throw ex
        End Try
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            ' The value is a row count, for example 250 after 250 rows, not a 0–100 percentage.
            ' Errors are swallowed so a display failure does not stop the run.
            ProgressBar1.Text = "Outlook Emails: " & e.ProgressPercentage.ToString
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            With ProgressBar1
                .MarqueeAnimationSpeed = 0
                .Style = ProgressBarStyle.Blocks
                .Value = ProgressBar1.Minimum
            End With

            ' An error is checked before cancellation, so it takes precedence in _MsgError.
            If Not e.Error Is Nothing Then
                _MsgError = e.Error.Message
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            ElseIf e.Cancelled Then
                _MsgError = "Processing cancelled."
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            _MsgError = ex.Message
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Finally
            ' Closing in Finally ends the dialog in every case, with DialogResult already set on
            ' each path.
            Me.Close()
        End Try
    End Sub

    Private Sub DtAddressFill(ByRef bw As BackgroundWorker, ByRef dt As DataTable, strIndex1 As String)
        ' Both DLL paths are set before new_RDOSession so the loader takes the DLL matching the
        ' process bitness from the application folder.
        Redemption.RedemptionLoader.DllLocation64Bit = Path.Combine(clsGlobal.AppDir, "redemption64.dll")
        Redemption.RedemptionLoader.DllLocation32Bit = Path.Combine(clsGlobal.AppDir, "redemption.dll")

        Dim oRDOSession As RDOSession = Redemption.RedemptionLoader.new_RDOSession()
        oRDOSession.Logon()
        ' The Try opens only after Logon, so Logoff in Finally runs only for a session that logged
        ' on.
        Try

            ' 0 means the GAL is used and 1 the personal address book; this chooses the lookup at
            ' the next branch.
            Dim gtype As Integer = 0
            With oRDOSession.AddressBook
                Dim gal = .GAL
                If gal Is Nothing Then
                    gal = .PAB
                    gtype = 1
                End If

                Dim oRDOAddressEntry1 As RDOAddressEntry = Nothing
                If gtype = 0 Then
                    oRDOAddressEntry1 = gal.AddressEntries.Item(strIndex1)
                Else
                    oRDOAddressEntry1 = gal.ResolveNameEx(strIndex1)
                End If

                '' to speed up avoid duplicate entryid
                Dim hs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

                ' The one HashSet is shared by the whole recursion.
                DtAddressFillEntry(bw, oRDOAddressEntry1, dt, hs)

            End With
        Finally
            oRDOSession.Logoff()
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first: adds the entry, then each of its members. The EntryID set limits each entry to
    ''' one row and also ends loops. For example, if list A holds B and C, and C also holds B, the
    ''' rows are A, B, C and B is skipped the second time.
    ''' </summary>
    Private Sub DtAddressFillEntry(ByRef bw As BackgroundWorker, ByRef oRDOAddressEntry1 As RDOAddressEntry, ByRef dt As DataTable, ByRef hs As HashSet(Of String))
        Dim dr As DataRow

        If bw.CancellationPending Then
            Exit Sub
        End If

        ' Entries already added are skipped by EntryID, case-insensitive, together with their
        ' members.
        If hs.Contains(oRDOAddressEntry1.EntryID) Then
            Exit Sub
        End If

        dr = dt.NewRow

        ' fill datarow with items from address entry
        dr("Address") = oRDOAddressEntry1.Address
        dr("Alias") = oRDOAddressEntry1.Alias
        dr("AssistantName") = oRDOAddressEntry1.AssistantName
        dr("BusinessTelephoneNumber") = oRDOAddressEntry1.BusinessTelephoneNumber
        dr("City") = oRDOAddressEntry1.City
        dr("Comments") = oRDOAddressEntry1.Comments
        dr("CompanyName") = oRDOAddressEntry1.CompanyName
        dr("Department") = oRDOAddressEntry1.Department
        dr("DisplayType") = oRDOAddressEntry1.DisplayType
        dr("EntryID") = oRDOAddressEntry1.EntryID
        dr("FirstName") = oRDOAddressEntry1.FirstName
        dr("JobTitle") = oRDOAddressEntry1.JobTitle
        dr("LastName") = oRDOAddressEntry1.LastName
        dr("MobileTelephoneNumber") = oRDOAddressEntry1.MobileTelephoneNumber
        dr("Name") = oRDOAddressEntry1.Name
        dr("NTAccountName") = oRDOAddressEntry1.NTAccountName
        dr("NTAccountSid") = oRDOAddressEntry1.NTAccountSid
        dr("OfficeLocation") = oRDOAddressEntry1.OfficeLocation
        dr("PostalCode") = oRDOAddressEntry1.PostalCode
        dr("SMTPAddress") = oRDOAddressEntry1.SMTPAddress
        dr("StateOrProvince") = oRDOAddressEntry1.StateOrProvince
        dr("StreetAddress") = oRDOAddressEntry1.StreetAddress
        dr("Type") = oRDOAddressEntry1.Type
        ' Extra MAPI properties are read from Fields by tag and passed through
        ' clsMain.RdoAddressEntityFieldValue before storing.
        dr("PR_OFFICE_LOCATION_A") = clsMain.RdoAddressEntityFieldValue(oRDOAddressEntry1.Fields(MAPITags.PR_OFFICE_LOCATION_A))
        dr("PR_EMS_AB_DESCRIPTION") = clsMain.RdoAddressEntityFieldValue(oRDOAddressEntry1.Fields(MAPITags.PR_EMS_AB_DESCRIPTION))
        dr("PR_PRIMARY_FAX_NUMBER") = clsMain.RdoAddressEntityFieldValue(oRDOAddressEntry1.Fields(MAPITags.PR_PRIMARY_FAX_NUMBER))

        ' to speed up avoid duplicate entryid
        hs.Add(oRDOAddressEntry1.EntryID)

        ' add a row to table
        dt.Rows.Add(dr)
        ' Reported after the row is added, so the value is the running total.
        bw.ReportProgress(dt.Rows.Count)

        ' fill members
        If Not oRDOAddressEntry1.Members Is Nothing Then
            For Each oRDOAddressEntry2 As RDOAddressEntry In oRDOAddressEntry1.Members
                DtAddressFillEntry(bw, oRDOAddressEntry2, dt, hs)

                ' Checking after each member lets deep or large lists stop soon after Cancel is
                ' pressed.
                If bw.CancellationPending Then
                    Exit Sub
                End If
            Next
        End If

    End Sub

End Class
