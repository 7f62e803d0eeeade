Imports System.Data.Common
Imports System.IO
Imports System.Reflection

''' <summary>
''' The add-in programs 053 (EMB5 CSV), 055 (Trumpf NC status steps), 063 (bill of materials) and 076 (DataPilot):
''' the command-line ones started as Camman starts them, with a fresh HOME; the dialogs opened in the test.
''' </summary>
Public Class AddinPrograms2Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path. It serves as HOME for the
    ''' programs started and is deleted whole in Dispose.
    ''' </summary>
    Private ReadOnly _Home As String = Path.Combine(Path.GetTempPath(), "AddinPrograms2Tests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Goes five folders up from the test's output folder to bin/app, where the program executables
    ''' are started from.
    ''' </summary>
    Private ReadOnly _AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))

    ''' <summary>
    ''' Registering the Access factory lets DbProviderFactories resolve "System.Data.OleDb" in
    ''' NewDb. Creating ComDocsAppDir also creates _Home, so Dispose always finds it.
    ''' </summary>
    Public Sub New()
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Directory.CreateDirectory(ComDocsAppDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Home, True)
    End Sub

    ''' <summary>
    ''' Documents/CAMMAN under _Home, where the tests write settings files, templates and database
    ''' files.
    ''' </summary>
    Private ReadOnly Property ComDocsAppDir As String
        Get
            Return Path.Combine(_Home, "Documents", "CAMMAN")
        End Get
    End Property

    ''' <summary>
    ''' Runs the executable under mono with HOME set to _Home. MONO_IOMAP=all makes Mono match paths
    ''' without regard to case and backslashes. The test fails only if the process runs past 60
    ''' seconds; its exit code is not checked.
    ''' </summary>
    Private Sub RunProgram(ByVal strExe As String, ByVal strArgs As String)
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_AppDir, strExe) & """ " & strArgs) With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        psi.EnvironmentVariables("LANG") = "en_US.UTF-8"
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            Assert.True(p.WaitForExit(60000), strExe & " did not end")
        End Using
    End Sub

    ''' <summary>A database file made by the SQL given, opened through the Access stand-in and set as setting strKey of strSettingsFile.</summary>
    Private Function NewDb(ByVal strName As String, ByVal strSql As String, ByVal strSettingsFile As String, ByVal strKey As String) As DbConnection
        ' The database file is first written with zero bytes, then opened through the OleDb
        ' factory, and the SQL is run on it. The connection is returned open, and the caller
        ' disposes it.
        Dim strDb As String = Path.Combine(ComDocsAppDir, strName)
        File.WriteAllBytes(strDb, New Byte() {})
        Dim cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
        cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDb
        cnn.Open()
        Exec(cnn, strSql)
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, strSettingsFile))
        ' The setting value is the file name, type, provider and connection string joined by "|",
        ' e.g. "Camman.accdb|MicrosoftAccess|System.Data.OleDb|Provider=...;Data Source=<path>".
        st(strKey) = strName & "|MicrosoftAccess|System.Data.OleDb|" & cnn.ConnectionString
        st.Save()
        Return cnn
    End Function

    ''' <summary>
    ''' Reads any result into a DataTable and joins each row's values with "|", e.g. P1 and 9 give
    ''' "P1|9". A statement that returns no rows gives an empty array.
    ''' </summary>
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

    ''' <summary>
    ''' Reads a file by its path relative to the folder five levels above the output folder, the
    ''' same root as _AppDir's.
    ''' </summary>
    Private Shared ReadOnly Property Schema(ByVal strFile As String) As String
        Get
            Return File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "../../../../..", strFile))
        End Get
    End Property

    <Fact>
    Public Sub PriteRenEmb5WritesTheRecordIntoTheCsvTemplate()
        ' The schema comes from the template's SQL, and the connection goes into Camman.xml as
        ' DcCnn.
        Using cnn As DbConnection = NewDb("Camman.accdb", Schema("001_Camman/Template/NcData10.sql"), "Camman.xml", "DcCnn")
            ' Two records are inserted, but only P1 is asked for, so P2 must not appear in the
            ' CSV.
            Exec(cnn, "INSERT INTO NCDATA (Filename, Machine, DrawingNumber, DataComment, MaterialThickness) VALUES ('P1', 'Laser', 'Z-1/A', 'a;b', 2.5), ('P2', 'Punch', 'Z-2', '', 1)")
            ' Each $(column) of the template's second line is filled from the record. The expected
            ' result shows "Z-1/A" with DrawingNumber(1,'/') giving "A", the part at index 1 after
            ' splitting on '/'.
            File.WriteAllText(Path.Combine(ComDocsAppDir, "Emb5.csv"), "Nr;M;Z;K;S" & vbCrLf & "$(Filename);$(Machine);$(DrawingNumber(1,'/'));$(DataComment);$(MaterialThickness)")
            Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "PluginExePriteRenEmb5.xml"))
            st("CsvTpl") = "$(ComDocsAppPath)/Emb5.csv"
            st.Save()
            ' A Call is needed because a VB statement cannot begin with New. The single command
            ' EMB5 writes into _Home.
            Call New XElement("Cmds", New XElement("Cmd", New XAttribute("Key", "EMB5"), New XAttribute("Caption", "EMB5"), New XAttribute("CsvDir", _Home))).Save(Path.Combine(ComDocsAppDir, "PluginExePriteRenEmb5_DsCmd.xml"))
            RunProgram("PluginExePriteRenEmb5.exe", "/hwnd 0 /filename P1")
            ' The one command runs at once; a semicolon of a value becomes a comma.
            Assert.Equal({"Nr;M;Z;K;S", "P1;Laser;A;a,b;2.5"}, File.ReadAllLines(Path.Combine(_Home, "CamEmb5.csv")))
        End Using
    End Sub

    <Fact>
    Public Sub TrumpfCamNcSendsTheNcFilesToTheMachineAndSetsTheStatus()
        ' Two databases are created: CAMMAN's, with Extra and Electrode, named in Camman.xml, and
        ' the status database, named in the program's own settings as DcCnnStatus.
        Using cnn As DbConnection = NewDb("Camman.accdb", "CREATE TABLE Extra (Filename VARCHAR(225) PRIMARY KEY, Integer01 SMALLINT); CREATE TABLE Electrode (Filename VARCHAR(225) PRIMARY KEY, ElecId VARCHAR(50))", "Camman.xml", "DcCnn"),
              cnnStatus As DbConnection = NewDb("Status.accdb", Schema("055_PluginExeTrumpfCamNc/Template/Status.sql"), "PluginExeTrumpfCamNc.xml", "DcCnnStatus")
            Exec(cnn, "INSERT INTO Extra VALUES ('P1', 5), ('P2', 5)")
            Dim strDir As String = Path.Combine(_Home, "nc"), strExp As String = Path.Combine(_Home, "exp")
            Directory.CreateDirectory(Path.Combine(strDir, "TruLaser"))
            Directory.CreateDirectory(strExp)
            ' The NC files lie in <Dir>/<Machine>. P1.txt and P2.LST check the filter and the file
            ' name: neither may be exported.
            For Each strFile As String In {"P1.LST", "P1_1.MPF", "P1.txt", "P2.LST"}
                File.WriteAllText(Path.Combine(strDir, "TruLaser", strFile), strFile)
            Next
            RunProgram("PluginExeTrumpfCamNc.exe", "/Cmd 0 /Filename P1 /RNR 4711 /FTYP MANUELL /Machine TruLaser /Dir " & strDir & " /Exp " & strExp & " /Filter *.LST;*.MPF")
            Assert.Equal({"P1.LST", "P1_1.MPF"}, Directory.GetFiles(strExp).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            ' Only P1's Integer01 goes from 5 to 9; P2 keeps 5.
            Assert.Equal({"P1|9", "P2|5"}, Exec(cnn, "SELECT Filename, Integer01 FROM Extra ORDER BY Filename"))
            Assert.Equal({"4711|9|CAMMAN"}, Exec(cnnStatus, "SELECT RNR, Status, Kennung FROM Status"))
        End Using
    End Sub

    ''' <summary>The CamInfo.xml Camman hands to a program: one record, its files and its machine.</summary>
    Private Function NewCamInfo(ByVal ParamArray elements As XElement()) As String
        ' Each call overwrites the same CamInfo.xml under _Home, with DocumentElement as its root.
        Dim strFile As String = Path.Combine(_Home, "CamInfo.xml")
        Call New XElement("DocumentElement", elements).Save(strFile)
        Return strFile
    End Function

    Private Shared Sub ClickButton(ByVal frm As Form, ByVal strName As String)
        ' Reads the form's private field named "_" plus strName, so Button2 means the field
        ' _Button2. A missing field ends in a NullReferenceException.
        CType(frm.GetType.GetField("_" & strName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub PriteRenBomExportsTheTreeAsCsvSavesItAsXmlAndImportsACsv()
        Dim strJob As String = Path.Combine(_Home, "job"), strCsvDir As String = Path.Combine(_Home, "csv")
        Directory.CreateDirectory(strJob)
        ' The tree of the last session: the EZ and one TS.
        File.WriteAllText(Path.Combine(strJob, "P1.xml"), "<Bom><BomItem><Erzeugnis_Kennzeichen>EZ</Erzeugnis_Kennzeichen><BomItem><Erzeugnis_Kennzeichen>TS</Erzeugnis_Kennzeichen><Materialnummer>T-1</Materialnummer><Benennung>Blech</Benennung><Stueckzahl>3</Stueckzahl></BomItem></BomItem></Bom>")
        ' The form runs in this process, so its settings path comes from EvteVik.ComDocsAppDir()
        ' rather than the ComDocsAppDir of this class.
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "PluginExePriteRenBom.xml"))
        st("CsvDir") = strCsvDir
        st.Save()
        Dim strCamInfo As String = NewCamInfo(New XElement("NcData", New XElement("Filename", "P1"), New XElement("OrderNumber", "4711"), New XElement("DrawingNumber", "Z-1"),
                                                           New XElement("Name", "Rahmen"), New XElement("Quantity", "2"), New XElement("Adresstext", "K12 Max Muster Tel. 555 Email m@x.example")))
        ' No Main runs for the in-process form, so its resource manager is set here.
        PluginExePriteRenBom.clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExePriteRenBom.Resources", _Home, False)
        ' The preview dialog is confirmed as soon as it shows.
        Dim ConfirmPreview As EventHandler = Sub(s, e) Application.OpenForms.OfType(Of Form).Where(Function(f) f.Name = "dlgCsv").ToList.ForEach(Sub(f) f.AcceptButton.PerformClick())
        AddHandler Application.Idle, ConfirmPreview
        Try
            Using frm As New PluginExePriteRenBom.frmBom With {.CmdDic = New Dictionary(Of String, String) From {{"filename", "P1"}, {"caminfo", strCamInfo}, {"dirjob", strJob}}}
                frm.Show()
                ' Lets the form finish loading before its buttons are clicked.
                Application.DoEvents()
                ClickButton(frm, "Button2")
                ' The EZ is no row of the CSV; each row has the EZ's order, orderer, department and phone.
                Dim strCsv As String = Directory.GetFiles(strCsvDir, "4711_*.csv").Single
                ' The Adresstext "K12 Max Muster Tel. 555 ..." is expected to split into the
                ' department K12, the orderer Max Muster and the phone 555.
                Assert.Equal({"Position;Erzeugnis Kennzeichen;Materialnummer;Benennung;Auftragsnummer;Fremdnummer;Zeichnungsdatum;Stückzahl;Besteller;Abteilung;Telefon",
                              "0010;TS;T-1;Blech;4711;;;3;Max Muster;K12;555"}, File.ReadAllLines(strCsv))

                ' The CSV read back: its lines become TS under the active EZ.
                Dim tree As Infragistics.Win.UltraWinTree.UltraTree = CType(frm.GetType.GetField("_UltraTree1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), Infragistics.Win.UltraWinTree.UltraTree)
                ' With the root EZ active, the imported lines become its children.
                tree.ActiveNode = tree.Nodes(0)
                ' One headerless line in the order material number, name, quantity.
                File.WriteAllLines(strCsv, {"T-2;Winkel;4"})
                ' The open-file dialog shows while the menu click runs, so it is answered from the
                ' idle handler and the handler is removed afterwards.
                Dim ChooseCsv As EventHandler = Sub(s, e) ChooseFile(strCsv)
                AddHandler Application.Idle, ChooseCsv
                CType(frm.GetType.GetField("_ImportToolStripMenuItem", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), ToolStripMenuItem).PerformClick()
                RemoveHandler Application.Idle, ChooseCsv
                ClickButton(frm, "Button3")
            End Using
        Finally
            RemoveHandler Application.Idle, ConfirmPreview
        End Try
        ' OK saved the tree: the EZ filled from the record, the CSV's TS first, the exported TS marked as exported.
        Dim items = XElement.Load(Path.Combine(strJob, "P1.xml")).Descendants("BomItem").Select(Function(el) String.Join("|", el.Element("Erzeugnis_Kennzeichen").Value, el.Element("Materialnummer").Value, el.Element("Stueckzahl").Value, el.Element("Checkbox2").Value))
        Assert.Equal({"EZ|Z-1|2|True", "TS|T-2|4|False", "TS|T-1|3|True"}, items)
    End Sub

    ''' <summary>Answers Mono's open-file dialog with strFile: its file name box, then its Open button.</summary>
    Private Shared Sub ChooseFile(ByVal strFile As String)
        ' Flattens a control tree: each control, then all of its descendants, recursively.
        Dim All As Func(Of Control, IEnumerable(Of Control)) = Function(c) c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(All(x)))
        ' Copied with ToList because clicking Open closes the dialog during the loop.
        For Each frm As Form In Application.OpenForms.OfType(Of Form).ToList
            ' Only a form with a button labelled "Open" counts as the file dialog; other forms are
            ' skipped.
            Dim btn As Button = All(frm).OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Open")
            If btn Is Nothing Then Continue For
            ' The editable (DropDown) combo box is taken as the file name box; First throws if the
            ' dialog has none.
            All(frm).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFile
            btn.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub PriteRenDataPilotFillsTheNcTemplateIntoTheMachinesDxfFolder()
        Dim strTpl As String = Path.Combine(_Home, "TEMPLATE.NC"), strDxf As String = Path.Combine(_Home, "cad", "P1.dxf")
        ' The template is written in code page 1252 and read back the same way, so umlauts and ß
        ' must come through the fill unchanged.
        File.WriteAllLines(strTpl, {"O$(ProgramNumber) ($(Filename) $(Name))", "(MACHINE $(Machine) $(NcDirectory) GRÖßE)", "M30"}, Text.Encoding.GetEncoding(1252))
        Directory.CreateDirectory(Path.GetDirectoryName(strDxf))
        File.WriteAllText(strDxf, "0 SECTION")
        ' The dialog runs in this process, so its settings and resources are set directly instead
        ' of by its Main.
        PluginExePriteRenDataPilot.clsGlobal.StA = New MelneNorSettings.MelneNorSettings(Path.Combine(_Home, "PluginExePriteRenDataPilot.xml"))
        PluginExePriteRenDataPilot.clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("PluginExePriteRenDataPilot.Resources", _Home, False)
        With PluginExePriteRenDataPilot.clsGlobal.StA
            .Item("Template") = strTpl
            ' $(Machine) in the folder settings is filled per record: for TruPunch this gives
            ' MASCH/TruPunch/DXF.
            .Item("DirDxf") = Path.Combine(_Home, "MASCH", "$(Machine)", "DXF")
            .Item("Reg") = Path.Combine(_Home, "$(Machine).REG")
            .Item("Exe") = Path.Combine(_AppDir, "DPSTART.exe")
        End With
        ' NcFile links P1 to its DXF through FullFile, and NcMachine supplies NcDirectory for the
        ' machine TruPunch.
        Dim strCamInfo As String = NewCamInfo(New XElement("NcData", New XElement("Filename", "P1"), New XElement("ProgramNumber", "4711"), New XElement("Name", "Prüfling A neu"), New XElement("Machine", "TruPunch")),
                                              New XElement("NcFile", New XElement("FileName", "P1"), New XElement("FullFile", strDxf)),
                                              New XElement("NcMachine", New XElement("Machine", "TruPunch"), New XElement("NcDirectory", "/nc/punch")))
        ' _CmdArgs stands for the parsed command line, giving only the CamInfo path.
        Using dlg As New PluginExePriteRenDataPilot.dlgRun With {._CmdArgs = New Dictionary(Of String, String) From {{"caminfo", strCamInfo}}}
            dlg.Show()
            Application.DoEvents()
            dlg.AcceptButton.PerformClick()
        End Using
        Dim strDir As String = Path.Combine(_Home, "MASCH", "TruPunch", "DXF")
        ' Traced: O$(ProgramNumber) gives O4711, $(Name) gives Prüfling A neu, and $(NcDirectory)
        ' from NcMachine gives /nc/punch. The NC file is named after Filename, so it is P1.NC.
        Assert.Equal({"O4711 (P1 Prüfling A neu)", "(MACHINE TruPunch /nc/punch GRÖßE)", "M30"}, File.ReadAllLines(Path.Combine(strDir, "P1.NC"), Text.Encoding.GetEncoding(1252)))
        Assert.True(File.Exists(Path.Combine(strDir, "P1.dxf")))
    End Sub

End Class
