' Static helpers shared across the plugin: DataTable schemas and loaders that merge saved XML
' settings with the templates and printers actually present, address-book lookups and mail sending
' over Redemption or SMTP, database reads and writes, Excel printer selection, and HTML mail text
' with $(name) placeholders. When this process and Outlook differ in bitness
' (MelneNor.Common.Is64BitApp against IsOutlookX64), Redemption work goes to a RedemptionX86.exe
' or RedemptionX64.exe helper: a one-row command table is written to RedemptionCmd.xml in the temp
' directory, the helper is run to completion, and status and results are read back from
' RedemptionCmd.xml and RedemptionRes.xml. The database methods open and close their own
' connection per call; where a caller's column name is spliced into SQL text, IsSqlName checks it
' first, and values travel as parameters. Shared fields such as StA and Settings must be assigned
' before AdminPassword and GetOrdFileEmail read them.
Imports System.Numerics

Imports System.Text.RegularExpressions
Imports System.IO

Namespace PluginExeMelneTec
''' <summary>
''' All members are Shared, so the class is used without instances and its public fields act as
''' process-wide state that every caller sees.
''' </summary>
Public Class clsGlobal
    Public Shared Rm As MelneNorResources.MelneNorResourceManager
    ''' <summary>
    ''' StA is the settings object that AdminPassword reads with a default value, so it must be
    ''' assigned before that call.
    ''' </summary>
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' GetOrdFileEmail reads Settings.OrdSubDir directly, so Settings must be assigned before that
    ''' method runs.
    ''' </summary>
    Public Shared Settings As clsAllUserSettings


    Public Shared Size16 As Size = New Size(16, 16)
    Public Shared LayoutSave As Boolean = True
    Public Shared bolLayoutRemove As Boolean = False

    ''' <summary>
    ''' Compared with MelneNor.Common.Is64BitApp by the address and mail methods to choose between
    ''' running Redemption in process and handing the work to a helper executable; it stays False
    ''' until something assigns it, which selects the in-process path in a 32-bit process.
    ''' </summary>
    Public Shared IsOutlookX64 As Boolean

    ''' <summary>
    ''' Uid is the primary key, so a saved file with two rows of the same Uid cannot be loaded into
    ''' this schema.
    ''' </summary>
    Public Shared Function GetDataTableSchemaUid() As DataTable
        Dim DtReturn As New DataTable("Item")
        With DtReturn
            .Columns.Add("Uid", GetType(String))
            .Columns.Add("Name", GetType(String))
            .Columns.Add("Garage", GetType(String))
            .Columns.Add("Contact", GetType(String))

            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        Return DtReturn
    End Function
    ''' <summary>
    ''' A missing file gives the empty schema rather than an error, so the first run starts with no
    ''' rows.
    ''' </summary>
    Public Shared Function GetDataTableUid(path As String) As DataTable
        Dim DtReturn As DataTable = GetDataTableSchemaUid()

        'Tabellenwerte aus Setting einlesen
        If IO.File.Exists(path) Then
            DtReturn.ReadXml(path)
        End If
        Return DtReturn
    End Function
    ''' <summary>
    ''' Name holds a template file name and is the key that GetDataTableTpl matches against the Name
    ''' column of GetDataTableFile; AddressMode and ExcelMode store enum values as integers, the
    ''' same keys as the lookup tables from GetDataTableAddressMode and GetDataTableExcelMode.
    ''' </summary>
    Public Shared Function GetDataTableSchemaTpl() As DataTable
        Dim DtReturn As New DataTable("Item")
        With DtReturn
            .Columns.Add("Name", GetType(String))
            .Columns.Add("AddressMode", GetType(Integer))
            .Columns.Add("Printer", GetType(String))
            .Columns.Add("ExcelMode", GetType(Integer))
            .Columns.Add("DbMode", GetType(Boolean))

            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        Return DtReturn
    End Function
    ''' <summary>
    ''' Lists Excel templates in tplDir, keyed by file name with extension: "*.xls*" picks up .xls,
    ''' .xlsx and .xlsm, and "*.xlt*" picks up .xlt and .xltx.
    ''' </summary>
    Public Shared Function GetDataTableFile(tplDir As String) As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("Name", GetType(String))
            .Columns.Add("Path", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With

        Dim lst As New List(Of String)
        ' A directory that does not exist yields an empty table, which in turn makes
        ' GetDataTableTpl drop every saved template row.
        If IO.Directory.Exists(tplDir) Then
            lst.AddRange(IO.Directory.GetFiles(tplDir, "*.xls*"))
            lst.AddRange(IO.Directory.GetFiles(tplDir, "*.xlt*"))
        End If

        For Each fn As String In lst
            Dim R As DataRow = Dt.NewRow
            R(0) = Path.GetFileName(fn)
            R(1) = fn
            Dt.Rows.Add(R)
        Next
        Return Dt
    End Function
    ''' <summary>
    ''' Reconciles saved template settings with the files now in tplDir: saved rows whose file is
    ''' gone are removed, a Printer no longer installed is cleared to DBNull, and each new file gets
    ''' a row with AddressMode 0, no printer, ExcelMode 0 and DbMode False. Example: saved rows
    ''' a.xlsx and b.xlsx with files a.xlsx and c.xltx give a.xlsx as saved and c.xltx with
    ''' defaults.
    ''' </summary>
    Public Shared Function GetDataTableTpl(tplFile As String, tplDir As String) As DataTable
        Dim lst As List(Of String) = GetPrinters()

        Dim Dt As DataTable = GetDataTableSchemaTpl()
        'Tabellenwerte aus Setting einlesen
        If IO.File.Exists(tplFile) Then
            Dt.ReadXml(tplFile)
        End If

        Dim DtDir As DataTable = clsGlobal.GetDataTableFile(tplDir)

        ' Deletion is deferred until after the loop so that Dt.Rows is not changed while it is
        ' being enumerated.
        Dim DrDels As New List(Of DataRow)
        For Each DrX As DataRow In Dt.Rows
            If DtDir.Rows.Contains(DrX(0).ToString) Then
                If Not IsDBNull(DrX("Printer")) Then
                    ' Printers are matched by exact name against the installed list, so a renamed
                    ' printer counts as removed and its setting is cleared.
                    If Not lst.Contains(DrX("Printer")) Then
                        DrX("Printer") = DBNull.Value
                    End If
                End If

            Else
                DrDels.Add(DrX)
            End If
        Next
        For Each DrX As DataRow In DrDels
            DrX.Delete()
        Next

        ' This AcceptChanges removes the rows marked for deletion before rows for new files are
        ' added.
        Dt.AcceptChanges()

        For Each DrX As DataRow In DtDir.Rows
            Dim strName As String = DrX(0)
            If Not Dt.Rows.Contains(strName) Then
                Dim R As DataRow = Dt.NewRow
                R("Name") = strName
                R("AddressMode") = 0
                R("Printer") = DBNull.Value
                R("ExcelMode") = 0
                R("DbMode") = False
                Dt.Rows.Add(R)
            End If
        Next
        ' The table is returned with no pending changes, so GetChanges on it afterwards reports
        ' only edits made by the caller.
        Dt.AcceptChanges()

        Return Dt
    End Function
    ''' <summary>
    ''' One row per installed printer, keyed by name; GetDataTableTpl checks saved printers against
    ''' the same GetPrinters list.
    ''' </summary>
    Public Shared Function GetDataTablePrinter() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("Printer", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        Dim lst As List(Of String) = GetPrinters()
        For Each s In lst
            Dim R As DataRow = Dt.NewRow
            R(0) = s
            Dt.Rows.Add(R)
        Next
        Return Dt
    End Function
    ''' <summary>
    ''' Names are taken in the order PrinterSettings.InstalledPrinters returns them, without
    ''' sorting.
    ''' </summary>
    Private Shared Function GetPrinters() As List(Of String)
        Dim lst As New List(Of String)
        For Each sItem As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            lst.Add(sItem)
        Next
        Return lst
    End Function
    ''' <summary>
    ''' Builds a value/name lookup with one row per enumOALType member: the integer value is the key
    ''' and the member name from ToString is the text. Enum.GetValues returns the members sorted by
    ''' value.
    ''' </summary>
    Public Shared Function GetDataTableOALType() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("OALType", GetType(Integer))
            .Columns.Add("OALTypeDesc", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        For Each OALType As clsAllUserSettings.enumOALType In [Enum].GetValues(GetType(clsAllUserSettings.enumOALType))
            Dim R As DataRow = Dt.NewRow
            R(0) = OALType
            R(1) = OALType.ToString
            Dt.Rows.Add(R)
        Next
        Return Dt
    End Function
    ''' <summary>
    ''' Same shape as GetDataTableOALType for enumAddressMode; the integer key matches the
    ''' AddressMode column stored by GetDataTableSchemaTpl.
    ''' </summary>
    Public Shared Function GetDataTableAddressMode() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("AddressMode", GetType(Integer))
            .Columns.Add("AddressModeDesc", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        For Each value As clsAllUserSettings.enumAddressMode In [Enum].GetValues(GetType(clsAllUserSettings.enumAddressMode))
            Dim R As DataRow = Dt.NewRow
            R(0) = value
            R(1) = value.ToString
            Dt.Rows.Add(R)
        Next
        Return Dt
    End Function
    ''' <summary>
    ''' Same shape again for enumExcelMode, whose integer key matches the ExcelMode column of
    ''' GetDataTableSchemaTpl.
    ''' </summary>
    Public Shared Function GetDataTableExcelMode() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("ExcelMode", GetType(Integer))
            .Columns.Add("ExcelModeDesc", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        For Each value As clsAllUserSettings.enumExcelMode In [Enum].GetValues(GetType(clsAllUserSettings.enumExcelMode))
            Dim R As DataRow = Dt.NewRow
            R(0) = value
            R(1) = value.ToString
            Dt.Rows.Add(R)
        Next
        Return Dt
    End Function
    ''' <summary>
    ''' Gibt eine leere datable zum austausch von Informationen mit Outlook zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataTableSchemaAddressList() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("Address", GetType(String))
            .Columns.Add("Alias", GetType(String))
            .Columns.Add("AssistantName", GetType(String))
            .Columns.Add("BusinessTelephoneNumber", GetType(String))
            .Columns.Add("City", GetType(String))
            .Columns.Add("Comments", GetType(String))
            .Columns.Add("CompanyName", GetType(String))
            .Columns.Add("Country", GetType(String))
            .Columns.Add("Department", GetType(String))
            .Columns.Add("DisplayType", GetType(String))
            .Columns.Add("EntryID", GetType(String))
            .Columns.Add("FirstName", GetType(String))
            .Columns.Add("JobTitle", GetType(String))
            .Columns.Add("LastName", GetType(String))
            .Columns.Add("MobileTelephoneNumber", GetType(String))
            .Columns.Add("Name", GetType(String))
            .Columns.Add("NTAccountName", GetType(String))
            .Columns.Add("NTAccountSid", GetType(String))
            .Columns.Add("OfficeLocation", GetType(String))
            .Columns.Add("PostalCode", GetType(String))
            .Columns.Add("SMTPAddress", GetType(String))
            .Columns.Add("StateOrProvince", GetType(String))
            .Columns.Add("StreetAddress", GetType(String))
            .Columns.Add("Type", GetType(String))
            .Columns.Add("PR_OFFICE_LOCATION_A", GetType(String))
            .Columns.Add("PR_EMS_AB_DESCRIPTION", GetType(String))
            .Columns.Add("PR_PRIMARY_FAX_NUMBER", GetType(String))
            ' EntryID is the primary key, so two entries with the same EntryID cannot both be
            ' added; in GetDataTableAddressListFind that raises an exception that ends in its
            ' error path.
            .PrimaryKey = New DataColumn() {.Columns("EntryID")}
        End With
        Return Dt
    End Function
    ''' <summary>
    ''' Looks up address-book entries matching strFilter and returns them in the
    ''' GetDataTableSchemaAddressList shape, or Nothing after showing an error. bolFirst limits the
    ''' result to the first match. The lookup runs in process only when this process and Outlook
    ''' have the same bitness; otherwise it is delegated to a helper executable through XML files in
    ''' EvteVik.EvteVik.TmpDir.
    ''' </summary>
    Public Shared Function GetDataTableAddressListFind(strFilter As String, OALType As clsAllUserSettings.enumOALType, Optional bolFirst As Boolean = False) As DataTable
        Try
            Dim dtReturn As DataTable = GetDataTableSchemaAddressList()
            ' A 64-bit process cannot load the 32-bit Redemption and MAPI libraries of a 32-bit
            ' Outlook, so it runs RedemptionX86.exe; the ElseIf below is the mirror case with
            ' RedemptionX64.exe.
            If MelneNor.Common.Is64BitApp And Not clsGlobal.IsOutlookX64 Then
                Dim strPathCmd As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionCmd.xml")
                ' Both exchange files are deleted first so that a command or result left by an
                ' earlier call cannot be read back as this call's outcome.
                If IO.File.Exists(strPathCmd) Then IO.File.Delete(strPathCmd)

                Dim strPathRes As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionRes.xml")
                If IO.File.Exists(strPathRes) Then IO.File.Delete(strPathRes)

                Dim dtRedemption As DataTable = GetDataTableSchemaRedemption()
                ' Values follow the column order of GetDataTableSchemaRedemption: Command, Filter,
                ' OALType, First, the five mail columns as null, Return 0 and Error null.
                ' CInt(True) is -1 in VB, so First is -1 for bolFirst and 0 otherwise.
                dtRedemption.Rows.Add({"GetDataTableAddressListFind", strFilter, OALType, CInt(bolFirst), DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, DBNull.Value})
                dtRedemption.AcceptChanges()
                dtRedemption.WriteXml(strPathCmd)

                ' Process.Start returns at once; WaitForExit then blocks the calling thread, with
                ' no timeout, until the helper ends.
                Dim ps As Process = Process.Start(IO.Path.Combine(EvteVik.EvteVik.AppDir, "RedemptionX86.exe"))
                ps.WaitForExit()
                System.Threading.Thread.Sleep(100)

                dtRedemption.Rows.Clear()
                ' The status comes back in the command file itself, which is reloaded to read
                ' Return and Error. If the helper left the file unchanged, Return is still 0, so
                ' that case also takes the error path.
                dtRedemption.ReadXml(strPathCmd)
                dtRedemption.AcceptChanges()

                ' Only with exactly one status row are result rows loaded from RedemptionRes.xml;
                ' any other row count returns the empty table.
                If dtRedemption.Rows.Count = 1 Then
                    If Not CBool(dtRedemption.Rows(0)("Return")) Then Throw New Exception(dtRedemption.Rows(0)("Error"))
                    dtReturn.ReadXml(strPathRes)
                    dtReturn.AcceptChanges()
                End If

            ElseIf Not MelneNor.Common.Is64BitApp And clsGlobal.IsOutlookX64 Then
                Dim strPathCmd As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionCmd.xml")
                If IO.File.Exists(strPathCmd) Then IO.File.Delete(strPathCmd)

                Dim strPathRes As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionRes.xml")
                If IO.File.Exists(strPathRes) Then IO.File.Delete(strPathRes)

                Dim dtRedemption As DataTable = GetDataTableSchemaRedemption()
                dtRedemption.Rows.Add({"GetDataTableAddressListFind", strFilter, OALType, CInt(bolFirst), DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, DBNull.Value})
                dtRedemption.AcceptChanges()
                dtRedemption.WriteXml(strPathCmd)

                Dim ps As Process = Process.Start(IO.Path.Combine(EvteVik.EvteVik.AppDir, "RedemptionX64.exe"))
                ps.WaitForExit()
                System.Threading.Thread.Sleep(100)

                dtRedemption.Rows.Clear()
                dtRedemption.ReadXml(strPathCmd)
                dtRedemption.AcceptChanges()

                If dtRedemption.Rows.Count = 1 Then
                    If Not CBool(dtRedemption.Rows(0)("Return")) Then Throw New Exception(dtRedemption.Rows(0)("Error"))
                    dtReturn.ReadXml(strPathRes)
                    dtReturn.AcceptChanges()
                End If

            Else
                ' An empty filter skips the session and returns the empty table; Length acts as a
                ' Boolean, so any nonzero length proceeds. A Nothing filter throws here and ends
                ' in the Catch.
                If strFilter.Length Then
                    ' RedemptionLoader picks the DLL that matches the process bitness from these
                    ' two paths, so the library is loaded from the application directory.
                    Redemption.RedemptionLoader.DllLocation64Bit = IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption64.dll")
                    Redemption.RedemptionLoader.DllLocation32Bit = IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption.dll")

                    Dim rdoSession = Redemption.RedemptionLoader.new_RDOSession
                    rdoSession.Logon()
                    Try
                        Dim rdoReturn = Nothing

                        Dim intMode As Integer = 0 'GAL
                        ' The global address list is preferred; when the profile has none, the
                        ' personal address book is used and intMode becomes 1, which turns off the
                        ' SMTP search below.
                        With CType(rdoSession.AddressBook, Global.Redemption.RDOAddressBook)
                            rdoReturn = .GAL
                            If rdoReturn Is Nothing Then
                                rdoReturn = .PAB
                                intMode = 1
                            End If
                        End With

                        Dim rdoAddressList = Nothing

                        ' A filter containing @ against the GAL is matched exactly on
                        ' PR_PrimarySMTPAddress; any other filter, and every filter against the
                        ' PAB, goes through ResolveNameEx, which can return several entries.
                        ' Example: name@domain searches by SMTP address, while a plain surname
                        ' resolves by name.
                        If strFilter.IndexOf("@") > -1 And intMode = 0 Then
                            Dim rdoAddressListSearch As Global.Redemption.RDOAddressListSearch = rdoReturn.Search()
                            rdoAddressListSearch.Fields(Global.Redemption.MAPITags.PR_PrimarySMTPAddress) = strFilter
                            rdoAddressList = rdoAddressListSearch.GetResults
                        Else
                            rdoAddressList = rdoReturn.ResolveNameEx(strFilter)
                        End If


                        ' Each entry is copied field by field; DisplayType is stored as text
                        ' because its column is typed String.
                        For Each rdoAddress In rdoAddressList
                            Dim dr As DataRow = dtReturn.NewRow
                            dr("Address") = rdoAddress.Address
                            dr("Alias") = rdoAddress.Alias
                            dr("AssistantName") = rdoAddress.AssistantName
                            dr("BusinessTelephoneNumber") = rdoAddress.BusinessTelephoneNumber
                            dr("City") = rdoAddress.City
                            dr("Comments") = rdoAddress.Comments
                            dr("CompanyName") = rdoAddress.CompanyName
                            dr("Department") = rdoAddress.Department
                            dr("DisplayType") = rdoAddress.DisplayType
                            dr("EntryID") = rdoAddress.EntryID
                            dr("FirstName") = rdoAddress.FirstName
                            dr("JobTitle") = rdoAddress.JobTitle
                            dr("LastName") = rdoAddress.LastName
                            dr("MobileTelephoneNumber") = rdoAddress.MobileTelephoneNumber
                            dr("Name") = rdoAddress.Name
                            dr("NTAccountName") = rdoAddress.NTAccountName
                            dr("NTAccountSid") = rdoAddress.NTAccountSid
                            dr("OfficeLocation") = rdoAddress.Address 'OfficeLocation liefert nerwandten wert
                            dr("PostalCode") = rdoAddress.PostalCode
                            dr("SMTPAddress") = rdoAddress.SMTPAddress
                            dr("StateOrProvince") = rdoAddress.StateOrProvince
                            dr("StreetAddress") = rdoAddress.StreetAddress
                            dr("Type") = rdoAddress.Type
                            ' These MAPI properties come through Fields and may be missing, scalar
                            ' or array values, which RdoAddressEntityFieldValue turns into text or
                            ' DBNull.
                            dr("PR_OFFICE_LOCATION_A") = RdoAddressEntityFieldValue(rdoAddress.Fields(Global.Redemption.MAPITags.PR_OFFICE_LOCATION_A))
                            dr("PR_EMS_AB_DESCRIPTION") = RdoAddressEntityFieldValue(rdoAddress.Fields(Global.Redemption.MAPITags.PR_EMS_AB_DESCRIPTION))
                            dr("PR_PRIMARY_FAX_NUMBER") = RdoAddressEntityFieldValue(rdoAddress.Fields(Global.Redemption.MAPITags.PR_PRIMARY_FAX_NUMBER))

                            dtReturn.Rows.Add(dr)
                            ' With bolFirst only the first entry is kept, even when the search or
                            ' name resolution found several.
                            If bolFirst Then Exit For
                        Next
                    Finally
                        ' Logoff sits in Finally so the session ends even when a property read or
                        ' the EntryID key check throws.
                        rdoSession.Logoff()
                    End Try
                End If
            End If

            Return dtReturn
        Catch ex As Exception
            ' Any failure, including helper errors raised above, is shown with the full exception
            ' text in a system-modal box; the method then returns Nothing rather than an empty
            ' table, so callers must test for Nothing.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sends a message through System.Net.Mail and returns True unless an exception occurs. No host
    ''' or credentials are set here, so SmtpClient uses its defaults from the application's
    ''' mailSettings configuration.
    ''' </summary>
    Public Shared Function SmtpSendMail(strFrom As String, strTo As String, lstCc As List(Of String), strSubject As String, strBody As String) As Boolean
        Try
            ' The condition holds only when process and Outlook bitness match, because each half
            ' negates one of the mismatch tests used by the Redemption methods. With mismatched
            ' bitness nothing is sent and the method still returns True.
            If Not (MelneNor.Common.Is64BitApp And Not clsGlobal.IsOutlookX64) AndAlso Not (Not MelneNor.Common.Is64BitApp And clsGlobal.IsOutlookX64) Then
                Dim smtp As New Net.Mail.SmtpClient
                Dim msg As New Net.Mail.MailMessage
                msg.From = New Net.Mail.MailAddress(strFrom)
                ' MailAddressCollection.Add accepts a comma-separated list, so strTo may name
                ' several recipients; lstCc is enumerated without a check, so it must be a list,
                ' even if empty.
                msg.To.Add(strTo)
                For Each strCc As String In lstCc
                    msg.CC.Add(strCc)
                Next
                msg.Subject = strSubject
                ' The body counts as HTML when it contains <html anywhere, ignoring case;
                ' otherwise it is sent as plain text. Example: <HTML><body>Hi</body></HTML> is
                ' HTML, Hello is plain.
                If strBody.IndexOf("<html", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                    msg.IsBodyHtml = False
                    msg.Body = strBody
                Else
                    msg.IsBodyHtml = True
                    msg.Body = strBody
                End If
                smtp.Send(msg)
            End If
            Return True
        Catch ex As Exception
            ' Failures such as a malformed address or an unreachable server are shown in a
            ' system-modal box and reported as False.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends a message through Redemption using the same bitness routing and RedemptionCmd.xml
    ''' exchange as GetDataTableAddressListFind, with the mail columns filled instead of the filter;
    ''' RedemptionRes.xml is cleared but not read. Returns True on success, False after showing an
    ''' error.
    ''' </summary>
    Public Shared Function RdoSendMail(strFrom As String, strTo As String, strCc As String, strSubject As String, strBody As String) As Boolean
        Try
            If MelneNor.Common.Is64BitApp And Not clsGlobal.IsOutlookX64 Then
                Dim strPathCmd As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionCmd.xml")
                If IO.File.Exists(strPathCmd) Then IO.File.Delete(strPathCmd)

                Dim strPathRes As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionRes.xml")
                If IO.File.Exists(strPathRes) Then IO.File.Delete(strPathRes)

                Dim dtRedemption As DataTable = GetDataTableSchemaRedemption()
                ' Filter, OALType and First are null for this command; From, To, Cc, Subject and
                ' Body carry the message, and Return starts at 0.
                dtRedemption.Rows.Add({"RdoSendMail", DBNull.Value, DBNull.Value, DBNull.Value, strFrom, strTo, strCc, strSubject, strBody, 0, DBNull.Value})
                dtRedemption.AcceptChanges()
                dtRedemption.WriteXml(strPathCmd)

                Process.Start(IO.Path.Combine(EvteVik.EvteVik.AppDir, "RedemptionX86.exe")).WaitForExit()
                System.Threading.Thread.Sleep(100)

                dtRedemption.Rows.Clear()
                dtRedemption.ReadXml(strPathCmd)
                dtRedemption.AcceptChanges()

                ' A status row with Return 0 raises its Error text; with no single status row the
                ' send is reported as successful.
                If dtRedemption.Rows.Count = 1 AndAlso Not CBool(dtRedemption.Rows(0)("Return")) Then
                    Throw New Exception(dtRedemption.Rows(0)("Error"))
                End If

            ElseIf Not MelneNor.Common.Is64BitApp And clsGlobal.IsOutlookX64 Then
                Dim strPathCmd As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionCmd.xml")
                If IO.File.Exists(strPathCmd) Then IO.File.Delete(strPathCmd)

                Dim strPathRes As String = IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionRes.xml")
                If IO.File.Exists(strPathRes) Then IO.File.Delete(strPathRes)

                Dim dtRedemption As DataTable = GetDataTableSchemaRedemption()
                dtRedemption.Rows.Add({"RdoSendMail", DBNull.Value, DBNull.Value, DBNull.Value, strFrom, strTo, strCc, strSubject, strBody, 0, DBNull.Value})
                dtRedemption.AcceptChanges()
                dtRedemption.WriteXml(strPathCmd)

                Process.Start(IO.Path.Combine(EvteVik.EvteVik.AppDir, "RedemptionX64.exe")).WaitForExit()
                System.Threading.Thread.Sleep(100)

                dtRedemption.Rows.Clear()
                dtRedemption.ReadXml(strPathCmd)
                dtRedemption.AcceptChanges()

                If dtRedemption.Rows.Count = 1 AndAlso Not CBool(dtRedemption.Rows(0)("Return")) Then
                    Throw New Exception(dtRedemption.Rows(0)("Error"))
                End If

            Else
                Redemption.RedemptionLoader.DllLocation64Bit = IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption64.dll")
                Redemption.RedemptionLoader.DllLocation32Bit = IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption.dll")

                Dim rdoSession As Global.Redemption.RDOSession = Redemption.RedemptionLoader.new_RDOSession
                rdoSession.Logon()
                Try
                    ' The message is created in the default Outbox and saved before Send is called
                    ' on it.
                    Dim rdoMail As Global.Redemption.RDOMail = rdoSession.GetDefaultFolder(Global.Redemption.rdoDefaultFolders.olFolderOutbox).Items.Add()
                    rdoMail.SenderEmailAddress = strFrom
                    rdoMail.Recipients.Add(strTo)
                    ' strCc is assigned as one value; an empty string leaves CC unset.
                    If strCc.Length > 0 Then
                        rdoMail.CC = strCc
                    End If
                    rdoMail.Subject = strSubject
                    ' Same HTML rule as SmtpSendMail: plain text goes to Body and HTML text to
                    ' HTMLBody.
                    If strBody.IndexOf("<html", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                        rdoMail.Body = strBody
                    Else
                        rdoMail.HTMLBody = strBody
                    End If
                    rdoMail.Save()
                    rdoMail.Send()
                Finally
                    rdoSession.Logoff()
                End Try
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Converts a MAPI property value into something a String column accepts: Nothing becomes
    ''' DBNull, a byte array becomes one character per byte via Chr, so {72, 105} gives Hi, any
    ''' other array is joined with CRLF, so {"A","B"} gives A and B on two lines, and a scalar uses
    ''' ToString.
    ''' </summary>
    Private Shared Function RdoAddressEntityFieldValue(objVal) As Object
        If IsNothing(objVal) Then Return DBNull.Value
        If IsArray(objVal) Then
            Try
                Dim objArray As Object = objVal
                Dim strReturn As String = ""


                ' The element type is judged from the first element only.
                If TypeOf (objArray(LBound(objArray))) Is Byte Then
                    For i As Integer = LBound(objArray) To UBound(objArray)
                        If strReturn.Length = 0 Then
                            strReturn = Chr(objArray(i))
                        Else
                            strReturn = strReturn & Chr(objArray(i))
                        End If
                    Next
                Else
                    For i As Integer = LBound(objArray) To UBound(objArray)
                        If strReturn.Length = 0 Then
                            strReturn = objArray(i).ToString
                        Else
                            strReturn = strReturn & vbCrLf & objArray(i).ToString
                        End If
                    Next
                End If

                Return strReturn
            Catch ex As Exception
                ' An empty array fails when its first element is read and, like any other
                ' conversion error, yields DBNull.
                Return DBNull.Value
            End Try
        Else
            Return objVal.ToString
        End If
    End Function

    ''' <summary>
    ''' The empty primary key allows duplicate rows; GetDataTableEdt uses only this schema's column
    ''' names, one mapping row per column.
    ''' </summary>
    Public Shared Function GetDataTableSchemaEdit() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("CompanyName", GetType(String))
            .Columns.Add("Department", GetType(String))
            .Columns.Add("Office", GetType(String))
            .Columns.Add("Accounts", GetType(String))
            .Columns.Add("Name", GetType(String))
            .Columns.Add("StreetAddress", GetType(String))
            .Columns.Add("PostalCode", GetType(String))
            .Columns.Add("City", GetType(String))
            .Columns.Add("TelephoneNumber", GetType(String))
            .Columns.Add("Date", GetType(DateTime))
            .PrimaryKey = New DataColumn() {}
        End With
        Return Dt
    End Function
    Public Shared Function GetDataTableSchemaEdt() As DataTable
        Dim DtReturn As New DataTable("Item")
        With DtReturn
            .Columns.Add("Id", GetType(String))
            .Columns.Add("Internal", GetType(String))
            .Columns.Add("External", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        Return DtReturn
    End Function
    ''' <summary>
    ''' Loads the field-mapping rows from path, then adds a default row for each column of
    ''' GetDataTableSchemaEdit that has no row yet, keyed by column name in Id. Rows already in the
    ''' file are kept as loaded, so saved edits survive a missing or partial file.
    ''' </summary>
    Public Shared Function GetDataTableEdt(path As String) As DataTable
        Dim DtReturn As DataTable = GetDataTableSchemaEdt()

        'Tabellenwerte aus Setting einlesen
        If IO.File.Exists(path) Then
            DtReturn.ReadXml(path)
        End If

        Dim DtEdit As DataTable = GetDataTableSchemaEdit()
        For Each clX As DataColumn In DtEdit.Columns
            ' A column that already has a row keeps its saved mapping.
            If DtReturn.Rows.Contains(clX.ColumnName) Then

            Else
                Dim DrX As DataRow = DtReturn.NewRow
                DrX(0) = clX.ColumnName

                ' Names are compared ignoring case. Internal holds a bracketed source-field
                ' placeholder and External the bracketed target name; for most columns they match,
                ' while Office, Accounts and TelephoneNumber draw from PR_OFFICE_LOCATION_A,
                ' PR_EMS_AB_DESCRIPTION and BusinessTelephoneNumber.
                If clX.ColumnName.ToLower = "CompanyName".ToLower Then
                    DrX(1) = "[CompanyName]" 'Outlook Contact Daten Feld
                    DrX(2) = "[CompanyName]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "Department".ToLower Then
                    DrX(1) = "[Department]" 'Outlook Contact Daten Feld
                    DrX(2) = "[Department]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "Office".ToLower Then
                    DrX(1) = "[PR_OFFICE_LOCATION_A]" 'Outlook Contact Daten Feld
                    DrX(2) = "[Office]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "Accounts".ToLower Then
                    DrX(1) = "[PR_EMS_AB_DESCRIPTION]" 'Outlook Contact Daten Feld
                    DrX(2) = "[Accounts]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "Name".ToLower Then
                    DrX(1) = "[Name]" 'Outlook Contact Daten Feld
                    DrX(2) = "[Name]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "StreetAddress".ToLower Then
                    DrX(1) = "[StreetAddress]" 'Outlook Contact Daten Feld
                    DrX(2) = "[StreetAddress]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "PostalCode".ToLower Then
                    DrX(1) = "[PostalCode]" 'Outlook Contact Daten Feld
                    DrX(2) = "[PostalCode]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "City".ToLower Then
                    DrX(1) = "[City]" 'Outlook Contact Daten Feld
                    DrX(2) = "[City]" 'DataTableSchemaEdit
                ElseIf clX.ColumnName.ToLower = "TelephoneNumber".ToLower Then
                    DrX(1) = "[BusinessTelephoneNumber]" 'Outlook Contact Daten Feld
                    DrX(2) = "[TelephoneNumber]" 'DataTableSchemaEdit
                End If

                ' The Date column matches no branch, so its row is added with Internal and
                ' External left null.
                DtReturn.Rows.Add(DrX)
            End If

        Next
        ' No pending changes remain, so only later edits show up as changes.
        DtReturn.AcceptChanges()
        Return DtReturn
    End Function
    ''' <summary>
    ''' A one-column list keyed by Id, so the same Id cannot appear twice.
    ''' </summary>
    Public Shared Function GetDataTableSchemaCol() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("Id", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With
        Return Dt
    End Function
    ''' <summary>
    ''' Returns the Company table's column layout from a query that normally matches no rows; rows
    ''' with a null CompanyName, if any exist, come back as well.
    ''' </summary>
    Public Shared Function GetDataTableSchemaCnn(DcCnn As String) As DataTable
        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = "select * from Company WHERE CompanyName IS NULL"
        Dim Cmd As Common.DbCommand = Cnn.CreateCommand
        Cmd.CommandText = strSql

        Dim Dt As New DataTable
        Dt.Load(Cmd.ExecuteReader)
        Cnn.Close()
        Return Dt
    End Function
    ''' <summary>
    ''' Accepts names made of one or more word characters, such as OrderNumber or Order_2, and
    ''' rejects Nothing, spaces, dots, brackets and dashes. Callers splice accepted names into SQL
    ''' text, because a column name cannot be passed as a parameter.
    ''' </summary>
    Private Shared Function IsSqlName(name As String) As Boolean
        Return name IsNot Nothing AndAlso Regex.IsMatch(name, "^\w+$")
    End Function
    Public Shared Function GetDataTableCnn(DcCnn As String, strColumn As String, strFilter As String) As DataTable
        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = Nothing
        Dim Cmd As Common.DbCommand = Cnn.CreateCommand
        Cmd.CommandText = strSql

        If IsNothing(strColumn) Or IsNothing(strFilter) Then
            strSql = "select * from Company"
        Else
            If Not IsSqlName(strColumn) Then Throw New ArgumentException("Invalid column name.", "strColumn")
            strSql = String.Format("select * from Company WHERE {0} LIKE @{0}", strColumn)
            Dim P As Common.DbParameter = Cmd.CreateParameter
            P.ParameterName = "@" & strColumn
            ' The value is only wrapped in %, not escaped, so % and _ inside strFilter keep their
            ' LIKE meaning.
            P.Value = "%" & strFilter & "%"
            Cmd.Parameters.Add(P)
        End If
        Cmd.CommandText = strSql

        Dim Dt As New DataTable
        Dt.Load(Cmd.ExecuteReader)
        Cnn.Close()
        Return Dt
    End Function
    ''' <summary>
    ''' Returns machine directories joined to DATA rows in three modes: with no drX and no
    ''' strFilter, every joined row with the base columns; with no drX and a |-separated field list,
    ''' those DATA columns are added; with drX, strFilter names DATA fields whose values in drX must
    ''' all match.
    ''' </summary>
    Public Shared Function GetDataTableCaq(DcCnn As String, strFilter As String, drX As DataRow) As DataTable
        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = Nothing
        Dim Cmd As Common.DbCommand = Cnn.CreateCommand

        If IsNothing(drX) Then
            If IsNothing(strFilter) Then
                strSql = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine, D.Filename FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine"
            Else
                ' Each field is validated before it is spliced into the column list.
                For Each strFld As String In strFilter.Split("|")
                    If Not IsSqlName(strFld) Then Throw New ArgumentException("Invalid column name.", "strFilter")
                Next
                strSql = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine, D.Filename, D." & strFilter.Replace("|", ", D.") & " FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine"
                ' Filename is already a base column, so a list that includes it would select it
                ' twice; Vb6Replace removes the duplicate. Example: Filename|OrderNumber first
                ' yields D.Filename, D.Filename, D.OrderNumber and then D.Filename, D.OrderNumber.
                strSql = MelneNor.Text.Vb6Replace(strSql, " D.Filename, D.Filename", " D.Filename", 1, -1, StringComparison.CurrentCultureIgnoreCase)
            End If
            Cmd.CommandText = strSql
        Else
            ' strFilter must not be Nothing when drX is given, because it is split here.
            Dim ls() As String = strFilter.Split("|")

            Dim sbWh As New System.Text.StringBuilder
            strSql = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine, D.Filename FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine"

            Cmd.CommandText = strSql
            For Each strFld As String In ls
                ' Only fields that are columns of drX's table become conditions; with none
                ' matching, no WHERE clause is added and every joined row is returned. Example:
                ' Filename|Machine gives WHERE D.Filename = @Filename AND D.Machine = @Machine.
                If drX.Table.Columns.Contains(strFld) Then
                    Dim P1 As Common.DbParameter = Cmd.CreateParameter
                    P1.ParameterName = "@" & strFld
                    P1.Value = drX(strFld)
                    Cmd.Parameters.Add(P1)

                    If sbWh.Length = 0 Then
                        sbWh.AppendFormat(" WHERE D.{0} = @{0}", strFld)
                    Else
                        sbWh.AppendFormat(" AND D.{0} = @{0}", strFld)
                    End If
                End If
            Next
            Cmd.CommandText = strSql & sbWh.ToString
        End If

        Dim Dt As New DataTable
        Dt.Load(Cmd.ExecuteReader)
        Cnn.Close()
        Return Dt
    End Function
    ''' <summary>
    ''' Proposes the next numeric key for DATA: the largest all-digit value found in Filename or
    ''' ProgramNumber, plus one, optionally zero-padded to totalWidth.
    ''' </summary>
    Public Shared Function GetDataTableCaqPk(DcCnn As String, totalWidth As Integer) As String
        Dim strReturn As String = ""
        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        ' SQL Server syntax. PATINDEX(...) = 0 keeps only values made entirely of digits. The
        ' REPLACE, LTRIM, REPLACE chain strips leading zeros: 000120 becomes three spaces then 12
        ' and a space, LTRIM leaves 12 and a space, and the space turns back into 0, giving 120.
        ' Ordering by length and then text finds the numeric maximum without a cast, so 1000 ranks
        ' above 999.
        Dim strSql = "SELECT TOP 1 U.V FROM (SELECT REPLACE(LTRIM(REPLACE(Filename, '0', ' ')), ' ', '0') as V FROM DATA WHERE PATINDEX('%[^0-9]%', Filename) = 0 UNION SELECT REPLACE(LTRIM(REPLACE(ProgramNumber, '0', ' ')), ' ', '0') as V FROM DATA WHERE PATINDEX('%[^0-9]%', ProgramNumber) = 0) as U ORDER BY LEN(U.V) DESC, U.V DESC"
        Dim Cmd As Common.DbCommand = Cnn.CreateCommand
        Cmd.CommandText = strSql
        strReturn = Convert.ToString(Cmd.ExecuteScalar)
        Cnn.Close()

        ' An empty DATA table yields no row, which reads back as an empty string. Treating
        ' it as "0" makes the first key 1.
        If strReturn.Length = 0 Then strReturn = "0"
        ' BigInteger keeps the increment exact for digit strings longer than any fixed-size
        ' integer type can hold.
        Dim a As BigInteger = BigInteger.Parse(strReturn)
        Dim b As BigInteger = 1
        Dim r As BigInteger = BigInteger.Add(a, b)

        ' Example: maximum 120 with totalWidth 6 gives 121 and then 000121. PadLeft never
        ' truncates, so 1000000 with width 6 stays seven digits; totalWidth 0 or less returns the
        ' bare number.
        If totalWidth > 0 Then
            strReturn = r.ToString.PadLeft(totalWidth, "0")
        Else
            strReturn = r.ToString
        End If

        Return strReturn
    End Function
    ''' <summary>
    ''' Inserts one new record keyed by strPk into DATA, ELECTRODE, EXTRA and NEST from the matching
    ''' columns of drX, in one transaction so that either all four rows are written or none. Returns
    ''' True on success and rethrows on failure.
    ''' </summary>
    Public Shared Function GetDataTableCaqRowAdd(DcCnn As String, strPk As String, drX As DataRow) As Boolean

        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = Nothing
        Dim Cmd As Common.DbCommand = Nothing

        strSql = "SELECT MACHINE FROM MACHINE"
        Cmd = Cnn.CreateCommand
        Cmd.CommandText = strSql
        ' The MACHINE table must hold at least one row: the first Machine value returned is
        ' written into the DATA insert.
        Dim strMachine As String = Cmd.ExecuteScalar.ToString

        Dim Ds As New DataSet("NCDATA")

        Dim DtData As DataTable = Ds.Tables.Add("DATA")
        ' The FILENAME IS NULL queries only load each table's column names and types into the
        ' DataSet; the local variables are then cleared, and the tables are reached by name
        ' through Ds.Tables.
        strSql = "SELECT * FROM " & DtData.TableName & " WHERE FILENAME IS NULL"
        Cmd = Cnn.CreateCommand
        Cmd.CommandText = strSql
        DtData.Load(Cmd.ExecuteReader)
        DtData = Nothing

        Dim DtElectrode As DataTable = Ds.Tables.Add("ELECTRODE")
        strSql = "SELECT * FROM " & DtElectrode.TableName & " WHERE FILENAME IS NULL"
        Cmd = Cnn.CreateCommand
        Cmd.CommandText = strSql
        DtElectrode.Load(Cmd.ExecuteReader)
        DtElectrode = Nothing

        Dim DtExtra As DataTable = Ds.Tables.Add("EXTRA")
        strSql = "SELECT * FROM " & DtExtra.TableName & " WHERE FILENAME IS NULL"
        Cmd = Cnn.CreateCommand
        Cmd.CommandText = strSql
        DtExtra.Load(Cmd.ExecuteReader)
        DtExtra = Nothing

        Dim DtNest As DataTable = Ds.Tables.Add("NEST")
        strSql = "SELECT * FROM " & DtNest.TableName & " WHERE FILENAME IS NULL"
        Cmd = Cnn.CreateCommand
        Cmd.CommandText = strSql
        DtNest.Load(Cmd.ExecuteReader)
        DtNest = Nothing

        Dim lstWa As New List(Of String)
        Dim lstWb As New List(Of String)

        Dim CmdData As Common.DbCommand = Cnn.CreateCommand
        For Each clX As DataColumn In Ds.Tables("DATA").Columns
            ' A column is inserted only when drX has it with a non-null value whose text is not
            ' empty; other columns are left to their database defaults. The parameter's DbType
            ' follows the database column's .NET type through GetDbType.
            If drX.Table.Columns.Contains(clX.ColumnName) AndAlso Not IsDBNull(drX(clX.ColumnName)) AndAlso drX(clX.ColumnName).ToString.Length > 0 Then
                Dim P As Common.DbParameter = Cmd.CreateParameter
                P.ParameterName = "@" & clX.ColumnName
                P.DbType = GetDbType(clX.DataType)
                P.Value = drX(clX.ColumnName)
                CmdData.Parameters.Add(P)

                lstWa.Add(clX.ColumnName)
                lstWb.Add(P.ParameterName)
            End If
        Next
        ' Example: drX with Filename, ProgramNumber, Machine and OrderNumber gives INSERT INTO
        ' DATA (Filename, ProgramNumber, Machine, OrderNumber) VALUES(@Filename, @ProgramNumber,
        ' @Machine, @OrderNumber), in the order of the table's columns.
        CmdData.CommandText = "INSERT INTO DATA (" & String.Join(", ", lstWa.ToArray) & ") VALUES(" & String.Join(", ", lstWb.ToArray) & ")"

        lstWa = New List(Of String)
        lstWb = New List(Of String)

        Dim CmdElectrode As Common.DbCommand = Cnn.CreateCommand
        For Each clX As DataColumn In Ds.Tables("ELECTRODE").Columns
            If drX.Table.Columns.Contains(clX.ColumnName) AndAlso Not IsDBNull(drX(clX.ColumnName)) AndAlso drX(clX.ColumnName).ToString.Length > 0 Then
                Dim P As Common.DbParameter = Cmd.CreateParameter
                P.ParameterName = "@" & clX.ColumnName
                P.DbType = GetDbType(clX.DataType)
                P.Value = drX(clX.ColumnName)
                CmdElectrode.Parameters.Add(P)

                lstWa.Add(clX.ColumnName)
                lstWb.Add(P.ParameterName)
            End If
        Next
        CmdElectrode.CommandText = "INSERT INTO ELECTRODE (" & String.Join(", ", lstWa.ToArray) & ") VALUES(" & String.Join(", ", lstWb.ToArray) & ")"

        lstWa = New List(Of String)
        lstWb = New List(Of String)

        Dim CmdExtra As Common.DbCommand = Cnn.CreateCommand
        For Each clX As DataColumn In Ds.Tables("EXTRA").Columns
            If drX.Table.Columns.Contains(clX.ColumnName) AndAlso Not IsDBNull(drX(clX.ColumnName)) AndAlso drX(clX.ColumnName).ToString.Length > 0 Then
                Dim P As Common.DbParameter = Cmd.CreateParameter
                P.ParameterName = "@" & clX.ColumnName
                P.DbType = GetDbType(clX.DataType)
                P.Value = drX(clX.ColumnName)
                CmdExtra.Parameters.Add(P)

                lstWa.Add(clX.ColumnName)
                lstWb.Add(P.ParameterName)
            End If
        Next
        CmdExtra.CommandText = "INSERT INTO EXTRA (" & String.Join(", ", lstWa.ToArray) & ") VALUES(" & String.Join(", ", lstWb.ToArray) & ")"

        lstWa = New List(Of String)
        lstWb = New List(Of String)

        Dim CmdNest As Common.DbCommand = Cnn.CreateCommand
        For Each clX As DataColumn In Ds.Tables("NEST").Columns
            If drX.Table.Columns.Contains(clX.ColumnName) AndAlso Not IsDBNull(drX(clX.ColumnName)) AndAlso drX(clX.ColumnName).ToString.Length > 0 Then
                Dim P As Common.DbParameter = Cmd.CreateParameter
                P.ParameterName = "@" & clX.ColumnName
                P.DbType = GetDbType(clX.DataType)
                P.Value = drX(clX.ColumnName)
                CmdNest.Parameters.Add(P)

                lstWa.Add(clX.ColumnName)
                lstWb.Add(P.ParameterName)
            End If
        Next
        CmdNest.CommandText = "INSERT INTO NEST (" & String.Join(", ", lstWa.ToArray) & ") VALUES(" & String.Join(", ", lstWb.ToArray) & ")"

        ' drX must supply non-empty Filename, ProgramNumber and Machine for DATA and a non-empty
        ' Filename for the other three tables, because parameters exist only for columns that
        ' passed the filter above and looking up a missing one throws. Their drX values are then
        ' replaced by strPk and strMachine.
        CmdData.Parameters("@Filename").Value = strPk
        CmdData.Parameters("@ProgramNumber").Value = strPk
        CmdData.Parameters("@Machine").Value = strMachine

        CmdElectrode.Parameters("@Filename").Value = strPk
        CmdExtra.Parameters("@Filename").Value = strPk
        CmdNest.Parameters("@Filename").Value = strPk


        ' Each command is bound to the connection and transaction explicitly; providers such as
        ' SqlClient refuse to run a command on a connection with an open transaction unless the
        ' command's Transaction is set.
        Dim Trans As System.Data.Common.DbTransaction = Cnn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
        CmdData.Connection = Cnn
        CmdData.Transaction = Trans

        CmdElectrode.Connection = Cnn
        CmdElectrode.Transaction = Trans

        CmdExtra.Connection = Cnn
        CmdExtra.Transaction = Trans

        CmdNest.Connection = Cnn
        CmdNest.Transaction = Trans

        Try

            ' DATA is inserted first, then the three tables that carry the same Filename.
            CmdData.ExecuteNonQuery()
            CmdElectrode.ExecuteNonQuery()
            CmdExtra.ExecuteNonQuery()
            CmdNest.ExecuteNonQuery()


            Trans.Commit()
        Catch ex As Exception
            ' On any failure the transaction is rolled back so no partial record remains, the
            ' connection is closed, and the exception goes to the caller.
            Trans.Rollback()
            Cnn.Close()
            Throw ex
        End Try

        Cnn.Close()
        Return True
    End Function
    ''' <summary>
    ''' The CAQ calls and the password prompt in the shape of 039's TNT dialog (dlgTnt.vb, shared with this program): the
    ''' connection is cnnDataSource (Settings.CaqDataSource, which is DcCnn here); the other parts are not used.
    ''' </summary>
    Public Shared Function GetDataTableCaq(cnnDataSource As String, cnnInitialCatalog As String, cnnUserId As String, cnnPassword As String, strFilter As String, drX As DataRow) As DataTable
        Return GetDataTableCaq(cnnDataSource, strFilter, drX)
    End Function
    Public Shared Function GetDataTableCaqPk(cnnDataSource As String, cnnInitialCatalog As String, cnnUserId As String, cnnPassword As String, totalWidth As Integer) As String
        Return GetDataTableCaqPk(cnnDataSource, totalWidth)
    End Function
    Public Shared Function GetDataTableCaqRowAdd(cnnDataSource As String, cnnInitialCatalog As String, cnnUserId As String, cnnPassword As String, strPk As String, drX As DataRow) As Boolean
        Return GetDataTableCaqRowAdd(cnnDataSource, strPk, drX)
    End Function
    ''' <summary>
    ''' InputBox returns an empty string when the user cancels, the same as an empty entry.
    ''' </summary>
    Public Shared Function MyInputBoxPassword() As String
        Return InputBox("Kennwort:", "")
    End Function
    ''' <summary>
    ''' The password that opens the settings: the setting AdminPassword (Type System.String) of the
    ''' all-user settings file, "admin" while it is unset.
    ''' </summary>
    Public Shared Function AdminPassword() As String
        Return CStr(StA("AdminPassword", "admin"))
    End Function
    ''' <summary>
    ''' Returns up to 100 NcData rows in whatever order the server delivers them, since the query
    ''' has no ORDER BY.
    ''' </summary>
    Public Shared Function GetDataTableOrd(DcCnn As String) As DataTable
        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = Nothing
        Dim Cmd As Common.DbCommand = Cnn.CreateCommand
        strSql = "select TOP 100 * from NcData"
        Cmd.CommandText = strSql

        Dim Dt As New DataTable
        Dt.Load(Cmd.ExecuteReader)
        Cnn.Close()
        Return Dt
    End Function
    ''' <summary>
    ''' Maps a .NET column type to a DbType by type name, ignoring case: Int32, DateTime, Decimal,
    ''' Boolean and Guid map directly, while names with no DbType member, such as Byte[] or
    ''' TimeSpan, fall back to DbType.String.
    ''' </summary>
    Private Shared Function GetDbType(type As Type) As DbType
        Dim strType As String = type.Name
        strType = strType.Replace("System.", "")

        Dim dbType As DbType = DbType.String
        Try
            dbType = [Enum].Parse(GetType(System.Data.DbType), strType, True)
        Catch ex As Exception

        End Try
        Return dbType
    End Function
    ''' <summary>
    ''' Creates root and every ;-separated subdirectory under it that does not exist yet. Example:
    ''' root D:\Jobs with In;;Done creates D:\Jobs\In and D:\Jobs\Done, skipping the empty segment.
    ''' An empty root does nothing, even when subDirs is set.
    ''' </summary>
    Public Shared Sub DirSubCreate(root As String, subDirs As String)
        If root.Length Then
            If Not IO.Directory.Exists(root) Then
                IO.Directory.CreateDirectory(root)
            End If

            If subDirs.Length Then
                For Each strSubDir As String In subDirs.Split(";")
                    If strSubDir.Length > 0 Then
                        Dim strPath As String = IO.Path.Combine(root, strSubDir)
                        If Not IO.Directory.Exists(strPath) Then
                            IO.Directory.CreateDirectory(strPath)
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Asks WMI for the Win32_Printer whose DeviceID equals printerName and returns name On port,
    ''' the same form SetPrinterForExcel tries, or an empty string when nothing matches.
    ''' </summary>
    Public Shared Function FindPrinterWithPort(ByVal printerName As String) As String
        Dim query As New System.Text.StringBuilder
        ' Backslashes and double quotes are escaped for the WQL string literal, so a network
        ' printer \\srv\Laser is queried as \\\\srv\\Laser; Nothing is treated as an empty name.
        Dim wqlName As String = If(printerName, String.Empty).Replace("\", "\\").Replace("""", "\""")

        query.Append("SELECT * FROM Win32_Printer ")
        query.Append("WHERE DeviceID = """ & wqlName & """")

        Dim objectQuery As System.Management.ObjectQuery = New System.Management.ObjectQuery(query.ToString())
        Using searcher As New System.Management.ManagementObjectSearcher(objectQuery), queryCollection As System.Management.ManagementObjectCollection = searcher.Get()

            ' Only the first matching printer is used.
            For Each oPrinter In queryCollection
                Return printerName & " On " + oPrinter("PortName")
            Next
        End Using

        Return String.Empty
    End Function
    ''' <summary>
    ''' The port needed in Excel's ActivePrinter string is not known here, so each candidate port
    ''' from Ne00: to Ne16:, then LPT1:, LPT2:, File: and SMC100:, is tried with both the On and the
    ''' Auf connector until Excel accepts one, at most 42 attempts. Returns False when none is
    ''' accepted; objExcelApp is late-bound.
    ''' </summary>
    Public Shared Function SetPrinterForExcel(ByVal printerName As String, ByRef objExcelApp As Object) As Boolean
        Dim PortLetter As String() = {"Ne00:", "Ne01:", "Ne02:", "Ne03:", "Ne04:", "Ne05:", "Ne06:", "Ne07:", "Ne08:", "Ne09:", "Ne10:", "Ne11:", "Ne12:", "Ne13:", "Ne14:", "Ne15:", "Ne16:", "LPT1:", "LPT2:", "File:", "SMC100:"}
        For Each Port In PortLetter
            If SetAndTestPrinter(printerName & " On " & Port, objExcelApp) Then Return True
            If SetAndTestPrinter(printerName & " Auf " & Port, objExcelApp) Then Return True
        Next
        Return False
    End Function
    Private Shared Function SetAndTestPrinter(ByVal printerWithPort As String, ByRef objExcelApp As Object) As Boolean
        Try
            ' A rejected name makes the late-bound assignment throw, which counts as a wrong port.
            objExcelApp.ActivePrinter = printerWithPort
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds an ActivePrinter string from a display name and the port stored for it in the
    ''' registry. Example: ActivePrinter Laser on Ne02: splits into three words, so Printername is
    ''' the second-to-last word, on; a display name Office on Srv1 matches * on * and becomes
    ''' \\Srv1\Office.
    ''' </summary>
    Public Shared Function SetActivePrinter2(ByVal ActivePrinter As String, ByVal PrinterDisplayName As String) As String
        Dim Printername As String
        Dim ArrPrintname As Object
        Dim REG As Object
        Dim strX As String = Nothing
        ArrPrintname = Split(ActivePrinter)
        Printername = ArrPrintname(UBound(ArrPrintname) - 1)
        If PrinterDisplayName Like "* " & Printername & " *" Then
            ArrPrintname = Split(PrinterDisplayName)
            PrinterDisplayName = "\\" & ArrPrintname(2) & "\" & ArrPrintname(0)
        End If

        ' The registry is read through WMI's StdRegProv with late binding; strX receives the value
        ' through the ByRef output argument.
        REG = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\default:StdRegProv")

        Dim strPort As String
        Try
            REG.GetStringValue(-2147483647, "Software\Microsoft\Windows NT\CurrentVersion\PrinterPorts\", PrinterDisplayName, strX)
        Catch e As Exception
            MsgBox(e.ToString)
            Return ActivePrinter
        End Try
        ' With no registry value, or after a read error shown to the user, the ActivePrinter
        ' passed in is returned unchanged.
        If strX Is Nothing Then Return ActivePrinter

        ' The PrinterPorts value is comma-separated and its second field is taken as the port; for
        ' a value a,Ne01:,b the port is Ne01:.
        strPort = Split(strX, ",")(1)
        ' Continuing the example, the result is \\Srv1\Office on Ne01:.
        SetActivePrinter2 = PrinterDisplayName & Space(1) & Printername & Space(1) & strPort

    End Function
    ''' <summary>
    ''' Writes the whole text in Windows-1252, replacing any existing file; HtmlRead uses the same
    ''' code page and HtmlText declares it in its meta tag, so the three agree.
    ''' </summary>
    Public Shared Sub HtmlWrite(path As String, value As String)
        Using sw As New StreamWriter(path, False, System.Text.Encoding.GetEncoding("Windows-1252"))
            sw.Write(value)
        End Using
    End Sub
    Public Shared Function HtmlRead(path As String) As String
        Dim strReturn As String = ""
        Using sr As New StreamReader(path, System.Text.Encoding.GetEncoding("Windows-1252"))
            strReturn = sr.ReadToEnd
        End Using
        Return strReturn
    End Function
    ''' <summary>
    ''' Default mail template whose $(name) placeholders for dialog and ncdata values are filled by
    ''' HtmlTextReplace.
    ''' </summary>
    Public Shared Function HtmlText() As String

        Dim sbReturn As New System.Text.StringBuilder
        sbReturn.AppendLine("<html>")
        sbReturn.AppendLine("<head>")
        sbReturn.AppendLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1252"">")
        sbReturn.AppendLine("<title>$(dialog_CaqXFileName)</title>")
        sbReturn.AppendLine("</head>")
        sbReturn.AppendLine("<body>")
        sbReturn.AppendLine("<p>")
        sbReturn.AppendLine("<table>")
        sbReturn.AppendLine("<tr><td><b>Material Nummer:</b></td><td>$(ncdata_DrawingNumber)</td></tr>")
        sbReturn.AppendLine("<tr><td><b>Auftragsnummer:</b></td><td>$(ncdata_OrderNumber)</td></tr>")
        sbReturn.AppendLine("<tr><td colspan=""2""><a href=""$(dialog_CaqXFullFile)"">$(dialog_CaqXFullFile)</a></td></tr>")
        sbReturn.AppendLine("<tr><td colspan=""2""><a href=""$(dialog_CaqPFullFile)"">$(dialog_CaqPFullFile)</a></td></tr>")
        sbReturn.AppendLine("</table>")
        sbReturn.AppendLine("</p>")
        sbReturn.AppendLine("</body>")
        sbReturn.AppendLine("</html>")


        Return sbReturn.ToString

    End Function
    ''' <summary>
    ''' Replaces every $(strFind) in the text, ignoring case, with the encoded value. Example:
    ''' strFind ncdata_OrderNumber and value A-100 turn $(NCDATA_ORDERNUMBER) into A-100. Text
    ''' without the placeholder is returned unchanged.
    ''' </summary>
    Public Shared Function HtmlTextReplace(strHtmlText As String, strFind As String, strReplace As String) As String

        strFind = "$(" & strFind & ")"

        If strHtmlText.IndexOf(strFind, StringComparison.CurrentCultureIgnoreCase) > -1 Then
            ' The value is HTML-encoded, so "A&B" is inserted as "A&amp;B", including inside href
            ' attributes.
            strReplace = System.Web.HttpUtility.HtmlEncode(strReplace)
            strHtmlText = Replace(strHtmlText, strFind, strReplace, 1, , CompareMethod.Text)
        End If

        Return strHtmlText

    End Function
    ''' <summary>
    ''' Returns the trimmed text between the first sStart and the next sStop after it, ignoring
    ''' case. Example: Ref [ 42 ] done with [ and ] gives 42. A missing start or stop, or nothing
    ''' between them, gives an empty string.
    ''' </summary>
    Public Shared Function GetStrBetween(ByVal sSearch As String, ByVal sStart As String, ByVal sStop As String) As String
        Dim lpos1 As Integer = sSearch.IndexOf(sStart, StringComparison.CurrentCultureIgnoreCase)  'get start pos
        If lpos1 > -1 Then
            lpos1 += sStart.Length 'get start pos of interesting part
            Dim lpos2 As Integer = sSearch.IndexOf(sStop, lpos1, StringComparison.CurrentCultureIgnoreCase) 'find stop string
            If lpos2 > lpos1 Then
                Return sSearch.Substring(lpos1, lpos2 - lpos1).Trim
            End If
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Lists the *.html files in tplDir as Name and Path rows, the same shape as GetDataTableFile;
    ''' a missing directory gives an empty table.
    ''' </summary>
    Public Shared Function GetDataTableSmtpTpl(tplDir As String) As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("Name", GetType(String))
            .Columns.Add("Path", GetType(String))
            .PrimaryKey = New DataColumn() {.Columns(0)}
        End With

        Dim lst As New List(Of String)
        If IO.Directory.Exists(tplDir) Then
            lst.AddRange(IO.Directory.GetFiles(tplDir, "*.html"))
        End If

        For Each fn As String In lst
            Dim R As DataRow = Dt.NewRow
            R(0) = Path.GetFileName(fn)
            R(1) = fn
            Dt.Rows.Add(R)
        Next
        Return Dt
    End Function
    ''' <summary>
    ''' Updates the email, memo and status columns of the NCDATA row whose FILENAME is strPk, within
    ''' a transaction, and returns True; failures are rolled back and rethrown.
    ''' </summary>
    Public Shared Function GetDataTableQrdRowUpdate(DcCnn As String, strPk As String, strEmailFld As String, strEmailVal As String, strMemoFld As String, strMemoVal As String, strStatusFld As String, intStatusVal As Integer) As Boolean
        ' With no email field configured there is nothing to write, so the call counts as
        ' successful without opening a connection.
        If strEmailFld.Length = 0 Then
            Return True
        End If

        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = Nothing
        Dim Cmd As Common.DbCommand = Nothing

        Dim Ds As New DataSet("NCDATA")

        Dim DtData As DataTable = Ds.Tables.Add("NCDATA")
        strSql = "SELECT * FROM " & DtData.TableName & " WHERE FILENAME IS NULL"
        Cmd = Cnn.CreateCommand
        Cmd.CommandText = strSql
        DtData.Load(Cmd.ExecuteReader)
        DtData = Nothing

        Dim lstWa As New List(Of String)
        Dim CmdData As Common.DbCommand = Cnn.CreateCommand
        For Each clX As DataColumn In Ds.Tables("NCDATA").Columns
            ' Column names are matched ignoring case, and the ElseIf order gives a column named
            ' both as email and memo field the email value. Empty email or memo text is written as
            ' NULL; the status value is always written.
            If clX.ColumnName.ToLower = strEmailFld.ToLower Then
                Dim P As Common.DbParameter = CmdData.CreateParameter
                P.ParameterName = "@" & clX.ColumnName
                P.DbType = GetDbType(clX.DataType)
                If strEmailVal.Length = 0 Then
                    P.Value = DBNull.Value
                Else
                    P.Value = strEmailVal
                End If
                CmdData.Parameters.Add(P)
                lstWa.Add(clX.ColumnName & " = @" & clX.ColumnName)

            ElseIf clX.ColumnName.ToLower = strMemoFld.ToLower Then
                Dim P As Common.DbParameter = CmdData.CreateParameter
                P.ParameterName = "@" & clX.ColumnName
                P.DbType = GetDbType(clX.DataType)
                If strMemoVal.Length = 0 Then
                    P.Value = DBNull.Value
                Else
                    P.Value = strMemoVal
                End If
                CmdData.Parameters.Add(P)
                lstWa.Add(clX.ColumnName & " = @" & clX.ColumnName)

            ElseIf clX.ColumnName.ToLower = strStatusFld.ToLower Then
                Dim P As Common.DbParameter = CmdData.CreateParameter
                P.ParameterName = "@" & clX.ColumnName
                P.DbType = GetDbType(clX.DataType)
                P.Value = intStatusVal
                CmdData.Parameters.Add(P)
                lstWa.Add(clX.ColumnName & " = @" & clX.ColumnName)

            End If

        Next

        ' Example: fields Email and Status give UPDATE NCDATA SET Email = @Email, Status = @Status
        ' WHERE FILENAME = @Filename, in column order. If no column matched, no statement runs;
        ' True is returned even when no row has that FILENAME.
        If lstWa.Count > 0 Then
            CmdData.CommandText = "UPDATE NCDATA SET " & String.Join(", ", lstWa.ToArray) & " WHERE FILENAME = @Filename"

            Dim P As Common.DbParameter = CmdData.CreateParameter
            P.ParameterName = "@Filename"
            P.Value = strPk
            CmdData.Parameters.Add(P)

            Dim Trans As System.Data.Common.DbTransaction = Cnn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
            CmdData.Connection = Cnn
            CmdData.Transaction = Trans

            Try

                CmdData.ExecuteNonQuery()

                Trans.Commit()
            Catch ex As Exception
                Trans.Rollback()
                Cnn.Close()
                Throw ex
            End Try
        End If

        Cnn.Close()
        Return True
    End Function
    ''' <summary>
    ''' Returns the directory settings of the machine that the DATA row with this Filename belongs
    ''' to; no match gives an empty table, for which GetOrdFileEmail returns Nothing.
    ''' </summary>
    Public Shared Function GetDataTableOrdM(DcCnn As String, strFilename As String) As DataTable
        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine WHERE D.Filename = @Filename"
        Dim Cmd As Common.DbCommand = Cnn.CreateCommand
        Cmd.CommandText = strSql

        Dim P1 As Common.DbParameter = Cmd.CreateParameter
        P1.ParameterName = "@Filename"
        P1.Value = strFilename
        Cmd.Parameters.Add(P1)

        Dim Dt As New DataTable
        Dt.Load(Cmd.ExecuteReader)
        Cnn.Close()
        Return Dt
    End Function
    ''' <summary>
    ''' Returns the FileName of every DATA row whose strFilterFld equals strFilterVal; the field
    ''' name is checked before being spliced in.
    ''' </summary>
    Public Shared Function GetDataTableOrdPk(DcCnn As String, strFilterFld As String, strFilterVal As String) As DataTable
        If Not IsSqlName(strFilterFld) Then Throw New ArgumentException("Invalid column name.", "strFilterFld")

        Dim Dc As New BrariTro.BrariTroCls(DcCnn)
        Dc.Init()
        Dim Cnn As Common.DbConnection = Dc.Pf.CreateConnection
        Cnn.ConnectionString = Dc.CnnStr
        Cnn.Open()

        Dim strSql As String = String.Format("SELECT FileName FROM DATA WHERE {0}=@{0}", strFilterFld)
        Dim Cmd As Common.DbCommand = Cnn.CreateCommand
        Cmd.CommandText = strSql

        Dim P1 As Common.DbParameter = Cmd.CreateParameter
        P1.ParameterName = "@" & strFilterFld
        P1.Value = strFilterVal
        Cmd.Parameters.Add(P1)

        Dim Dt As New DataTable
        Dt.Load(Cmd.ExecuteReader)
        Cnn.Close()
        Return Dt
    End Function
    ''' <summary>
    ''' Builds the path for the next numbered file of an order in the machine's Peps directory,
    ''' creating the folder if needed. strExtension must include its dot, such as .msg, since it is
    ''' appended as given.
    ''' </summary>
    Public Shared Function GetOrdFileEmail(dtM As DataTable, strFilename As String, strOrder As String, strExtension As String) As String
        If dtM.Rows.Count = 0 Then Return Nothing

        Dim strDirPeps As String = dtM.Rows(0)("PepsDirectory").ToString
        strDirPeps = EvteVik.EvteVik.PathReplacePlaceholder(strDirPeps)

        Dim strDirNc As String = dtM.Rows(0)("NcDirectory").ToString
        strDirNc = EvteVik.EvteVik.PathReplacePlaceholder(strDirNc)

        ' DirectoryType 1 puts each file in a folder named after strFilename under both
        ' directories; other values use the directories as stored.
        If CInt(dtM.Rows(0)("DirectoryType")) = 1 Then
            If strDirPeps.Length > 0 Then strDirPeps = IO.Path.Combine(strDirPeps, strFilename)
            If strDirNc.Length > 0 Then strDirNc = IO.Path.Combine(strDirNc, strFilename)
        End If

        ' The Peps directory decides the target folder; a non-empty OrdSubDir adds one more level
        ' below it.
        Dim strDir As String = strDirPeps
        If Not IsNothing(clsGlobal.Settings.OrdSubDir) AndAlso clsGlobal.Settings.OrdSubDir.Length > 0 Then 'anders sichern und dort die Datei suchen
            strDir = IO.Path.Combine(strDir, clsGlobal.Settings.OrdSubDir)
        End If

        ' The folder is created here, so the call changes the disk even when the caller only wants
        ' the name.
        If Not IO.Directory.Exists(strDir) Then
            IO.Directory.CreateDirectory(strDir)
        End If

        Dim intEmail As Integer = 1
        ' Example: order A-100 gives the pattern A-100_??.*, which finds files such as
        ' A-100_01.msg or A-100_03.pdf.
        Dim strPattern As String = strOrder & "_??.*"
        Dim lstFound As New List(Of String)
        lstFound.AddRange(IO.Directory.GetFiles(strDir, strPattern, SearchOption.TopDirectoryOnly))
        If lstFound.Count > 0 Then
            Dim intCounter As Integer = 0
            For Each strX As String In lstFound
                Dim strSub As String = IO.Path.GetFileNameWithoutExtension(strX)
                Dim idx As Integer = strSub.LastIndexOfAny("_")
                If idx > -1 Then
                    Dim strLst As String = strSub.Substring(idx + 1)
                    Dim x As Integer = 0
                    If Integer.TryParse(strLst, x) Then
                        If x > intCounter Then
                            intCounter = x
                        End If
                    End If
                End If
            Next

            ' The highest numeric suffix wins: with A-100_01 and A-100_03 present the counter is 3
            ' and the next number is 4; with no match, or only non-numeric suffixes, numbering
            ' starts at 1.
            If intCounter >= intEmail Then
                intEmail = intCounter + 1
            End If
        End If

        ' The 00 format pads to two digits, so 4 gives A-100_04 and 100 gives A-100_100.
        Dim strFile As String = strOrder & "_" & intEmail.ToString("00") & strExtension
        Return IO.Path.Combine(strDir, strFile)
    End Function
    ''' <summary>
    ''' Splits on ; and keeps empty segments, so a;;b gives three items and an empty string gives an
    ''' empty list; Nothing throws.
    ''' </summary>
    Public Shared Function StringToList(s As String) As List(Of String)
        Dim lst As New List(Of String)
        If s.Length > 0 Then
            For Each strX In s.Split(";")
                lst.Add(strX)
            Next
        End If
        Return lst
    End Function
    ''' <summary>
    ''' Reverses StringToList; only the ends of the joined string are trimmed, not the individual
    ''' items.
    ''' </summary>
    Public Shared Function StringFromList(l As List(Of String)) As String
        Return String.Join(";", l.ToArray).Trim
    End Function
    ''' <summary>
    ''' Reads Bitness from the newest numeric Office version key that has an Outlook subkey. The
    ''' first Bitness value found decides, and if none is found the method returns False.
    ''' RegistryView.Registry64 reads the 64-bit view on a 64-bit system.
    ''' </summary>
    Public Shared Function CheckIsOutlookX64() As Boolean
        Dim isX64 As Boolean = False
        Dim localMachineX64View As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        If localMachineX64View IsNot Nothing Then
            Dim key As Microsoft.Win32.RegistryKey = localMachineX64View.OpenSubKey("Software\Microsoft\Office", False)
            If key IsNot Nothing Then
                Dim subKeys = key.GetSubKeyNames().ToList()
                For i As Integer = subKeys.Count - 1 To 0 Step -1
                    ' Only numeric version names such as 16.0 are kept; names such as Common are
                    ' dropped.
                    If Not IsNumeric(subKeys(i)) Then
                        subKeys.RemoveAt(i)
                    End If
                Next
                subKeys.Sort()
                subKeys.Reverse()
                For Each subkey As String In subKeys
                    Dim subKey2 As Microsoft.Win32.RegistryKey = key.OpenSubKey(subkey + "\Outlook", False)
                    If subKey2 IsNot Nothing Then
                        Dim bitness As String = CStr(subKey2.GetValue("Bitness"))
                        If bitness IsNot Nothing Then
                            If bitness.ToLower() = "x64" Then
                                isX64 = True
                            End If
                            ' The loop stops at the first Outlook key that has a Bitness value,
                            ' whatever it says; keys without Bitness are skipped.
                            Exit For
                        End If
                    End If
                Next
                key.Close()
            End If
            localMachineX64View.Close()
        End If
        Return isX64
    End Function
    ''' <summary>
    ''' Command and status table exchanged with the helper executables through RedemptionCmd.xml.
    ''' Command is the primary key, so the table holds at most one row per command. Callers read
    ''' Return with CBool, so 0 means failure and any other value success, with Error carrying the
    ''' message.
    ''' </summary>
    Public Shared Function GetDataTableSchemaRedemption() As DataTable
        Dim Dt As New DataTable("Item")
        With Dt
            .Columns.Add("Command", GetType(String))
            .Columns.Add("Filter", GetType(String))
            .Columns.Add("OALType", GetType(Integer))
            .Columns.Add("First", GetType(Integer))
            .Columns.Add("From", GetType(String))
            .Columns.Add("To", GetType(String))
            .Columns.Add("Cc", GetType(String))
            .Columns.Add("Subject", GetType(String))
            .Columns.Add("Body", GetType(String))
            .Columns.Add("Return", GetType(Integer))
            .Columns.Add("Error", GetType(String))

            .PrimaryKey = New DataColumn() {.Columns("Command")}
        End With
        Return Dt
    End Function

    Public Shared Function GetEmail(sInput As String) As String
        Dim sReturn As New System.Text.StringBuilder
        Dim rx As New Regex("([a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})")
        For Each M As Match In rx.Matches(sInput)
            sReturn.AppendLine(M.Value)
        Next
        Return sReturn.ToString
    End Function
    ''' <summary>
    ''' Evaluates an expression with DataTable.Compute, so 2*3+1 gives 7 and 10/4 gives 2.5; any
    ''' text Compute cannot evaluate, such as abc, is returned unchanged.
    ''' </summary>
    Public Shared Function Eval(args As String) As String
        Try
            Dim dt = New DataTable()
            Return dt.Compute(args, "").ToString()
        Catch ex As Exception
            Return args
        End Try
    End Function
End Class
End Namespace
