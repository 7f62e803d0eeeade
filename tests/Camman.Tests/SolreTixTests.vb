Imports System.IO
Imports System.Text

''' <summary>
''' SolreTix (043): /ncfile writes an NC program into the machine's done folder with the CAM database
''' values merged into its header fields. Started from its own command line with a fresh HOME, so its
''' settings folder (HOME/Documents/app) belongs to the test alone.
''' </summary>
Public Class SolreTixTests
    Implements IDisposable

    Private ReadOnly _Home As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "SolreTixTests_" & Guid.NewGuid.ToString("N"))).FullName
    Private ReadOnly _AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))
    Private ReadOnly _Enc As Encoding = Encoding.GetEncoding(1252)

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Home, True)
    End Sub

    <Fact>
    Public Sub NcFileGetsTheDatabaseValuesOfItsProgram()
        Dim strCfgDir As String = Directory.CreateDirectory(Path.Combine(_Home, "Documents", "app")).FullName
        Dim strDone As String = Directory.CreateDirectory(Path.Combine(_Home, "done")).FullName
        Dim strDb As String = Path.Combine(_Home, "NcData10.accdb")
        File.WriteAllBytes(strDb, New Byte() {})
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using cnn As New System.Data.OleDb.Sqlite.AccessConnection()
            cnn.ConnectionString = "Data Source=" & strDb
            cnn.Open()
            Using cmd = cnn.CreateCommand()
                cmd.CommandText = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "../../../../../001_Camman/Template/NcData10.sql")) &
                    ";INSERT INTO NCDATA (Filename, Name, DrawingNumber, Material, Version) VALUES ('AB-12345-01', 'Flange', 'D-200', '1.2379', 3)"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        File.WriteAllText(Path.Combine(strCfgDir, "SolreTix_config.xml"),
            "<DocumentElement><Config><CamProviderName>System.Data.OleDb</CamProviderName><CamCnnStr>Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDb &
            "</CamCnnStr></Config></DocumentElement>")
        File.WriteAllText(Path.Combine(strCfgDir, "SolreTix_config_Ds.xml"),
            "<CFG><MACHINE><ID>M1</ID><DIRT>" & _Home & "</DIRT><DIRC>" & strDone & "</DIRC><DIRE>" & _Home & "</DIRE><EXTS>*.nc</EXTS></MACHINE></CFG>")
        Dim strNc As String = Path.Combine(_Home, "AB-12345-01.nc")
        File.WriteAllText(strNc, String.Join(vbCrLf, {"%", "(#00 12345)", "(#01 OLD NAME)", "(#02 D-100)", "(#03 )", ";#08 1", ";#13 comment", "G0 X0 Y0", "M30"}), _Enc)

        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, "SolreTix.exe") & """ /ncfile " & strNc & " /filename AB-12345-01") With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            Assert.True(p.WaitForExit(60000), "SolreTix did not end")
        End Using

        Assert.Equal({"%", "(#00 12345)", "(#01 Flange)", "(#02 D-200)", "(#03 1.2379)", ";#08 3", ";#13 comment", "G0 X0 Y0", "M30"},
                     File.ReadAllLines(Path.Combine(strDone, "AB-12345-01.nc"), _Enc))
    End Sub

    <Fact>
    Public Sub CheckFindsAMissingDrawingNumberAndAForeignProjectNumber()
        Dim nc As New SolreTix.clsNc()
        nc("Filename").NcValue = "AB-12345-01"
        nc.GetValsFromTxtFile("(#00 99999)" & vbCrLf & "(#02 )")
        Dim strErr As String = nc.Check()
        Assert.Equal(2, strErr.Split({vbCrLf}, StringSplitOptions.None).Length)
        Assert.Single(nc("#00").Err)
        Assert.Single(nc("#02").Err)
        nc("#00").Err.Clear() : nc("#02").Err.Clear()
        nc.GetValsFromTxtFile("(#00 12345)" & vbCrLf & "(#02 D-1)")
        Assert.Equal("", nc.Check())
    End Sub

    ''' <summary>A header value written with a decimal dot keeps its value under a culture with a decimal comma.</summary>
    <Fact>
    Public Sub DecimalDotIsReadAsSuchUnderACommaCulture()
        Dim ci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim nc As New SolreTix.clsNc()
            nc.GetValsFromTxtFile("(#11 12.5)")
            Assert.Equal(12.5, CDbl(nc("#11").DbValue))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub

    ''' <summary>/nextdrawingindex copies the NC programs of a machine's ALT folder and takes the tool files (t*.tap, t*.ini) along with them.</summary>
    <Fact>
    Public Sub ToolFilesAreToldByTheirName()
        Assert.True(SolreTix.clsGlobal.IsToolFile(Path.Combine(_Home, "ALT", "tAB-12345-01.ini")))
        Assert.False(SolreTix.clsGlobal.IsToolFile(Path.Combine(_Home, "ALT", "AB-12345-01.arc")))
    End Sub

    ''' <summary>
    ''' /nextdrawingindex: the user takes the offered index 1 with Return (xdotool); the copy of a program whose ";#11"
    ''' tag stands on its last line, without a line feed, gets that index.
    ''' </summary>
    <Fact>
    Public Sub NextDrawingIndexSetsTheTagOnTheLastLine()
        Dim strCfgDir As String = Directory.CreateDirectory(Path.Combine(_Home, "Documents", "app")).FullName
        Dim strT As String = Directory.CreateDirectory(Path.Combine(_Home, "M1", "T")).FullName
        Directory.CreateDirectory(Path.Combine(_Home, "log"))
        File.WriteAllText(Path.Combine(_Home, "list.xlsx"), "")
        File.WriteAllText(Path.Combine(strCfgDir, "SolreTix_config.xml"),
            "<DocumentElement><Config><LogDir>" & Path.Combine(_Home, "log") & "</LogDir><Xlsx>" & Path.Combine(_Home, "list.xlsx") & "</Xlsx></Config></DocumentElement>")
        File.WriteAllText(Path.Combine(strCfgDir, "SolreTix_config_Ds.xml"),
            "<CFG><MACHINE><ID>M1</ID><DIRT>" & strT & "</DIRT><DIRC>" & Path.Combine(_Home, "M1", "DONE") & "</DIRC><DIRE>" & _Home & "</DIRE><EXTS>*.arc</EXTS></MACHINE></CFG>")
        Directory.CreateDirectory(Path.Combine(_Home, "M1", "ALT"))
        File.WriteAllText(Path.Combine(_Home, "M1", "ALT", "AB-12345-01.arc"), "%" & vbCrLf & "G0 X0 Y0" & vbCrLf & ";#11 A", _Enc)

        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, "SolreTix.exe") & """ /nextdrawingindex") With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            Process.Start("timeout", "30 xdotool search --sync --name Zeichnung sleep 1 key Return").WaitForExit()
            Assert.True(p.WaitForExit(60000), "SolreTix did not end")
        End Using

        Assert.Equal("%" & vbCrLf & "G0 X0 Y0" & vbCrLf & ";#11 1", File.ReadAllText(Path.Combine(strT, "AB-12345-01.arc"), _Enc))
    End Sub

    ''' <summary>/machine: the list editor saves its one machine unchanged on OK.</summary>
    <Fact>
    Public Sub MachineListKeepsItsOnlyMachineOnOk()
        Dim ds As New SolreTix.clsDsCfg()
        ds.Tables("MACHINE").Rows.Add("M1", "/t", "/c", "/e", "*.nc")
        ds.AcceptChanges()
        Using dlg As New SolreTix.dlgCfg()
            dlg.UltraGridInit(ds.Tables("MACHINE"), 2)
            dlg.Show()
            Application.DoEvents()
            dlg.AcceptButton.PerformClick()
        End Using
        Assert.Equal({"M1", "/t"}, {ds.Tables("MACHINE").Rows(0)("ID"), ds.Tables("MACHINE").Rows(0)("DIRT")})
    End Sub

    ''' <summary>
    ''' /cfg on a fresh install (no settings folder yet): in its dialog (700x400, captioned with the file) the user clicks the
    ''' first cell, tabs to CamProviderName, types the database there and in CamCnnStr and clicks OK (xdotool): the file holds them.
    ''' </summary>
    <Fact>
    Public Sub CfgOkOnAFreshInstallSavesTheTypedSettings()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, "SolreTix.exe") & """ /cfg") With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            Process.Start("timeout", "30 xdotool search --sync --name SolreTix_config.xml sleep 1 mousemove --window %1 90 33 click 1 sleep 0.5 key Tab Tab sleep 1 type System.Data.OleDb").WaitForExit()
            Process.Start("xdotool", "key Tab type ""Data Source=/tmp/x.accdb""").WaitForExit()
            Process.Start("xdotool", "search --name SolreTix_config.xml mousemove --window %1 556 379 click 1").WaitForExit()
            Assert.True(p.WaitForExit(60000), "SolreTix did not end")
        End Using
        Dim cfg As XElement = XElement.Load(Path.Combine(_Home, "Documents", "app", "SolreTix_config.xml")).Element("Config")
        Assert.Equal({"System.Data.OleDb", "Data Source=/tmp/x.accdb"}, {cfg.Element("CamProviderName").Value, cfg.Element("CamCnnStr").Value})
    End Sub

End Class
