Imports System.IO
Imports System.Text

''' <summary>CammanCmd (064): the command blocks of CamCmd.txt against a CAMMAN database.</summary>
Public Class CammanCmdTests
    Implements IDisposable

    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "CammanCmdTests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Code page 1252 is used both to write the command file and to read the result file, so
    ''' characters outside ASCII keep their bytes.
    ''' </summary>
    Private ReadOnly _Enc As Encoding = Encoding.GetEncoding(1252)

    Public Sub New()
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Directory.CreateDirectory(_Dir)
        Dim strDb As String = Path.Combine(_Dir, "NcData10.accdb")
        ' An empty file that the schema script below fills, with the machine Laser added in the
        ' same command.
        File.WriteAllBytes(strDb, New Byte() {})
        Using cnn As New System.Data.OleDb.Sqlite.AccessConnection()
            cnn.ConnectionString = "Data Source=" & strDb
            cnn.Open()
            Using cmd = cnn.CreateCommand()
                cmd.CommandText = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "../../../../../001_Camman/Template/NcData10.sql")) &
                    ";INSERT INTO MACHINE (Machine) VALUES ('Laser')"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Camman.xml in the test folder, which Run passes to Main, holds the DcCnn connection to
        ' this database.
        File.WriteAllText(Path.Combine(_Dir, "Camman.xml"),
            "<Settings><Setting Key=""DcCnn"" Type=""System.String"">Dc1|MicrosoftAccess|System.Data.OleDb|Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDb & "</Setting></Settings>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dir, True)
    End Sub

    Private Function Run(ByVal ParamArray lines As String()) As String
        ' CamCmd.txt and CamResult.txt sit at fixed temp paths, so each Run overwrites the
        ' previous run's files.
        File.WriteAllLines(Path.Combine(Path.GetTempPath(), "CamCmd.txt"), lines, _Enc)
        CammanCmd.clsMain.Main({_Dir})
        Return File.ReadAllText(Path.Combine(Path.GetTempPath(), "CamResult.txt"), _Enc)
    End Function

    <Fact>
    Public Sub InsertThenSelectReportsTheNewProgram()
        ' Each block starts at its cmd= line; MaterialThickness is given with a decimal comma.
        Dim strResult As String = Run("cmd=insert", "id=1", "filename=P100", "machine=Laser", "Name=Bracket", "MaterialThickness=2,5",
                                      "cmd=select", "id=2", "filename=P100")
        ' The insert's reply echoes both basefilename and filename; with a literal name the two
        ' are the same.
        Assert.Contains("[1]" & vbCrLf & "cmd=insert" & vbCrLf & "id=1" & vbCrLf & "basefilename=P100" & vbCrLf & "filename=P100" & vbCrLf, strResult)
        Dim strSelect As String = strResult.Substring(strResult.IndexOf("[2]"))
        Assert.Contains("count=1" & vbCrLf & "VdmFilename=P100" & vbCrLf, strSelect)
        Assert.Contains("Name=Bracket" & vbCrLf, strSelect)
        ' The 2,5 sent in comes back as 2.5.
        Assert.Contains("MaterialThickness=2.5" & vbCrLf, strSelect)
        Assert.Contains("Machine=Laser" & vbCrLf, strSelect)
        Assert.EndsWith("result=1" & vbCrLf & vbCrLf, strSelect)
    End Sub

    <Fact>
    Public Sub InsertAndUpdateWithoutFurtherFieldsSucceed()
        Dim strResult As String = Run("cmd=insert", "id=1", "filename=P1", "machine=Laser",
                                      "cmd=update", "id=2", "filename=P1")
        Assert.EndsWith("result=1" & vbCrLf & vbCrLf, strResult.Substring(0, strResult.IndexOf("[2]")))
        Assert.EndsWith("id=2" & vbCrLf & "count=1" & vbCrLf & "result=1" & vbCrLf & vbCrLf, strResult)
    End Sub

    <Fact>
    Public Sub QuestionMarksGiveTheNextFreeNumber()
        Dim strResult As String = Run("cmd=insert", "id=1", "filename=0007", "machine=Laser",
                                      "cmd=insert", "id=2", "filename=????", "machine=Laser")
        ' "????" is replaced by the next number after the stored 0007, keeping the width of four:
        ' 0008.
        Assert.Contains("basefilename=????" & vbCrLf & "filename=0008" & vbCrLf, strResult)
    End Sub

    <Fact>
    Public Sub FaultsAreReportedPerBlock()
        ' A line starting with ";" is skipped; the empty machine=, the unknown filename and the
        ' unknown cmd each give their own reply.
        Dim strResult As String = Run("; comment", "cmd=insert", "id=1", "filename=P1", "machine=",
                                      "cmd=select", "id=2", "filename=Unknown",
                                      "cmd=drop", "id=3")
        Assert.Contains("id=1" & vbCrLf & "err=Machine is missing!" & vbCrLf & "result=0", strResult)
        ' A select that finds nothing is not an error: count=0 with result=1.
        Assert.Contains("id=2" & vbCrLf & "count=0" & vbCrLf & "result=1", strResult)
        Assert.Contains("id=3" & vbCrLf & "err=unknown_cmd" & vbCrLf & "result=0", strResult)
    End Sub

End Class
