Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Azure.Storage
Imports Azure.Storage.Blobs
Imports Azure.Storage.Sas
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports Infragistics.Win.UltraWinTree
Imports PluginExePriteRenExcel

''' <summary>
''' 039 PluginExePriteRenExcel (the Excel template fill of dlgXls) and 002, the Redemption bridge it starts.
''' </summary>
Public Class PriteRenExcelTests
    Implements IDisposable

    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "PriteRenExcelTests_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))

    Public Sub New()
        Directory.CreateDirectory(_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("MAPI_STORE", Nothing)
        Directory.Delete(_Dir, True)
    End Sub

    ''' <summary>039's all-user and user settings, CAMMAN's and its resources, kept in the test folder.</summary>
    Private Sub SettingsInTestFolder()
        clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "Camman.xml"))
        clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StA.xml"))
        clsGlobal.StU = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StU.xml"))
        clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExePriteRenExcel.Resources", _Dir, False)
    End Sub

    ''' <summary>A CamInfo.xml of two records of machine M1, whose NC folder is the test folder.</summary>
    Private Function CamInfo() As String
        Dim ds As New DataSet("CamInfo")
        Dim dt = ds.Tables.Add("NcData")
        For Each c In {"Filename", "Machine", "Ordernumber"}
            dt.Columns.Add(c)
        Next
        dt.Rows.Add("P-100", "M1", "4711")
        dt.Rows.Add("P-200", "M1", "4712")
        Dim dm = ds.Tables.Add("NcMachine")
        For Each c In {"Machine", "DirectoryType", "PepsDirectory", "NcDirectory"}
            dm.Columns.Add(c)
        Next
        dm.Rows.Add("M1", "0", _Dir, _Dir)
        Dim f = Path.Combine(_Dir, "CamInfo.xml")
        ds.WriteXml(f)
        Return f
    End Function

    <Fact>
    Public Sub ExcelTemplateFillsNamedCellsOfBothRecords()
        Dim tpl = Path.Combine(_Dir, "Tpl"), outFile = Path.Combine(_Dir, "Filled.xlsx")
        Directory.CreateDirectory(tpl)
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Sheet1")
            wb.DefinedNames.Add("ncdata_1_Filename", ws.Range("B2"))
            wb.DefinedNames.Add("ncdata_2_Filename", ws.Range("B3"))
            wb.SaveAs(Path.Combine(tpl, "Delivery.xlsx"))
        End Using
        FillTemplate("Delivery.xlsx", outFile)

        Using wb As New XLWorkbook(outFile)
            Assert.Equal("P-100", wb.Worksheet(1).Cell("B2").GetString())
            Assert.Equal("P-200", wb.Worksheet(1).Cell("B3").GetString())
        End Using
    End Sub

    ''' <summary>A Word template: bookmarks of both records and a REF field that shows a bookmark again.</summary>
    <Fact>
    Public Sub WordTemplateFillsBookmarksOfBothRecords()
        Dim tpl = Path.Combine(_Dir, "Tpl"), outFile = Path.Combine(_Dir, "Filled.docx")
        Directory.CreateDirectory(tpl)
        Using doc = WordprocessingDocument.Create(Path.Combine(tpl, "Delivery.docx"), DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            doc.AddMainDocumentPart().Document = New W.Document(New W.Body(
                New W.Paragraph(New W.BookmarkStart With {.Id = "1", .Name = "ncdata_1_Filename"}, New W.Run(New W.Text("x")), New W.BookmarkEnd With {.Id = "1"}),
                New W.Paragraph(New W.BookmarkStart With {.Id = "2", .Name = "ncdata_2_Filename"}, New W.BookmarkEnd With {.Id = "2"}),
                New W.Paragraph(New W.SimpleField(New W.Run(New W.Text("x"))) With {.Instruction = " REF ncdata_2_Filename "})))
        End Using
        FillTemplate("Delivery.docx", outFile)

        Using doc = WordprocessingDocument.Open(outFile, False)
            Assert.Equal({"P-100", "P-200", "P-200"}, doc.MainDocumentPart.Document.Body.Elements(Of W.Paragraph).Select(Function(p) p.InnerText))
        End Using
    End Sub

    ''' <summary>dlgXls fills the template of the template folder and saves it as outFile (ExcelMode Save).</summary>
    Private Sub FillTemplate(name As String, outFile As String)
        SettingsInTestFolder()
        clsGlobal.Settings = New clsAllUserSettings(clsGlobal.StA) With {.DirTpl = Path.Combine(_Dir, "Tpl"), .FileTpl = Path.Combine(_Dir, "CamExcelTpl.xml"), .FileUid = Path.Combine(_Dir, "Uid.xml")}
        Dim dtTpl = clsGlobal.GetDataTableSchemaTpl()
        dtTpl.Rows.Add(name, 0, DBNull.Value, clsAllUserSettings.enumExcelMode.Save, False, outFile, False)
        dtTpl.WriteXml(clsGlobal.Settings.FileTpl)

        Using dlg As New dlgXls(CamInfo())
            dlg.Show()
            Application.DoEvents()
            CType(dlg.GetType.GetProperty("OK_Button", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Button).PerformClick()
        End Using
    End Sub

    ''' <summary>The SAP call (/t): dlgSmtp mails the first record through the HTML template to the addresses of its CAM field, the list ";To;Cc" that 039 keeps.</summary>
    <Fact>
    Public Sub SmtpMailsFirstRecordIntoOutbox()
        File.WriteAllText(Path.Combine(_Dir, "Order.htm"), "<html>$(ncdata_Filename) $(dialog_Guid)</html>")
        SettingsInTestFolder()
        clsGlobal.Settings = New clsAllUserSettings(clsGlobal.StA) With {.SmtpDirTpl = _Dir, .SmtpEmailFrom = "cam@example.org", .SmtpEmailToCamFld = "ElecProgram",
            .SmtpOrderFromCamFld = "Filename", .SmtpOrdernumberFromCamFld = "Ordernumber", .SmtpSendMode = clsSmtp.clsOutlookEmail.enumSendMode.smEmailAddress}
        clsGlobal.IsOutlookX64 = Environment.Is64BitProcess
        Environment.SetEnvironmentVariable("MAPI_STORE", Path.Combine(_Dir, "MAPI"))
        Dim info = CamInfo()
        Dim ds As New DataSet
        ds.ReadXml(info)
        ds.Tables("NcData").Columns.Add("ElecProgram")
        ds.Tables("NcData").Rows(0)("ElecProgram") = ";a@x.de;b@y.de"
        ds.WriteXml(info)

        Using dlg As New dlgSmtp(info, "Order.htm", "G-1")
            dlg.Show()
            Application.DoEvents()
            AnswerBoxes(Sub() CType(dlg.GetType.GetProperty("OK_Button", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Button).PerformClick())
        End Using

        Dim eml = File.ReadAllText(Directory.GetFiles(Path.Combine(_Dir, "MAPI", "Outbox"), "*.eml").Single)
        Assert.Contains("To: a@x.de", eml)
        Assert.Contains("Cc: b@y.de", eml)
        Assert.Contains("Subject: P-100 4711", eml)
        Assert.Contains("<html>P-100 G-1</html>", eml)
    End Sub

    ''' <summary>
    ''' dlgDataLake uploads the checked measurement file of a record to the blob container that DataLakeDir names (a container
    ''' of the emulator that .ci/run starts on 127.0.0.1:10000, reached with a SAS token) with its JSON info file, and keeps the
    ''' upload in the record's Memo05.
    ''' </summary>
    <Fact>
    Public Sub DataLakeUploadsCheckedMeasurementFileToBlobContainer()
        Dim key As New StorageSharedKeyCredential("devstoreaccount1", "Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw==")
        Dim container = New BlobServiceClient(New Uri("https://127.0.0.1:10000/devstoreaccount1"), key).GetBlobContainerClient("dl" & Guid.NewGuid.ToString("N"))
        container.Create()
        Using cnn As DbConnection = DataLakeRecord(container.GenerateSasUri(BlobContainerSasPermissions.All, DateTimeOffset.UtcNow.AddHours(1)).ToString), cmd = cnn.CreateCommand()
            Assert.Contains("shop@example.org", RunDataLake())
            Assert.Contains("To: shop@example.org", File.ReadAllText(Directory.GetFiles(Path.Combine(_Dir, "MAPI", "Outbox"), "*.eml").Single))
            Dim blobs = container.GetBlobs().Select(Function(b) b.Name).ToList
            Assert.Equal("measured 1.234", container.GetBlobClient(blobs.Single(Function(n) n.EndsWith(".pdf"))).DownloadContent().Value.Content.ToString())
            Assert.Contains("""Part"":""P-100""", container.GetBlobClient(blobs.Single(Function(n) n.EndsWith(".json"))).DownloadContent().Value.Content.ToString())
            cmd.CommandText = "SELECT Memo05 FROM NCDATA"
            Assert.Contains("FullFile=""$(DirJob)/07_Messprotokolle/P-100_report.pdf""", CStr(cmd.ExecuteScalar()))
        End Using
    End Sub

    ''' <summary>Into a local folder, file name mode 2 puts the file's path below its job folder into its name.</summary>
    <Fact>
    Public Sub DataLakeCopiesCheckedFileIntoLocalFolderUnderPathName()
        Using cnn As DbConnection = DataLakeRecord(Path.Combine(_Dir, "Lake"))
            clsGlobal.StA("DataLakeExportFilenameMode") = 2
            RunDataLake()
        End Using
        Assert.Equal("measured 1.234", File.ReadAllText(Path.Combine(_Dir, "Lake", "P-100_07_Messprotokolle_P-100_report.pdf")))
    End Sub

    ''' <summary>Record P-100 (machine M1, job folders in the test folder) with a measurement file, 039's data-lake settings to dataLakeDir.</summary>
    Private Function DataLakeRecord(dataLakeDir As String) As DbConnection
        Dim report = Path.Combine(_Dir, "P-100", "07_Messprotokolle", "P-100_report.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(report))
        File.WriteAllText(report, "measured 1.234")
        ' The info file keeps the record's Filename as Part.
        File.WriteAllText(Path.Combine(_Dir, "ColChooser.xml"), "<DataLakeCols><DataLakeCol Key=""Filename"" DataLakeName=""Part""/></DataLakeCols>")
        Dim db = Path.Combine(_Dir, "Camman.accdb")
        File.WriteAllBytes(db, {})
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
        cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & db
        cnn.Open()
        Using cmd = cnn.CreateCommand()
            cmd.CommandText = File.ReadAllText(Path.Combine(_AppDir, "../../001_Camman/Template/NcData10.sql")) &
                $";INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory) VALUES ('M1', 2, '{_Dir}');" &
                "INSERT INTO NCDATA (Filename, Machine, Adresstext, ElecTranslMode, ElecFamily) VALUES ('P-100', 'M1', 'Shop', 'QS', 'Dock')"
            cmd.ExecuteNonQuery()
        End Using
        clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "Camman.xml"))
        clsGlobal.StACam("DcCnn") = "Camman.accdb|MicrosoftAccess|System.Data.OleDb|" & cnn.ConnectionString
        clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StA.xml"))
        clsGlobal.StA("DataLakeDir") = dataLakeDir
        clsGlobal.StA("DataLakeSearchPatternDirs") = "$(DirJob)/07_Messprotokolle/*"
        clsGlobal.StA("DataLakeSearchPatternExtensions") = "*.pdf"
        clsGlobal.StA("DataLakeSearchPatternExclusions") = ""
        clsGlobal.StA("DataLakeColChooserFile") = Path.Combine(_Dir, "ColChooser.xml")
        clsGlobal.StA("DataLakeInfoFileFormat") = 1
        clsGlobal.StU = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StU.xml"))
        clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExePriteRenExcel.Resources", _Dir, False)
        clsGlobal.Settings = New clsAllUserSettings(clsGlobal.StA) With {.DirTpl = _AppDir, .SmtpEmailToCamFld = "ElecProgram"}

        ' Redemption in this process, no bridge program; the mail store with the address book in the test folder.
        clsGlobal.IsOutlookX64 = Environment.Is64BitProcess
        AddressBook()
        Environment.SetEnvironmentVariable("MAPI_STORE", Path.Combine(_Dir, "MAPI"))
        Return cnn
    End Function

    ''' <summary>
    ''' dlgDataLake on P-100 with its measurement file checked, OK: the run asks for confirmation in a modal box, its prompt as
    ''' plain text (no browser engine draws here), which the timer answers OK. Returns that prompt.
    ''' </summary>
    Private Function RunDataLake() As String
        Using dlg As New dlgDataLake("P-100")
            Return AnswerBoxes(
                Sub()
                    dlg.Show()
                    Application.DoEvents()
                    ' The user ticks the file: its node selected, the space key through the tree's own key handling.
                    Dim tree = CType(dlg.GetType.GetProperty("UltraTree1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), UltraTree)
                    tree.ActiveNode = tree.GetNodeByKey(Path.Combine(_Dir, "P-100", "07_Messprotokolle", "P-100_report.pdf"))
                    GetType(TreeView).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tree, {New KeyEventArgs(Keys.Space)})
                    CType(dlg.GetType.GetProperty("OK_Button", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Button).PerformClick()
                End Sub)
        End Using
    End Function

    ''' <summary>Runs act while a timer answers every modal box OK (an error box too); returns the text of the boxes' text fields.</summary>
    Private Function AnswerBoxes(act As Action) As String
        Dim strPrompt As String = ""
        Using confirm As New Timer With {.Interval = 200}
            AddHandler confirm.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList.ForEach(
                Sub(f)
                    strPrompt &= String.Concat(f.Controls.OfType(Of TextBox).Select(Function(t) t.Text))
                    f.DialogResult = DialogResult.OK
                End Sub)
            confirm.Start()
            act()
        End Using
        Return strPrompt
    End Function

    ''' <summary>The settings open with the password that the all-user settings file keeps as AdminPassword, no longer with "admin".</summary>
    <Fact>
    Public Sub SettingsOpenWithTheAdminPasswordOfTheSettingsFile()
        File.WriteAllText(Path.Combine(_Dir, "StA.xml"), "<Settings><Setting Key=""AdminPassword"" Type=""System.String"">geheim</Setting></Settings>")
        SettingsInTestFolder()
        clsGlobal.Settings = New clsAllUserSettings(clsGlobal.StA) With {.DirTpl = Path.Combine(_Dir, "Tpl"), .FileTpl = Path.Combine(_Dir, "CamExcelTpl.xml"), .FileUid = Path.Combine(_Dir, "Uid.xml")}
        Using dlg As New dlgXls(CamInfo())
            dlg.Show()
            Application.DoEvents()
            Dim btn = CType(dlg.GetType.GetProperty("btn_Settings", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Button)
            Assert.Equal({False, True}, {"admin", "geheim"}.Select(Function(w) SettingsOpenWith(btn, w)))
        End Using
    End Sub

    ''' <summary>Clicks btn and answers the password box with word: whether the settings dialog opened (it is cancelled).</summary>
    Friend Shared Function SettingsOpenWith(btn As Button, word As String) As Boolean
        Dim opened As Boolean
        Using answer As New Timer With {.Interval = 200}
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList.ForEach(
                Sub(f)
                    opened = opened OrElse f.GetType.Name = "dlgSettings"
                    f.Controls.OfType(Of TextBox).ToList.ForEach(Sub(t) t.Text = word)
                    f.DialogResult = If(f.GetType.Name = "dlgSettings", DialogResult.Cancel, DialogResult.OK)
                End Sub)
            answer.Start()
            btn.PerformClick()
        End Using
        Return opened
    End Function

    ''' <summary>The settings dialog's buttons (address-list file, templates, connections ...) stay on its grid's toolbar after a sort (Mono's grid rebuilt it on each Refresh).</summary>
    <Fact>
    Public Sub SettingsDialogKeepsItsToolbarButtons()
        SettingsInTestFolder()
        Using dlg As New PluginExePriteRenExcel.dlgSettings
            dlg.Show()
            Application.DoEvents()
            Dim grid As GalsaRen.GalsaRen2 = dlg.Controls.OfType(Of GalsaRen.GalsaRen2).Single
            grid.PropertySort = PropertySort.Alphabetical
            Dim tls As ToolStrip = grid.Controls.OfType(Of ToolStrip).Single
            Assert.Contains(dlg.GetType.GetProperty("btn_UidFile", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), tls.Items.Cast(Of Object))
        End Using
    End Sub

    ''' <summary>
    ''' The settings dialog's buttons show their tooltip text (their images are blank), a click on the last one in the toolbar's
    ''' overflow opens its dialog and closes the overflow, and afterwards each button lies on the bar behind the filter box or
    ''' in the overflow (Mono laid an item out in the drop-down as it moved back onto the bar: drawn over the bar's first buttons).
    ''' </summary>
    <Fact>
    Public Sub SettingsDialogButtonsShowAndOpenTheirDialogs()
        SettingsInTestFolder()
        Dim opened As New List(Of String)
        Using dlg As New PluginExePriteRenExcel.dlgSettings, answer As New Timer With {.Interval = 200}
            Dim tls As ToolStrip = dlg.Controls.OfType(Of GalsaRen.GalsaRen2).Single.Controls.OfType(Of ToolStrip).Single
            ' The dialogs opened, each with whether the overflow was still open over it.
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList.ForEach(
                Sub(f)
                    opened.Add(f.Name & " " & tls.OverflowButton.DropDown.Visible)
                    f.DialogResult = DialogResult.Cancel
                End Sub)
            answer.Start()
            dlg.Show()
            Application.DoEvents()
            Dim buttons = tls.Items.OfType(Of ToolStripMenuItem).Where(Function(i) i.ToolTipText.StartsWith("btn_")).ToList
            Assert.All(buttons, Sub(b) Assert.Equal(b.ToolTipText, b.Text))
            tls.OverflowButton.ShowDropDown()
            Application.DoEvents()
            Dim mouse As New MouseEventArgs(MouseButtons.Left, 1, buttons.Last.Bounds.X + 5, buttons.Last.Bounds.Y + 5, 0)
            For Each m In {"OnMouseMove", "OnMouseDown", "OnMouseUp"}
                GetType(Control).GetMethod(m, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tls.OverflowButton.DropDown, {mouse})
            Next
            Assert.Equal({"dlgDataLakeColChooser False"}, opened)
            Dim filterBox = tls.Items.OfType(Of ToolStripTextBox).Single
            Assert.All(buttons, Sub(b) Assert.True(b.IsOnOverflow OrElse b.Bounds.Left > filterBox.Bounds.Right, b.Text & " at " & b.Bounds.ToString))
        End Using
    End Sub

    ''' <summary>
    ''' The settings' DataLake columns dialog: the user types a name into Filename's DataLakeName cell and Return (the next
    ''' row's cell opens), then one into DrawingNumber's: OK keeps these rows alone in the file, each with its name, and no
    ''' error box (the grid wrote its cell into a row that OK deletes, or into the row that slid into that row's place).
    ''' </summary>
    <Fact>
    Public Sub DataLakeColChooserSavesTheNamedColumnWithoutErrorBox()
        SettingsInTestFolder()
        Dim boxes As New List(Of String), xdo As Process = Nothing, ok As Boolean
        Using dlg As New dlgDataLakeColChooser(Path.Combine(_Dir, "ColChooser.xml")), answer As New Timer With {.Interval = 200}
            ' Keys reach the dialog through its own loop (Return needs it); a box over it is counted and closed.
            AddHandler answer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form).Where(Function(b) b.Modal AndAlso b IsNot dlg).ToList
                        boxes.Add(f.Text)
                        f.Close()
                    Next
                    If xdo Is Nothing Then
                        Dim dgv As DataGridView = CType(dlg.GetType.GetProperty("UltraGrid1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Control).Controls.OfType(Of DataGridView).First
                        Dim at = Function(key As String)
                                     Dim rc As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("DataLakeName").Index, dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Key").Value) = key).Index, True)
                                     Dim pt As Point = dgv.PointToScreen(New Point(rc.X + rc.Width \ 2, rc.Y + rc.Height \ 2))
                                     Return $"mousemove {pt.X} {pt.Y} click 1 sleep 0.5"
                                 End Function
                        xdo = Process.Start("xdotool", $"{at("Filename")} key shift+p a r t Return sleep 0.5 {at("DrawingNumber")} key shift+z e i c h n u n g Return sleep 0.5")
                    ElseIf xdo.HasExited AndAlso Not ok Then
                        ok = True
                        dlg.BeginInvoke(New Action(AddressOf CType(dlg.GetType.GetProperty("OK_Button", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Button).PerformClick))
                    End If
                End Sub
            answer.Start()
            dlg.ShowDialog()
        End Using
        Assert.Empty(boxes)
        Assert.Equal({"Filename Part", "DrawingNumber Zeichnung"}, XDocument.Load(Path.Combine(_Dir, "ColChooser.xml")).Root.Elements.Select(Function(e) e.@Key & " " & e.@DataLakeName))
    End Sub

    ''' <summary>
    ''' Settings -> staff list (dlgUid) -> from Outlook (dlgUidOutlook), OK on a fresh install, whose staff list file lies in a
    ''' folder not made yet (as FileUid's default): the list is saved with no error box.
    ''' </summary>
    <Fact>
    Public Sub StaffListFromOutlookIsSavedIntoItsNewFolder()
        SettingsInTestFolder()
        Dim uid = Path.Combine(_Dir, "PluginExePriteRenExcel", "CamExcelUid.xml"), clicked As New List(Of String), boxes As New List(Of String)
        clsGlobal.StA("FileUid") = uid
        Using dlg As New PluginExePriteRenExcel.dlgSettings, answer As New Timer With {.Interval = 200}
            ' The dialog on top gets its buttons clicked in turn through its loop (dlgUid: Outlook, then OK; dlgUidOutlook: OK);
            ' one left open after them is closed, a box is counted and closed.
            AddHandler answer.Tick,
                Sub()
                    Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(b) b.Modal)
                    If f Is Nothing Then Return
                    Dim btn = {"btn_Update", "OK_Button"}.FirstOrDefault(Function(b) f.Name.StartsWith("dlgUid") AndAlso f.GetType.GetProperty(b, BindingFlags.Instance Or BindingFlags.NonPublic) IsNot Nothing AndAlso Not clicked.Contains(f.Name & b))
                    If btn IsNot Nothing Then
                        clicked.Add(f.Name & btn)
                        f.BeginInvoke(New Action(AddressOf CType(f.GetType.GetProperty(btn, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), Button).PerformClick))
                        Return
                    End If
                    If Not f.Name.StartsWith("dlgUid") Then boxes.Add(f.Text)
                    f.Close()
                End Sub
            answer.Start()
            dlg.Show()
            Application.DoEvents()
            CType(dlg.GetType.GetProperty("btn_UidFile", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), ToolStripItem).PerformClick()
        End Using
        Assert.Empty(boxes)
        Assert.True(File.Exists(uid))
    End Sub

    ''' <summary>RedemptionX86.exe answers a send command in RedemptionCmd.xml: Return 1 and the mail in the outbox.</summary>
    <Fact>
    Public Sub RedemptionBridgeSendsMailIntoOutbox()
        Dim dt As DataTable = clsGlobal.GetDataTableSchemaRedemption()
        dt.Rows.Add("RdoSendMail", DBNull.Value, DBNull.Value, DBNull.Value, "cam@example.org", "shop@example.org", "", "Order 4711", "<html>P-100</html>", 0, DBNull.Value)
        dt.WriteXml(Path.Combine(_Dir, "RedemptionCmd.xml"))
        RunBridge()
        dt.Clear()
        dt.ReadXml(Path.Combine(_Dir, "RedemptionCmd.xml"))
        Assert.Equal(1, dt.Rows(0)("Return"))
        Dim eml = File.ReadAllText(Directory.GetFiles(Path.Combine(_Dir, "MAPI", "Outbox"), "*.eml").Single)
        Assert.Contains("To: shop@example.org", eml)
        Assert.Contains("Subject: Order 4711", eml)
    End Sub

    ''' <summary>An address search answers RedemptionRes.xml from the address book; an unknown name is no hit.</summary>
    <Fact>
    Public Sub RedemptionBridgeAnswersAddressSearchWithRes()
        Dim res As DataTable = RunBridgeOnAddressBook("GetDataTableAddressListFind", "shop")
        Assert.Equal("shop@example.org", res.Rows.Cast(Of DataRow).Single()("SMTPAddress"))
    End Sub

    ''' <summary>A mailing list's lookup (its progress window) answers RedemptionRes.xml with the list and its members.</summary>
    <Fact>
    Public Sub RedemptionBridgeListsAMailingListsMembers()
        Dim res As DataTable = RunBridgeOnAddressBook("GetDataTableAddressMembers", "Team")
        Assert.Equal({"team@example.org", "shop@example.org", "qs@example.org"}, res.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("SMTPAddress"))))
    End Sub

    ''' <summary>RedemptionX86.exe on one command about the address book: its RedemptionRes.xml.</summary>
    Private Function RunBridgeOnAddressBook(ByVal strCommand As String, ByVal strFilter As String) As DataTable
        AddressBook()
        Dim dt As DataTable = clsGlobal.GetDataTableSchemaRedemption()
        dt.Rows.Add(strCommand, strFilter, 0, 0, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, DBNull.Value)
        dt.WriteXml(Path.Combine(_Dir, "RedemptionCmd.xml"))
        RunBridge()
        Dim res As DataTable = clsGlobal.GetDataTableSchemaAddressList()
        res.ReadXml(Path.Combine(_Dir, "RedemptionRes.xml"))
        Return res
    End Function

    ''' <summary>The address book of the mail store in the test folder: two addresses and the list "Team" of both.</summary>
    Private Sub AddressBook()
        Directory.CreateDirectory(Path.Combine(_Dir, "MAPI"))
        Dim ab As New DataTable("Entry")
        For Each c In {"EntryID", "Name", "SMTPAddress", "Members"}
            ab.Columns.Add(c)
        Next
        ab.Rows.Add("1", "Shop Floor", "shop@example.org", "")
        ab.Rows.Add("2", "Quality", "qs@example.org", "")
        ab.Rows.Add("3", "Team", "team@example.org", "1;2")
        ab.WriteXml(Path.Combine(_Dir, "MAPI", "AddressBook.xml"))
    End Sub

    Private Sub RunBridge()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, "RedemptionX86.exe") & """") With {.UseShellExecute = False}
        psi.EnvironmentVariables("TMPDIR") = _Dir
        psi.EnvironmentVariables("MAPI_STORE") = Path.Combine(_Dir, "MAPI")
        Using p As Process = Process.Start(psi)
            Assert.True(p.WaitForExit(60000), "RedemptionX86.exe did not end")
        End Using
    End Sub
End Class
