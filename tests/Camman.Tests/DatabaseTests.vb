Imports System.Collections.ObjectModel
Imports System.Data.Common
Imports System.IO
Imports BrariTro
Imports JalleLia

Public Class DatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder, named with a GUID in "N" form (32 hex digits,
    ''' no hyphens). Database and Dc.xml files from parallel or repeated runs therefore never
    ''' collide.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "DatabaseTests_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' xUnit creates a new instance for each test, so this registration runs before every test,
        ' ahead of any use of dc.Pf.
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Directory.CreateDirectory(_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes every file a test wrote, including the database and Dc.xml.
        Directory.Delete(_Dir, True)
    End Sub

    ''' <summary>The standard database made from the schema file that ships with the program.</summary>
    Private Function NewStandardDb(ByVal strName As String) As BrariTroCls
        Dim strDb As String = Path.Combine(_Dir, strName)
        ' An empty file is written first so a file exists at strDb before the connection opens it;
        ' the schema script then adds the tables.
        File.WriteAllBytes(strDb, New Byte() {})
        Dim strProvider As String = Nothing, strSource As String = Nothing, strCnnStr As String = Nothing
        ' The provider, source name and connection string start as Nothing and are filled by
        ' GetDcProperties from the file path.
        BrariTroGlobal.GetDcProperties(strDb, strProvider, strSource, strCnnStr)
        Dim dc As New BrariTroCls(strSource, strProvider, strCnnStr)
        ' This relative path climbs five folders from the test output directory, so it depends on
        ' the build output layout.
        Dim strSchema As String = Path.Combine(AppContext.BaseDirectory, "../../../../../001_Camman/Template/NcData10.sql")
        Using cnn As DbConnection = dc.Pf.CreateConnection()
            cnn.ConnectionString = dc.CnnStr
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                ' The whole schema file is sent as one command text, so the provider must run
                ' several statements in a single command.
                cmd.CommandText = File.ReadAllText(strSchema)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return dc
    End Function

    <Fact>
    Public Sub StandardDatabasePassesTheTableCheckAndFiltersNcData()
        Dim dc As BrariTroCls = NewStandardDb("NcData10.accdb")
        Assert.True(dc.CheckCnnTables(False))

        ' Two machines and a program on each, written as the program writes its DsNcData tables.
        Dim ds As New DsNcData
        ' Each pair is {Filename, Machine}; v(1) fills both the Machine row and the NcData
        ' record's Machine column.
        For Each v In {({"P1", "Laser"}), ({"P2", "Punch"})}
            Dim drM As DataRow = ds.Tables("Machine").NewRow()
            drM("Machine") = v(1)
            ds.Tables("Machine").Rows.Add(drM)
            Dim dr As DataRow = ds.Tables("NcData").NewRow()
            dr("Filename") = v(0)
            dr("Machine") = v(1)
            ds.Tables("NcData").Rows.Add(dr)
        Next
        ' Machine is written before NcData, so each NcData row's machine is already stored when
        ' its record goes in.
        For Each strTable As String In {"Machine", "NcData"}
            Using cnn As DbConnection = dc.Pf.CreateConnection()
                cnn.ConnectionString = dc.CnnStr
                Dim da As DbDataAdapter = dc.Pf.CreateDataAdapter()
                da.SelectCommand = cnn.CreateCommand()
                ' The SELECT lists only the DataSet's columns, so the INSERT built by the command
                ' builder covers exactly those columns.
                da.SelectCommand.CommandText = "SELECT " & ds.GetStrDataColumns(strTable) & " FROM " & strTable
                Dim cb As DbCommandBuilder = dc.Pf.CreateCommandBuilder()
                cb.DataAdapter = da
                da.InsertCommand = cb.GetInsertCommand()
                ' Both added rows of each table are inserted, so Update reports 2.
                Assert.Equal(2, da.Update(ds.Tables(strTable)))
            End Using
        Next

        ' P1 is on Laser and P2 is on Punch, so "same machine as P1" matches P1 alone.
        Assert.Equal({"P1"}, MachineFilterRead(dc, "P1").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Filename"))).ToArray)
    End Sub

    ''' <summary>The records that the filter "same machine as this record" finds for strFilename.</summary>
    Private Shared Function MachineFilterRead(ByVal dc As BrariTroCls, ByVal strFilename As String) As DataTable
        ' The second argument is empty and the collection of further connections is empty.
        Dim cmd As DbCommand = CType(NcDataFilter.GetFilterCommand(dc, strFilename, "$(Machine) = @(Machine)", "", New ObservableCollection(Of BrariTroCls)), DbCommand)
        ' CommandFix runs before the command's own Connection is opened here and closed after the
        ' rows are read.
        clsDbPf.CommandFix(cmd)
        Dim dtRead As New DataTable
        cmd.Connection.Open()
        dtRead.Load(cmd.ExecuteReader())
        cmd.Connection.Close()
        Return dtRead
    End Function

    ''' <summary>A record just deleted (no NCDATA row for its name) gives a filter that finds no record.</summary>
    <Fact>
    Public Sub FilterOfARecordThatIsGoneFindsNoRecord()
        Dim dc As BrariTroCls = NewStandardDb("NcData10.accdb")
        ' A fresh database has no NCDATA rows, so P101 has no machine to match and the filter
        ' returns 0 rows.
        Assert.Equal(0, MachineFilterRead(dc, "P101").Rows.Count)
    End Sub

    <Fact>
    Public Sub TableCheckFailsWhenARequiredTableIsMissing()
        Dim dc As BrariTroCls = NewStandardDb("NcData10.accdb")
        Using cnn As DbConnection = dc.Pf.CreateConnection()
            cnn.ConnectionString = dc.CnnStr
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                ' FILELOCK is among the tables CheckCnnTables(False) requires.
                cmd.CommandText = "DROP TABLE FILELOCK"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Assert.False(dc.CheckCnnTables(False))
    End Sub

    <Fact>
    Public Sub DcXmlHoldsTheDefaultDatabasesAndKeepsPasswordsEncrypted()
        Dim strDcXml As String = Path.Combine(_Dir, "Dc.xml")
        BrariTroGlobal.SetDcDefaults(strDcXml, Path.Combine(_Dir, "NcData10.accdb"), Path.Combine(_Dir, "NcDataDemo10.accdb"))
        Dim dcDemo As BrariTroCls = BrariTroGlobal.GetDc(strDcXml, "NcDataDemo10.accdb")
        ' GetDc finds entries by name: the demo file's name yields an initialized connection with
        ' the full path, while "Other" yields one with IsInit False.
        Assert.True(dcDemo.IsInit)
        Assert.Equal(Path.Combine(_Dir, "NcDataDemo10.accdb"), dcDemo.DataSourceFile)
        Assert.False(BrariTroGlobal.GetDc(strDcXml, "Other").IsInit)

        Dim ds As New clsDsDc
        ds.DataLoad(strDcXml)
        ds.Tables("Item").Rows.Add("Sql", "System.Data.SqlClient", "MicrosoftSqlServer", "Data Source=srv;Initial Catalog=nc;User ID=cam;Password=s3cret")
        ds.DataSave(strDcXml)
        ' The saved XML lacks the plain password, yet GetDc returns it in the connection string,
        ' so the round trip through DataSave and GetDc restores it.
        Assert.DoesNotContain("s3cret", File.ReadAllText(strDcXml))
        Assert.Contains("Password=s3cret", BrariTroGlobal.GetDc(strDcXml, "Sql").CnnStr)
    End Sub

    ''' <summary>A plain password of 24 characters or more is kept as typed and saved encrypted, as a short one is.</summary>
    <Fact>
    Public Sub DcXmlKeepsALongPlainPasswordAndSavesItEncrypted()
        Dim strDcXml As String = Path.Combine(_Dir, "Dc.xml")
        Dim ds As New clsDsDc
        ds.DataLoad(strDcXml)
        ' This password is 25 characters long, above the 24-character length the summary names.
        ds.Tables("Item").Rows.Add("Sql", "System.Data.SqlClient", "MicrosoftSqlServer", "Data Source=srv;Initial Catalog=nc;User ID=cam;Password=ALongPlainPassword4Camman")
        ds.DataSave(strDcXml)
        Assert.DoesNotContain("ALongPlainPassword4Camman", File.ReadAllText(strDcXml))
        Assert.Contains("Password=ALongPlainPassword4Camman", BrariTroGlobal.GetDc(strDcXml, "Sql").CnnStr)
    End Sub
End Class
