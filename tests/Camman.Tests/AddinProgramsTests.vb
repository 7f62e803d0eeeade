Imports System.Data.Common
Imports System.IO
Imports System.Text

''' <summary>
''' The add-in programs (PluginExe) started from their own command lines, as Camman starts them, each with a
''' fresh HOME so that its data folder (HOME/Documents/CAMMAN) belongs to the test alone.
''' </summary>
Public Class AddinProgramsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own HOME folder; the "N"
    ''' format gives a GUID without hyphens.
    ''' </summary>
    Private ReadOnly _Home As String = Path.Combine(Path.GetTempPath(), "AddinProgramsTests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Five levels up from the test output directory is the folder that holds bin/app, where the
    ''' programs run here are built; the full path keeps the quoted program path in RunProgram
    ''' absolute.
    ''' </summary>
    Private ReadOnly _AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))

    Public Sub New()
        ' OpenDb looks up the "System.Data.OleDb" factory through DbProviderFactories, so the
        ' registration has to happen before any test opens a database.
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        ' Creating the data folder also creates _Home and its Documents folder, which Dispose
        ' deletes again.
        Directory.CreateDirectory(ComDocsAppDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes everything the programs wrote under HOME, databases and
        ' settings included.
        Directory.Delete(_Home, True)
    End Sub

    Private ReadOnly Property ComDocsAppDir As String
        Get
            ' Every program started by RunProgram sees _Home as HOME, so this is the data folder
            ' it reads and writes.
            Return Path.Combine(_Home, "Documents", "CAMMAN")
        End Get
    End Property

    Private Sub RunProgram(ByVal strExe As String, ByVal strArgs As String)
        ' The program path is quoted, but strArgs is passed as it is. EnvironmentVariables only
        ' take effect with UseShellExecute = False.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, strExe) & """ " & strArgs) With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        psi.EnvironmentVariables("LANG") = "en_US.UTF-8"
        ' MONO_IOMAP=all makes Mono ignore case and accept backslashes in paths.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            ' Only the end of the process is checked, not its exit code; each test judges the run
            ' by the files and tables it leaves. A timeout fails the test after 60 s.
            Assert.True(p.WaitForExit(60000), strExe & " did not end")
        End Using
    End Sub

    ''' <summary>A database made from a schema file, opened through the Access stand-in.</summary>
    Private Function OpenDb(ByVal strDb As String, Optional ByVal strSchema As String = Nothing) As DbConnection
        ' With a schema the file is truncated to empty first, so the schema runs on a blank
        ' database; without one, an existing file is opened as it is.
        If strSchema IsNot Nothing Then File.WriteAllBytes(strDb, New Byte() {})
        Dim cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
        cnn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDb
        cnn.Open()
        ' The schema path is relative to the same root that _AppDir goes up to, and the whole file
        ' is sent as one command.
        If strSchema IsNot Nothing Then Exec(cnn, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "../../../../..", strSchema)))
        Return cnn
    End Function

    ''' <summary>
    ''' Serves for both queries and plain statements; a statement that returns no rows gives an
    ''' empty table.
    ''' </summary>
    Private Shared Function Exec(ByVal cnn As DbConnection, ByVal strSql As String) As DataTable
        Using cmd As DbCommand = cnn.CreateCommand()
            cmd.CommandText = strSql
            Dim dt As New DataTable
            Using r As DbDataReader = cmd.ExecuteReader()
                dt.Load(r)
            End Using
            Return dt
        End Using
    End Function

    <Fact>
    Public Sub PriteRenPnlUniShortensFieldSixOfEachLine()
        Dim strFile As String = Path.Combine(_Home, "cams.txt")
        File.WriteAllLines(strFile, {"M|P|D|N|T|" & String.Join("-", Enumerable.Repeat("ABCDEF", 9)) & "|x",
                                     "M|P|D|N|T|" & New String("Z"c, 60)}, Encoding.Default)
        ' The output name is the input name with the suffix before the extension: cams.txt becomes
        ' cams_S.txt.
        RunProgram("PluginExePriteRenPnlUni.exe", "/file " & strFile & " /suffix _S")
        ' Hyphens go first (62 -> 54 characters), then the field is cut to 50.
        Assert.Equal({"M|P|D|N|T|" & String.Concat(Enumerable.Repeat("ABCDEF", 9)).Substring(0, 50) & "|x",
                      "M|P|D|N|T|" & New String("Z"c, 50)}, File.ReadAllLines(Path.Combine(_Home, "cams_S.txt")))
    End Sub

    <Fact>
    Public Sub PriroTraImportsTheCsvIntoAFreshImportDatabaseAndUpdatesChangedRecords()
        Dim strDir As String = Path.Combine(ComDocsAppDir, "PluginExePriroTra")
        Directory.CreateDirectory(strDir)
        Dim strCsv As String = Path.Combine(strDir, "CMST_BIOS_IMPORT.csv")
        ' The connection stays open across both runs, so the test reads the same database file the
        ' program fills.
        Using cnn As DbConnection = OpenDb(Path.Combine(strDir, "CMST_BIOS_IMPORT.mdb"), "021_PluginExePriroTra/Template/CMST_BIOS_IMPORT.sql")
            ' Field 1 becomes Filename and field 2 DrawingNumber, field 3 goes to EXTRA.Text04,
            ' and field 5 is added to the comment on a new line. Adresstext is the first three
            ' characters of Filename, for example "K100 A" gives "K10".
            File.WriteAllLines(strCsv, {"K100 A|P100|D100|Teil eins|Zeile 2", "K200 B|P200|D200|Teil zwei|"}, Encoding.GetEncoding(1252))
            RunProgram("PluginExePriroTra.exe", "")
            Dim dt As DataTable = Exec(cnn, "SELECT Filename, Machine, DrawingNumber, Name, Adresstext, DataComment FROM DATA ORDER BY Filename")
            Assert.Equal({"K100 A|BIOS2000|P100|Teil eins|K10|Teil eins" & Environment.NewLine & "Zeile 2", "K200 B|BIOS2000|P200|Teil zwei|K20|Teil zwei"},
                         dt.AsEnumerable.Select(Function(dr) String.Join("|", dr.ItemArray)))
            Assert.Equal("D100", Exec(cnn, "SELECT Text04 FROM EXTRA WHERE Filename = 'K100 A'").Rows(0)(0))
            ' Both records bring the same machine, which is stored once.
            Assert.Equal(1, Exec(cnn, "SELECT Machine FROM MACHINE").Rows.Count)

            ' Next export: one record changed.
            File.WriteAllLines(strCsv, {"K100 A|P101|D101|Teil eins neu", "K200 B|P200|D200|Teil zwei|"}, Encoding.GetEncoding(1252))
            ' Second run on the same database: K100 A gets new values and loses its fifth field,
            ' while K200 B is unchanged.
            RunProgram("PluginExePriroTra.exe", "")
            dt = Exec(cnn, "SELECT Filename, DrawingNumber, Text04, Name FROM NCDATA ORDER BY Filename")
            Assert.Equal({"K100 A|P101|D101|Teil eins neu", "K200 B|P200|D200|Teil zwei"}, dt.AsEnumerable.Select(Function(dr) String.Join("|", dr.ItemArray)))
        End Using
    End Sub

    ''' <summary>Camman's standard database with the given NCDATA rows, set as Camman's data connection.</summary>
    Private Function NewCammanDb(ByVal ParamArray rows As String()) As DbConnection
        ' The fixed name in the data folder ties the database to this test's HOME.
        Dim strDb As String = Path.Combine(ComDocsAppDir, "Camman.accdb")
        Dim cnn As DbConnection = OpenDb(strDb, "001_Camman/Template/NcData10.sql")
        For Each strRow As String In rows
            ' Each row is spliced in as an SQL value list, so it must hold four literals in the
            ' column order Filename, Machine, DrawingNumber, DataComment.
            Exec(cnn, "INSERT INTO NCDATA (Filename, Machine, DrawingNumber, DataComment) VALUES (" & strRow & ")")
        Next
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "Camman.xml"))
        ' This points the programs at the test database; the value is the pipe-separated name,
        ' kind, provider and connection string.
        st("DcCnn") = "Camman.accdb|MicrosoftAccess|System.Data.OleDb|Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDb
        st.Save()
        Return cnn
    End Function

    ''' <summary>The CamInfo.xml that Camman hands to a program: the selected NCDATA records.</summary>
    Private Function NewCamInfo(ByVal ParamArray filenames As String()) As String
        Dim strFile As String = Path.Combine(_Home, "CamInfo.xml")
        ' Writes one NCDATA element per filename with only its Filename. The returned path is
        ' passed after /filename.
        Call New XElement("CamInfo", filenames.Select(Function(f) New XElement("NCDATA", New XElement("Filename", f)))).Save(strFile)
        Return strFile
    End Function

    <Fact>
    Public Sub PriteRenGuixtFillsItsCsvTemplateForTheRecordsAndStartsGuiXt()
        ' P3 is left out of CamInfo, so it must not appear in the CSV. P1's comment holds an empty
        ' line between its two text lines.
        Using cnn As DbConnection = NewCammanDb("'P1', 'Laser', 'Z-1', 'erste Zeile' || char(10) || char(10) || 'zweite Zeile'", "'P2', 'Punch', 'A/B', 'kurz'", "'P3', 'Punch', 'C', 'nicht gewählt'")
            Dim strDir As String = Path.Combine(ComDocsAppDir, "PluginExePriteRenGuixt")
            Directory.CreateDirectory(strDir)
            File.WriteAllText(Path.Combine(strDir, "CamGuixtTpl.csv"), "$(Filename);$(Machine);$(DrawingNumber(1,'/'));$(DataComment(1,5));$(Unknown)")
            ' With CsvDir set to _Home, the filled CSV is written where the assertion reads it.
            Call New XElement("Cmds", New XElement("Cmd", New XAttribute("Key", "GuiXt"), New XAttribute("Caption", "SAP GuiXT"),
                                                   New XAttribute("Prg", Path.Combine(_AppDir, "guixt.exe")), New XAttribute("Args", "$(CSV)"),
                                                   New XAttribute("CsvDir", _Home))).Save(Path.Combine(ComDocsAppDir, "PluginExePriteRenGuixt_DsCmd.xml"))
            RunProgram("PluginExePriteRenGuixt.exe", "/hwnd 0 /filename " & NewCamInfo("P1", "P2"))
            ' The one command runs at once: a line per record, line 1 of the comment cut to 5, part 1 of the drawing number.
            Assert.Equal({"P1;Laser;;zweit;", "P2;Punch;B;;"}, File.ReadAllLines(Path.Combine(_Home, "CamGuixt.csv")))
        End Using
    End Sub

    <Fact>
    Public Sub PowerMillCreatesTheProjectAndSetsTheRecordsValuesAsParameters()
        Dim strProject As String = Path.Combine(_Home, "Projects", "P1")
        ' The file is loaded again on each call, so each pass of the loop sees the parameters the
        ' latest run wrote.
        Dim Params = Function() XElement.Load(Path.Combine(strProject, "PowerMILL.params.xml")).Elements("Parameter").ToDictionary(Function(el) CStr(el.Attribute("Name")), Function(el) el.Value)
        ' The second run on the same project must replace the drawing number that the first run
        ' set.
        For Each strDrawing As String In {"Z-100", "Z-101"}
            File.WriteAllText(Path.Combine(_Home, "CamInfo.xml"), "<CamInfo><NcData><Filename>P1</Filename><DrawingNumber>" & strDrawing & "</DrawingNumber></NcData></CamInfo>")
            RunProgram("PluginExePowerMill.exe", "/hwnd 0 /info " & Path.Combine(_Home, "CamInfo.xml") & " /file " & strProject)
            ' A property set of the record's columns (by default the DCAM names), kept by the project.
            Assert.Equal({"P1", strDrawing, "partnumber"}, {Params()("dcam_program_name"), Params()("dcam_program_number"), Params()("dcam_part_number")})
        Next
    End Sub

    <Fact>
    Public Sub MazatrolImportsTheViewersHtmlIntoTheProgramsRecord()
        ' Only 4711 matches the file name below; 4712 has to stay empty.
        Using cnn As DbConnection = NewCammanDb("'4711', 'Mazak', NULL, NULL", "'4712', 'Mazak', NULL, NULL")
            Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "PluginExeMazatrol.xml"))
            ' Points the program at the viewer it starts, built beside the other programs.
            st("Prg") = Path.Combine(_AppDir, "MazatrolViewer.exe")
            st.Save()
            Dim strFile As String = Path.Combine(_Home, "4711.PBG")
            File.WriteAllText(strFile, "")
            ' A fixed time, so the stored LastEditDate can be compared exactly.
            File.SetLastWriteTime(strFile, New Date(2025, 3, 4, 5, 6, 7))
            RunProgram("PluginExeMazatrol.exe", "/hwnd 0 /file " & strFile)
            Dim dt As DataTable = Exec(cnn, "SELECT Filename, ProgramNumber, LastEditDate FROM NCDATA ORDER BY Filename")
            ' DataRow values are joined through ToString, so the date is compared in the current
            ' culture, and the NULLs of 4712 show as empty fields.
            Assert.Equal({"4711|4711|" & New Date(2025, 3, 4, 5, 6, 7).ToString, "4712||"}, dt.AsEnumerable.Select(Function(dr) String.Join("|", dr.ItemArray)))
        End Using
    End Sub

End Class
