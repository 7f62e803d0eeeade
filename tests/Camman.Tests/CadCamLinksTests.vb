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
