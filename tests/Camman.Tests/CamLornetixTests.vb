Imports System.Data.Common
Imports System.IO

''' <summary>
''' The Lornetix programs, each run once through its own form on a database and folders made here.
''' Their settings files sit in ComDocsAppDir: any file there is put back afterwards.
''' </summary>
Public Class CamLornetixTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, so the database, the jobs folder
    ''' and the test's input folders never meet another test's files; Dispose deletes it with
    ''' everything in it.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "CamLornetixTests_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _Db As String
    ''' <summary>
    ''' Path of each ComDocsAppDir file this test wrote, mapped to the bytes it held before, or to
    ''' Nothing when it did not exist; Dispose uses it to restore or delete the file.
    ''' </summary>
    Private ReadOnly _Kept As New Dictionary(Of String, Byte())

    Public Sub New()
        ' Called before the first Exec, which looks its factory up by the name System.Data.OleDb.
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Directory.CreateDirectory(Path.Combine(_Dir, "jobs"))
        _Db = Path.Combine(_Dir, "Cam.accdb")
        ' An empty file at the database path, which the schema script on the next line then fills.
        File.WriteAllBytes(_Db, New Byte() {})
        ' The path climbs five folders from the test's output folder to the repository's template;
        ' the whole schema script goes in as one command text.
        Exec(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "../../../../../001_Camman/Template/NcData10.sql")))
        ' The single machine row; its PepsDirectory is the jobs folder, so every job folder the
        ' programs create is checked below that folder.
        Exec("INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory) VALUES ('M1', 1, '" & Path.Combine(_Dir, "jobs") & "')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each kvp In _Kept
            ' A file that existed before the test gets its old bytes back; one the test created is
            ' deleted.
            If kvp.Value Is Nothing Then File.Delete(kvp.Key) Else File.WriteAllBytes(kvp.Key, kvp.Value)
        Next
        Directory.Delete(_Dir, True)
    End Sub

    Private ReadOnly Property CnnStr As String
        Get
            ' The same string goes into every program's config file, so the programs and the
            ' test's own queries open the one database.
            Return "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _Db
        End Get
    End Property

    ''' <summary>
    ''' Opens a new connection for each call; ExecuteScalar gives the first column of the first row,
    ''' or Nothing for statements such as INSERT and UPDATE that return no rows.
    ''' </summary>
    Private Function Exec(strSql As String) As Object
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
            cnn.ConnectionString = CnnStr
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                cmd.CommandText = strSql
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Writes a file of ComDocsAppDir, keeping what stood there for Dispose.</summary>
    Private Sub WriteComDocsFile(strName As String, strText As String)
        Dim strFile As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir, strName)
        ' Only the first write to a path records its old content, so a second write in the same
        ' test cannot replace the saved original with test text.
        If Not _Kept.ContainsKey(strFile) Then _Kept.Add(strFile, If(File.Exists(strFile), File.ReadAllBytes(strFile), Nothing))
        File.WriteAllText(strFile, strText)
    End Sub

    Private Sub WriteConfig(strProgram As String, ParamArray items() As String)
        ' For example, WriteConfig("X", "<DirXml>d</DirXml>") writes X_config.xml as
        ' <config><LogShow>False</LogShow><CamCnnStr>…</CamCnnStr><DirXml>d</DirXml></config>; the
        ' items are joined as they stand, without escaping.
        WriteComDocsFile(strProgram & "_config.xml", "<config><LogShow>False</LogShow><CamCnnStr>" & CnnStr & "</CamCnnStr>" & String.Join("", items) & "</config>")
    End Sub

    Private Function NewDir(strName As String) As String
        ' Returns the full path; a folder that already exists is kept, not replaced.
        Return Directory.CreateDirectory(Path.Combine(_Dir, strName)).FullName
    End Function

    <Fact>
    Public Sub CamLornetixIfaceImportsACalculationWithTwoPositions()
        Dim strXml As String = NewDir("xml"), strBak As String = NewDir("bak")
        ' Renames the only machine, so AUFTRAG, the machine of the stale record below, is the one
        ' whose PepsDirectory is the jobs folder.
        Exec("UPDATE MACHINE SET Machine='AUFTRAG'")
        ' A position of an earlier import that the calculation no longer holds.
        Exec("INSERT INTO NCDATA (Filename, Machine, ProjectNumber, ProjectName, Integer05) VALUES ('14-00200_A_30', 'AUFTRAG', '14-00200', 'A', 0)")
        ' CamJobSubDirs names the subfolder expected in a position's job folder, checked below as
        ' Dokumente.
        WriteConfig("CamLornetixIface", "<DirXml>" & strXml & "</DirXml><DirBak>" & strBak & "</DirBak><CamJobSubDirs>Dokumente</CamJobSubDirs>")
        File.WriteAllText(Path.Combine(strXml, "K1.xml"),
            "<Auftrag><Kalkulation><KalkNr>14-00200</KalkNr><KalkTyp>A</KalkTyp><AuftragsNr>4711</AuftragsNr><Benennung>I220</Benennung><MengeGrobkalk>5</MengeGrobkalk>" &
            "<Positionen><Position><PosNr>10</PosNr><Benennung>Platte</Benennung><Menge>2</Menge></Position>" &
            "<Position><PosNr>20</PosNr><Benennung>Welle</Benennung><Menge>4</Menge></Position></Positionen></Kalkulation></Auftrag>")
        ' Named like position 20's record, so it is expected in that job's Kunden_CAD_Zeichnungen
        ' folder.
        File.WriteAllText(Path.Combine(strXml, "14-00200_A_20.step"), "cad")

        Using frm As New CamLornetixIface.frmMain
            frm.ShowDialog()
        End Using

        Dim dt As New DataTable
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
            cnn.ConnectionString = CnnStr
            cnn.Open()
            Dim cmd As DbCommand = cnn.CreateCommand()
            cmd.CommandText = "SELECT Filename, PartNumber, OrderNumber, Text06, Long01, Long02, Integer05 FROM NCDATA ORDER BY Filename"
            dt.Load(cmd.ExecuteReader())
        End Using
        ' Columns are Filename|PartNumber|OrderNumber|Text06|Long01|Long02|Integer05, and DBNull
        ' shows as empty. Position 10 gives "14-00200_A_10|10|4711|Platte|2|0|0"
        ' (KalkNr_KalkTyp_PosNr, Menge in Long01). The calculation's own row has PartNumber 00000
        ' and MengeGrobkalk 5 in Long02. The earlier record _30, absent from the file, is left
        ' with Integer05 = 1.
        Assert.Equal({"14-00200_A_00000|00000|4711||0|5|0", "14-00200_A_10|10|4711|Platte|2|0|0", "14-00200_A_20|20|4711|Welle|4|0|0", "14-00200_A_30||||0|0|1"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(IsDBNull(v), "", v.ToString)))).ToArray)
        Dim strJobs As String = Path.Combine(_Dir, "jobs")
        Assert.True(Directory.Exists(Path.Combine(strJobs, "14-00200_A_10", "Dokumente")))
        Assert.True(File.Exists(Path.Combine(strJobs, "14-00200_A_20", "Kunden_CAD_Zeichnungen", "14-00200_A_20.step")))
        Assert.True(File.Exists(Path.Combine(strJobs, "14-00200_A_00000", "Erp", "K1.xml")))
        ' The input file ends up in the backup folder, and the input folder is left empty, the
        ' step file included.
        Assert.Equal({Path.Combine(strBak, "K1.xml")}, Directory.GetFiles(strBak))
        Assert.Empty(Directory.GetFiles(strXml))
    End Sub

    <Fact>
    Public Sub CamLornetixIfaceCopiesAFileWithTwoCalculationsIntoBothJobs()
        Dim strXml As String = NewDir("xml"), strBak As String = NewDir("bak")
        Exec("UPDATE MACHINE SET Machine='AUFTRAG'")
        WriteConfig("CamLornetixIface", "<DirXml>" & strXml & "</DirXml><DirBak>" & strBak & "</DirBak>")
        File.WriteAllText(Path.Combine(strXml, "K1.xml"), "<Auftrag>" &
            String.Join("", {"14-00200", "14-00201"}.Select(Function(k) "<Kalkulation><KalkNr>" & k & "</KalkNr><KalkTyp>A</KalkTyp><AuftragsNr>4711</AuftragsNr>" &
                "<Positionen><Position><PosNr>10</PosNr><Benennung>Platte</Benennung><Menge>2</Menge></Position></Positionen></Kalkulation>")) & "</Auftrag>")

        Using frm As New CamLornetixIface.frmMain
            frm.ShowDialog()
        End Using

        ' A file holding two calculations is copied into the Erp folder of each calculation's
        ' 00000 job.
        Assert.True(File.Exists(Path.Combine(_Dir, "jobs", "14-00200_A_00000", "Erp", "K1.xml")))
        Assert.True(File.Exists(Path.Combine(_Dir, "jobs", "14-00201_A_00000", "Erp", "K1.xml")))
        Assert.Equal({Path.Combine(strBak, "K1.xml")}, Directory.GetFiles(strBak))
        Assert.Empty(Directory.GetFiles(strXml))
    End Sub

    <Fact>
    Public Sub CamLornetixIfaceProtocolCopiesTheProtocolIntoItsRecordsFolder()
        Dim strProtocol As String = NewDir("protocol"), strBak As String = NewDir("bak")
        ' The one record with OrderNumber 12345; the protocol file 12345p.pdf is matched to it.
        Exec("INSERT INTO NCDATA (Filename, Machine, PartNumber, ProjectName, OrderNumber) VALUES ('A100', 'M1', '00000', 'S', '12345')")
        WriteConfig("CamLornetixIfaceProtocol", "<DirProtocol>" & strProtocol & "</DirProtocol><DirBak>" & strBak & "</DirBak>")
        File.WriteAllText(Path.Combine(strProtocol, "12345p.pdf"), "protocol")
        ' No record has order 99999: the file only goes to the backup folder.
        File.WriteAllText(Path.Combine(strProtocol, "99999p.pdf"), "other")

        Using frm As New CamLornetixIfaceProtocol.frmMain
            frm.ShowDialog()
        End Using

        Assert.Equal("protocol", File.ReadAllText(Path.Combine(_Dir, "jobs", "A100", "Pruef", "12345p.pdf")))
        ' The unmatched 99999p.pdf creates no job folder: A100 is the only one.
        Assert.Equal({"A100"}, Directory.GetDirectories(Path.Combine(_Dir, "jobs")).Select(Function(d) Path.GetFileName(d)).ToArray)
        Assert.Equal({"12345p.pdf", "99999p.pdf"}, Directory.GetFiles(strBak).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
        Assert.Empty(Directory.GetFiles(strProtocol))
    End Sub

    <Fact>
    Public Sub CamLornetixExistFilesInDirSetsOneFlagToOneAndOneToZero()
        ' Integer01 starts as NULL and Integer02 as 1, so each flag has to change for the assert
        ' to pass.
        Exec("INSERT INTO NCDATA (Filename, Machine, Integer01, Integer02) VALUES ('A100', 'M1', NULL, 1)")
        ' Semicolon-separated Field=folder pairs, each naming a column and the job subfolder
        ' looked at for it.
        WriteConfig("CamLornetixExistFilesInDir", "<CamFilesInDir>Integer01=ifc1files;Integer02=ufcfiles</CamFilesInDir>")
        Directory.CreateDirectory(Path.Combine(_Dir, "jobs", "A100", "ifc1files", "sub"))
        ' The only file lies in a subfolder of ifc1files, so the search has to reach subfolders
        ' for Integer01 to become 1; ufcfiles stays empty, so Integer02 becomes 0.
        File.WriteAllText(Path.Combine(_Dir, "jobs", "A100", "ifc1files", "sub", "A100.nc"), "nc")
        Directory.CreateDirectory(Path.Combine(_Dir, "jobs", "A100", "ufcfiles"))

        Using frm As New CamLornetixExistFilesInDir.frmMain
            frm.ShowDialog()
        End Using

        ' The & joins the two flags into one string in the query, so both are checked in a single
        ' call.
        Assert.Equal("1|0", CStr(Exec("SELECT Integer01 & '|' & Integer02 FROM NCDATA WHERE Filename='A100'")))
    End Sub

    <Fact>
    Public Sub CamLornetixReportWritesTheReportOfAProjectWithTwoPrograms()
        ' Two records of project P1 and one of P2; only F1 and F2 should appear in the report of
        ' P1.
        Exec("INSERT INTO NCDATA (Filename, Machine, ProjectNumber, PartNumber, Text06) VALUES ('F1', 'M1', 'P1', '10', 'Welle'), ('F2', 'M1', 'P1', '20', 'Platte'), ('F3', 'M1', 'P2', '30', 'Rad')")
        ' The DcCnn setting points the report at the test database; LayCols gives Text06 the
        ' caption Benennung, which is expected as a header.
        WriteComDocsFile("Camman.xml", "<Settings><Setting Key=""DcCnn"" Type=""System.String"">Ole|System.Data.OleDb|" & CnnStr & "</Setting></Settings>")
        WriteComDocsFile("LayCols.xml", "<LayCols><LayCol Key=""Text06"" Caption=""Benennung"" /></LayCols>")
        ' Both settings objects are given files in the test folder; StU.xml is checked afterwards
        ' to have been written.
        CamLornetixNx.clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StA.xml"))
        CamLornetixNx.clsGlobal.StU = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StU.xml"))
        ' The project is set before the form is created.
        CamLornetixNx.clsMain._ProjectNumber = "P1"

        Dim strHtml As String
        Using frm As New CamLornetixNx.frmMain
            frm.Show()
            ' Waits up to 30 s for the title to end with "]"; if it never does, the Substring
            ' below reads no report file and the test fails there.
            Dim dtEnd As Date = Now.AddSeconds(30)
            Do Until frm.Text.EndsWith("]") OrElse Now > dtEnd
                Application.DoEvents()
            Loop
            ' The title ends with the report file: " - [file]".
            strHtml = File.ReadAllText(frm.Text.Substring(frm.Text.LastIndexOf("[") + 1).TrimEnd("]"c))
            frm.Close()
        End Using

        ' Splits on "<tr" and drops the text before the first row; each row is split on its data
        ' or header cell tags, and each cell keeps its text up to the next "</".
        Dim lstRows As List(Of String) = strHtml.Split({"<tr"}, StringSplitOptions.None).Skip(1).Select(Function(r) String.Join("|", r.Split({"<td>", "<th align=""left"">"}, StringSplitOptions.None).Skip(1).Select(Function(c) c.Substring(0, c.IndexOf("</"))))).ToList
        ' One header row and the two P1 rows in PartNumber order; empty fields are written as
        ' &nbsp;.
        Assert.Equal({"ProjectNumber|OrderNumber|ProjectName|PartNumber|Benennung|Dateien", "P1|&nbsp;|&nbsp;|10|Welle|0", "P1|&nbsp;|&nbsp;|20|Platte|0"}, lstRows)
        Assert.True(File.Exists(Path.Combine(_Dir, "StU.xml")))
    End Sub

End Class
