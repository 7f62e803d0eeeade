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

    ''' <summary>
    ''' 079 (hyperMILL) and 078 (hyperCAD-S) register with the API's licence before they touch the document: the API
    ''' refuses the id, so each run stops at the program's message with the API's answer and the document stays as it was.
    ''' </summary>
    <Fact>
    Public Sub HyperMillAndHyperCadSStopAtTheRefusedApiLicence()
        Using cnn As DbConnection = NewCammanDb("'P1', 'Mill5', 'Z-100', 'erste'")
            Exec(cnn, "INSERT INTO MACHINE (Machine) VALUES ('Mill5')")
            Dim strDocument As String = Path.Combine(_Home, "P1.hmc")
            Call New XElement("Document", New XElement("Object", New XElement("Tag", New XAttribute("Key", "CAMMAN_FILENAME"), New XAttribute("Type", 2), "alt"))).Save(strDocument)
            Dim strOld As String = File.ReadAllText(strDocument)
            ' 079's dialog hands its settings on to 078's, which the second run then uses as they are.
            PluginExeHyperMill.clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "Camman.xml"))
            PluginExeHyperMill.clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "PluginExeHyperMill.xml"))
            PluginExeHyperMill.clsGlobal.StU = PluginExeHyperMill.clsGlobal.StA
            PluginExeHyperMill.clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExeHyperMill.Resources", _Home, False)
            Dim lstBoxes As New List(Of String)
            Using host As Process = StartHyperCadS(strDocument), tmr As New Timer With {.Interval = 100}
                AddHandler tmr.Tick, Sub()
                                         For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Name = "MessageBoxForm").ToList
                                             lstBoxes.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)))
                                             f.Close()
                                         Next
                                     End Sub
                tmr.Start()
                Try
                    For Each dlg As Form In {New PluginExeHyperMill.dlgRun, New PluginExeHyperCadS.dlgRun}
                        CObj(dlg)._args = New Dictionary(Of String, String) From {{"info", NewCamInfo("P1")}, {"file", strDocument}}
                        dlg.Show()
                        Dim sw As Stopwatch = Stopwatch.StartNew
                        While dlg.Visible AndAlso sw.ElapsedMilliseconds < 60000
                            Application.DoEvents()
                            Threading.Thread.Sleep(20)
                        End While
                    Next
                Finally
                    host.Kill()
                End Try
            End Using
            Dim strRefused As String = "No licence for the hyperMILL API: licence id 'YOUR_API_LICENSE_ID' refused"
            Assert.Equal({strRefused, strRefused}, lstBoxes)
            Assert.Equal(strOld, File.ReadAllText(strDocument))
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
            ' Two libraries: one of a licence module (never licensed here), one without.
            Dim strPdm As String = Path.Combine(_Home, ".local", "share", "TopSolid", "Pdm.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(strPdm))
            Call New XElement("Pdm", New XAttribute("Next", 1), New XElement("Folder", New XAttribute("Id", "F0"), New XAttribute("Name", "")),
                              From l In {"L1", "L2"} Select New XElement("Object", New XAttribute("Id", l), New XAttribute("Type", "Project"), New XAttribute("Name", l), New XAttribute("Library", True),
                                  If(l = "L1", New XElement("Property", New XAttribute("Name", "$TopSolid.Kernel.TX.Properties.LicenseModuleIdentifier"), 12), Nothing))).Save(strPdm)
            RunProgram("PluginExeTopSolid7.exe", "/hwnd 0 /cmd open /filename P1")
            Dim pdm As XElement = XElement.Load(strPdm)
            Dim ids As Object() = Exec(cnn, "SELECT Text04, Text05 FROM NCDATA WHERE Filename = 'P1'").Rows(0).ItemArray
            Dim prj As XElement = pdm.Elements("Object").Single(Function(o) CStr(o.@Id) = CStr(ids(0)))
            Dim doc As XElement = pdm.Elements("Object").Single(Function(o) CStr(o.@Id) = CStr(ids(1)))
            Dim Param = Function(o As XElement, n As String) o.Elements("Parameter").Single(Function(p) p.@Name = n).Value
            ' The project and the document are named after the record and carry its CAMMAN universal ids.
            Assert.Equal({"P1", "CAMMAN.PRJ", "Z-100"}, {prj.@Name, prj.@Domain, Param(prj, "$Description")})
            ' Of the libraries the project references the one without a licence module.
            Assert.Equal({"L2"}, prj.Elements("Reference").Select(Function(r) r.Value))
            Assert.Equal({"P1", "CAMMAN.DOC", "Z-100", prj.@Id}, {doc.@Name, doc.@Domain, Param(doc, "$PartNumber"), doc.@Owner})
            Assert.Equal(New Object() {DBNull.Value, DBNull.Value}, Exec(cnn, "SELECT Text04, Text05 FROM NCDATA WHERE Filename = 'P2'").Rows(0).ItemArray)
        End Using
    End Sub

    ''' <summary>
    ''' 080's template dialogs (new project, new document) on the template table as clsTopSolid7.FillTpl fills it, with a
    ''' company and a user template of the same path and name: the template is shown once, the blank template follows,
    ''' and no error box comes up.
    ''' </summary>
    <Theory>
    <InlineData("dlgTplPrj", "Projects\Std")>
    <InlineData("dlgTplDoc", "Templates\Part")>
    Public Sub TopSolid7TemplateDialogShowsACompanyAndAUserTemplateOfTheSamePathOnceBesideTheBlankTemplate(ByVal strDlg As String, ByVal strTpl As String)
        Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(_AppDir, "PluginExeTopSolid7.exe"))
        asm.GetType("PluginExeTopSolid7.clsGlobal").GetField("RmI").SetValue(Nothing, New MelneNorResources.MelneNorResourceManager("PluginExeTopSolid7.Resources", _Home, False))
        asm.GetType("PluginExeTopSolid7.clsGlobal").GetField("StU").SetValue(Nothing, New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "PluginExeTopSolid7.xml")))
        ' The columns of clsTopSolid7.GetTpl; Typ 1 is a project, 11 a document.
        Dim dt As New DataTable
        For Each strCol As String In {"Id", "Tpl", "TplNam", "Prj", "PrjNam", "Key", "Doc", "DocNam", "DocExt", "Typ", "TypNam"}
            dt.Columns.Add(strCol, If(strCol = "Id" OrElse strCol = "Typ", GetType(Integer), GetType(String)))
        Next
        dt.Rows.Add(1, "T1", "CompanyProjectTemplates", "PC", "Std", "Projects", "", "", "", 1, "Project")
        dt.Rows.Add(2, "T2", "UserProjectTemplates", "PU", "Std", "Projects", "", "", "", 1, "Project")
        dt.Rows.Add(3, "T3", "CompanyDocumentTemplates", "", "", "Templates", "DC", "Part", ".TopPrt", 11, "Document")
        dt.Rows.Add(4, "T4", "UserDocumentTemplates", "", "", "Templates", "DU", "Part", ".TopPrt", 11, "Document")
        Dim lstBoxes As New List(Of String)
        Dim lstKeys As New List(Of String)
        Using dlg As Form = CType(Activator.CreateInstance(asm.GetType("PluginExeTopSolid7." & strDlg)), Form), tmr As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.Cancel, lstBoxes)
            CObj(dlg).pDt = dt
            dlg.Show()
            Dim Walk As Action(Of Infragistics.Win.UltraWinTree.TreeNodesCollection) = Nothing
            Walk = Sub(nodes)
                       For Each n As Infragistics.Win.UltraWinTree.UltraTreeNode In nodes
                           lstKeys.Add(n.Key)
                           Walk(n.Nodes)
                       Next
                   End Sub
            Walk(CType(dlg.Controls.Find("UltraTree1", True).Single, Infragistics.Win.UltraWinTree.UltraTree).Nodes)
            dlg.Close()
        End Using
        Assert.Empty(lstBoxes)
        Assert.Equal({strTpl.Split("\"c)(0), strTpl, "BlankTemplate"}, lstKeys)
    End Sub

End Class
