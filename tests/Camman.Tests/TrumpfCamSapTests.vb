Imports System.Data.Common
Imports System.IO

''' <summary>
''' 036 PluginExeTrumpfCamSap, the unattended SAP -> CAMMAN -> TRUMPF CAM batch, started from its command line with a
''' fresh HOME: the SAP export folder, its database (the standard one in the split form of its SQL Server default), a
''' status database and two machines whose call is the TRUMPF CAM stand-in.
''' </summary>
Public Class TrumpfCamSapTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh HOME for each test; the program is started with it and reads its settings from
    ''' HOME/Documents/CAMMAN.
    ''' </summary>
    Private ReadOnly _Home As String = Path.Combine(Path.GetTempPath(), "TrumpfCamSapTests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The repository root, five folders above the test's base directory; schema scripts and
    ''' executables are found from here.
    ''' </summary>
    Private ReadOnly _Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../.."))
    Private ReadOnly _Cnn As DbConnection
    Private ReadOnly _CnnStatus As DbConnection

    Public Sub New()
        ' Registered before NewDb, whose GetFactory("System.Data.OleDb") depends on it.
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        ' The settings folder must exist before NewDb writes the database files into it.
        Directory.CreateDirectory(ComDocsAppDir)
        Directory.CreateDirectory(Path.Combine(_Home, "SAP"))
        ' Both scripts are applied to one file, in this order.
        _Cnn = NewDb("Camman.accdb", "001_Camman/Template/NcData10.sql", "036_PluginExeTrumpfCamSap/Template/NcData43.sql")
        _CnnStatus = NewDb("Status.accdb", "055_PluginExeTrumpfCamNc/Template/Status.sql")
        ' The exe path and the $(FullFileJob) placeholder are each quoted; the program fills in
        ' the job file when it calls the machine.
        Dim strCall As String = """" & Path.Combine(_Root, "bin/app/TrumpfCam.exe") & """ ""$(FullFileJob)"""
        ' Two machines with job and NC folders under HOME and different Machineextra01 values; the
        ' folders are not created here.
        Exec(_Cnn, "INSERT INTO MACHINE (Machine, PepsCall, PepsDirectory, NcDirectory, Machineextra01) VALUES " &
                   "('TruLaser', '" & strCall & "', '" & _Home & "/Jobs/Laser', '" & _Home & "/Nc/Laser', 1), " &
                   "('TruPunch', '" & strCall & "', '" & _Home & "/Jobs/Punch', '" & _Home & "/Nc/Punch', 2)")
        ' The names 2000, 2001 and P-9 are in use, so the next free number is 2002, as the first
        ' test expects.
        Exec(_Cnn, "INSERT INTO DATA (Filename) VALUES ('2000'), ('2001'), ('P-9')")
        Dim stCam As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "Camman.xml"))
        ' The setting is name|type|provider|connection string, separated by "|".
        stCam("DcCnn") = "Camman.accdb|MicrosoftAccess|System.Data.OleDb|" & _Cnn.ConnectionString
        stCam.Save()
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(ComDocsAppDir, "PluginExeTrumpfCamSap.xml"))
        ' The status database and the export folder go to the program's own settings file.
        st("DcCnnStatus") = "Status.accdb|MicrosoftAccess|System.Data.OleDb|" & _CnnStatus.ConnectionString
        st("FolderPaths") = Path.Combine(_Home, "SAP")
        st.Save()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connections are closed before the folder that holds their database files is deleted.
        _Cnn.Dispose()
        _CnnStatus.Dispose()
        Directory.Delete(_Home, True)
    End Sub

    Private ReadOnly Property ComDocsAppDir As String
        Get
            Return Path.Combine(_Home, "Documents", "CAMMAN")
        End Get
    End Property

    ''' <summary>A database file made from the schema files, opened through the Access stand-in.</summary>
    Private Function NewDb(ByVal strName As String, ByVal ParamArray schemas As String()) As DbConnection
        ' An empty file is written first; the connection opens it and the scripts fill it.
        File.WriteAllBytes(Path.Combine(ComDocsAppDir, strName), New Byte() {})
        Dim cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
        cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Path.Combine(ComDocsAppDir, strName)
        cnn.Open()
        ' The scripts run in the given order, so a later script can rely on the tables of an
        ' earlier one.
        For Each strSchema As String In schemas
            Exec(cnn, File.ReadAllText(Path.Combine(_Root, strSchema)))
        Next
        Return cnn
    End Function

    ''' <summary>
    ''' Every statement, INSERT included, goes through ExecuteReader; without a result set the array
    ''' is empty, and otherwise each row is its values joined by "|", e.g. "0010000042|3".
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

    ''' <summary>The SAP export of one order: &lt;name&gt;.rdy, &lt;name&gt;.xml and the drawing it names.</summary>
    Private Sub NewSapExport(ByVal strName As String, ByVal strConfNo As String)
        ' A minimal drawing named after the export; its name is also given in DXFFILE below.
        File.WriteAllText(Path.Combine(_Home, "SAP", strName & ".dxf"), "0" & vbLf & "EOF")
        File.WriteAllText(Path.Combine(_Home, "SAP", strName & ".rdy"), "")
        ' Call allows a statement that starts with New; MAT_S_MM is written with a decimal comma,
        ' 2,5, which the first test reads back as MaterialThickness 2.5.
        Call New XElement("abap", New XElement("values",
                          New XElement("LT_HEADER", New XElement("item", New XElement("NAME1", "Muster GmbH"), New XElement("ZEINR", "Z-" & strName), New XElement("MENGE", "25"))),
                          New XElement("LT_KONFI", New XElement("item", New XElement("ATNAM", "FARBE"), New XElement("ATBEZ", "Farbe"), New XElement("ATWRT", "RAL 7035"))),
                          New XElement("LT_VORGANG", New XElement("item", New XElement("CONF_NO", strConfNo))),
                          New XElement("LT_PROZESS", New XElement("item", New XElement("DXFPATH", Path.Combine(_Home, "SAP")), New XElement("DXFFILE", strName & ".dxf"), New XElement("MAT_S_MM", "2,5"))))
                          ).Save(Path.Combine(_Home, "SAP", strName & ".xml"))
    End Sub

    Private Sub RunProgram()
        ' The process is started directly, without the shell, so the environment variables below
        ' reach it.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(_Root, "bin/app/PluginExeTrumpfCamSap.exe") & """") With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = _Home
        ' A fixed culture keeps the results the same on any build machine.
        psi.EnvironmentVariables("LANG") = "en_US.UTF-8"
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            ' The program must end on its own within 60 seconds.
            Assert.True(p.WaitForExit(60000), "PluginExeTrumpfCamSap did not end")
        End Using
    End Sub

    <Fact>
    Public Sub ImportsTheSapOrderUnderAFreeNumberAndRunsTheTrumpfCamPerMachine()
        ' Confirmation number 0010000042 is the value the status rows are recorded under.
        NewSapExport("4711-A-02", "0010000042")
        RunProgram()
        ' The first free number after the numbers in use, with the values of the export (setting Values).
        Assert.Equal({"2002|2002|Muster GmbH|Z-4711-A-02|2.5|25|4711-A-02|0010000042|5"},
                     Exec(_Cnn, "SELECT Filename, ProgramNumber, Adresstext, DrawingNumber, MaterialThickness, Quantity, ProjectName, Text01, Integer01 FROM NCDATA WHERE Filename NOT IN ('2000', '2001', 'P-9')"))
        ' The comment begins with the characteristic FARBE taken from the export's configuration.
        Assert.Equal("FARBE", Exec(_Cnn, "SELECT DataComment FROM NCDATA WHERE Filename = '2002'")(0).Substring(0, 5))
        ' The command files: CMD=0 made the job from the drawing for the first machine, CMD=1 the NC program of the second.
        Assert.True(File.Exists(Path.Combine(_Home, "Jobs/Laser/2002.vdm")))
        ' The NC file written by the second machine's call holds the record and machine names.
        Assert.Equal("NC 2002 MACHINE TruPunch", File.ReadAllText(Path.Combine(_Home, "Nc/Punch/2002.nc")).Trim)
        ' Status in process, then NC created; the export leaves the SAP folder.
        Assert.Equal({"0010000042|3", "0010000042|5"}, Exec(_CnnStatus, "SELECT RNR, Status FROM Status ORDER BY ID"))
        ' All three export files have left the folder.
        Assert.Empty(Directory.GetFiles(Path.Combine(_Home, "SAP")))
    End Sub

    ''' <summary>The only machine's call ends without writing the job: the drawing copied in before does not count as one.</summary>
    <Fact>
    Public Sub AnOrderWhoseMachineWritesNoJobGoesToTheErrorFolder()
        ' TruLaser is left as the only machine.
        Exec(_Cnn, "DELETE FROM MACHINE WHERE Machine = 'TruPunch'")
        ' /bin/true ends at once and writes nothing, so only the drawing copied in before lies in
        ' the job folder.
        Exec(_Cnn, "UPDATE MACHINE SET PepsCall = '/bin/true' WHERE Machine = 'TruLaser'")
        NewSapExport("4711-A-02", "0010000042")
        RunProgram()
        ' Status goes from 3 to 4 instead of 5.
        Assert.Equal({"0010000042|3", "0010000042|4"}, Exec(_CnnStatus, "SELECT RNR, Status FROM Status ORDER BY ID"))
        ' The record is kept, and its Integer01 shows the same 4.
        Assert.Equal({"4"}, Exec(_Cnn, "SELECT Integer01 FROM NCDATA WHERE Filename = '2002'"))
        ' The error log is named after the export.
        Assert.True(File.Exists(Path.Combine(ComDocsAppDir, "AddIns/CamSapTrumpf/Sample/Sap/Error/4711-A-02.log")))
    End Sub

    <Fact>
    Public Sub AnOrderWhoseConfirmationNumberIsImportedAlreadyGoesToTheErrorFolder()
        ' Record 2000 already carries the confirmation number in Text01.
        Exec(_Cnn, "INSERT INTO EXTRA (Filename, Text01) VALUES ('2000', '0010000042')")
        NewSapExport("4711-A-03", "0010000042")
        RunProgram()
        ' No record is added.
        Assert.Equal({"2000", "2001", "P-9"}, Exec(_Cnn, "SELECT Filename FROM NCDATA ORDER BY Filename"))
        ' Only status 4 is written, with no 3 before it: the order is rejected before it is
        ' processed.
        Assert.Equal({"0010000042|4"}, Exec(_CnnStatus, "SELECT RNR, Status FROM Status"))
        Assert.True(File.Exists(Path.Combine(ComDocsAppDir, "AddIns/CamSapTrumpf/Sample/Sap/Error/4711-A-03.log")))
    End Sub

    <Fact>
    Public Sub RemovesTheOrdersBookedInSapWithTheirFiles()
        ' Records 2000 and 2001 are placed on TruLaser, whose folders hold their files.
        Exec(_Cnn, "UPDATE DATA SET Machine = 'TruLaser' WHERE Filename IN ('2000', '2001')")
        ' 2000 gets Integer01 9 and 2001 gets 13; the run removes only the record with 13.
        Exec(_Cnn, "INSERT INTO EXTRA (Filename, Integer01) VALUES ('2000', 9), ('2001', 13)")
        Directory.CreateDirectory(Path.Combine(_Home, "Jobs/Laser"))
        Directory.CreateDirectory(Path.Combine(_Home, "Nc/Laser"))
        ' Files of both records; the job and NC files of 2001 are expected to go, while 2000.nc
        ' stays.
        For Each strFile As String In {"Jobs/Laser/2001.vdm", "Nc/Laser/2001.nc", "Nc/Laser/2000.nc"}
            File.WriteAllText(Path.Combine(_Home, strFile), "")
        Next
        RunProgram()
        Assert.Equal({"2000", "P-9"}, Exec(_Cnn, "SELECT Filename FROM NCDATA ORDER BY Filename"))
        Assert.Equal({"2000"}, Exec(_Cnn, "SELECT Filename FROM EXTRA"))
        ' Across both folders only 2000.nc remains.
        Assert.Equal({Path.Combine(_Home, "Nc/Laser/2000.nc")}, Directory.GetFiles(Path.Combine(_Home, "Nc/Laser")).Concat(Directory.GetFiles(Path.Combine(_Home, "Jobs/Laser"))))
    End Sub

End Class
