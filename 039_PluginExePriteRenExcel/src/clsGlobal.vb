Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports PluginExePriteRenExcel.Redemption
Imports SettingsIface.SettingsIface

''' <summary>
''' Klasse für Variablen, die überall bekannt sein sollen
''' </summary>
''' <remarks></remarks>
Partial Public Class clsGlobal
  ''' <summary>
  ''' ResourceManger global speichern zur einfachen Anwendung in allen Klassen.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Rm As MelneNorResources.MelneNorResourceManager
  ''' <summary>
  ''' Stellt das Settings-Objekt des Projekts zur Verfügung.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared StA As MelneNorSettings.MelneNorSettings
  ''' <summary>
  ''' Stellt das Settings-Objekt des Projekts zur Verfügung.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared StU As MelneNorSettings.MelneNorSettings
  ''' <summary>
  ''' Stellt das Settings-Objekt des Projekts zur Verfügung.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared StACam As MelneNorSettings.MelneNorSettings

  ''' <summary>Einstellungen für alle User</summary>
  Public Shared Settings As clsAllUserSettings

  ''' <summary>Outlook 32 or 64 bit (False for 32)</summary>
  Public Shared IsOutlookX64 As Boolean

  ''' <summary>Zugriff auf SimDtOutlook simulieren (Nein:0; RDO 32Bit:1; RDO 64Bit:2; SMTP:3)</summary>
  Public Shared SimOutlookStatus As Integer = 0
  ''' <summary>Zugriff auf SimDtOutlook simulieren - SMTP</summary>
  Private Shared SimDtOutlook As DataTable = Nothing

  ''' <summary>Size of Icon 16 x 16</summary>
  Public Shared Size16 As New Size(16, 16)

  ''' <summary>Layout speicher und laden</summary>
  Public Shared LayoutSave As Boolean = True
  ''' <summary>Layout entfernen - Flag beim Beenden</summary>
  Public Shared bolLayoutRemove As Boolean = False
  ''' <summary>Timeout (in sec) für die Task Load NcData</summary>
  Public Shared TaskTimeoutDataLoad As Integer = 100

  ''' <summary>
  ''' Default font size passed to MyMsgBoxHtml by MyMsgBox.
  ''' </summary>
  Private Shared _FontSize As Integer = 12
  ''' <summary>
  ''' Stays Nothing until DsLayCols is first read.
  ''' </summary>
  Private Shared _dsLayCols As JalleLia.DsLayCols = Nothing


