Imports System.Data.Common
Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' The add-in programs 075 (AppLink: a record's values into an application's document) and 077 (test-bench
''' documents), started as Camman starts them, with a fresh HOME.
''' </summary>
Public Class AddinPrograms3Tests
    Implements IDisposable

    Private ReadOnly _Home As String = Path.Combine(Path.GetTempPath(), "AddinPrograms3Tests_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))
    ' 077's folders: the NC and PEPS folders of its machine, the temp folder of its import.
    Private ReadOnly _Nc As String = Path.Combine(_Home, "nc"), _Peps As String = Path.Combine(_Home, "peps"), _Tmp As String = Path.Combine(_Home, "tmp")

    Public Sub New()
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Directory.CreateDirectory(ComDocsAppDir)
    End Sub

    Private ReadOnly Property ComDocsAppDir As String
        Get
            Return Path.Combine(_Home, "Documents", "CAMMAN")
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Home, True)
    End Sub

    ''' <param name="strFileToOpen">A file name that the user types (xdotool on the test's display) into the program's Open dialog, then Return.</param>
    Private Sub RunProgram(ByVal strExe As String, ByVal strArgs As String, Optional ByVal strFileToOpen As String = Nothing)
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, strExe) & """ " & strArgs) With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        psi.EnvironmentVariables("LANG") = "en_US.UTF-8"
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' The Open dialogs that AppLink's test showed in this process stay mapped: the program's is an Open window not there before
        Dim strSeen() As String = OpenWindows()
        Using p As Process = Process.Start(psi)
            If strFileToOpen IsNot Nothing Then
                For i As Integer = 1 To 300
                    If OpenWindows().Except(strSeen).Any Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Process.Start("xdotool", "sleep 1 type " & strFileToOpen).WaitForExit()
                Process.Start("xdotool", "key Return").WaitForExit()
            End If
            Assert.True(p.WaitForExit(60000), strExe & " did not end")
        End Using
    End Sub

    Private Shared Function OpenWindows() As String()
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --name ^Open$") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    <Fact>
    Public Sub AppLinkWritesTheRecordIntoTheNamedCellsOfTheWorkbook()
        Dim strCamInfo As String = Path.Combine(_Home, "CamInfo.xml")
        Call New XElement("DocumentElement", New XElement("NcData", New XElement("Filename", "P1"), New XElement("DrawingNumber", "Z-1"), New XElement("MaterialThickness", "2,5"), New XElement("ElecStartPlane", "-1,5")),
                          New XElement("NcMachine", New XElement("Machine", "Laser"))).Save(strCamInfo)
        ' A sheet with cells named after columns of NCDATA and one name that is no column.
        Dim strFile As String = Path.Combine(_Home, "P1.xlsx")
        Using wb As New XLWorkbook
            Dim ws = wb.AddWorksheet("Sheet1")
            ws.Cell("A1").Value = "old"
            wb.DefinedNames.Add("Filename", ws.Range("A1"))
            wb.DefinedNames.Add("DrawingNumber", ws.Range("B1"))
            wb.DefinedNames.Add("MaterialThickness", ws.Range("C1"))
            wb.DefinedNames.Add("Other", ws.Range("D1"))
            wb.DefinedNames.Add("ElecStartPlane", ws.Range("E1"))
            ws.Cell("D1").Value = "kept"
            wb.SaveAs(strFile)
        End Using
        RunProgram("PluginExeAppLink.exe", "/hwnd 0 /cmd excel /xml """ & strCamInfo & """ /file """ & strFile & """ /Close")
        Using wb As New XLWorkbook(strFile)
            Dim ws = wb.Worksheet(1)
            ' The thickness and the (negative) start plane, written with a comma, become numbers.
            Assert.Equal({"P1", "Z-1", "2.5", "kept", "-1.5"}, {"A1", "B1", "C1", "D1", "E1"}.Select(Function(c) ws.Cell(c).Value.ToString(Globalization.CultureInfo.InvariantCulture)))
            Assert.True(ws.Cell("C1").Value.IsNumber)
            Assert.True(ws.Cell("E1").Value.IsNumber)
        End Using
    End Sub

    <Fact>
    Public Sub AppLinkWritesTheRecordIntoTheBookmarksOfTheDocument()
        Dim strCamInfo As String = Path.Combine(_Home, "CamInfo.xml")
        Call New XElement("DocumentElement", New XElement("NcData", New XElement("Filename", "P1"), New XElement("Material", "St37"))).Save(strCamInfo)
        ' Bookmarks named after columns (in another case) and one that is no column.
        Dim strFile As String = Path.Combine(_Home, "P1.docx")
        Using doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Create(strFile, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            Dim body As New DocumentFormat.OpenXml.Wordprocessing.Body
            For Each bm In {"FILENAME", "Material", "Other"}.Select(Function(n, i) (n, i))
                body.AppendChild(New DocumentFormat.OpenXml.Wordprocessing.Paragraph(New DocumentFormat.OpenXml.Wordprocessing.BookmarkStart With {.Name = bm.n, .Id = bm.i.ToString},
                    New DocumentFormat.OpenXml.Wordprocessing.Run(New DocumentFormat.OpenXml.Wordprocessing.Text("old")), New DocumentFormat.OpenXml.Wordprocessing.BookmarkEnd With {.Id = bm.i.ToString}))
            Next
            doc.AddMainDocumentPart().Document = New DocumentFormat.OpenXml.Wordprocessing.Document(body)
        End Using
        RunProgram("PluginExeAppLink.exe", "/hwnd 0 /cmd word /xml """ & strCamInfo & """ /file """ & strFile & """")
        Using doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(strFile, False)
            Assert.Equal({"P1", "St37", "old"}, doc.MainDocumentPart.Document.Body.Elements(Of DocumentFormat.OpenXml.Wordprocessing.Paragraph).Select(Function(p) p.InnerText))
        End Using
    End Sub

    <Fact>
    Public Sub AppLinkCreatesTheInventorDocumentWithTheNamedPropertiesFilledFromTheRecord()
        Dim strCamInfo As String = Path.Combine(_Home, "CamInfo.xml")
        Call New XElement("DocumentElement", New XElement("NcData", New XElement("Filename", "P1"), New XElement("Material", "St37"))).Save(strCamInfo)
        SaveSettings("PluginExeAppLink.xml", "InventorProps", "Material;Remark")
        Dim strFile As String = Path.Combine(_Home, "parts", "P1.ipt")
        RunProgram("PluginExeAppLink.exe", "/hwnd 0 /cmd inventor /xml """ & strCamInfo & """ /file """ & strFile & """")
        ' The document is saved under its name; its user properties (the Inventor stand-in's side file) are the ones named,
        ' the column's filled, the other blank.
        Assert.True(File.Exists(strFile))
        Assert.Equal({"Material=St37", "Remark="}, XElement.Load(strFile & ".props.xml").Elements.Select(Function(x) x.@Name & "=" & x.Value))
    End Sub

    <Fact>
    Public Sub AppLinkWritesTheRecordIntoTheSolidEdgeDocumentsCustomProperties()
        Dim strCamInfo As String = Path.Combine(_Home, "CamInfo.xml")
        Call New XElement("DocumentElement", New XElement("NcData", New XElement("Filename", "P1"), New XElement("Material", "St37"))).Save(strCamInfo)
        ' The document's custom properties (the Solid Edge stand-in's side file): two named after columns, one not.
        Dim strFile As String = Path.Combine(_Home, "P1.par")
        File.WriteAllText(strFile, "")
        Call New XElement("Properties", From n In {"Filename", "Material", "Other"} Select New XElement("Property", New XAttribute("Name", n), "old")).Save(strFile & ".props.xml")
        RunProgram("PluginExeAppLink.exe", "/hwnd 0 /cmd solidedge /xml """ & strCamInfo & """ /file """ & strFile & """")
        Assert.Equal({"Filename=P1", "Material=St37", "Other=old"}, XElement.Load(strFile & ".props.xml").Elements.Select(Function(x) x.@Name & "=" & x.Value))
    End Sub

    <Fact>
    Public Sub AppLinkMailFromTheChosenTemplateTakesTheRecordsValues()
        Dim eml As String = File.ReadAllText(MailFromTheChosenTemplate(New XElement("DocumentElement", New XElement("NcData", New XElement("Filename", "P1"), New XElement("Name", "Bracket"), New XElement("Material", "St37"), New XElement("Machine", "Laser")))).Single)
        Assert.Contains("To: planning@example.com", eml)
        Assert.Contains("Subject: Job P1 - Bracket", eml)
        Assert.Contains("Part P1 (Bracket), material St37, machine Laser.", eml)
    End Sub

    <Fact>
    Public Sub AppLinkMailFromTheChosenTemplateWithoutRecordIsShown()
        ' CamInfo.xml without an NcData row: the mail from the template is shown (into the outbox) once.
        Assert.Single(MailFromTheChosenTemplate(New XElement("DocumentElement", New XElement("NcMachine", New XElement("Machine", "Laser")))))
    End Sub

    ''' <summary>The outbox's mails after AppLink's Outlook job on the given CamInfo.xml, the user choosing Job.oft.</summary>
    Private Function MailFromTheChosenTemplate(ByVal xCamInfo As XElement) As String()
        Dim strCamInfo As String = Path.Combine(_Home, "CamInfo.xml")
        xCamInfo.Save(strCamInfo)
        ' An Outlook template with $(column) fields in its subject and body, in the template folder of the settings.
        Dim strTpl As String = Path.Combine(_Home, "oft", "Job.oft")
        Directory.CreateDirectory(Path.GetDirectoryName(strTpl))
        File.Copy(Path.Combine(AppContext.BaseDirectory, "Data", "Job.oft"), strTpl)
        ' AppLink in this process, as its /cmd outlook runs it; the user picks the template in the file dialog.
        Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(_AppDir, "PluginExeAppLink.exe"))
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "PluginExeAppLink.xml"))
        st("OutlookTplDir") = Path.GetDirectoryName(strTpl)
        asm.GetType("PluginExeAppLink.clsGlobal").GetField("StA").SetValue(Nothing, st)
        asm.GetType("PluginExeAppLink.clsMain").GetField("_xml").SetValue(Nothing, strCamInfo)
        Environment.SetEnvironmentVariable("MAPI_STORE", Path.Combine(_Home, "MAPI"))
        Using tmr As New Timer With {.Interval = 500}
            AddHandler tmr.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                         Dim cbFile As ComboBox = f.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                         ' Another window is the program's error message: closed, so that the test ends.
                                         If cbFile Is Nothing Then f.Close() : Continue For
                                         cbFile.Text = strTpl
                                         f.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                                     Next
                                 End Sub
            tmr.Start()
            asm.GetType("PluginExeAppLink.clsOutlook").GetMethod("Open").Invoke(Nothing, {""})
        End Using
        Environment.SetEnvironmentVariable("MAPI_STORE", Nothing)
        Dim strOutbox As String = Path.Combine(_Home, "MAPI", "Outbox")
        Return If(Directory.Exists(strOutbox), Directory.GetFiles(strOutbox, "*.eml"), New String() {})
    End Function

    <Fact>
    Public Sub AppLinkConvertsTheWorkbookIntoAPdfWithItsValues()
        Dim strFile As String = Path.Combine(_Home, "P1.xlsx")
        Using wb As New XLWorkbook
            Dim ws = wb.AddWorksheet("Job")
            ws.Cell("A1").Value = "Filename" : ws.Cell("B1").Value = "P1" : ws.Cell("A2").Value = "Thickness" : ws.Cell("B2").Value = 2.5
            wb.SaveAs(strFile)
        End Using
        RunProgram("PluginExeAppLink.exe", "/hwnd 0 /cmd pdf /file """ & strFile & """")
        Using pdf = UglyToad.PdfPig.PdfDocument.Open(Path.ChangeExtension(strFile, ".pdf"))
            Assert.Equal("Filename P1Thickness 2.5", pdf.GetPage(1).Text)
        End Using
    End Sub

    Private Shared Function Exec(ByVal cnn As DbConnection, ByVal strSql As String) As String()
        Using cmd As DbCommand = cnn.CreateCommand()
            cmd.CommandText = strSql
            Dim dt As New DataTable
            Using r As DbDataReader = cmd.ExecuteReader()
                dt.Load(r)
            End Using
            Return dt.AsEnumerable.Select(Function(dr) String.Join("|", dr.ItemArray)).ToArray
        End Using
    End Function

    Private Sub SaveSettings(ByVal strFile As String, ByVal ParamArray keyValues As String())
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, strFile))
        For i As Integer = 0 To keyValues.Length - 1 Step 2
            st(keyValues(i)) = keyValues(i + 1)
        Next
        st.Save()
    End Sub

    ''' <summary>CAMMAN's database in Camman.xml's DcCnn, open: a copy of the standard one or an empty one; and LayCols.xml.</summary>
    Private Function CammanDb(ByVal bolStandard As Boolean) As DbConnection
        Dim strDb As String = Path.Combine(ComDocsAppDir, "Camman.accdb")
        If bolStandard Then File.Copy(Path.Combine(_AppDir, "Template", "NcData10.accdb"), strDb) Else File.WriteAllBytes(strDb, New Byte() {})
        Dim cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
        cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDb
        cnn.Open()
        Call New XElement("LayCols", New XElement("LayCol", New XElement("Key", "Filename"), New XElement("Caption", "Filename"))).Save(Path.Combine(ComDocsAppDir, "LayCols.xml"))
        SaveSettings("Camman.xml", "DcCnn", "Camman.accdb|MicrosoftAccess|System.Data.OleDb|" & cnn.ConnectionString)
        Return cnn
    End Function

    ''' <summary>077's import: the split database with the reference record REF of machine Bench, whose NC folder holds
    ''' the test bench's results S1.txt and S2.txt of the export SPS.txt.</summary>
    Private Function SpsImport() As DbConnection
        Dim cnn As DbConnection = CammanDb(False)
        Exec(cnn, "CREATE TABLE NCDATA (Filename VARCHAR(225) PRIMARY KEY, Machine VARCHAR(100), MachineSet VARCHAR(10), DrawingNumber VARCHAR(100));" &
                  "CREATE TABLE MACHINE (Machine VARCHAR(100) PRIMARY KEY, DncCall VARCHAR(255), NcDirectory VARCHAR(255), PepsDirectory VARCHAR(255), NcFileExtension VARCHAR(10));" &
                  "CREATE TABLE DATA (Filename VARCHAR(225) PRIMARY KEY, ProgramNumber VARCHAR(225), DataComment VARCHAR(255), Thickness DOUBLE);" &
                  "CREATE TABLE ELECTRODE (Filename VARCHAR(225) PRIMARY KEY, ElecId VARCHAR(50));" &
                  "CREATE TABLE NEST (Filename VARCHAR(225) PRIMARY KEY, NestId VARCHAR(50));" &
                  "CREATE TABLE EXTRA (Filename VARCHAR(225) PRIMARY KEY, Integer01 SMALLINT);" &
                  "INSERT INTO NCDATA VALUES ('REF', 'Bench', '0', 'Z-1');" &
                  "INSERT INTO MACHINE VALUES ('Bench', '', '" & _Nc & "', '" & _Peps & "', 'NC');" &
                  "INSERT INTO DATA VALUES ('REF', 'REF', 'reference', 1.5);" &
                  "INSERT INTO ELECTRODE VALUES ('REF', 'E-REF'); INSERT INTO NEST VALUES ('REF', 'N-REF'); INSERT INTO EXTRA VALUES ('REF', 7)")
        For Each strDir As String In {_Nc, _Peps, _Tmp}
            Directory.CreateDirectory(strDir)
        Next
        ' The test bench's results of the two new records.
        File.WriteAllText(Path.Combine(_Nc, "S1.txt"), "XX")
        File.WriteAllText(Path.Combine(_Nc, "S2.txt"), "XX")
        ' The export, in the test bench's code page 1252: a new name, its reference record and a value of its own per entry.
        Dim strSps As String = Path.Combine(_Home, "SPS.txt")
        File.WriteAllLines(strSps, {"[1]", "Filename=S1", "Referenzdatensatz=REF", "DataComment=Prüfling A neu", "[2]", "Filename=S2", "Referenzdatensatz=REF"}, Text.Encoding.GetEncoding(1252))
        SaveSettings("PluginExePriteRenSps.xml", "WordSpsFile", strSps, "WordTemplate", "", "WordTempFolder", _Tmp)
        Return cnn
    End Function

    <Fact>
    Public Sub PriteRenSpsCopiesTheReferenceRecordForEachEntryOfTheExport()
        Using cnn As DbConnection = SpsImport()
            RunProgram("PluginExePriteRenSps.exe", "/hwnd 0")
            Assert.Equal({"REF|REF|reference|1.5", "S1|S1|Prüfling A neu|1.5", "S2|S2|reference|1.5"}, Exec(cnn, "SELECT * FROM DATA ORDER BY Filename"))
            Assert.Equal({"REF|7", "S1|7", "S2|7"}, Exec(cnn, "SELECT * FROM EXTRA ORDER BY Filename"))
            ' Each new record has its document and its PDF; the results and the export have gone to the temp folder.
            Assert.Equal({"S1.doc", "S1.pdf", "S2.doc", "S2.pdf"}, Directory.GetFiles(_Peps).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Assert.Equal({"S1.txt", "S2.txt", "SPS.txt"}, Directory.GetFiles(_Tmp).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        End Using
    End Sub

    <Fact>
    Public Sub PriteRenSpsPutsTheCurvePictureOfAResultIntoItsDocument()
        Using SpsImport()
            ' S1's result: a curve comparison whose picture the test bench left beside it.
            File.WriteAllText(Path.Combine(_Nc, "S1.txt"), "SG;1;Kurve X1;1;M.mst;M;10;5;3;;2;K1.pcu/.bmp")
            Using bmp As New Bitmap(4, 3)
                bmp.Save(Path.Combine(_Nc, "K1.bmp"), Imaging.ImageFormat.Bmp)
            End Using
            RunProgram("PluginExePriteRenSps.exe", "/hwnd 0")
            ' The picture at its size in S1's document (96 dpi, in EMU); S2's document is made after it.
            Using doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(Path.Combine(_Peps, "S1.doc"), False)
                Assert.Equal({"38100x28575"}, doc.MainDocumentPart.Document.Descendants(Of DocumentFormat.OpenXml.Drawing.Wordprocessing.Extent).Select(Function(e) e.Cx.ToString & "x" & e.Cy.ToString))
            End Using
            Assert.True(File.Exists(Path.Combine(_Peps, "S2.doc")))
        End Using
    End Sub

    <Fact>
    Public Sub PriteRenSpsPrintsTheRecordsOfTheFilesInTheExportFolder()
        Dim strExp As String = Path.Combine(_Home, "export"), strDoc As String = Path.Combine(_Home, "Print1.doc")
        Using cnn As DbConnection = CammanDb(True)
            Exec(cnn, "INSERT INTO NCDATA (Filename, Machine, DataComment) VALUES ('P1', 'Laser', 'first')")
        End Using
        Directory.CreateDirectory(strExp)
        File.WriteAllText(Path.Combine(strExp, "P1.txt"), "")
        SaveSettings("PluginExePriteRenSps.xml", "MachineDefaultMachineExtra03", strExp, "Print1File", strDoc, "Print1Template", "")
        RunProgram("PluginExePriteRenSps.exe", "/hwnd 0 /cmd p1")
        ' Print1.doc holds P1's fields, each caption followed by its value; the export folder's file is printed and gone.
        Using doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(strDoc, False)
            Dim texts As List(Of String) = doc.MainDocumentPart.Document.Body.Descendants(Of DocumentFormat.OpenXml.Wordprocessing.Text).Select(Function(t) t.Text).ToList
            Assert.Equal({"Laser", "P1", "first"}, {"machine", "Filename", "DataComment"}.Select(Function(c) texts(texts.IndexOf(c) + 1)))
        End Using
        Assert.Empty(Directory.GetFiles(strExp))
    End Sub

    <Fact>
    Public Sub PriteRenSpsMergesTheChosenPdfsIntoOne()
        ' 077's /cmd v as its Main starts it: CAMMAN's ApplicationLanguage (unset: the neutral culture "en"), 077's settings and texts.
        PluginExePriteRenSps.clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "Camman.xml"))
        PluginExePriteRenSps.clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "PluginExePriteRenSps.xml"))
        PluginExePriteRenSps.clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExePriteRenSps.Resources", _Home, False)
        PluginExePriteRenSps.clsAllUserSettings.SettingsDefault(PluginExePriteRenSps.clsGlobal.StA)
        PluginExePriteRenSps.clsGlobal.Settings = New PluginExePriteRenSps.clsAllUserSettings(PluginExePriteRenSps.clsGlobal.StA)
        Dim ci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture, uci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        GetType(PluginExePriteRenSps.clsMain).GetMethod("InitCulture", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        ' The user adds the same PDF twice (+, the file dialog), clicks OK and names the merged file.
        Dim strPdf As String = Path.Combine(AppContext.BaseDirectory, "Data", "ElraBexForm.pdf"), strAll As String = Path.Combine(_Home, "All.pdf")
        Try
            Using dlg As New PluginExePriteRenSps.dlgMergeDocs, tmr As New Timer With {.Interval = 500}
                Dim btns As Button() = dlg.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.OfType(Of Button)).ToArray
                AddHandler tmr.Tick, Sub()
                                         For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot dlg).ToArray
                                             Dim cbFile As ComboBox = f.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                             ' Another window is an error message: closed, so that the test ends.
                                             If cbFile Is Nothing Then f.Close() : Continue For
                                             Dim btn As Button = f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save")
                                             cbFile.Text = If(btn.Text = "Open", strPdf, strAll)
                                             btn.PerformClick()
                                         Next
                                     End Sub
                ' Mono's file dialog opens in the folder of the last one (an earlier test's, gone), else on the desktop.
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
                tmr.Start()
                dlg.Show()
                Application.DoEvents()
                btns.First(Function(b) b.Text = "+").PerformClick()
                btns.First(Function(b) b.Text = "+").PerformClick()
                btns.First(Function(b) b.Text = "OK").PerformClick()
            End Using
        Finally
            Globalization.CultureInfo.DefaultThreadCurrentCulture = Nothing
            Globalization.CultureInfo.DefaultThreadCurrentUICulture = Nothing
            Application.CurrentCulture = ci
            Threading.Thread.CurrentThread.CurrentUICulture = uci
        End Try
        Using src = UglyToad.PdfPig.PdfDocument.Open(strPdf), all = UglyToad.PdfPig.PdfDocument.Open(strAll)
            Assert.Equal(2 * src.NumberOfPages, all.NumberOfPages)
        End Using
    End Sub

    <Fact>
    Public Sub PriteRenSpsMachineFromABankFileIsNamedAfterItAndTakesTheSettingsDefaults()
        ' The standard database of CAMMAN's first start, and the settings its close writes.
        Dim strDb As String = Path.Combine(ComDocsAppDir, "Db", "Camman.accdb")
        Directory.CreateDirectory(Path.GetDirectoryName(strDb))
        File.Copy(Path.Combine(AppContext.BaseDirectory, "Template", "NcData10.accdb"), strDb)
        Dim strBanks As String = Path.Combine(_Home, "banks")
        Directory.CreateDirectory(strBanks)
        File.WriteAllText(Path.Combine(strBanks, "Bank1.xml"), "<Bank/>")
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
            cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDb
            SaveSettings("Camman.xml", "DcCnn", "Camman.accdb|MicrosoftAccess|System.Data.OleDb|" & cnn.ConnectionString)
            SaveSettings("PluginExePriteRenSps.xml", "MachineInitDir", strBanks, "MachineDefaultMachineExtra03", "Bench 3")
            ' The user types the Bank file's name into the dialog's focused name box and presses Return.
            RunProgram("PluginExePriteRenSps.exe", "/hwnd 0 /cmd m", "Bank1.xml")
            cnn.Open()
            Assert.Equal({"Bank1|Bench 3"}, Exec(cnn, "SELECT Machine, Machineextra03 FROM MACHINE"))
        End Using
    End Sub

End Class
