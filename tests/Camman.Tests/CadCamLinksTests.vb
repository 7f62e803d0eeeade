Imports System.Data.Common
Imports System.IO

''' <summary>
''' The CAD/CAM link programs, started as Camman starts them, against the stand-ins of their host programs.
''' </summary>
Partial Public Class AddinProgramsTests

    ''' <summary>The hyperCAD-S stand-in running with the document open, as a user has it.</summary>
    Private Function StartHyperCadS(ByVal strDocument As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, "hmc.exe") & """ -o """ & strDocument & """") With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        Dim p As Process = Process.Start(psi)
        Dim strRunning As String = Path.Combine(Path.GetTempPath(), "hyperCAD-S", p.Id & ".xml")
        For i As Integer = 1 To 300
            If File.Exists(strRunning) Then Return p
            Threading.Thread.Sleep(100)
        Next
        p.Kill()
        Throw New TimeoutException("hmc.exe did not start")
    End Function

    <Fact>
    Public Sub HyperCadSWritesTheRecordsCammanTagsIntoTheDocument()
        Using cnn As DbConnection = NewCammanDb("'P1', 'Mill5', 'Z-100', 'erste'", "'P2', 'Mill5', 'Z-200', 'zweite'")
            Exec(cnn, "INSERT INTO MACHINE (Machine) VALUES ('Mill5')")
            Dim strDocument As String = Path.Combine(_Home, "P1.hmc")
            Call New XElement("Document", New XElement("Object",
                                  From k In {"CAMMAN_FILENAME", "CAMMAN_DRAWINGNUMBER", "CAMMAN_MACHINE", "OTHER"} Select New XElement("Tag", New XAttribute("Key", k), New XAttribute("Type", 2), "alt"))).Save(strDocument)
            Using host As Process = StartHyperCadS(strDocument)
                Try
                    RunProgram("PluginExeHyperCadS.exe", "/hwnd 0 /info " & NewCamInfo("P1") & " /file " & strDocument)
                Finally
                    host.Kill()
                End Try
            End Using
            ' Each CAMMAN_<COLUMN> tag takes the record's value (MACHINE from the machine row); other tags stay.
            Assert.Equal({"P1", "Z-100", "Mill5", "alt"}, XElement.Load(strDocument).Element("Object").Elements("Tag").Select(Function(t) t.Value))
            Assert.Equal(New Object() {DBNull.Value}, Exec(cnn, "SELECT Programmer FROM NCDATA WHERE Filename = 'P2'").Rows(0).ItemArray)
            Assert.False(IsDBNull(Exec(cnn, "SELECT LastEditDate FROM NCDATA WHERE Filename = 'P1'").Rows(0)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub HyperMillWritesTheRecordsCammanJoblistPropertiesIntoTheDocument()
        Using cnn As DbConnection = NewCammanDb("'P1', 'Mill5', 'Z-100', 'erste'")
            Exec(cnn, "INSERT INTO MACHINE (Machine) VALUES ('Mill5')")
            ' The job list already lies in the document's project folder: nothing to rename, so no question is asked.
            Dim strDocument As String = Path.Combine(_Home, "P1.hmc")
            Call New XElement("Document", New XElement("Property", New XAttribute("Name", "ProjectDir"), _Home),
                              New XElement("Joblist", New XAttribute("UUID", "J1"), New XAttribute("Name", "OP10"),
                                           New XElement("Property", New XAttribute("Name", "JLPof"), _Home & "\OP10\OP10.pof"),
                                           New XElement("Property", New XAttribute("Name", "NcDir"), _Home & "\OP10\NC"))).Save(strDocument)
            Using host As Process = StartHyperCadS(strDocument)
                Try
                    RunProgram("PluginExeHyperMill.exe", "/hwnd 0 /info " & NewCamInfo("P1") & " /file " & strDocument)
                Finally
                    host.Kill()
                End Try
            End Using
            ' The default comments of the settings take the record's values ($(FileName), $(Name) empty, $(DataComment)).
            Dim jl As XElement = XElement.Load(strDocument).Element("Joblist")
            Dim Prop = Function(n As String) jl.Elements("Property").Single(Function(p) p.@Name = n).Value
            Assert.Equal({"OP10", "Dateiname = P1", "Bezeichnung =", "Zeichnungsnummer = Z-100", "erste"},
                         {jl.@Name, Prop("JLComment1"), Prop("JLComment2"), Prop("JLComment3"), Prop("JLComment10")})
        End Using
    End Sub

    <Fact>
    Public Sub MSolidCamOpenWritesTheRecordsCamPropertiesIntoTheDocument()
        ' CamCadPropsSet.xml (Camman's data folder) names the properties to write: those with Update = 1.
        Dim strProps As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "CamCadPropsSet.xml")
        Dim oldProps As Byte() = If(File.Exists(strProps), File.ReadAllBytes(strProps), Nothing)
        Dim strPart As String = Path.Combine(_Home, "P1.sldprt")
        File.WriteAllText(strPart, "")
        ' The record and its machine, as Camman's program call hands them.
        Dim ds As New DataSet
        ds.Tables.Add("NCDATA").Columns.AddRange({New DataColumn("Filename"), New DataColumn("DrawingNumber"), New DataColumn("DataComment")})
        ds.Tables("NCDATA").Rows.Add("P1", "Z-100", "erste")
        ds.Tables.Add("MACHINE").Columns.AddRange({New DataColumn("Machine"), New DataColumn("NcExportFileExtensions")})
        ds.Tables("MACHINE").Rows.Add("Mill5", DBNull.Value)
        Dim names As String() = {"CAM_D_FILENAME", "CAM_D_DRAWINGNUMBER", "CAM_M_MACHINE", "CAM_D_DATACOMMENT"}
        Try
            Call New XElement("DocumentElement", From n In names Select New XElement("PropsSet", New XElement("Name", n), New XElement("Update", If(n = "CAM_D_DATACOMMENT", 0, 1)))).Save(strProps)
            Assert.Equal(1, New PluginMSolidCam.Plugin().Open("", strPart, "", ds))
        Finally
            If oldProps Is Nothing Then File.Delete(strProps) Else File.WriteAllBytes(strProps, oldProps)
        End Try
        ' SolidCAM CAD (the default mode) has the record's document open with its properties, kept in its side file.
        Dim props As XElement = XElement.Load(strPart & ".props.xml")
        Assert.Equal({"P1", "Z-100", "Mill5", ""}, names.Select(Function(n) If(props.Elements.FirstOrDefault(Function(x) x.@Name = n)?.Value, "")))
    End Sub

    <Fact>
    Public Sub TopSolid7OpenCreatesProjectAndDocumentAndWritesThePdmIdsBack()
        Using cnn As DbConnection = NewCammanDb("'P1', 'Mill5', 'Z-100', 'erste'", "'P2', 'Mill5', 'Z-200', 'zweite'")
            Exec(cnn, "INSERT INTO MACHINE (Machine) VALUES ('Mill5')")
            ' The drawing number goes into the project's $Description and the document's $PartNumber.
            Call New XElement("DocumentElement", New XElement("PropsSet", New XElement("Name", "DRAWINGNUMBER"),
                                  New XElement("TsPrjParaName", "$Description"), New XElement("TsDocParaName", "$PartNumber"))).Save(Path.Combine(ComDocsAppDir, "PluginExeTopSolid7_CamCadPropsSet.xml"))
            RunProgram("PluginExeTopSolid7.exe", "/hwnd 0 /cmd open /filename P1")
            Dim pdm As XElement = XElement.Load(Path.Combine(_Home, ".local", "share", "TopSolid", "Pdm.xml"))
            Dim ids As Object() = Exec(cnn, "SELECT Text04, Text05 FROM NCDATA WHERE Filename = 'P1'").Rows(0).ItemArray
            Dim prj As XElement = pdm.Elements("Object").Single(Function(o) CStr(o.@Id) = CStr(ids(0)))
            Dim doc As XElement = pdm.Elements("Object").Single(Function(o) CStr(o.@Id) = CStr(ids(1)))
            Dim Param = Function(o As XElement, n As String) o.Elements("Parameter").Single(Function(p) p.@Name = n).Value
            ' The project and the document are named after the record and carry its CAMMAN universal ids.
            Assert.Equal({"P1", "CAMMAN.PRJ", "Z-100"}, {prj.@Name, prj.@Domain, Param(prj, "$Description")})
            Assert.Equal({"P1", "CAMMAN.DOC", "Z-100", prj.@Id}, {doc.@Name, doc.@Domain, Param(doc, "$PartNumber"), doc.@Owner})
            Assert.Equal(New Object() {DBNull.Value, DBNull.Value}, Exec(cnn, "SELECT Text04, Text05 FROM NCDATA WHERE Filename = 'P2'").Rows(0).ItemArray)
        End Using
    End Sub

End Class