#Region "GetDataTableSchemaUid"
  Public Shared Function GetDataTableSchemaUid() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("Uid", GetType(String))
      .Columns.Add("Name", GetType(String))
      .Columns.Add("Garage", GetType(String))
      .Columns.Add("Contact", GetType(String))
      .Columns.Add("Fax", GetType(String))
      .Columns.Add("Email", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Return dt
  End Function
#End Region

#Region "GetDataTableUid"
  Public Shared Function GetDataTableUid(ByVal path As String) As DataTable
    Dim dt As DataTable = GetDataTableSchemaUid()
    If System.IO.File.Exists(path) Then
      ' ReadXml fills the prepared schema, so the columns keep their types and the Uid key. A
      ' missing file gives an empty table.
      dt.ReadXml(path)
    End If

    Return dt
  End Function
#End Region

#Region "GetDataTableSchemaTpl"
  Public Shared Function GetDataTableSchemaTpl() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("Name", GetType(String))
      .Columns.Add("AddressMode", GetType(Integer))
      .Columns.Add("Printer", GetType(String))
      .Columns.Add("ExcelMode", GetType(Integer))
      .Columns.Add("CaqMode", GetType(Boolean))
      .Columns.Add("File", GetType(String))
      .Columns.Add("Hidden", GetType(Boolean))
      .Columns.Add("Conditions", GetType(String))
      .Columns.Add("ConditionsToolTip", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Return dt
  End Function
#End Region

#Region "GetDataTableFile"
  Public Shared Function GetDataTableFile(ByVal tplDir As String) As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("Name", GetType(String))
      .Columns.Add("Path", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Dim lst As New List(Of String)
    If System.IO.Directory.Exists(tplDir) Then
      ' "*.xls*" covers .xls, .xlsx and .xlsm; file names are unique within one directory, so the
      ' Name key cannot collide.
      lst.AddRange(System.IO.Directory.GetFiles(tplDir, "*.xls*"))
      lst.AddRange(System.IO.Directory.GetFiles(tplDir, "*.xlt*"))
      lst.AddRange(System.IO.Directory.GetFiles(tplDir, "*.doc*"))
      lst.AddRange(System.IO.Directory.GetFiles(tplDir, "*.dot*"))
      lst.AddRange(System.IO.Directory.GetFiles(tplDir, "*.pdf"))
    End If
    For Each strFile As String In lst
      Dim drX As DataRow = dt.NewRow
      drX(0) = System.IO.Path.GetFileName(strFile)
      drX(1) = strFile
      ' Names starting "~$" are the owner files Office writes next to an open document; they are
      ' not templates.
      If Not drX(0).ToString.StartsWith("~$") Then
        dt.Rows.Add(drX)
      End If
    Next

    Return dt
  End Function
#End Region

#Region "GetDataTableTpl"
  ''' <summary>
  ''' TestTable für Excel Mapping
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetDataTableTpl(ByVal tplFile As String, ByVal tplDir As String) As DataTable
    ' Merges the saved template settings with the files in tplDir. Entries whose file is gone are
    ' removed, a saved printer that is no longer installed is cleared to DBNull, and each new file
    ' gets a row with defaults. Entries match by file name only, which is the primary key.
    Dim lstPrinters As List(Of String) = GetPrinters()
    Dim dt As DataTable = GetDataTableSchemaTpl()
    If System.IO.File.Exists(tplFile) Then
      dt.ReadXml(tplFile)
    End If

    Dim dtTplFiles As DataTable = GetDataTableFile(tplDir)
    Dim lstX As New List(Of DataRow)
    For Each drXml As DataRow In dt.Rows
      If dtTplFiles.Rows.Contains(drXml(0).ToString) Then
        If Not IsDBNull(drXml.Item("Printer")) AndAlso
          Not lstPrinters.Contains(CType(drXml.Item("Printer"), String)) Then
          drXml.Item("Printer") = DBNull.Value
        End If

      Else
        ' Rows are only collected here and deleted after the loop. Deleting a row read by ReadXml
        ' removes it from the collection at once, and the For Each could not go on over a changed
        ' collection.
        lstX.Add(drXml)
      End If
    Next

    For Each dr As DataRow In lstX
      dr.Delete()
    Next

    ' Makes the deletions final before new file names are checked against the table.
    dt.AcceptChanges()

    For Each dr As DataRow In dtTplFiles.Rows
      Dim src As String = CType(dr.Item(0), String)
      If Not dt.Rows.Contains(src) Then
        Dim drX As DataRow = dt.NewRow
        drX("Name") = src
        drX("AddressMode") = 0
        drX("Printer") = DBNull.Value
        drX("ExcelMode") = 0
        drX("CaqMode") = False
        drX("File") = DBNull.Value
        drX("Hidden") = False
        drX("Conditions") = DBNull.Value
        drX("ConditionsToolTip") = DBNull.Value
        dt.Rows.Add(drX)
      End If
    Next

    ' Leaves every row, including the new ones, Unchanged, so only later edits show up as changes.
    dt.AcceptChanges()

    Return dt
  End Function


#End Region

#Region "GetDataTablePrinter"
  Public Shared Function GetDataTablePrinter() As DataTable
    Dim dt As New DataTable("Item")
    With dt
      .Columns.Add("Printer", GetType(String))
      ' Installed printer names are unique, so the name serves as the key.
      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With
    Dim lst As List(Of String) = GetPrinters()
    For Each strPrinter As String In lst
      Dim drX As DataRow = dt.NewRow
      drX(0) = strPrinter
      dt.Rows.Add(drX)
    Next
    Return dt
  End Function
#End Region

#Region "GetPrinters"
  ''' <summary>
  ''' Liste der Installierten Printers
  ''' </summary>
  Private Shared Function GetPrinters() As List(Of String)
    Dim lst As New List(Of String)
    For Each strPrinter As String In Drawing.Printing.PrinterSettings.InstalledPrinters
      lst.Add(strPrinter)
    Next
    Return lst
  End Function
#End Region

  Public Shared Function GetDataTableOALType() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("OALType", GetType(Integer))
      .Columns.Add("OALTypeDesc", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    ' The key is the enum's integer value and the text is its name as written. Two enum names
    ' sharing one value would collide on the key.
    For Each enmM As clsAllUserSettings.enumOALType In [Enum].GetValues(GetType(clsAllUserSettings.enumOALType))
      Dim drX As DataRow = dt.NewRow
      drX(0) = enmM
      drX(1) = enmM.ToString
      dt.Rows.Add(drX)
    Next

    Return dt
  End Function


#Region "GetDataTableAddressMode"
  Public Shared Function GetDataTableAddressMode() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("AddressMode", GetType(Integer))
      .Columns.Add("AddressModeDesc", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    For Each enmM As clsAllUserSettings.enumAddressMode In [Enum].GetValues(GetType(clsAllUserSettings.enumAddressMode))
      Dim drX As DataRow = dt.NewRow
      drX(0) = enmM
      drX(1) = enmM.ToString
      dt.Rows.Add(drX)
    Next

    Return dt
  End Function
#End Region

#Region "GetDataTableExcelMode"
  Public Shared Function GetDataTableExcelMode() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("ExcelMode", GetType(Integer))
      .Columns.Add("ExcelModeDesc", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    For Each enmM As clsAllUserSettings.enumExcelMode In [Enum].GetValues(GetType(clsAllUserSettings.enumExcelMode))
      Dim drX As DataRow = dt.NewRow
      drX(0) = enmM
      drX(1) = enmM.ToString
      dt.Rows.Add(drX)
    Next

    Return dt
  End Function
#End Region

#Region "GetDataTableAddressList"
  Public Shared Function GetDataTableSchemaAddressList() As DataTable
    Dim dt As New DataTable("Item")

    With dt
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
      ' Extra
      .Columns.Add("PR_OFFICE_LOCATION_A", GetType(String))
      .Columns.Add("PR_EMS_AB_DESCRIPTION", GetType(String))
      .Columns.Add("PR_PRIMARY_FAX_NUMBER", GetType(String))

      ' EntryID is the key, so the table holds one row per address book entry.
      .PrimaryKey = New DataColumn() {.Columns("EntryID")}
    End With

    Return dt
  End Function

#End Region

  ''' <summary>
  ''' Mail mit Smtp verschicken.
  ''' </summary>
  ''' <returns>Liefert ein Boolean zurück.
  ''' <para>True = Mail wurde verschickt, False = Mail wurde nicht verschickt.</para></returns>
  Public Shared Function SmtpSendMail(strFrom As String, strTo As String, lstCc As List(Of String), strSubject As String, strBody As String) As Boolean
    Try
      If Not (((MelneNor.Common.Is64BitApp) And (Not IsOutlookX64)) OrElse
        ((Not MelneNor.Common.Is64BitApp) And IsOutlookX64)) Then

        ' A parameterless SmtpClient takes host, port and credentials from the
        ' system.net/mailSettings section of the application configuration.
        Using smtpClient As New SmtpClient(), message As New MailMessage()

          message.From = New MailAddress(strFrom)
          message.To.Add(strTo)
          For Each strCc As String In lstCc
            message.CC.Add(strCc)
          Next
          message.Subject = strSubject

          ' Plain text is the default. Example: a body containing "<HTML><body>" anywhere is sent as
          ' HTML.
          If strBody.IndexOf("<html", StringComparison.CurrentCultureIgnoreCase) = -1 Then
            message.IsBodyHtml = False
            message.Body = strBody
          Else
            message.IsBodyHtml = True
            message.Body = strBody
          End If
          smtpClient.Send(message)
        End Using
      End If
      Return True

    Catch ex As Exception
      ' Errors are shown in a system-modal box and reported as False, so no exception leaves this
      ' method.
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
      Return False

    End Try

  End Function


  ''' <summary>
  ''' Searches the address list (GAL, without one the PAB) by name, or by primary SMTP address when the filter holds
  ''' an "@"; bolFirst keeps the first hit only. When this process and Outlook differ in bitness, the search runs in
  ''' RedemptionX86.exe / RedemptionX64.exe through RedemptionCmd.xml and RedemptionRes.xml in TmpDir.
  ''' Returns Nothing after an error.
  ''' </summary>
  Public Shared Function GetDataTableAddressListFind(strFilter As String, OALType As clsAllUserSettings.enumOALType, Optional bolFirst As Boolean = False) As DataTable
    Try
      Dim dtReturn As DataTable = GetDataTableSchemaAddressList()
      If MelneNor.Common.Is64BitApp() <> IsOutlookX64 Then
        Dim strPathCmd As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionCmd.xml")
        If System.IO.File.Exists(strPathCmd) Then System.IO.File.Delete(strPathCmd)
        Dim strPathRes As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionRes.xml")
        If System.IO.File.Exists(strPathRes) Then System.IO.File.Delete(strPathRes)

        Dim dtRedemption As DataTable = GetDataTableSchemaRedemption()
        dtRedemption.Rows.Add({"GetDataTableAddressListFind", strFilter, OALType, CInt(bolFirst), DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, DBNull.Value})
        dtRedemption.AcceptChanges()
        dtRedemption.WriteXml(strPathCmd)

        Dim ps As Process = Process.Start(System.IO.Path.Combine(EvteVik.EvteVik.AppDir, If(IsOutlookX64, "RedemptionX64.exe", "RedemptionX86.exe")))
        ps.WaitForExit()
        System.Threading.Thread.Sleep(100)

        dtRedemption.Rows.Clear()
        dtRedemption.ReadXml(strPathCmd)
        dtRedemption.AcceptChanges()
        If dtRedemption.Rows.Count = 1 Then
          If Not CBool(dtRedemption.Rows(0)("Return")) Then Throw New Exception(CStr(dtRedemption.Rows(0)("Error")))
          dtReturn.ReadXml(strPathRes)
          dtReturn.AcceptChanges()
        End If
      ElseIf strFilter.Length > 0 Then
        RedemptionLoader.DllLocation64Bit = System.IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption64.dll")
        RedemptionLoader.DllLocation32Bit = System.IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption.dll")
        Dim rdoSession As Global.Redemption.RDOSession = RedemptionLoader.new_RDOSession()
        rdoSession.Logon()
        Try
          Dim rdoList As Global.Redemption.RDOAddressList = If(OALType = clsAllUserSettings.enumOALType.GAL, rdoSession.AddressBook.GAL, Nothing)
          If rdoList Is Nothing Then rdoList = rdoSession.AddressBook.PAB

          Dim rdoEntries As Object
          If strFilter.IndexOf("@") > -1 Then
            Dim rdoSearch As Global.Redemption.RDOAddressListSearch = rdoList.Search()
            rdoSearch.Fields(Global.Redemption.MAPITags.PR_PrimarySMTPAddress) = strFilter
            rdoEntries = rdoSearch.GetResults
          Else
            rdoEntries = rdoList.ResolveNameEx(strFilter)
          End If
          For Each rdoAddress As Global.Redemption.RDOAddressEntry In rdoEntries
            Dim dr As DataRow = dtReturn.NewRow
            For Each col In {"Address", "Alias", "AssistantName", "BusinessTelephoneNumber", "City", "Comments", "CompanyName", "Department", "DisplayType", "EntryID", "FirstName", "JobTitle", "LastName", "MobileTelephoneNumber", "Name", "NTAccountName", "NTAccountSid", "PostalCode", "SMTPAddress", "StateOrProvince", "StreetAddress", "Type"}
              dr(col) = CallByName(rdoAddress, col, CallType.Get)
            Next
            dr("OfficeLocation") = rdoAddress.OfficeLocation
            dr("PR_OFFICE_LOCATION_A") = RdoAddressEntityFieldValue(rdoAddress.Fields(Global.Redemption.MAPITags.PR_OFFICE_LOCATION_A))
            dr("PR_EMS_AB_DESCRIPTION") = RdoAddressEntityFieldValue(rdoAddress.Fields(Global.Redemption.MAPITags.PR_EMS_AB_DESCRIPTION))
            dr("PR_PRIMARY_FAX_NUMBER") = RdoAddressEntityFieldValue(rdoAddress.Fields(Global.Redemption.MAPITags.PR_PRIMARY_FAX_NUMBER))
            dtReturn.Rows.Add(dr)
            If bolFirst Then Exit For
          Next
        Finally
          rdoSession.Logoff()
        End Try
      End If
      Return dtReturn
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Mail mit Redemption Libary verschicken.
  ''' <para>Je nach Version werden bei 64Bit und 32 Bit die Exe Programme RedemptionX86.exe bzw. RedemptionX64.exe aufgerufen.
  ''' Diese Exe benötigt als Übergabe einen temporären Pfad, worin die XML Datei stehen muss.
  ''' </para>
  ''' </summary>
  ''' <returns>Liefert ein Boolean zurück.
  ''' <para>True = Mail wurde verschickt, False = Mail wurde nicht verschickt.</para></returns>
  Public Shared Function RdoSendMail(strFrom As String, strTo As String, strCc As String, strSubject As String, strBody As String) As Boolean
    Try
      ' A process cannot load a DLL of the other bitness. When this process and Outlook differ,
      ' the mail is therefore handed to a helper exe of Outlook's bitness in AppDir, with the
      ' command exchanged through XML files in TmpDir.
      If MelneNor.Common.Is64BitApp() And (Not IsOutlookX64) Then
        ' ================================================================================================================
        ' RedemptionX86.exe aufrufen
        Dim _strXmlFileCmd As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionCmd.xml")
        ' Removes files left over from an earlier call, so the helper and the read-back below do
        ' not see old content.
        If System.IO.File.Exists(_strXmlFileCmd) Then System.IO.File.Delete(_strXmlFileCmd)

        Dim _strXmlFileRes As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionRes.xml")
        If System.IO.File.Exists(_strXmlFileRes) Then System.IO.File.Delete(_strXmlFileRes)

        Dim _dt As DataTable = GetDataTableSchemaRedemption()
        ' The eleven values are positional and must follow the column order of
        ' GetDataTableSchemaRedemption: Command, Filter, OALType, First, From, To, Cc, Subject,
        ' Body, Return, Error. A change to that schema has to be mirrored in both branches.
        _dt.Rows.Add(New Object() {"RdoSendMail", DBNull.Value, DBNull.Value, DBNull.Value, strFrom, strTo, strCc, strSubject, strBody, 0, DBNull.Value})
        _dt.AcceptChanges()
        _dt.WriteXml(_strXmlFileCmd)

        ' Redemption.exe mit 32Bit aufrufen
        ' -----------------------------------------------------------------------------------
        Dim proc As Process = Process.Start(System.IO.Path.Combine(EvteVik.EvteVik.AppDir, "RedemptionX86.exe"))
        ' Blocks the calling thread until the helper has exited; there is no timeout.
        proc.WaitForExit()
        System.Threading.Thread.Sleep(100)

        _dt.Rows.Clear()
        _dt.ReadXml(_strXmlFileCmd)
        _dt.AcceptChanges()
        If _dt.Rows.Count = 1 Then
          ' Return is an Integer column, and 0 converts to False. In that case the Error text
          ' becomes the exception message, which the Catch below shows.
          If Not CType(_dt.Rows(0)("Return"), Boolean) Then
            Throw New Exception(CType(_dt.Rows(0)("Error"), String))
          End If
        End If

      ElseIf ((Not MelneNor.Common.Is64BitApp()) And IsOutlookX64) Then
        ' ================================================================================================================
        ' RedemptionX64.exe aufrufen
        Dim _strXmlFileCmd As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionCmd.xml")
        If System.IO.File.Exists(_strXmlFileCmd) Then System.IO.File.Delete(_strXmlFileCmd)

        Dim _strXmlFileRes As String = System.IO.Path.Combine(EvteVik.EvteVik.TmpDir, "RedemptionRes.xml")
        If System.IO.File.Exists(_strXmlFileRes) Then System.IO.File.Delete(_strXmlFileRes)

        Dim _dt As DataTable = GetDataTableSchemaRedemption()
        _dt.Rows.Add(New Object() {"RdoSendMail", DBNull.Value, DBNull.Value, DBNull.Value, strFrom, strTo, strCc, strSubject, strBody, 0, DBNull.Value})
        _dt.AcceptChanges()
        _dt.WriteXml(_strXmlFileCmd)

        ' Redemption.exe mit 64Bit aufrufen
        ' --------------------------------------------------------------------------------------------------
        Dim proc As Process = Process.Start(System.IO.Path.Combine(EvteVik.EvteVik.AppDir, "RedemptionX64.exe"))
        proc.WaitForExit()
        System.Threading.Thread.Sleep(100)

        _dt.Rows.Clear()
        _dt.ReadXml(_strXmlFileCmd)
        _dt.AcceptChanges()
        If _dt.Rows.Count = 1 Then
          If Not CType(_dt.Rows(0)("Return"), Boolean) Then
            Throw New Exception(CType(_dt.Rows(0)("Error"), String))
          End If
        End If

      Else
        ' ================================================================================================================
        ' Redemption.dll aufrufen
        ' ================================================================================================================
        RedemptionLoader.DllLocation64Bit = System.IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption64.dll")
        RedemptionLoader.DllLocation32Bit = System.IO.Path.Combine(EvteVik.EvteVik.AppDir, "redemption.dll")

        Dim mySession As Global.Redemption.RDOSession = RedemptionLoader.new_RDOSession()
        mySession.Logon()
        Try

          ' The mail is created in the default Outbox of the logged-on profile and is saved before
          ' it is sent.
          Dim myMail As Global.Redemption.RDOMail = mySession.GetDefaultFolder(Global.Redemption.rdoDefaultFolders.olFolderOutbox).Items.Add

          myMail.SenderEmailAddress = strFrom
          myMail.Recipients.Add(strTo)
          ' An empty strCc leaves CC untouched. A non-empty one is passed on as one string.
          If (strCc.Length > 0) Then
            myMail.CC = strCc
          End If
          myMail.Subject = strSubject
          ' Any "<html" in the body, case ignored, selects HTML. SmtpSendMail uses the same rule.
          If strBody.IndexOf("<html", StringComparison.CurrentCultureIgnoreCase) = -1 Then
            myMail.Body = strBody
          Else
            myMail.HTMLBody = strBody
          End If
          myMail.Save()
          myMail.Send()

        Finally
          mySession.Logoff()
        End Try
      End If

      Return True

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Turns a Redemption field value into something a DataTable cell can hold. Nothing gives DBNull.
  ''' A byte array gives one character per byte through Chr. Any other array gives its elements
  ''' joined by new lines. Anything else gives ToString. Example: {"x", "y"} gives "x", new line,
  ''' "y". An empty array fails at its first element and gives DBNull.
  ''' </summary>
  Public Shared Function RdoAddressEntityFieldValue(objVal As Object) As Object
    If IsNothing(objVal) Then
      Return DBNull.Value
    End If

    If IsArray(objVal) Then
      ' byte array to string
      Try
        Dim objX As Object = objVal
        Dim strX As String = ""
        If TypeOf objX(LBound(objX)) Is Byte Then
          For i As Integer = LBound(objX) To UBound(objX)
            If strX.Length = 0 Then
              strX = Chr(objX(i))
            Else
              strX = strX + Chr(objX(i))
            End If
          Next
        Else
          For i As Integer = LBound(objX) To UBound(objX)
            If strX.Length = 0 Then
              strX = objX(i).ToString
            Else
              strX = strX + vbNewLine + objX(i).ToString
            End If
          Next
        End If

        Return strX
      Catch ex As Exception
        Return DBNull.Value
      End Try

    Else
      Return objVal.ToString
    End If
  End Function

#Region "GetDataTableAddressList"
  Public Shared Function GetDataTableSchemaEdit() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("CompanyName", GetType(String))
      .Columns.Add("Department", GetType(String))
      .Columns.Add("Office", GetType(String))
      .Columns.Add("Accounts", GetType(String))
      .Columns.Add("Name", GetType(String))
      .Columns.Add("StreetAddress", GetType(String))
      .Columns.Add("PostalCode", GetType(String))
      .Columns.Add("City", GetType(String))
      .Columns.Add("TelephoneNumber", GetType(String))
      .Columns.Add("Date", GetType(Date))
    End With

    Return dt
  End Function

#End Region

#Region "GetDataTableSchemaEdt"
  Public Shared Function GetDataTableSchemaEdt() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("Id", GetType(String))
      .Columns.Add("Internal", GetType(String))
      .Columns.Add("External", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Return dt
  End Function
#End Region

#Region "GetDataTableEdt"
  Public Shared Function GetDataTableEdt(ByVal path As String) As DataTable
    Dim dtEdt As DataTable = GetDataTableSchemaEdt()
    If System.IO.File.Exists(path) Then
      dtEdt.ReadXml(path)
    End If

    Dim dtSrc As DataTable = GetDataTableSchemaEdit()

    ' Add missing
    For Each col As DataColumn In dtSrc.Columns
      ' Rows already in the file are kept as they are. Only missing keys are added, with a default
      ' placeholder for Internal and, where one exists, for External.
      If Not dtEdt.Rows.Contains(col.ColumnName) Then
        Dim drX As DataRow = dtEdt.NewRow
        drX(0) = col.ColumnName
        If col.ColumnName.ToLower = "CompanyName".ToLower Then
          drX(1) = "[CompanyName]"
          drX(2) = "[FIRMA1] [FIRMA2]"

        ElseIf col.ColumnName.ToLower = "Department".ToLower Then
          drX(1) = "[Department]"

        ElseIf col.ColumnName.ToLower = "Office".ToLower Then
          drX(1) = "[PR_OFFICE_LOCATION_A]"

        ElseIf col.ColumnName.ToLower = "Accounts".ToLower Then
          drX(1) = "[PR_EMS_AB_DESCRIPTION]"

        ElseIf col.ColumnName.ToLower = "Name".ToLower Then
          drX(1) = "[Name]"

        ElseIf col.ColumnName.ToLower = "StreetAddress".ToLower Then
          drX(1) = "[StreetAddress]"
          drX(2) = "[STRASSE]"

        ElseIf col.ColumnName.ToLower = "PostalCode".ToLower Then
          drX(1) = "[PostalCode]"
          drX(2) = "[PLZ]"

        ElseIf col.ColumnName.ToLower = "City".ToLower Then
          drX(1) = "[City]"
          drX(2) = "[ORT]"

        ElseIf col.ColumnName.ToLower = "TelephoneNumber".ToLower Then
          drX(1) = "[BusinessTelephoneNumber]"
          drX(2) = "[TELEFON_1]"

        End If
        dtEdt.Rows.Add(drX)
      End If
    Next

    dtEdt.AcceptChanges()

    Return dtEdt
  End Function
#End Region

#Region "GetDataTableSchemaCol"
  Public Shared Function GetDataTableSchemaCol() As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("Id", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Return dt
  End Function
#End Region

#Region "GetDataTableSchemaCnn"
  Public Shared Function GetDataTableSchemaCnn(ByVal cnnDataSource As String,
                                               ByVal cnnInitialCatalog As String,
                                               ByVal cnnUserId As String,
                                               ByVal cnnPassword As String) As DataTable

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    Dim strSQL As String = "select * from T_LIEFERER WHERE LIEFERER_KEY IS NULL"
    Dim objCmd As New SqlClient.SqlCommand(strSQL, objCnn)
    Dim dt As New DataTable
    dt.Load(objCmd.ExecuteReader)

    objCnn.Close()

    Return dt
  End Function

#End Region

  Public Shared Function GetDataTableCnn(ByVal cnnDataSource As String,
                                         ByVal cnnInitialCatalog As String,
                                         ByVal cnnUserId As String,
                                         ByVal cnnPassword As String,
                                         ByVal strColumn As String,
                                         ByVal strFilter As String) As DataTable

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    Dim strSQL As String = Nothing
    Dim objCmd As SqlClient.SqlCommand = Nothing
    ' If either argument is Nothing, the whole table is read.
    If IsNothing(strColumn) Or IsNothing(strFilter) Then
      strSQL = "select * from T_LIEFERER"
      objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
    Else
      strSQL = String.Format("select * from T_LIEFERER WHERE {0} LIKE @Filter", New SqlClient.SqlCommandBuilder().QuoteIdentifier(strColumn))
      objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
      ' Contains-match: the value is wrapped in %, and any % or _ inside strFilter keeps its LIKE
      ' meaning. Example: column NAME with filter "mill" becomes [NAME] LIKE '%mill%'.
      objCmd.Parameters.AddWithValue("@Filter", String.Format("%{0}%", strFilter))
    End If

    Dim dt As New DataTable
    dt.Load(objCmd.ExecuteReader)

    objCnn.Close()

    Return dt
  End Function

  Public Shared Function GetDataTableCaq(ByVal cnnDataSource As String,
                                         ByVal cnnInitialCatalog As String,
                                         ByVal cnnUserId As String,
                                         ByVal cnnPassword As String,
                                         ByVal strFilter As String,
                                         ByVal drX As DataRow) As DataTable

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    Dim strSQL As String = Nothing
    Dim objCmd As SqlClient.SqlCommand = Nothing
    ' Without drX: a Nothing strFilter lists the joined machine and data rows. Otherwise strFilter
    ' is a "|"-separated list of extra Data columns, each quoted. Example: "Material|Customer"
    ' adds ", D.[Material], D.[Customer]".
    If IsNothing(drX) Then
      If IsNothing(strFilter) Then
        strSQL = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine, D.Filename" &
                  " FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine"
      Else
        Dim cmdBuilder As New SqlClient.SqlCommandBuilder
        strSQL = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine, D.Filename, D." +
                 String.Join(", D.", Array.ConvertAll(strFilter.Split("|"c), Function(strCol As String) cmdBuilder.QuoteIdentifier(strCol))) &
                 " FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine"
      End If
      objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
    Else
      ' Sql Command
      Dim strFilters As String() = strFilter.Split("|")
      Dim sb As New Text.StringBuilder
      strSQL = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine, D.Filename" &
               " FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine"
      objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
      For Each strX As String In strFilters
        If drX.Table.Columns.Contains(strX) Then
          objCmd.Parameters.AddWithValue(strX, drX.Item(strX))
          If sb.Length = 0 Then
            sb.AppendFormat(" WHERE D.{0} = @{0}", strX)
          Else
            sb.AppendFormat(" AND D.{0} = @{0}", strX)
          End If
        End If
      Next
      objCmd.CommandText = strSQL + sb.ToString
    End If

    Dim dt As New DataTable
    dt.Load(objCmd.ExecuteReader)

    objCnn.Close()

    Return dt
  End Function

  ''' <summary>
  ''' Returns the next free number. It takes the larger of the highest all-digit Filename and the
  ''' highest all-digit ProgramNumber, adds one, and pads it with zeros on the left to totalWidth
  ''' when totalWidth &gt; 0. Example: highest "00123" with width 6 gives "000124"; with width 0 it
  ''' gives "124".
  ''' </summary>
  Public Shared Function GetDataTableCaqPk(ByVal cnnDataSource As String,
                                           ByVal cnnInitialCatalog As String,
                                           ByVal cnnUserId As String,
                                           ByVal cnnPassword As String,
                                           ByVal totalWidth As Integer) As String

    Dim strPk As String = ""

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    ' PATINDEX('%[^0-9]%', x) = 0 holds only when x contains no character other than a digit. A
    ' name such as "A100" therefore never counts.
    Const strSQL As String = "SELECT MAX(U.V) FROM (" &
                              "SELECT MAX(CASE WHEN PATINDEX('%[^0-9]%', Filename) = 0 AND LEN(Filename) > 0 THEN CAST(Filename AS DECIMAL(38, 0)) END) as V" &
                              " FROM DATA WHERE PATINDEX('%[^0-9]%', Filename) = 0" &
                              " UNION" &
                              " SELECT MAX(CASE WHEN PATINDEX('%[^0-9]%', ProgramNumber) = 0 AND LEN(ProgramNumber) > 0 THEN CAST(ProgramNumber AS DECIMAL(38, 0)) END) as V" &
                              " FROM DATA WHERE PATINDEX('%[^0-9]%', ProgramNumber) = 0" &
                              ") as U"
    Dim objCmd As New SqlClient.SqlCommand(strSQL, objCnn)
    ' With no all-digit value in either column, MAX yields NULL. It arrives as DBNull, its
    ' ToString is "", and that maps to "0" below, so an empty table gives "1".
    strPk = objCmd.ExecuteScalar.ToString
    objCnn.Close()

    If strPk.Length = 0 Then
      strPk = "0"
    End If

    ' Mögliche .net Settings für die Nächste Num
    Dim bigX As Numerics.BigInteger = Numerics.BigInteger.Parse(strPk)
    Dim bigAdd As Numerics.BigInteger = 1
    Dim bigY As Numerics.BigInteger = Numerics.BigInteger.Add(bigX, bigAdd)

    ' PadLeft only pads and never shortens. Example: 1000 with width 3 stays "1000".
    If totalWidth > 0 Then
      strPk = bigY.ToString.PadLeft(totalWidth, "0"c)
    Else
      strPk = bigY.ToString
    End If

    Return strPk
  End Function

  Public Shared Function GetDataTableCaqRowAdd(ByVal cnnDataSource As String,
                                                ByVal cnnInitialCatalog As String,
                                                ByVal cnnUserId As String,
                                                ByVal cnnPassword As String,
                                                ByVal strPk As String,
                                                ByVal drX As DataRow) As Boolean
    ' Inserts one job into DATA, ELECTRODE, EXTRA and NEST inside one transaction, so either all
    ' four rows are written or none. drX must hold non-empty Filename, ProgramNumber and Machine
    ' values, and ELECTRODE, EXTRA and NEST must each have a Filename column. A parameter exists
    ' only for a column that drX fills, and the parameter lookups by name further down throw
    ' before the transaction starts if one is missing.
    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    Dim strSQL As String = Nothing
    Dim objCmd As SqlClient.SqlCommand = Nothing
    strSQL = "SELECT MACHINE FROM MACHINE"
    objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
    ' ExecuteScalar takes the machine from the first row that MACHINE returns. That value goes
    ' into DATA regardless of the Machine value in drX.
    Dim strMachine As String = objCmd.ExecuteScalar.ToString

    ' SqlAdapter zum Update
    Dim ds As New DataSet("NCDATA")

    Dim _DATA As DataTable = ds.Tables.Add("DATA")
    ' Only the column list of the loaded table is used below, never its rows.
    strSQL = "SELECT * FROM " + _DATA.TableName + " WHERE FILENAME IS NULL"
    objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
    _DATA.Load(objCmd.ExecuteReader)
    _DATA = Nothing

    Dim _ELECTRODE As DataTable = ds.Tables.Add("ELECTRODE")
    strSQL = "SELECT * FROM " + _ELECTRODE.TableName + " WHERE FILENAME IS NULL"
    objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
    _ELECTRODE.Load(objCmd.ExecuteReader)
    _ELECTRODE = Nothing

    Dim _EXTRA As DataTable = ds.Tables.Add("EXTRA")
    strSQL = "SELECT * FROM " + _EXTRA.TableName + " WHERE FILENAME IS NULL"
    objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
    _EXTRA.Load(objCmd.ExecuteReader)
    _EXTRA = Nothing

    Dim _NEST As DataTable = ds.Tables.Add("NEST")
    strSQL = "SELECT * FROM " + _NEST.TableName + " WHERE FILENAME IS NULL"
    objCmd = New SqlClient.SqlCommand(strSQL, objCnn)
    _NEST.Load(objCmd.ExecuteReader)
    _NEST = Nothing

    ' ---------------------------------------------------------------------------------------
    ' Insert Into _Data from dr
    Dim lstColumnsData As New List(Of String)
    Dim lstColumnsValuesData As New List(Of String)
    Dim objCmdData As New SqlClient.SqlCommand
    With objCmdData
      ' A column goes into the INSERT only if drX has a column of the same name with a non-null,
      ' non-empty value. All other columns are left out and get whatever the database puts there.
      ' The same rule applies to the three tables below.
      For Each _Col As DataColumn In ds.Tables("DATA").Columns
        If drX.Table.Columns.Contains(_Col.ColumnName) AndAlso
          Not IsDBNull(drX(_Col.ColumnName)) AndAlso
          (drX(_Col.ColumnName).ToString.Length > 0) Then

          Dim _param As New SqlClient.SqlParameter(_Col.ColumnName, GetSqlDbType(_Col.DataType))
          _param.Value = drX(_Col.ColumnName)
          .Parameters.Add(_param)
          lstColumnsData.Add(_param.ParameterName)
          lstColumnsValuesData.Add("@" + _param.ParameterName)
        End If
      Next
      ' The columns follow DATA's own column order. Example: if only Filename, ProgramNumber and
      ' Machine qualify, this becomes "INSERT INTO DATA (Filename, ProgramNumber, Machine)
      ' VALUES(@Filename, @ProgramNumber, @Machine)".
      .CommandText = "INSERT INTO DATA (" & String.Join(", ", lstColumnsData.ToArray) & ") VALUES(" & String.Join(", ", lstColumnsValuesData.ToArray) & ")"
    End With
    ' End: Insert Into _Data from dr
    ' ---------------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------------
    ' Insert Into _Electrode from dr
    Dim lstColumnsElectrode As New List(Of String)
    Dim lstColumnsValuesElectrode As New List(Of String)
    Dim objCmdElectrode As New SqlClient.SqlCommand
    With objCmdElectrode
      For Each _Col As DataColumn In ds.Tables("ELECTRODE").Columns
        If drX.Table.Columns.Contains(_Col.ColumnName) AndAlso
          Not IsDBNull(drX(_Col.ColumnName)) AndAlso
          (drX(_Col.ColumnName).ToString.Length > 0) Then

          Dim _param As New SqlClient.SqlParameter(_Col.ColumnName, GetSqlDbType(_Col.DataType))
          _param.Value = drX(_Col.ColumnName)
          .Parameters.Add(_param)
          lstColumnsElectrode.Add(_param.ParameterName)
          lstColumnsValuesElectrode.Add("@" + _param.ParameterName)
        End If
      Next
      .CommandText = "INSERT INTO ELECTRODE (" & String.Join(", ", lstColumnsElectrode.ToArray) & ") VALUES(" & String.Join(", ", lstColumnsValuesElectrode.ToArray) & ")"
    End With
    ' End: Insert Into _Electrode from dr
    ' ---------------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------------
    ' Insert Into _Extra from dr
    Dim lstColumnsExtra As New List(Of String)
    Dim lstColumnsValuesExtra As New List(Of String)
    Dim objCmdExtra As New SqlClient.SqlCommand
    With objCmdExtra
      For Each _Col As DataColumn In ds.Tables("EXTRA").Columns
        If drX.Table.Columns.Contains(_Col.ColumnName) AndAlso
          Not IsDBNull(drX(_Col.ColumnName)) AndAlso
          (drX(_Col.ColumnName).ToString.Length > 0) Then

          Dim _param As New SqlClient.SqlParameter(_Col.ColumnName, GetSqlDbType(_Col.DataType))
          _param.Value = drX(_Col.ColumnName)
          .Parameters.Add(_param)
          lstColumnsExtra.Add(_param.ParameterName)
          lstColumnsValuesExtra.Add("@" + _param.ParameterName)
        End If
      Next
      .CommandText = "INSERT INTO EXTRA (" & String.Join(", ", lstColumnsExtra.ToArray) & ") VALUES(" & String.Join(", ", lstColumnsValuesExtra.ToArray) & ")"
    End With
    ' End: Insert Into _Extra from dr
    ' ---------------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------------
    ' Insert Into _Nest from dr
    Dim lstColumnsNest As New List(Of String)
    Dim lstColumnsValuesNest As New List(Of String)
    Dim objCmdNest As New SqlClient.SqlCommand
    With objCmdNest
      For Each _Col As DataColumn In ds.Tables("NEST").Columns
        If drX.Table.Columns.Contains(_Col.ColumnName) AndAlso
          Not IsDBNull(drX(_Col.ColumnName)) AndAlso
          (drX(_Col.ColumnName).ToString.Length > 0) Then

          Dim _param As New SqlClient.SqlParameter(_Col.ColumnName, GetSqlDbType(_Col.DataType))
          _param.Value = drX(_Col.ColumnName)
          .Parameters.Add(_param)
          lstColumnsNest.Add(_param.ParameterName)
          lstColumnsValuesNest.Add("@" + _param.ParameterName)
        End If
      Next
      .CommandText = "INSERT INTO NEST (" & String.Join(", ", lstColumnsNest.ToArray) & ") VALUES(" & String.Join(", ", lstColumnsValuesNest.ToArray) & ")"
    End With
    ' End: Insert Into _Nest from dr
    ' ---------------------------------------------------------------------------------------

    objCmdData.Parameters("Filename").Value = strPk
    objCmdData.Parameters("ProgramNumber").Value = strPk
    objCmdData.Parameters("Machine").Value = strMachine

    ' ELECTRODE, EXTRA and NEST get the same strPk as Filename that DATA got, which ties the four
    ' rows to one job. Whatever drX held for Filename, ProgramNumber and Machine is replaced.
    objCmdElectrode.Parameters("Filename").Value = strPk

    objCmdExtra.Parameters("Filename").Value = strPk

    objCmdNest.Parameters("Filename").Value = strPk

    Dim objTran As SqlClient.SqlTransaction = objCnn.BeginTransaction(IsolationLevel.ReadCommitted)

    objCmdData.Connection = objCnn
    objCmdData.Transaction = objTran
    objCmdElectrode.Connection = objCnn
    objCmdElectrode.Transaction = objTran
    objCmdExtra.Connection = objCnn
    objCmdExtra.Transaction = objTran
    objCmdNest.Connection = objCnn
    objCmdNest.Transaction = objTran
    Try
      objCmdData.ExecuteNonQuery()
      objCmdElectrode.ExecuteNonQuery()
      objCmdExtra.ExecuteNonQuery()
      objCmdNest.ExecuteNonQuery()
      objTran.Commit()

    Catch ex As Exception
      ' A failure in any of the four inserts also undoes the ones that already ran. The exception
      ' is then passed on to the caller.
      objTran.Rollback()
      Throw ex

    Finally
      objCnn.Close()
    End Try

    Return True
  End Function

  Public Shared Function GetDataTableDas(ByVal cnnDataSource As String,
                                         ByVal cnnInitialCatalog As String,
                                         ByVal cnnUserId As String,
                                         ByVal cnnPassword As String) As DataTable

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    Dim strSQL As String = Nothing
    Dim objCmd As SqlClient.SqlCommand = Nothing
    strSQL = "select * from T_SAPGARAGE"
    objCmd = New SqlClient.SqlCommand(strSQL, objCnn)

    Dim dt As New DataTable
    dt.Load(objCmd.ExecuteReader)

    objCnn.Close()

    Return dt
  End Function

#Region "GetDataTableSchemaGarage"
  Public Shared Function GetDataTableSchemaGarage() As DataTable
    Dim dt As New DataTable("T_SapGarage")

    With dt
      .Columns.Add("SapGarageKey", GetType(String))
      .Columns.Add("SapGarage", GetType(String))
      .Columns.Add("SapContact1", GetType(String))
      .Columns.Add("SapContact2", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Return dt
  End Function
#End Region

  Public Shared Function GetDataTableDas(ByVal xmlFile As String) As DataTable

    Dim dt As DataTable = GetDataTableSchemaGarage()
    If System.IO.File.Exists(xmlFile) Then
      ' Same pattern as GetDataTableUid: a missing file gives an empty table with the SapGarageKey
      ' key.
      dt.ReadXml(xmlFile)
    End If

    Return dt
  End Function

  Public Shared Function GetDataTableOrd(ByVal cnnDataSource As String,
                                         ByVal cnnInitialCatalog As String,
                                         ByVal cnnUserId As String,
                                         ByVal cnnPassword As String) As DataTable

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    Dim strSQL As String = Nothing
    Dim objCmd As SqlClient.SqlCommand = Nothing
    ' TOP 100 without ORDER BY leaves it to SQL Server which 100 rows come back.
    strSQL = "select TOP 100 * from NcData"
    objCmd = New SqlClient.SqlCommand(strSQL, objCnn)

    Dim dt As New DataTable
    dt.Load(objCmd.ExecuteReader)

    objCnn.Close()

    Return dt
  End Function

  ''' <summary>
  ''' Maps a .NET type to a SqlDbType through the DbType with the same name. Examples: Int32 gives
  ''' DbType.Int32 and then SqlDbType.Int; String gives DbType.String and then SqlDbType.NVarChar. A
  ''' type with no DbType of that name, such as Byte[], keeps the default type of a new
  ''' SqlParameter, because the failed conversion is swallowed.
  ''' </summary>
  Private Shared Function GetSqlDbType(ByVal dbType As Type) As SqlDbType
    ' Use the .NET Type's name to get the SqlDbType.
    ' This works for most SqlDbTypes.
    Dim myParam As New SqlClient.SqlParameter
    Dim tc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(myParam.DbType)
    If tc.CanConvertFrom(dbType) Then
      myParam.DbType = CType(tc.ConvertFrom(dbType.Name), DbType)
    Else
      Try
        myParam.DbType = CType(tc.ConvertFrom(dbType.Name), DbType)
      Catch ex As Exception
      End Try
    End If

    Return myParam.SqlDbType
  End Function

#Region "DirSubCreate"
  ''' <summary>
  ''' Erstellt das Root-Verzeichnis und die Sub-Verzeichnisse
  ''' </summary>
  ''' <param name="root"></param>
  ''' <param name="subDirs"></param>
  ''' <remarks></remarks>
  Public Shared Sub DirSubCreate(ByVal root As String, ByVal subDirs As String)
    If root.Length = 0 Then Exit Sub

    If Not System.IO.Directory.Exists(root) Then System.IO.Directory.CreateDirectory(root)
    If subDirs.Length = 0 Then Exit Sub

    ' Example: root "Out" with "Pdf;;Xls" creates Out, Out\Pdf and Out\Xls. Empty entries are
    ' skipped and existing directories are left as they are. An empty root does nothing; empty
    ' subDirs creates only the root.
    Dim lstSub As String() = subDirs.Split(";")
    For Each dirX As String In lstSub
      If dirX.Length > 0 Then
        Dim tmpDir As String = System.IO.Path.Combine(root, dirX)
        If Not System.IO.Directory.Exists(tmpDir) Then System.IO.Directory.CreateDirectory(tmpDir)
      End If
    Next
  End Sub
#End Region

#Region "FindPrinterWithPort"
  Public Shared Function FindPrinterWithPort(ByVal printerName As String) As String
    ' Finds a printer name and returns the most
    ' likely candidate from Win32_Printer.DeviceId.

    ' Make a query string from the printer name passed.
    Dim strDeviceId As String = If(printerName, "").Replace("\", "\\").Replace("""", "\""")
    Dim qstring As New System.Text.StringBuilder
    qstring.Append("SELECT * FROM Win32_Printer ")
    qstring.Append("WHERE DeviceID = """ & strDeviceId & """")

    ' Find the best match printer name.
    Dim query As New Management.ObjectQuery(qstring.ToString)
    Using searcher As New Management.ManagementObjectSearcher(query), queryCollection As Management.ManagementObjectCollection = searcher.Get
      ' The first matching printer returns "printerName On port", and no match returns "". Only the
      ' English "On" form is built here.
      For Each queryObj As Management.ManagementObject In queryCollection
        Return CType(printerName + " On " + queryObj.Item("PortName"), String)
      Next
    End Using
    Return String.Empty
  End Function
#End Region

  ''' <summary>
  ''' Method to set the out Excel object's ActivePrinter
  ''' to any available port for the given printer name
  ''' </summary>
  ''' <param name="printerName">
  ''' Name of the printer as it appears in OS printer settings
  ''' </param>
  ''' <param name="objExcelApp">
  ''' Excel Application object instantiated with late binding, 
  ''' passed by reference
  ''' </param>
  ''' <returns>
  ''' A boolean True/False to denote success or failure.
  ''' </returns>
  ''' <remarks>
  ''' Takes a printer name and tests its viability by looping
  ''' through a range of common printer ports (most of which
  ''' would be valid for normal printers) and passing
  ''' each combination of "Name On Port" to a function
  ''' SetAndTestPrinter. This function actually attempts
  ''' to set ActivePrinter in Excel.
  ''' </remarks>
  Public Shared Function SetPrinterForExcel(printerName As String, ByRef objExcelApp As Object) As Boolean
    Dim printerPorts As String() = New String() {
      "Ne00:", "Ne01:", "Ne02:", "Ne03:", "Ne04:", _
      "Ne05:", "Ne06:", "Ne07:", "Ne08:", "Ne09:", _
      "Ne10:", "Ne11:", "Ne12:", "Ne13:", "Ne14:", _
      "Ne15:", "Ne16:", "LPT1:", "LPT2:", "File:", _
      "SMC100:"}
    ' The first combination Excel accepts wins. Ports are tried Ne00: to Ne16:, then LPT1:, LPT2:,
    ' File: and SMC100:, each with "On" before "Auf".
    For Each port In printerPorts
      'Try To find something that works in English
      If SetAndTestPrinter(printerName & " On " & port, objExcelApp) Then
        Return True
      End If
      'Try to find something that works in German
      If SetAndTestPrinter(printerName & " Auf " & port, objExcelApp) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Sets the ActivePrinter of an instantiated Excel instance, without
  ''' checking for what the ActivePrinter has been set to. Depends upon
  ''' the "Late Binding" model for the Excel object. Intended to be used 
  ''' only by the Function SetPrinterForExcel(string, ref object) 
  ''' and not by the user.
  ''' </summary>
  ''' <param name="printerWithPort">
  ''' The Printer name that will be sent to the ActivePrinter Property
  ''' of the Excel object
  ''' </param>
  ''' <param name="objExcelApp">
  ''' Excel Application object instantiated with late binding, 
  ''' passed by reference
  ''' </param>
  ''' <returns>Boolean - allows the calling function to bail out as soon as
  ''' the ActivePrinter has been set successfully.</returns>
  ''' <remarks>
  ''' When the PrinterName passed to SetPrinterForExcel Function has been combined 
  ''' with a specific port, The specific printername and port combination is sent 
  ''' to this function to be set as the ActivePrinter in an instantiated Excel 
  ''' instance. The empty TRY CATCH stops the app from throwing an exception if the
  ''' printer name and port combination do not exist. If success, return True, so that the 
  ''' SetPrinterForExcel function will stop cycling through the port array.
  ''' Return false (if the loop finishes) to the SetPrinterForExcel 
  ''' function to alert the user that the port could not be set.
  ''' </remarks>
  Private Shared Function SetAndTestPrinter(printerWithPort As String, ByRef objExcelApp As Object) As Boolean
    Try
      objExcelApp.ActivePrinter = printerWithPort
      Return True
    Catch
      'Prevents app from crashing if printer not available on port
    End Try
    Return False
  End Function


#Region "SetActivePrinter2"
  ''' <summary>
  ''' Sets the excel.ActivePrinter
  ''' </summary>
  ''' <param name="ActivePrinter"></param>
  ''' <param name="PrinterDisplayName"></param>
  ''' <returns></returns>
  ''' <remarks>Diese Funktion muss derzeit nicht eingesetzt werden. Die Methode SetPrinterForExcel funktioniert ohne diese Funktion.</remarks>

  Public Shared Function SetActivePrinter2(ByVal ActivePrinter As String, ByVal PrinterDisplayName As String) As String

    Dim PrinterPort As String = Nothing
    Dim varr As Object = Split(ActivePrinter, " ")
    Dim PortName As String = varr(UBound(varr) - 1)

    ' Drucker Namen suchen wenn Netzwerk über den Freigabe-Namen
    If PrinterDisplayName Like "* " & PortName & " *" Then
      varr = Split(PrinterDisplayName, " ")
      PrinterDisplayName = "\\" & varr(2) & "\" & varr(0)
    End If

    Dim strPrinterInfo As Object = GetObject("winmgmts:{impersonationLevel=impersonate}!\\.\root\default:StdRegProv")

    Try
      strPrinterInfo.GetStringValue(-2147483647, "Software\Microsoft\Windows NT\CurrentVersion\PrinterPorts\", PrinterDisplayName, PrinterPort)

    Catch ex As Exception
      MsgBox(ex.ToString)
      Return ActivePrinter

    End Try

    Dim ar() As String = Split(PrinterPort, ",")
    Dim PrinterEmpty As String = ar(1)

    SetActivePrinter2 = PrinterDisplayName + Space(1) + PortName + Space(1) + PrinterEmpty
  End Function
#End Region

#Region "HtmlFile"
  ''' <summary>
  ''' Speichert den HtmlText in eine ansi-Datei.
  ''' </summary>
  ''' <param name="path">Der Pfad der Datei, die überschrieben wird.</param>
  ''' <param name="value">Der HtmlText, die in der Datei gespeichert wird.</param>
  ''' <remarks></remarks>
  Public Shared Sub HtmlWrite(ByVal path As String, ByVal value As String)
    ' Windows-1252 matches the charset in HtmlText's meta tag, and HtmlRead uses the same
    ' encoding, so a written file reads back unchanged. False overwrites an existing file.
    Using outfile As New System.IO.StreamWriter(path, False, Text.Encoding.GetEncoding("Windows-1252"))
      outfile.Write(value)
    End Using
  End Sub

  ''' <summary>Liest die Datei ein und liefert die Zeichenkette zurück.</summary>
  ''' <param name="path">Der Pfad zur Ausgabedatei.</param>
  ''' <returns>Ergebnis als String.</returns>
  ''' <remarks></remarks>
  Public Shared Function HtmlRead(ByVal path As String) As String
    Dim result As String = ""
    Using reader As New System.IO.StreamReader(path, Text.Encoding.GetEncoding("Windows-1252"))
      result = reader.ReadToEnd
    End Using
    Return result
  End Function

#End Region


#Region "HtmlText"
  ''' <summary>
  ''' Liefert den html-Body als String zurück
  ''' </summary>
  ''' <returns>Liefert ein Standard HTML-Body Text zurück für die E-Mail. Die Parameter werden mit $(Key) eingefügt.
  ''' </returns>
  ''' <remarks></remarks>
  Public Shared Function HtmlText() As String
    Dim sb As New System.Text.StringBuilder
    ' $ för $(...) Placeholder damit er nicht als Formatstring ersetzt wird
    sb.AppendLine("<html>")
    sb.AppendLine("<head>")
    sb.AppendLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1252"">")
    ' The $(...) placeholders are filled later by HtmlTextReplace, which also HTML-encodes the
    ' values.
    sb.AppendLine("<title>$(dialog_CaqXFileName)</title>")
    sb.AppendLine("</head>")
    sb.AppendLine("<body>")
    sb.AppendLine("<p>")
    sb.AppendLine("<table>")
    sb.AppendLine("<tr><td><b>Material Nummer:</b></td><td>$(ncdata_DrawingNumber)</td></tr>")
    sb.AppendLine("<tr><td><b>Auftragsnummer:</b></td><td>$(ncdata_OrderNumber)</td></tr>")
    sb.AppendLine("<tr><td colspan=""2""><a href=""$(dialog_CaqXFullFile)"">$(dialog_CaqXFullFile)</a></td></tr>")
    sb.AppendLine("<tr><td colspan=""2""><a href=""$(dialog_CaqPFullFile)"">$(dialog_CaqPFullFile)</a></td></tr>")
    sb.AppendLine("</table>")
    sb.AppendLine("</p>")
    sb.AppendLine("</body>")
    sb.AppendLine("</html>")
    Return sb.ToString
  End Function

#End Region

#Region "StrReplace"
  ''' <summary>
  ''' The name is wrapped as $(name) and matched with case ignored. Example: TextReplace(s, "Order",
  ''' "4711") also replaces "$(ORDER)". Text without the placeholder comes back unchanged.
  ''' </summary>
  Public Shared Function TextReplace(ByVal strText As String, ByVal strFind As String, ByVal strReplace As String) As String
    strFind = "$(" + strFind + ")"
    If strText.IndexOf(strFind, StringComparison.CurrentCultureIgnoreCase) > -1 Then
      strText = Replace(strText, strFind, strReplace, , , CompareMethod.Text)
      Return strText
    End If

    Return strText
  End Function

  Public Shared Function HtmlTextReplace(ByVal strHtmlText As String, ByVal strFind As String, ByVal strReplace As String) As String
    strFind = "$(" + strFind + ")"
    If strHtmlText.IndexOf(strFind, StringComparison.CurrentCultureIgnoreCase) > -1 Then
      ' The value is encoded before line breaks become "<br />", so the inserted tags are not
      ' escaped. Example: "A & B", new line, "C" gives "A &amp; B<br />C".
      strReplace = System.Web.HttpUtility.HtmlEncode(strReplace)
      strReplace = strReplace.Replace(vbNewLine, "<br />")
      strHtmlText = Replace(strHtmlText, strFind, strReplace, , , CompareMethod.Text)
      Return strHtmlText
    End If

    Return strHtmlText
  End Function
#End Region

#Region "GetStrBetween"
  ''' <summary>
  ''' Sucht den Text zwischen den übergebenen Text für sStart und sStop - case insensitive
  ''' </summary>
  ''' <param name="sSearch"></param>
  ''' <param name="sStart"></param>
  ''' <param name="sStop"></param>
  ''' <returns></returns>
  ''' <remarks>Return Value</remarks>
  Public Shared Function GetStrBetween(ByVal sSearch As String,
                                       ByVal sStart As String,
                                       ByVal sStop As String) As String
    ' The stop marker is searched only after the start marker, and the text between them is
    ' trimmed. Example: ("Id: [ 42 ]", "[", "]") gives "42". "[]", a missing start or a missing
    ' stop gives "".
    Dim iIndexStart As Integer = sSearch.IndexOf(sStart, StringComparison.CurrentCultureIgnoreCase)
    If iIndexStart > -1 Then
      iIndexStart = iIndexStart + sStart.Length
      Dim iIndexStop As Integer = sSearch.IndexOf(sStop, iIndexStart, StringComparison.CurrentCultureIgnoreCase)
      If iIndexStop > iIndexStart Then
        Return sSearch.Substring(iIndexStart, iIndexStop - iIndexStart).Trim
      End If
    End If

    Return String.Empty
  End Function
#End Region

#Region "GetDataTableSmtpTpl"
  Public Shared Function GetDataTableSmtpTpl(ByVal tplDir As String) As DataTable
    Dim dt As New DataTable("Item")

    With dt
      .Columns.Add("Name", GetType(String))
      .Columns.Add("Path", GetType(String))

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Dim lst As New List(Of String)
    If System.IO.Directory.Exists(tplDir) Then
      lst.AddRange(System.IO.Directory.GetFiles(tplDir, "*.html"))
    End If
    For Each strFile As String In lst
      Dim drX As DataRow = dt.NewRow
      drX(0) = System.IO.Path.GetFileName(strFile)
      drX(1) = strFile
      dt.Rows.Add(drX)
    Next

    Return dt
  End Function
#End Region

  ''' <summary>
  ''' Writes strEmailVal into the NCDATA column whose name matches strEmailFld (case ignored), in
  ''' the row whose FILENAME is strPk. An empty strEmailFld returns True with no database access. A
  ''' name matching no NCDATA column ends without an update and still returns True. An empty value
  ''' stores NULL.
  ''' </summary>
  Public Shared Function GetDataTableQrdRowUpdate(ByVal cnnDataSource As String,
                                                  ByVal cnnInitialCatalog As String,
                                                  ByVal cnnUserId As String,
                                                  ByVal cnnPassword As String,
                                                  ByVal strPk As String,
                                                  ByVal strEmailFld As String,
                                                  ByVal strEmailVal As String) As Boolean

    If strEmailFld.Length = 0 Then Return True

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    ' SqlAdapter zum Update
    Dim strSQLSelect As String = Nothing
    Dim cmdSelect As SqlClient.SqlCommand = Nothing
    Dim ds As New DataSet("NCDATA")

    Dim _NCDATA As DataTable = ds.Tables.Add("NCDATA")
    ' Only the column list of NCDATA is used below, never its rows.
    strSQLSelect = "SELECT * FROM " + _NCDATA.TableName + " WHERE FILENAME IS NULL"
    cmdSelect = New SqlClient.SqlCommand(strSQLSelect, objCnn)
    _NCDATA.Load(cmdSelect.ExecuteReader)
    _NCDATA = Nothing

    ' ---------------------------------------------------------------------------------------
    ' Update
    Dim lstColumnsNcData As New List(Of String)
    Dim objCmdNcData As New SqlClient.SqlCommand
    With objCmdNcData
      For Each _Col As DataColumn In ds.Tables("NCDATA").Columns
        If _Col.ColumnName.ToLower = strEmailFld.ToLower Then
          Dim _param As New SqlClient.SqlParameter(_Col.ColumnName, GetSqlDbType(_Col.DataType))
          If strEmailVal.Length = 0 Then
            _param.Value = DBNull.Value
          Else
            _param.Value = strEmailVal
          End If
          .Parameters.Add(_param)
          lstColumnsNcData.Add(_param.ParameterName & " = @" & _param.ParameterName)
        End If
      Next
    End With
    If lstColumnsNcData.Count > 0 Then
      ' The parameter takes the column's own spelling. Example: strEmailFld "email" and column
      ' "EMail" give "UPDATE NCDATA SET EMail = @EMail WHERE FILENAME = @Filename".
      objCmdNcData.CommandText = "UPDATE NCDATA SET " & String.Join(", ", lstColumnsNcData.ToArray) & " WHERE FILENAME = @Filename"
      objCmdNcData.Parameters.AddWithValue("Filename", strPk)

      Dim objTran As SqlClient.SqlTransaction = objCnn.BeginTransaction(IsolationLevel.ReadCommitted)

      objCmdNcData.Connection = objCnn
      objCmdNcData.Transaction = objTran

      Try
        objCmdNcData.ExecuteNonQuery()
        objTran.Commit()

      Catch ex As Exception
        objTran.Rollback()
        Throw ex

      Finally
        objCnn.Close()
      End Try
    End If
    ' End: Update
    ' ---------------------------------------------------------------------------------------

    objCnn.Close()

    Return True
  End Function

#Region "GetDataTableOrdM"
  ''' <summary>
  ''' Liefert die Reihe mit der Zeichenkette für Filename zurück.
  ''' <para>Rückgabe: PepsDirectory, NcDirectory, DirectoryType, Machine</para>
  ''' </summary>
  ''' <param name="strFilename"></param>
  ''' <returns></returns>
  Public Shared Function GetDataTableOrdM(ByVal cnnDataSource As String,
                                          ByVal cnnInitialCatalog As String,
                                          ByVal cnnUserId As String,
                                          ByVal cnnPassword As String,
                                          ByVal strFilename As String) As DataTable

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    ' One row comes back for every Data row with this Filename; GetOrdFileEmail reads only the
    ' first.
    Dim strSQL As String = "SELECT M.PepsDirectory, M.NcDirectory, M.DirectoryType, M.Machine" &
                           " FROM Machine AS M INNER JOIN Data AS D ON M.Machine = D.Machine" &
                           " WHERE D.Filename = @Filename"
    Dim objCmd As New SqlClient.SqlCommand(strSQL, objCnn)
    objCmd.Parameters.AddWithValue("Filename", strFilename)

    Dim dt As New DataTable
    dt.Load(objCmd.ExecuteReader)

    objCnn.Close()

    Return dt
  End Function

#End Region

#Region "GetDataTableOrdPk"
  Public Shared Function GetDataTableOrdPk(ByVal cnnDataSource As String,
                                           ByVal cnnInitialCatalog As String,
                                           ByVal cnnUserId As String,
                                           ByVal cnnPassword As String,
                                           ByVal strFilterFld As String,
                                           ByVal strFilterVal As String) As DataTable
    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()

    ' The field name is quoted as an identifier and the value is passed as a parameter. All
    ' matching FileName values are returned.
    Dim strSQL As String = String.Format("SELECT FileName FROM DATA WHERE {0}=@FilterVal", New SqlClient.SqlCommandBuilder().QuoteIdentifier(If(strFilterFld, "")))
    Dim objCmd As New SqlClient.SqlCommand(strSQL, objCnn)
    objCmd.Parameters.AddWithValue("@FilterVal", strFilterVal)

    Dim dt As New DataTable
    dt.Load(objCmd.ExecuteReader)

    objCnn.Close()

    Return dt
  End Function
#End Region

#Region "GetOrdFileEmail"
  ''' <summary>
  ''' Liefert den Pfad und Dateinamen für die Kopie in das Auftragsverzeichnis
  ''' </summary>
  ''' <param name="dtM">PepsDirectory, NcDirectory, DirectoryType, Machine</param>
  ''' <param name="strFilename">Dateinamen</param>
  ''' <param name="strOrder">Auftragsnummer</param>
  ''' <param name="strExtension">Extenstion</param>
  ''' <returns>Liefert der Pfad und Dateinamen für die Kopie in das Auftragsverzeichnis</returns>
  ''' <remarks></remarks>
  Public Shared Function GetOrdFileEmail(ByVal dtM As DataTable, ByVal strFilename As String, ByVal strOrder As String, ByVal strExtension As String) As String
    ' Returns Nothing when dtM has no row. Only the first row of dtM is used.
    If dtM.Rows.Count = 0 Then Return Nothing

    Dim _PepsDirectory As String = dtM.Rows(0)("PepsDirectory").ToString
    Dim _NcDirectory As String = dtM.Rows(0)("NcDirectory").ToString

    ' With DirectoryType 1, every file has its own folder, so strFilename is appended. The order
    ' subfolder is then placed below it and created if missing.
    If CType(dtM.Rows(0)("DirectoryType"), Integer) = 1 Then
      If _PepsDirectory.Length > 0 Then
        _PepsDirectory = System.IO.Path.Combine(_PepsDirectory, strFilename)
      End If
      If _NcDirectory.Length > 0 Then
        _NcDirectory = System.IO.Path.Combine(_NcDirectory, strFilename)
      End If
    End If

    Dim _PepsDirectoryOrder As String = _PepsDirectory
    If Not IsNothing(Settings.OrdSubDir) AndAlso Settings.OrdSubDir.Length > 0 Then
      _PepsDirectoryOrder = System.IO.Path.Combine(_PepsDirectoryOrder, Settings.OrdSubDir)
    End If
    If Not System.IO.Directory.Exists(_PepsDirectoryOrder) Then
      System.IO.Directory.CreateDirectory(_PepsDirectoryOrder)
    End If

    ' Höchste Nummer der schon vorhandenen <Auftrag>_??.* Dateien im Order Verzeichnis ermitteln

    Dim lngMaxNum As Integer = 1
    ' Next number = highest numeric suffix among strOrder_??.* files + 1, and at least 1. Example:
    ' with B13420-999_01.pdf and B13420-999_03.xlsx present, the result is B13420-999_04 followed
    ' by strExtension. With no such files it is _01.
    Dim strOrderFilterX As String = strOrder & "_??.*"
    Dim lstOrderFilesEmail As New List(Of String)
    lstOrderFilesEmail.AddRange(System.IO.Directory.GetFiles(_PepsDirectoryOrder, strOrderFilterX, IO.SearchOption.TopDirectoryOnly))
    If lstOrderFilesEmail.Count > 0 Then
      Dim lngMaxOrderFileEmail As Integer = 0
      For Each strOrderFilePath As String In lstOrderFilesEmail
        Dim strOrderFile As String = System.IO.Path.GetFileNameWithoutExtension(strOrderFilePath)
        ' B13420-999_01 -> 01
        Dim intPosLast As Integer = strOrderFile.LastIndexOfAny("_")
        If intPosLast > -1 Then
          Dim strNum As String = strOrderFile.Substring(intPosLast + 1)
          Dim lngOrderFileNum As Integer = 0
          ' Suffixes that are not whole numbers, such as "_ab", have no effect on the numbering.
          If Integer.TryParse(strNum, lngOrderFileNum) Then
            If lngOrderFileNum > lngMaxOrderFileEmail Then
              lngMaxOrderFileEmail = lngOrderFileNum
            End If
          End If
        End If
      Next

      If lngMaxOrderFileEmail >= lngMaxNum Then
        lngMaxNum = lngMaxOrderFileEmail + 1
      End If
    End If

    ' strExtension is appended as it stands, so it must carry the leading dot. "00" gives at least
    ' two digits: 4 becomes "04", 12 stays "12".
    Dim strOrdFile As String = strOrder + "_" + lngMaxNum.ToString("00") + strExtension

    Return System.IO.Path.Combine(_PepsDirectoryOrder, strOrdFile)
  End Function
#End Region

  Public Shared Function StringToList(ByVal s As String) As List(Of String)
    Dim lst As New List(Of String)
    ' An empty string gives an empty list; Split would give one empty entry. Entries are not
    ' trimmed, and empty inner entries stay: "a;;b" gives {"a", "", "b"}.
    If s.Length = 0 Then Return lst

    Dim lstS As String() = s.Split(CType(";", Char))
    For Each strX As String In lstS
      lst.Add(strX)
    Next

    Return lst
  End Function

  Public Shared Function StringFromList(ByVal l As List(Of String)) As String
    ' Trim applies only to the joined string: {" a", "b "} gives "a;b".
    Return String.Join(";", l.ToArray).Trim
  End Function

  ''' <summary>
  ''' If Outlook is 64 bit then true
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function CheckIsOutlookX64() As Boolean
    Dim blnX64 As Boolean = False

    ' RegistryView.Registry64 reads the 64-bit view on a 64-bit system, also from a 32-bit process.
    Dim regKeyLM As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
    If Not regKeyLM Is Nothing Then
      Dim regKeyOfficeVersion As RegistryKey = regKeyLM.OpenSubKey("Software\Microsoft\Office", False)
      If Not regKeyOfficeVersion Is Nothing Then
        ' Get Office version numbers starting descending order
        Dim lstVersions As List(Of String) = regKeyOfficeVersion.GetSubKeyNames.ToList
        ' Only numeric subkey names such as "16.0" stay. They are then sorted as strings and
        ' reversed, so {"15.0", "16.0"} is checked as 16.0 first, then 15.0.
        For i As Integer = lstVersions.Count - 1 To 0 Step -1
          If IsNumeric(lstVersions(i)) = False Then lstVersions.RemoveAt(i)
        Next
        lstVersions.Sort()
        lstVersions.Reverse()
        For Each strVersion As String In lstVersions
          ' Get Office 32 or 64 bit
          Dim regKeyOfficeOutlook As RegistryKey = regKeyOfficeVersion.OpenSubKey(strVersion + "\Outlook", False)
          If Not regKeyOfficeOutlook Is Nothing Then
            Dim strBitness As String = CStr(regKeyOfficeOutlook.GetValue("Bitness"))
            If Not strBitness Is Nothing Then
              If strBitness.ToLower = "x64" Then
                blnX64 = True
              End If
              ' The newest version that has an Outlook key with a Bitness value decides. Any value
              ' other than "x64" (case ignored) counts as 32 bit. If no version has such a value,
              ' the result is False.
              Exit For
            End If
          End If
        Next
        regKeyOfficeVersion.Close()
      End If
      regKeyLM.Close()
    End If

    Return blnX64
  End Function

#Region "GetDataTableSchemaRedemption"
  ''' <summary>
  ''' The column order is a positional contract with the row arrays in RdoSendMail. The column names
  ''' become the element names in the XML exchanged with the helper exes. Command is the key, so a
  ''' file holds at most one row per command.
  ''' </summary>
  Public Shared Function GetDataTableSchemaRedemption() As DataTable
    Dim dt As New DataTable("Item")
    With dt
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
    Return dt
  End Function
#End Region

#Region "WordAppActivate2"
  ''' <summary>Word Application Activate. If Window is minimized, then it will be restored. Else it will be come to forground.</summary>
  ''' <param name="app">Word.Application object</param>
  ''' <remarks></remarks>
  Public Shared Sub WordAppActivate2(ByRef app As Object)
    app.visible = True
    If app.WindowState = 2 Then  ' wdWindowStateMinimize
      app.WindowState = 0        ' wdWindowStateNormal
    End If
    app.Activate()
  End Sub
#End Region

#Region "WordDocActivate2"
  ''' <summary>Word Document Activate. If Windows (Documents) is minimized, then it will be restored. Else it will be come to forground.</summary>
  ''' <param name="doc">Word.Document object</param>
  ''' <remarks></remarks>
  Public Shared Sub WordDocActivate2(ByRef doc As Object)
    If doc.Windows(1).WindowState = 2 Then  ' wdWindowStateMinimize
      doc.Windows(1).WindowState = 0        ' wdWindowStateNormal
    End If
    doc.Activate()
  End Sub
#End Region

#Region "ExcelAppActivate2"
  ''' <summary>Excel Application Activate. If Window is minimized, then it will be restored. Else it will be come to forground.</summary>
  ''' <param name="app">Excel.Application object</param>
  ''' <remarks></remarks>
  Public Shared Sub ExcelAppActivate2(ByRef app As Object)
    app.visible = True
    If app.WindowState = -4140 Then  ' xlMinimized
      app.WindowState = -4143        ' xlNormal
    End If
    AppActivate(app.Caption)
  End Sub
#End Region

#Region "ExcelDocActivate2"
  ''' <summary>Excel Workbook Activate. If Windows (Workbook) is minimized, then it will be restored. Else it will be come to forground.</summary>
  ''' <param name="doc">Excel.Workbook object</param>
  ''' <remarks></remarks>
  Public Shared Sub ExcelDocActivate2(ByRef doc As Object)
    If doc.Windows(1).WindowState = -4140 Then  ' xlMinimized
      doc.Windows(1).WindowState = -4143        ' xlNormal
    End If
    doc.Activate()
  End Sub
#End Region

#Region "ExcelDocSaveAs"
  ''' <summary>Saves a copy of the workbook to another file with save dialogbox. The extension oft the file will be changed if not match with the selected file type.</summary>
  ''' <param name="app">Excel.Application object</param>
  ''' <param name="doc">Excel.Workbook object</param>
  ''' <param name="File">Full path to the file. Can be changed to the selected file.</param>
  ''' <remarks>This function uses late-binding.</remarks>
  Public Shared Sub ExcelDocSaveAs(ByRef app As Object, ByRef doc As Object, ByRef File As String)
    ' 21.01.2016: https://msdn.microsoft.com/en-us/library/office/ff198017.aspx
    Dim strExt As String
    Dim lngFormat As Long
    ' Val reads the leading number of Version, e.g. "16.0" gives 16. Below 12 only .xls is
    ' written.
    If Val(app.Version) < 12 Then
      ' xlWorkbookNormal
      strExt = ".xls"
      lngFormat = -4143

    Else
      ' msoFileValidationNone, xlWorkbookDefault
      Select Case doc.FileFormat
        Case 51     '.xlsx
          strExt = ".xlsx"
          lngFormat = 51     'xlOpenXMLWorkbook
        Case 52     '.xlsm
          ' A macro-enabled workbook without a VBA project is saved as .xlsx.
          If doc.HasVBProject Then
            strExt = ".xlsm"
            lngFormat = 52    'xlOpenXMLWorkbookMacroEnabled
          Else
            strExt = ".xlsx"
            lngFormat = 51    'xlOpenXMLWorkbook
          End If
        Case 56             '.xls Excel 97-2003
          strExt = ".xls"
          lngFormat = 56    'xlExcel8  
        ' Every other format, templates included, is saved as .xlsb.
        Case Else           '.xlsb default
          strExt = ".xlsb"
          lngFormat = 50    'xlExcel12
      End Select

    End If
    ' change the extension to selected file type
    File = System.IO.Path.ChangeExtension(File, strExt)
    doc.SaveAs(File, lngFormat)

  End Sub
#End Region

#Region "WordDocSaveAs"
  ''' <summary>Saves a copy of the document to another file with save dialogbox. The extension oft the file will be changed if not match with the selected file type.</summary>
  ''' <param name="app">Word.Application object</param>
  ''' <param name="doc">Word.Document object</param>
  ''' <param name="File">Full path to the file. Can be changed to the selected file.</param>
  ''' <remarks>This function uses late-binding.</remarks>
  Public Shared Sub WordDocSaveAs(ByRef app As Object, ByRef doc As Object, ByRef File As String)
    ' 21.01.2016: https://msdn.microsoft.com/en-us/library/office/ff840420.aspx

    Dim DlgExt As String
    If Val(app.Version) < 12 Then
      DlgExt = ".doc"
    Else
      Select Case doc.SaveFormat '.SaveFormat --> Missing
        Case 12    '.docx
          DlgExt = ".docx"
        Case 13    '.docm
          If doc.HasVBProject Then
            DlgExt = ".docm"
          Else
            DlgExt = ".docx"
          End If
        Case Else      '.doc Default
          DlgExt = ".docx"
      End Select
    End If
    ' The caller gets the adjusted path. Example: "Job.dot" becomes "Job.docx" unless the format
    ' is 13 and the document has a VBA project.
    File = System.IO.Path.ChangeExtension(File, DlgExt)

    doc.SaveAs(File)

  End Sub
#End Region

#Region "ReplaceParams"
  ''' <summary>
  ''' Ersetzt alle Platzhalter mit den Daten von Database.
  ''' </summary>
  ''' <param name="strVal"></param>
  ''' <param name="dsXml"></param>
  ''' <returns>String</returns>
  ''' <remarks></remarks>
  Public Shared Function ReplaceParams(ByVal strVal As String, ByVal dsXml As DataSet) As String
    ' Needs a table "ncdata" with at least one row and a table "ncmachine" with a row for that
    ' row's machine. Only the first ncdata row is used. A missing table or row raises inside the
    ' Try, which shows a message box and returns strVal unreplaced.
    Try
      Dim dtXmlCamData As DataTable = Nothing
      Dim dtXmlCamMaschine As DataTable = Nothing
      Dim drCamData As DataRow = Nothing
      Dim drCamMaschine As DataRow = Nothing
      Dim strFilename As String = Nothing
      Dim strMachine As String = Nothing
      ' DB
      Dim strPepsDirectory As String = Nothing
      Dim strNcDirectory As String = Nothing

      If dsXml.Tables.Contains("ncdata") Then
        dtXmlCamData = dsXml.Tables("ncdata")
        dtXmlCamData.PrimaryKey = New DataColumn() {dtXmlCamData.Columns("filename")}
      End If
      drCamData = dtXmlCamData.Rows(0)
      strFilename = MelneNor.Common.NZ(drCamData.Item("filename"), "").ToString
      strMachine = MelneNor.Common.NZ(drCamData.Item("machine"), "(").ToString

      If dsXml.Tables.Contains("ncmachine") Then
        dtXmlCamMaschine = dsXml.Tables("ncmachine")
        ' machine becomes the key so that Rows.Find can look up the row. Duplicate machine values
        ' make setting the key throw.
        dtXmlCamMaschine.PrimaryKey = New DataColumn() {dtXmlCamMaschine.Columns("machine")}
      End If
      drCamMaschine = dtXmlCamMaschine.Rows.Find(strMachine)
      Dim intDirectoryType As Integer = CType(MelneNor.Common.NZ(drCamMaschine.Item("DirectoryType"), 0), Integer)
      strPepsDirectory = MelneNor.Common.NZ(drCamMaschine.Item("PepsDirectory"), "").ToString
      strNcDirectory = MelneNor.Common.NZ(drCamMaschine.Item("NcDirectory"), "").ToString

      ' A DirectoryType above 0 gives each file its own subdirectory. Example: PepsDirectory
      ' "Jobs" and filename "4711" give "Jobs\4711".
      If intDirectoryType > 0 Then
        strPepsDirectory = System.IO.Path.Combine(strPepsDirectory, strFilename)
        strNcDirectory = System.IO.Path.Combine(strNcDirectory, strFilename)
      End If

      ' Database columns are replaced first, so a column named DirJob, DirNc or Now wins over the
      ' built-in values below. Characters not allowed in file names are replaced in the database
      ' values.
      strVal = ReplaceParamsDb(strVal, True, drCamData, drCamMaschine)
      strVal = MelneNor.Text.Vb6Replace(strVal, "$(DirJob)", strPepsDirectory, , , StringComparison.CurrentCultureIgnoreCase)
      strVal = MelneNor.Text.Vb6Replace(strVal, "$(DirNc)", strNcDirectory, , , StringComparison.CurrentCultureIgnoreCase)
      ' Fourteen digits, year down to second, which sort in time order.
      strVal = MelneNor.Text.Vb6Replace(strVal, "$(Now)", Now.ToString("yyyyMMddHHmmss"), , , StringComparison.CurrentCultureIgnoreCase)
      strVal = EvteVik.EvteVik.PathReplacePlaceholder(strVal)

      Return strVal

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return strVal

    End Try
  End Function
#End Region

#Region "ReplaceParamsDb"
  ''' <summary>
  ''' Ersetzt alle Platzhalter mit den Daten von DataRow.
  ''' </summary>
  ''' <param name="strVal">$(Key) Werte werden mit den Werten von Db ersetzt.</param>
  ''' <param name="bolReplaceInvalidFileNameChars">Ungültige Zeichen für Dateinamen in den Werten ersetzen.</param>
  ''' <param name="_drD">Datarow von Data-Table.</param>
  ''' <param name="_drM">DataRow von Machine-Table.</param>
  ''' <returns>String</returns>
  Public Shared Function ReplaceParamsDb(ByVal strVal As String,
                                         bolReplaceInvalidFileNameChars As Boolean,
                                         ByRef _drD As DataRow,
                                         ByRef _drM As DataRow) As String

    ' Replaces $(Column) placeholders, case ignored, first from the data row and then from the
    ' machine row. A column present in both rows therefore takes the data row's value. Returns as
    ' soon as no "$(" is left. Placeholders with no matching column stay in the text.
    Try
      If strVal.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) = -1 Then
        Return strVal
      End If

      If Not _drD Is Nothing Then
        For Each colD As DataColumn In _drD.Table.Columns
          Dim strKey As String = "$(" + colD.ColumnName + ")"
          Dim strOptional As String = "(" + colD.ColumnName + ")"
          ' A null value becomes "(Column)", which keeps the gap visible. Example:
          ' "$(Filename).pdf" with Filename NULL gives "(Filename).pdf" rather than ".pdf".
          Dim strValue As String = MelneNor.Common.NZ(_drD.Item(colD.ColumnName), strOptional).ToString
          If bolReplaceInvalidFileNameChars Then
            strValue = MelneNor.Text.ReplaceInvalidFileNameChars(strValue)
          End If
          strVal = MelneNor.Text.Vb6Replace(strVal, strKey, strValue, , , StringComparison.CurrentCultureIgnoreCase)
          If strVal.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) = -1 Then
            Return strVal
          End If
        Next
      End If

      If Not _drM Is Nothing Then
        For Each colM As DataColumn In _drM.Table.Columns
          Dim strKey As String = "$(" + colM.ColumnName + ")"
          Dim strOptional As String = "(" + colM.ColumnName + ")"
          Dim strValue As String = MelneNor.Common.NZ(_drM.Item(colM.ColumnName), strOptional).ToString
          If bolReplaceInvalidFileNameChars Then
            strValue = MelneNor.Text.ReplaceInvalidFileNameChars(strValue)
          End If
          strVal = MelneNor.Text.Vb6Replace(strVal, strKey, strValue, , , StringComparison.CurrentCultureIgnoreCase)
          If strVal.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) = -1 Then
            Return strVal
          End If
        Next
      End If

      Return strVal

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return strVal

    End Try
  End Function
#End Region

#Region "GetLstDialog"
  Public Shared Function GetLstDialog() As List(Of String)
    Return New List(Of String) From {
      "EditCompanyName",
      "EditDepartment",
      "EditOffice",
      "EditAccounts",
      "EditFullName",
      "EditBusinessAddressPostalCode",
      "EditBusinessAddressCity",
      "EditBusinessAddressStreet",
      "EditBusinessTelephoneNumber",
      "EditDate",
      "EditUid",
      "EditName",
      "EditGarage",
      "EditContact",
      "CaqXFileNo"
    }
  End Function
#End Region

#Region "Eval()"
  ''' <summary>
  ''' Evaluates String arguments that are sent into Function.
  ''' Requires arguments like "358 + 225".
  ''' Wird dynamisch mit if-Bedingungen die Text formatiert.
  ''' </summary>
  ''' <param name="args"></param>
  ''' <returns></returns>
  ''' <remarks>
  ''' BsP: =Eval('IIF("{0}" = "OK", "0", "1")');
  ''' </remarks>
  Public Shared Function Eval(ByVal args As String) As String

    ' Compute uses DataColumn expression syntax. Example: "358 + 225" gives "583". Anything it
    ' cannot evaluate is returned unchanged.
    Try
      Dim dt As New DataTable
      Eval = dt.Compute(args, "").ToString
    Catch ex As Exception
      Eval = args
    End Try

  End Function
#End Region

#Region "MyInputBoxPassword"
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
#End Region

#Region "Layout für einen Detail Ultra Grid laden"
  Public Shared Sub UltraGridLayoutLoad(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef dt As DataTable, ByVal layFile As String)
    If System.IO.File.Exists(layFile) Then
      Dim strCaq As String = System.IO.Path.GetFileNameWithoutExtension(layFile)
      With ug
        .Text = ""
        .DataSource = dt
        .DisplayLayout.LoadFromXml(layFile)
        ' Row Height aus Application Setting speichern
        ' (Individueller Filter auf Grosse und Kleiner) Filter Height, siehe: http://forum.infragistics.com/forums/110898/ShowPost.aspx
        Dim intHeight As Integer = StU(String.Format("{0}_{1}_RowHeight", strCaq, .Name), 0)
        If intHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = intHeight

        ' These settings come after LoadFromXml, so they override whatever the layout file held:
        ' rows can be added, but not updated or deleted.
        .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
        .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

        .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All

        ' 14.12.2022: Anlegen von 
        .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
        .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
        .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

        MelneNor.UGrid.DefaultRowAppearanceGeneral(ug, StACam)
        ' 18.01.2023: Add UseFixedHeaders
        MelneNor.UGrid.UseFixedHeaders(ug)
      End With
    Else
      With ug
        .Text = ""
        .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

        .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
        ' --------------------------------------------------------------------------------------
        ' 14.12.2022: Add new
        .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
        ' 14.12.2022: Delete of Rows
        '  AllowDelete is used to determine whether the user can delete rows in the selected data row region. 
        '  To allow the user to delete single rows, set AllowDelete to True. If a row is deleted, it remains displayed but
        '  is drawn in a lighter shade of gray. The user can toggle the deleted status of a row by selecting the row and
        '  pressing the [Ctrl]+[Delete] key combination.
        .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
        .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

        ' Enable multi-cell operations
        .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All

        ' Display the row selectors.
        .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
        .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton

        ' Enable column selection by allowing the select cursor to show up
        ' when the user hovers over a column header.
        .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
        .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
        .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
        .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
        .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowMoveCellsWithinSpan
        .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
        .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

        ' Enable row filtering.
        .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
        .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
        .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.HideFilteredOutRows
        .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
        .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
        .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
        .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
        .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

        ' Set the DefaultValue for DefaultCellDataNodeAppearance for Eval
        MelneNor.UGrid.DefaultRowAppearance(ug, StACam)

        ' Disable splitting of the grid.
        .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
        .DisplayLayout.MaxColScrollRegions = 1
        .DisplayLayout.MaxRowScrollRegions = 1

        .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
        .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

        ' Fixed Headers
        .DisplayLayout.UseFixedHeaders = True

        .DataSource = dt

        ' 18.01.2023: Add UseFixedHeaders
        MelneNor.UGrid.UseFixedHeaders(ug)

      End With
    End If
  End Sub
#End Region

#Region "Layout für einen Detail Ultra Grid speichern"
  Public Shared Sub UltraGridLayoutSave(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal layFile As String)

    ' Nothing is written when bolLayoutRemove is set or LayoutSave is off, so the file on disk
    ' stays as it was.
    If (Not bolLayoutRemove) AndAlso LayoutSave Then
      ug.DisplayLayout.SaveAsXml(layFile)
      ' The filter row height is stored only when row filtering is on; the key matches the one
      ' read in UltraGridLayoutLoad.
      If ug.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True Then
        ' Row Height in Application Setting speichern
        ' (Individueller Filter auf Grosse und Kleiner) Filter Height, siehe: http://forum.infragistics.com/forums/110898/ShowPost.aspx
        Dim strCaq As String = System.IO.Path.GetFileNameWithoutExtension(layFile)
        StU(String.Format("{0}_{1}_RowHeight", strCaq, ug.Name), Nothing) = ug.DisplayLayout.Rows.FilterRow.Height
      End If
    End If

  End Sub
#End Region

#Region "DataTable/Dataset Outlook"
#Region "GetDataTableSchemaOutlook"
  Public Shared Function GetDataTableSchemaOutlook() As DataTable
    Dim dt As New DataTable("T_Outlook")
    With dt
      Dim colID As DataColumn = .Columns.Add("ID", GetType(Integer))
      colID.Caption = "ID"
      Dim colStatus As DataColumn = .Columns.Add("Status", GetType(Integer))
      colStatus.Caption = "Senden"
      Dim colCaption As DataColumn = .Columns.Add("Caption", GetType(String))
      colCaption.Caption = "Beschreibung"
      Dim colValue As DataColumn = .Columns.Add("Value", GetType(String))
      colValue.Caption = "Wert"
      ' Redemption 
      .Columns.Add("Department", GetType(String)).Caption = "Abt."
      .Columns.Add("Firstname", GetType(String)).Caption = "Vorname"
      .Columns.Add("Lastname", GetType(String)).Caption = "Nachname"
      .Columns.Add("BusinessTelephoneNumber", GetType(String)).Caption = "Telefon"
      .Columns.Add("MobileTelephoneNumber", GetType(String)).Caption = "Mobiltelefon"
      .Columns.Add("SMTPAddress", GetType(String)).Caption = "Email"
      ' Orginal Werte speichern
      .Columns.Add("Org_Value", GetType(String)).Caption = "Wert org."
      ' Org_Value and Org_SMTPAddress keep the values as first loaded. ErrDtOutlookDr compares the
      ' current values against them to tell unchanged entries from edited ones.
      .Columns.Add("Org_SMTPAddress", GetType(String)).Caption = "Email org."
      .Columns.Add("Org_Rdo_Filter", GetType(String)).Caption = "Filter org."
      .Columns.Add("Org_Rdo_Count", GetType(Integer)).Caption = "Anzahl"

      ' IDs start at 0 and step by 1, so the first three rows get 0, 1 and 2. These match the row
      ' indexes that ErrDtOutlookDr and GetDtOutlookDrValue treat as Von, An and Cc.
      Dim autoInc As DataColumn = .Columns("ID")
      autoInc.AutoIncrement = True
      autoInc.AutoIncrementSeed = 0
      autoInc.AutoIncrementStep = 1
      ' 2 is "Cc" in GetDataTableOutlookStatus, so every new row starts as a Cc entry.
      .Columns("Status").DefaultValue = 2

      .PrimaryKey = New DataColumn() {dt.Columns(0)}
    End With

    Return dt
  End Function
#End Region

  ''' <summary>
  ''' Gibt eine neu erstellte Tabelle T_Outlook zurück.
  ''' </summary>
  ''' <returns>Tabelle T_Outlook</returns>
  Public Shared Function GetDataTableOutlook() As DataTable
    Return GetDataTableSchemaOutlook()

  End Function

#Region "GetDataTableOutlookStatus"
  Public Shared Function GetDataTableOutlookStatus() As DataTable
    Dim dtStatus As New DataTable("Status")
    With dtStatus
      .Columns.Add("Status", GetType(Integer))
      .Columns.Add("StatusDesc", GetType(String))

      .PrimaryKey = New DataColumn() {dtStatus.Columns(0)}
      ' Status values shown in the grid: 0 is blank, 1 is "An", 2 is "Cc".
      .Rows.Add(New Object() {0, " "})
      .Rows.Add(New Object() {1, "An"})
      .Rows.Add(New Object() {2, "Cc"})
      .AcceptChanges()
    End With

    Return dtStatus
  End Function
#End Region

  ''' <summary>
  ''' Liefert aus der AddressList den Datensatz als Zeichenkette zurück.
  ''' </summary>
  ''' <param name="dr">Eine Zeile aus der Tabelle T_Outlook. (Spalte Value).</param>
  ''' <returns>Gibt die Anzahl der Datensätze aus der AddresstList zurück.</returns>
  Public Shared Function GetDataFromAddressList(ByRef dr As DataRow, intRowIndex As Integer, ByRef strFilter As String) As Integer
    ' Zeichenkette filtern
    strFilter = GetFilterStrFromDataRow(dr)
    ' Returns 0 when there is no search text, -1 when the lookup returns Nothing, and otherwise
    ' the number of hits. Only the first hit is copied into dr and Value is rebuilt from it.
    ' strFilter gives the search text back to the caller.
    If strFilter.Length = 0 Then Return 0

    ' Bei einer einzigen E-Mail beinhaltet Filter einen @
    ' Mail-Adresse oder Kontakt-Name?
    Dim intIndex As Integer = strFilter.IndexOf("@")

    ' Dt mit Address List loaden
    Dim dtAddrList As DataTable = GetDataTableAddressListFind(strFilter, Settings.OALType, True)
    If dtAddrList Is Nothing Then
      ' Outlook Fehler
      Return -1
    End If

    ' Nur der erste Datensatz wird übernommen.
    For Each drW As DataRow In dtAddrList.Rows
      dr("Department") = drW("Department")
      dr("Firstname") = drW("Firstname")
      dr("Lastname") = drW("Lastname")
      dr("BusinessTelephoneNumber") = drW("BusinessTelephoneNumber")
      dr("MobileTelephoneNumber") = drW("MobileTelephoneNumber")
      dr("SMTPAddress") = drW("SMTPAddress")
      dr.Item("Value") = GetDtOutlookDrValue(dr, intRowIndex)
      Exit For
    Next

    Return dtAddrList.Rows.Count
  End Function

  ''' <summary>
  ''' Liefert eine Zeichenkette für die Suche im Outlook (GetDataTableAddressListFind).
  ''' </summary>
  ''' <param name="dr">Eine Zeile aus der Tabelle T_Outlook. (Spalte Value).</param>
  ''' <returns>Zeichenkette aus der Spalte Value in dr.</returns>
  Public Shared Function GetFilterStrFromDataRow(ByRef dr As DataRow) As String
    ' SmtpAddress
    Dim strValue As String = CType(MelneNor.Common.NZ(dr("SMTPAddress"), ""), String)
    ' Search text precedence: SMTPAddress when filled, else the address inside "<...>", else the
    ' text before "Tel.", else the whole Value. Example: "Sales Miller Tel. 123" gives "Sales
    ' Miller". A Value of "0" counts as empty.
    If strValue.Length > 0 Then Return strValue

    ' Nur Value
    strValue = CType(MelneNor.Common.NZ(dr("Value"), ""), String)
    Dim strX As String = strValue

    ' Doppelte Leerschläge entfernen
    strX = MelneNor.Text.RemoveDblStr(strX, " ")

    ' Eine Email in 'Email <eMailadresse>'
    Dim lngEmailAdrStart As Integer = strX.IndexOf("<")
    Dim lngEmailAdrEnd As Integer = strX.IndexOf(">")
    ' At least one character must lie between "<" and ">". "<>" or a ">" before the "<" falls
    ' through to the "Tel." rule.
    If lngEmailAdrStart > -1 AndAlso
      lngEmailAdrStart < (lngEmailAdrEnd - 1) Then

      strX = strX.Substring(lngEmailAdrStart + 1, lngEmailAdrEnd - (lngEmailAdrStart + 1))

    Else
      strX = ""
    End If
    If strX.Length > 0 Then Return strX

    ' Entfernen Teil nach Text: 'Tel. <Telefon Nummer>'
    strX = strValue
    ' "Tel." is searched in the original Value, not in the copy with double spaces removed, so the
    ' text before it keeps its spacing apart from Trim.
    Dim lngNrIdx As Integer = strX.IndexOf("Tel.", StringComparison.CurrentCultureIgnoreCase)
    If lngNrIdx > -1 Then
      strX = strX.Substring(0, lngNrIdx).Trim
      If strX.Length > 0 Then
        Return strX
      End If
    End If

    ' Original Value, z.B.: Kontakt-Name
    If strValue = "0" Then strValue = ""

    Return strValue
  End Function

  ''' <summary>
  ''' Wiederholt die Fehlerprüfung zu den Error aus der GetDataFromAddressList(dr as DataRow)  
  ''' </summary>
  ''' <param name="dt"></param>
  ''' <returns>Liefert als Ergebnis TRUE, wenn ein Fehler ist, Anderfalls FALSE.</returns>
  Public Shared Function ErrDtOutlookDrs(ByRef dt As DataTable) As Boolean
    ' ID = 0 --> Kopfangabe "Von - Ungültig."
    ' ID = 1 --> Adressangabe
    ' ID = 2 --> CC-Adressangabe
    Dim bolErr As Boolean = False
    ' Only the first three rows (indexes 0, 1, 2) are checked. Errors are cleared first, so
    ' markers from an earlier run do not stay. Returns True when any checked row has a code above
    ' 0.
    Dim lngI As Integer = 0
    For Each dr As DataRow In dt.Rows
      dr.ClearErrors()
      ' Returncodes:
      ' 00 - Kein Fehler
      ' 01 - Es gibt kein Eintrag, oder es gibt einen Eintrag in der AddressList aber nicht im Redemption. (_Err 01: Bitte ändern Sie die Adresse.)
      ' 02 - Der Name kann nicht eindeutig aufgelöst werden. Es gibt mehrere Einträge im Redemption. (_Err 02: Bitte ändern Sie die Adresse, weil es mehrere Einträge in der Adressbuch gibt.)
      If ErrDtOutlookDr(dr, lngI) > 0 Then bolErr = True
      lngI = lngI + 1
      If lngI > 2 Then Exit For
    Next
    Return bolErr
  End Function

  ''' <summary>
  ''' Überprüft die Daten in der Zeile und liefert die Error Codes zurück.
  ''' </summary>
  ''' <param name="dr">Eine Zeile aus der Tabelle T_Outlook. (Spalte Value).</param>
  ''' <returns>
  ''' <para>Liefert eine Fehlercode zurück:</para>
  ''' Returncodes: 0 - Kein Fehler - 1 - Es gibt kein Eintrag, oder es gibt einen Eintrag in der AddressList aber nicht im Redemption.</returns>
  Public Shared Function ErrDtOutlookDr(ByRef dr As DataRow, ByRef intRowIndex As Integer) As Integer
    ' ID = 0 --> Kopfangabe "Von - Ungültig."
    ' ID = 1 --> Adressangabe
    ' ID = 2 --> CC-Adressangabe
    Dim intErr As Integer = 0
    Dim _ColValue As DataColumn = dr.Table.Columns("Org_Value")

    Dim strCaption As String = dr("Caption").ToString
    Dim strOrgValue As String = dr("Org_Value").ToString
    Dim strNewValue As String = GetDtOutlookDrValue(dr, intRowIndex)
    Dim strDepartment As String = dr("Department").ToString
    Dim strValue As String = dr("Value").ToString
    Dim intRdoCount As Integer = CType(Val(dr("Org_Rdo_Count").ToString), Integer)

    ' Codes for rows 0 to 2. 1 means Value is empty. 0 means Value is unchanged and Department is
    ' filled. 2 means Value equals the text rebuilt from the address columns. 1 means Value is
    ' unchanged but Department is empty. 3 covers everything else, i.e. a hand-edited value. The
    ' order matters: an unchanged value with a Department is accepted before the rebuilt-text
    ' check is reached.
    If intRowIndex <= 2 Then
      'Kopfangabe testen
      If strValue.Length = 0 Then
        intErr = 1
        dr.SetColumnError(_ColValue, intErr)
        dr.RowError = Rm.GetString("msg_Redemption_Err_1", "{0}:{2}{1}", strCaption, "?", vbNewLine)

      ElseIf strOrgValue.Equals(strValue, StringComparison.CurrentCultureIgnoreCase) AndAlso strDepartment.Length > 0 Then
        dr.ClearErrors()
        intErr = 0

      ElseIf strNewValue.Equals(strValue, StringComparison.CurrentCultureIgnoreCase) Then
        intErr = 2
        dr.SetColumnError(_ColValue, intErr)
        dr.RowError = Rm.GetString("msg_Redemption_Err_2", "{0}:{3}Alt: {1}{3}Neu: {2}", strCaption, strOrgValue, strValue, vbNewLine)

      ElseIf strOrgValue.Equals(strValue, StringComparison.CurrentCultureIgnoreCase) Then
        intErr = 1
        dr.SetColumnError(_ColValue, intErr)
        dr.RowError = Rm.GetString("msg_Redemption_Err_1", "{0}:{2}{1}", strCaption, strValue, vbNewLine)

      Else
        intErr = 3
        dr.SetColumnError(_ColValue, intErr)
        dr.RowError = Rm.GetString("msg_Redemption_Err_2", "{0}:{3}Alt: {1}{3}Neu: {2}", strCaption, strOrgValue, strValue, vbNewLine)

      End If
    Else
      'CC-Adressangabe testen
      strCaption = dr.Table.Columns("SMTPAddress").Caption
      strOrgValue = dr("Org_SMTPAddress").ToString
      strValue = dr("SMTPAddress").ToString

      ' Later rows are judged by SMTPAddress. 1 means the address book had no hit (Org_Rdo_Count
      ' 0), whether or not an address is filled. 0 means the address is unchanged or there was no
      ' original. 2 means it changed. Every error marker is set on the Org_Value column.
      If intRdoCount = 0 Then
        If strValue.Length = 0 Then
          intErr = 1
          dr.SetColumnError(_ColValue, intErr)
          dr.RowError = Rm.GetString("msg_Redemption_Err_1", "{0}:{2}{1}", strCaption, "?", vbNewLine)

        Else
          intErr = 1
          dr.SetColumnError(_ColValue, intErr)
          dr.RowError = Rm.GetString("msg_Redemption_Err_1", "{0}:{2}{1}", strCaption, strValue, vbNewLine)

        End If

      ElseIf strOrgValue.Equals(strValue, StringComparison.CurrentCultureIgnoreCase) Or
        strOrgValue.Length = 0 Then
        dr.ClearErrors()
        intErr = 0

      Else
        intErr = 2
        dr.SetColumnError(_ColValue, intErr)
        dr.RowError = Rm.GetString("msg_Redemption_Err_2", "{0}:{3}Alt: {1}{3}Neu: {2}", strCaption, strOrgValue, strValue, vbNewLine)

      End If
    End If

    Return intErr
  End Function

  ''' <summary>
  ''' Liefert den Wert für die Anzeige Adresse und Telefonnummer als Zeichenkette zurück.
  ''' </summary>
  ''' <param name="dr">Eine Zeile aus der Tabelle T_Outlook. (Spalte Value).</param>
  ''' <param name="intRowIndex">Index der Dt-Row:
  ''' <para>0 = "Von":   Value = &lt;Department&gt; &lt;LastName&gt; Tel. &lt;Telefon Nummer&gt; Email &lt;eMail-Adresse&gt;</para>
  ''' <para>1..2 = "An", "Cc": Value = &lt;Department&gt; &lt;LastName&gt; Tel. &lt;Telefon Nummer&gt;</para>
  ''' </param>
  ''' <returns>Die Adressangabe als Zeichenkette für die Spalte Value in der Tabelle T_Outlook.</returns>
  Public Shared Function GetDtOutlookDrValue(ByRef dr As DataRow, ByRef intRowIndex As Integer) As String
    Dim strValue As String = String.Empty
    Dim strSMTPAddress As String = dr.Item("SMTPAddress").ToString
    Dim strDepartment As String = dr.Item("Department").ToString
    Dim strLastname As String = dr.Item("Lastname").ToString
    Dim strTelNr As String = dr.Item("BusinessTelephoneNumber").ToString.Trim
    ' The mobile number stands in only when the business number is empty after Trim.
    If strTelNr.Length = 0 Then strTelNr = dr.Item("MobileTelephoneNumber").ToString.Trim

    ' Row 0 includes the email address and is limited to 255; all other rows leave it out and are
    ' limited to 50, the same limit GetValueWithoutEmail uses. Example: Department "Sales",
    ' Lastname "Miller", phone "123" and no email on row 0 end as "Sales Miller Tel. 123". When
    ' every part is empty, only "Tel." is left, and that is cleared below.
    If intRowIndex = 0 Then
      strValue = MelneNor.Text.SubstringTrim(String.Format("{0} {1} Tel. {2} Email <{3}>", strDepartment, strLastname, strTelNr, strSMTPAddress), 0, 255)

    Else
      strValue = MelneNor.Text.SubstringTrim(String.Format("{0} {1} Tel. {2}", strDepartment, strLastname, strTelNr), 0, 50)
    End If

    ' Email <> entfertnen
    If strValue.IndexOf("Email <>") <> 0 Then
      strValue = strValue.Replace("Email <>", "").Trim
    End If

    ' Wenn nur "Tel." übrig bleibt, dann Value leeren
    If strValue.Equals("Tel.") Then strValue = String.Empty

    Return strValue
  End Function

  ''' <summary>
  ''' Liefert die Adresse und Telefonnummer als Zeichenkette zurück.
  ''' <para>Aus dem Betreffbereich wird die Email Adresse entfernt, um den freien Speicher für die Automatisierung freizumachen.
  ''' Damit wird die Standardgröße 50 Zeichen im Betreffbereich zugleich als Prüfung für die Werte in Druck-, Mailen-Assistenten verwendet.
  ''' Im Word-Section Kopfdaten über den Anzeigenamen der CheckBox (entspricht Editing.Key) ist bei alle User die Werte gleich - ausgenommen EditCompanyName oder EditName.
  ''' </para>
  ''' </summary>
  ''' <param name="objValue">Wert aus der Spalte Value</param>
  ''' <returns>Die Adressangabe ohne Angabe der Emailadresse als Zeichenkette für die Spalte Value in der Tabelle T_Outlook.</returns>
  Public Shared Function GetValueWithoutEmail(ByVal objValue As Object) As Object
    ' Cuts the text at the first "Email " (case ignored) unless the text starts with it. Example:
    ' "Sales Miller Tel. 123 Email <x>" gives "Sales Miller Tel. 123". An empty result returns
    ' objValue itself, so Nothing or DBNull comes back as it went in.
    Dim strValue As String = MelneNor.Common.NZ(objValue, "").ToString.Trim

    ' Email  der Adresse entfernen - Zeichenkette beginnt mit Email 
    If strValue.IndexOf("Email ", StringComparison.CurrentCultureIgnoreCase) <> 0 Then
      strValue = MelneNor.Text.Vb6Split(strValue, "Email ", , StringComparison.CurrentCultureIgnoreCase)(0).Trim
    End If
    If strValue.Length = 0 Then Return objValue

    Return MelneNor.Text.SubstringTrim(strValue, 0, 50)
  End Function
#End Region

  ''' <summary>
  ''' Gibt oder setzt die Schriftgrösse für Texte.
  ''' </summary>
  Public Shared Property FontSize() As String
    Get
      Return _FontSize
    End Get
    Set(ByVal Value As String)
      _FontSize = Value
    End Set
  End Property

  ''' <summary>
  ''' Anzeigen eine Meldung in einer Dialogbox und liefert das Ergebnis als DialogResult zurück.
  ''' </summary>
  ''' <param name="owner">Besitzer des Windows von type <see cref="System.Windows.Forms.IWin32Window"/>.</param>
  ''' <param name="strPrompt">Meldung als type <see cref="System.String"/>.</param>
  ''' <param name="objMsgBoxStyle">Art der Dialogbox als type <see cref="Microsoft.VisualBasic.MsgBoxStyle"/>.</param>
  ''' <param name="strTitle">Titel der Dialogbox als type <see cref="System.String"/>.</param>
  ''' <returns>Liefert das Ergebnis der Dialogbox als DialogResult.</returns>
  Public Shared Function MyMsgBox(owner As System.Windows.Forms.IWin32Window, strPrompt As String, objMsgBoxStyle As Microsoft.VisualBasic.MsgBoxStyle, strTitle As String) As System.Windows.Forms.DialogResult
    Return MelneNor.MyMsgBoxHtml.Show(owner, strPrompt, objMsgBoxStyle, strTitle, Nothing, _FontSize, StU)
  End Function

  ''' <summary>
  ''' 01.03.2023: Layouts im CAM-Maske.
  ''' </summary>
  ''' <remarks>Tabelle können aus der Schema und Einstellung aus dem DB geladen werden.</remarks>
  Public Shared Property DsLayCols As JalleLia.DsLayCols
    Get
      ' Built and localized on first read. Setting Nothing makes the next read build it again.
      If IsNothing(_dsLayCols) Then
        _dsLayCols = New JalleLia.DsLayCols
        _dsLayCols.DataLoadLocalize()
      End If
      Return _dsLayCols
    End Get
    Set(value As JalleLia.DsLayCols)
      _dsLayCols = value
    End Set
  End Property

  Public Shared Sub NcDataLocalize(ByRef dt As DataTable)
    Try
      ' Set alle Spaltentitel nach Schema
      For Each drX As DataRow In DsLayCols.Tables("LayCol").Rows
        Dim strKey As String = CType(drX.Item("Key"), String)
        With dt
          If .Columns.Contains(strKey) Then
            .Columns(strKey).Caption = CType(drX.Item("Caption"), String)
          End If
        End With
      Next
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Analysiere *ah_AdrText* und liefert der Department Text.
  ''' <para>Entfernt Unerlaubte Zeichen aus Department als Dateiname.</para>
  ''' </summary>
  ''' <param name="strAdresstext">Adresse mit Departmennt: Department Kontakt Name Tel. Telefon Nummer</param>
  ''' <returns>Der Department Text oder der Kontakt Text.
  ''' <para>Gibt die Zeichenkette zurück, die mit jeder Zeichen, aber ohne *invalid* Zeichen aktualisiert ist. (*Regex.Replace*)</para>
  ''' </returns>
  Public Shared Function GetDepartment(ByRef strAdresstext As String) As String
    Dim strDepartment As String = String.Empty
    If strAdresstext.Length <= 0 Then
      Return strDepartment
    End If
    Dim strX As String = strAdresstext
    ' Takes the first word up to the first space. Every character other than a to z, A to Z, 0 to
    ' 9, _ and the umlauts becomes "_". Example: "R&D Miller Tel. 1" gives "R_D". An empty input
    ' gives "".
    Dim intPos As Integer = strX.IndexOf(" ")
    If intPos = -1 Then
      strDepartment = strX
    Else
      strDepartment = strX.Substring(0, intPos).Trim
    End If
    strDepartment = System.Text.RegularExpressions.Regex.Replace(strDepartment, "[^a-zA-Z0-9_äöüÄÖÜ]", "_")

    Return strDepartment
  End Function

  ''' <summary>
  ''' Erstellt eine Verbindung zur Datenbank.
  ''' </summary>
  ''' <param name="cnnDataSource">Daten-Quelldatei, z.B.: .\GIC-DB\EMB-Datenbank.mdf</param>
  ''' <param name="cnnInitialCatalog">Anfangskatalog, z.B.: $(HOME)\EMB-Datenbank.mdf</param>
  ''' <param name="cnnUserId">Anmelden als, z.B.: User</param>
  ''' <param name="cnnPassword">Kennwort, z.B.: User</param>
  ''' <returns>Gibt eine Verbindung zurück.</returns>
  Public Shared Function GetDbConnection(cnnDataSource As String, cnnInitialCatalog As String, cnnUserId As String, cnnPassword As String) As SqlClient.SqlConnection
    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Return New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
  End Function

  ''' <summary>
  ''' Erstellt ein SqlClient.SqlDataAdapter-Objekt mit dem Objekt SqlClient.SqlCommand.
  ''' </summary>
  ''' <param name="objCmd">SqlClient.SqlCommand-Objekt für die Bearbeitung des Datensatzes.</param>
  ''' <returns>Gibt ein SqlClient.SqlDataAdapter-Objekt zurück.</returns>
  Public Shared Function GetDbDataAdapter(ByRef objCmd As SqlClient.SqlCommand) As SqlClient.SqlDataAdapter
    Dim objAdp As New SqlClient.SqlDataAdapter(objCmd)
    ' AddWithKey loads the primary key, which SqlCommandBuilder needs to build the update and
    ' delete commands.
    objAdp.MissingSchemaAction = MissingSchemaAction.AddWithKey
    objAdp.SelectCommand = objCmd
    Dim objCmdBuilder As New SqlClient.SqlCommandBuilder(objAdp)
    ' With OverwriteChanges, the WHERE clause compares only the key. A row changed by someone else
    ' since it was read is overwritten without a concurrency error.
    objCmdBuilder.ConflictOption = ConflictOption.OverwriteChanges
    objCmdBuilder.DataAdapter = objAdp
    objCmdBuilder.QuotePrefix = "["
    objCmdBuilder.QuoteSuffix = "]"
    objAdp.InsertCommand = objCmdBuilder.GetInsertCommand()
    objAdp.UpdateCommand = objCmdBuilder.GetUpdateCommand()
    objAdp.DeleteCommand = objCmdBuilder.GetDeleteCommand()

    Return objAdp
  End Function

  ''' <summary>
  ''' Aktualisiert das Kennzeichen Emb5 für den Lieferant in der Datenbank.
  ''' </summary>
  ''' <param name="cnnDataSource">Daten-Quelldatei, z.B.: .\GIC-DB\EMB-Datenbank.mdf</param>
  ''' <param name="cnnInitialCatalog">Anfangskatalog, z.B.: $(HOME)\EMB-Datenbank.mdf</param>
  ''' <param name="cnnUserId">Anmelden als, z.B.: User</param>
  ''' <param name="cnnPassword">Kennwort, z.B.: User</param>
  ''' <param name="intLIEFERER_KEY">Primärschlüssel des Lieferanten als type <see cref="System.Int32"/>.</param>
  ''' <param name="colName">Name des Spalte als type <see cref="System.String"/>.</param>
  ''' <param name="strValueNew">Neue Wert des Kennzeichens als type <see cref="System.String"/>.</param>
  Public Shared Sub UpdateEmb5(ByVal cnnDataSource As String,
                               ByVal cnnInitialCatalog As String,
                               ByVal cnnUserId As String,
                               ByVal cnnPassword As String,
                               ByVal intLIEFERER_KEY As Integer,
                               ByVal colName As String,
                               ByVal strValueNew As String)

    Dim cnnStringBuilder As New SqlClient.SqlConnectionStringBuilder
    cnnStringBuilder.DataSource = cnnDataSource
    cnnStringBuilder.InitialCatalog = cnnInitialCatalog
    cnnStringBuilder.UserID = cnnUserId
    cnnStringBuilder.Password = cnnPassword

    Dim objCnn As New SqlClient.SqlConnection(cnnStringBuilder.ConnectionString)
    objCnn.Open()
    Try

      ' The column name is quoted as an identifier, and both values are passed as parameters.
      Dim strSQL As String = String.Format("UPDATE T_LIEFERER SET {0} = @ValueNew  WHERE LIEFERER_KEY = @LIEFERER_KEY", New SqlClient.SqlCommandBuilder().QuoteIdentifier(If(colName, "")), intLIEFERER_KEY)
      Dim objCmd As New SqlClient.SqlCommand(strSQL, objCnn)
      objCmd.Parameters.AddWithValue("@ValueNew", strValueNew)
      objCmd.Parameters.AddWithValue("@LIEFERER_KEY", intLIEFERER_KEY)
      objCmd.ExecuteNonQuery()

    Finally
      objCnn.Close()
    End Try
  End Sub

  Public Shared Function GetAllEMails(ByVal text As String) As List(Of String)
    Dim lstMailAddr As New List(Of String)

    Dim pattern As String = "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*"
    Dim result As String = String.Empty

    ' Keeps the order of first appearance. Duplicates are dropped only on an exact match, so two
    ' spellings that differ only in case are both kept.
    For Each match As Match In Regex.Matches(text, pattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
      result = match.Value.Trim
      If Not lstMailAddr.Contains(result) Then lstMailAddr.Add(result)
    Next

    Return lstMailAddr
  End Function

End Class
