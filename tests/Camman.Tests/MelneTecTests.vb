Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports ClosedXML.Excel
Imports PluginExeMelneTec

''' <summary>
''' 045 PluginExeMelneTec on its database (Auftragsplanung, through the Access stand-in): the Excel dialog (dlgXls) fills a
''' template with a record of CamInfo.xml and the customer address found in the database and saves it in the record's
''' job folder; the mail dialog (dlgSmtp) sends the record's mail, keeps it in the order folder and sets its status.
''' </summary>
Public Class MelneTecTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so each test gets its own database,
    ''' templates and output folders, all deleted in Dispose.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "MelneTecTests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Five levels above the test output folder is taken as the root from which the SQL schema
    ''' scripts are read.
    ''' </summary>
    Private ReadOnly _Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../.."))
    Private ReadOnly _Cnn As DbConnection

    Public Sub New()
        ' Called before any connection exists, so the provider lookup below can find a registered
        ' factory.
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Directory.CreateDirectory(Path.Combine(_Dir, "Tpl"))
        Dim strDb As String = Path.Combine(_Dir, "Auftragsplanung.mdb")
        ' An empty file at the path the connection string names; the schema scripts then create
        ' the tables in it.
        File.WriteAllBytes(strDb, New Byte() {})
        _Cnn = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
        _Cnn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDb
        _Cnn.Open()
        ' The scripts run in this order. The inserts below, and the NCDATA query of the mail test,
        ' rely on the tables they create.
        For Each strSchema As String In {"001_Camman/Template/NcData10.sql", "036_PluginExeTrumpfCamSap/Template/NcData43.sql", "045_PluginExeMelneTec/Template/Auftragsplanung.sql"}
            Exec(File.ReadAllText(Path.Combine(_Root, strSchema)))
        Next
        ' M1's PepsDirectory is the Jobs folder, so the record P-100's files end up under
        ' Jobs\P-100, where the tests read them back.
        Exec("INSERT INTO MACHINE (Machine, PepsDirectory, NcDirectory, DirectoryType) VALUES ('M1', '" & Path.Combine(_Dir, "Jobs") & "', '" & Path.Combine(_Dir, "Nc") & "', 1)")
        Exec("INSERT INTO DATA (Filename, Machine) VALUES ('P-100', 'M1')")
        ' Two customers, so the dialog's search has to choose between them.
        Exec("INSERT INTO Company (CompanyName, City) VALUES ('Muster GmbH', 'Musterstadt'), ('Beispiel AG', 'Beispielstadt')")

        ' Joins the database file name, a database kind, the provider name and the connection
        ' string with "|". The same value serves as both the internal and the external connection.
        Dim strCnn As String = "Auftragsplanung.mdb|MicrosoftAccess|System.Data.OleDb|" & _Cnn.ConnectionString
        ' These globals are shared and static, so every constructor replaces them with files in
        ' its own work folder.
        clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StA.xml"))
        clsGlobal.StU = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StU.xml"))
        clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExeMelneTec.Resources", _Dir, False)
        ' File names follow [Filename]_[FileNo] with the two-digit counter "00", so the first file
        ' for P-100 is P-100_01.xlsx. Mail recipients come from NestComment and the subject from
        ' Projectname and Ordernumber. The status is written back to NestStatus.
        clsGlobal.Settings = New clsAllUserSettings(clsGlobal.StA) With {.DirTpl = Path.Combine(_Dir, "Tpl"), .FileTpl = Path.Combine(_Dir, "CamEdTpl.xml"),
            .FileUid = Path.Combine(_Dir, "CamEdUid.xml"), .FileEdt = Path.Combine(_Dir, "CamEdEdt.xml"), .DcCnn = strCnn, .DcCnnExtern = strCnn,
            .ColumnExternal = "CompanyName", .CamEmail01 = "", .CaqFilter = "Filename", .CaqFilename = "[Filename]_[FileNo].xlsx", .CaqFileNo = "00",
            .CaqSubDir = "Schriftverkehr", .CaqDirSubJob = "", .CaqDirSubNc = "", .CaqHtmlTpl = "", .SmtpDirTpl = Path.Combine(_Dir, "Tpl"),
            .SmtpEmailFrom = "cam@example.org", .SmtpEmailsFromCamFld = "NestComment", .SmtpOrderFromCamFld = "Projectname",
            .SmtpOrdernumberFromCamFld = "Ordernumber", .SmtpMemoToCamFld = "DataComment", .SmtpStatusToCamFld = "NestStatus", .SmtpSendMode = 1, .OrdSubDir = "Schriftverkehr"}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears the mail store variable that the mail tests set, so it does not carry over into
        ' later tests in the same process.
        Environment.SetEnvironmentVariable("MAPI_STORE", Nothing)
        _Cnn.Dispose()
        Directory.Delete(_Dir, True)
    End Sub

    ''' <summary>
    ''' Runs any SQL through a reader and returns each result row as its values joined with "|". A
    ''' statement with no result set gives an empty array. For example, the NestComment and
    ''' NestStatus of P-100 come back as "addresses|1".
    ''' </summary>
    Private Function Exec(strSql As String) As String()
        Using cmd As DbCommand = _Cnn.CreateCommand()
            cmd.CommandText = strSql
            Dim dt As New DataTable
            Using r As DbDataReader = cmd.ExecuteReader()
                dt.Load(r)
            End Using
            Return dt.AsEnumerable.Select(Function(dr) String.Join("|", dr.ItemArray)).ToArray
        End Using
    End Function

    ''' <summary>
    ''' Designer controls declared WithEvents are exposed as non-public properties. Reading such a
    ''' property by name lets a test drive the dialog's controls as a user would.
    ''' </summary>
    Private Shared Function Ctl(Of T)(frm As Form, strName As String) As T
        Return CType(frm.GetType.GetProperty(strName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    ''' <summary>A CamInfo.xml of record P-100: its mail addresses (NestComment), project and order number.</summary>
    Private Function CamInfo(Optional strMails As String = "shop@example.org;qs@example.org") As String
        ' One NcData row for P-100. The mail string goes into NestComment, the column the settings
        ' name as the source of mail addresses.
        Dim ds As New DataSet("CamInfo")
        Dim dt = ds.Tables.Add("NcData")
        For Each c In {"Filename", "NestComment", "Projectname", "Ordernumber"}
            dt.Columns.Add(c)
        Next
        dt.Rows.Add("P-100", strMails, "A-7", "4711")
        ds.WriteXml(Path.Combine(_Dir, "CamInfo.xml"))
        Return Path.Combine(_Dir, "CamInfo.xml")
    End Function

    <Fact>
    Public Sub ExcelTemplateIsFilledWithTheRecordAndTheCustomerOfTheDatabase()
        ' The template's cells are reached through defined names: ncdata_ for record fields,
        ' contact_ for customer columns and dialog_ for dialog values, placed in B2 to B5.
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Sheet1")
            wb.DefinedNames.Add("ncdata_Filename", ws.Range("B2"))
            wb.DefinedNames.Add("contact_CompanyName", ws.Range("B3"))
            wb.DefinedNames.Add("contact_City", ws.Range("B4"))
            wb.DefinedNames.Add("dialog_XFileNo", ws.Range("B5"))
            wb.SaveAs(Path.Combine(_Dir, "Tpl", "Delivery.xlsx"))
        End Using
        Dim dtTpl = clsGlobal.GetDataTableSchemaTpl()
        ' External address mode, so the contact written into the template is the customer found
        ' through the dialog's search.
        dtTpl.Rows.Add("Delivery.xlsx", clsAllUserSettings.enumAddressMode.External, DBNull.Value, clsAllUserSettings.enumExcelMode.Open, True)
        dtTpl.WriteXml(clsGlobal.Settings.FileTpl)

        Using dlg As New dlgXls(CamInfo())
            dlg.Show()
            Application.DoEvents()
            ' Lower-case search text that must still find the company, so the match here ignores
            ' case.
            Ctl(Of TextBox)(dlg, "tb_Search").Text = "muster"
            Ctl(Of Button)(dlg, "btn_Search").PerformClick()
            Assert.Equal("Muster GmbH", Ctl(Of TextBox)(dlg, "tbe_CompanyName").Text)
            ' OK writes Jobs\P-100 from the machine folder, Schriftverkehr from CaqSubDir and
            ' P-100_01.xlsx from the name pattern and counter.
            Ctl(Of Button)(dlg, "OK_Button").PerformClick()
        End Using

        Using wb As New XLWorkbook(Path.Combine(_Dir, "Jobs", "P-100", "Schriftverkehr", "P-100_01.xlsx"))
            Dim ws = wb.Worksheet(1)
            Assert.Equal({"P-100", "Muster GmbH", "Musterstadt", "01"}, {"B2", "B3", "B4", "B5"}.Select(Function(c) ws.Cell(c).GetString()))
        End Using
    End Sub

    ''' <summary>The mail call (/t): the record's mail through Redemption, kept in its order folder, its status set.</summary>
    <Fact>
    Public Sub MailOfTheRecordIsSentKeptAndItsStatusSet()
        ' $(name) placeholders are replaced: ncdata_Filename by the record's file name and
        ' dialog_Group by the group passed to the dialog, G-1 here.
        File.WriteAllText(Path.Combine(_Dir, "Tpl", "Order.html"), "<html>$(ncdata_Filename) $(dialog_Group)</html>")
        clsGlobal.IsOutlookX64 = Environment.Is64BitProcess
        ' Directs mail output to a folder under the work directory; the sent mail is read back
        ' from its Outbox as an .eml file.
        Environment.SetEnvironmentVariable("MAPI_STORE", Path.Combine(_Dir, "MAPI"))

        Using dlg As New dlgSmtp(CamInfo(), "NcData", "G-1")
            dlg.Show()
            Application.DoEvents()
            Ctl(Of Button)(dlg, "OK_Button").PerformClick()
        End Using

        Dim eml = File.ReadAllText(Directory.GetFiles(Path.Combine(_Dir, "MAPI", "Outbox"), "*.eml").Single)
        ' For the two addresses "shop;qs", the first goes to To and the remaining one to Cc.
        Assert.Contains("To: shop@example.org", eml)
        Assert.Contains("Cc: qs@example.org", eml)
        ' The subject is Projectname A-7, a space, then Ordernumber 4711.
        Assert.Contains("Subject: A-7 4711", eml)
        ' The kept copy is named after the project A-7 with counter 01 and is stored in OrdSubDir
        ' under the record's job folder.
        Assert.Equal("<html>P-100 G-1</html>", File.ReadAllText(Path.Combine(_Dir, "Jobs", "P-100", "Schriftverkehr", "A-7_01.html")))
        ' Status 1 lands in NestStatus, and NestComment keeps both addresses.
        Assert.Equal({"shop@example.org;qs@example.org|1"}, Exec("SELECT NestComment, NestStatus FROM NCDATA WHERE Filename = 'P-100'"))
    End Sub

    ''' <summary>/outlook: the record's own address (setting CamEmail01 names its column) is the mail's recipient.</summary>
    <Fact>
    Public Sub OutlookMailGoesToTheRecordsAddress()
        clsGlobal.IsOutlookX64 = Environment.Is64BitProcess
        ' The record's column of the technical contact; Muko and planner have their default columns, which it lacks.
        With clsGlobal.Settings : .CamEmail01 = "NestComment" : .CamEmail02 = "Text09" : .CamEmail03 = "Text10" : End With
        Environment.SetEnvironmentVariable("MAPI_STORE", Path.Combine(_Dir, "MAPI"))
        ' The helper's timer answers the message box with OK; it is disposed together with the
        ' dialog.
        Using tmr As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK), dlg As New dlgOutlook(CamInfo("shop@example.org"))
            dlg.Show()
            Application.DoEvents()
            Ctl(Of Button)(dlg, "OK_Button").PerformClick()
        End Using
        ' The only address is the one in the record's NestComment column, which CamEmail01 names.
        Assert.Contains("To: shop@example.org", File.ReadAllText(Directory.GetFiles(Path.Combine(_Dir, "MAPI", "Outbox"), "*.eml").Single))
    End Sub

    ''' <summary>The settings open with the password that the all-user settings keep as AdminPassword, no longer with "admin".</summary>
    <Fact>
    Public Sub SettingsOpenWithTheAdminPasswordOfTheSettings()
        ' The password is stored in the all-user settings. The helper then tries each word on the
        ' settings button, and only the stored one must open the settings.
        clsGlobal.StA("AdminPassword") = "geheim"
        Using dlg As New dlgXls(CamInfo())
            dlg.Show()
            Application.DoEvents()
            Assert.Equal({False, True}, {"admin", "geheim"}.Select(Function(w) PriteRenExcelTests.SettingsOpenWith(Ctl(Of Button)(dlg, "btn_Settings"), w)))
        End Using
    End Sub

    ''' <summary>The settings dialog (categorised) shows every setting under a category, also those whose category bears their name.</summary>
    <Fact>
    Public Sub SettingsDialogShowsEverySetting()
        Using dlg As New dlgSettings
            dlg.Show()
            Application.DoEvents()
            Dim grid As PropertyGrid = dlg.Controls.OfType(Of GalsaRen.GalsaRen2).First
            Dim root As GridItem = grid.SelectedGridItem
            Do While root.Parent IsNot Nothing
                root = root.Parent
            Loop
            ' The root's children are categories and their children are the settings. A setting
            ' shown outside any category would be missed and the comparison would fail.
            Dim shown = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).Select(Function(g) g.Label)
            ' Both sequences are sorted, so order does not matter but duplicates do. Only
            ' browsable properties are expected, by display name.
            Assert.Equal(ComponentModel.TypeDescriptor.GetProperties(grid.SelectedObject, {ComponentModel.BrowsableAttribute.Yes}).Cast(Of ComponentModel.PropertyDescriptor).Select(Function(p) p.DisplayName).OrderBy(Function(n) n), shown.OrderBy(Function(n) n))
        End Using
    End Sub

End Class
