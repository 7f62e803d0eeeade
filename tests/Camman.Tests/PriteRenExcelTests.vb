Imports System.IO
Imports System.Reflection
Imports ClosedXML.Excel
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
        Directory.Delete(_Dir, True)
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
        clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StA.xml"))
        clsGlobal.StU = New MelneNorSettings.MelneNorSettings(Path.Combine(_Dir, "StU.xml"))
        clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExePriteRenExcel.Resources", _Dir, False)
        clsGlobal.Settings = New clsAllUserSettings(clsGlobal.StA) With {.DirTpl = tpl, .FileTpl = Path.Combine(_Dir, "CamExcelTpl.xml"), .FileUid = Path.Combine(_Dir, "Uid.xml")}
        Dim dtTpl = clsGlobal.GetDataTableSchemaTpl()
        dtTpl.Rows.Add("Delivery.xlsx", 0, DBNull.Value, clsAllUserSettings.enumExcelMode.Save, False, outFile, False)
        dtTpl.WriteXml(clsGlobal.Settings.FileTpl)

        Using dlg As New dlgXls(CamInfo())
            dlg.Show()
            Application.DoEvents()
            CType(dlg.GetType.GetProperty("OK_Button", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Button).PerformClick()
        End Using

        Using wb As New XLWorkbook(outFile)
            Assert.Equal("P-100", wb.Worksheet(1).Cell("B2").GetString())
            Assert.Equal("P-200", wb.Worksheet(1).Cell("B3").GetString())
        End Using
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
        Directory.CreateDirectory(Path.Combine(_Dir, "MAPI"))
        Dim ab As New DataTable("Entry")
        For Each c In {"EntryID", "Name", "SMTPAddress", "Department"}
            ab.Columns.Add(c)
        Next
        ab.Rows.Add("1", "Shop Floor", "shop@example.org", "NC")
        ab.Rows.Add("2", "Quality", "qs@example.org", "QS")
        ab.WriteXml(Path.Combine(_Dir, "MAPI", "AddressBook.xml"))
        Dim dt As DataTable = clsGlobal.GetDataTableSchemaRedemption()
        dt.Rows.Add("GetDataTableAddressListFind", "shop", 0, 0, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, DBNull.Value)
        dt.WriteXml(Path.Combine(_Dir, "RedemptionCmd.xml"))
        RunBridge()
        Dim res As DataTable = clsGlobal.GetDataTableSchemaAddressList()
        res.ReadXml(Path.Combine(_Dir, "RedemptionRes.xml"))
        Assert.Equal("shop@example.org", res.Rows.Cast(Of DataRow).Single()("SMTPAddress"))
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
