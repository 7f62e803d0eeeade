Imports System.Data.Common
Imports System.IO

''' <summary>
''' The CAD/CAM link programs, started as Camman starts them, against the stand-ins of their host programs.
''' </summary>
Partial Public Class AddinProgramsTests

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
