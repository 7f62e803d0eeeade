Imports System.IO
Imports System.Net
Imports System.Data.Common
Imports System.Text.RegularExpressions

''' <summary>
''' The job of the program: shows the Mazatrol program /file in the Mazatrol viewer (settings Prg, Args). With
''' HtmlImport it waits for the viewer and reads its HTML output (the program's name, .html); with DbUpdate the rows
''' of that output whose name is an NCDATA column are written to the program's record in the CAMMAN database.
''' </summary>
Public Class dlgRun
  Inherits Form

  Public _CmdArgs As Dictionary(Of String, String)
  Private WithEvents Timer1 As New Timer With {.Interval = 100}
  Private ReadOnly _Status As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}

  Public Sub New()
    Name = "dlgRun"
    ClientSize = New Size(480, 60)
    Controls.Add(_Status)
  End Sub

  Private Sub dlgRun_Load(sender As Object, e As EventArgs) Handles Me.Load
    Text = clsGlobal.Rm.GetString(Name & "_Text", "CAMMAN - Mazatrol - [{0}]", "")
    Timer1.Start()
  End Sub

  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    Timer1.Stop()
    Run()
    Close()
  End Sub

  Public Sub Run()
    Try
      Dim strFile As String = ""
      If _CmdArgs.ContainsKey("file") Then strFile = _CmdArgs("file").Replace("""", "")
      Text = clsGlobal.Rm.GetString(Name & "_Text", "CAMMAN - Mazatrol - [{0}]", strFile)
      Dim strPrg As String = EvteVik.EvteVik.PathReplacePlaceholder(CStr(clsGlobal.StA("Prg", "")))
      If Not File.Exists(strPrg) Then
        MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("MsgMazatrolViewerFileIsMissing", "Mazatrol Viewer: '{0}' nicht gefunden!", strPrg), MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal)
        Exit Sub
      End If
      _Status.Text = clsGlobal.Rm.GetString("MsgMazatrolViewerFile", "Mazatrol Viewer: {0}", strFile)
      _Status.Refresh()
      Dim prc As Process = Process.Start(New ProcessStartInfo(strPrg, CStr(clsGlobal.StA("Args", "")).Replace("$(FullFile)", strFile)) With {.UseShellExecute = False})
      If Not CBool(clsGlobal.StA("HtmlImport", True)) Then Exit Sub
      prc.WaitForExit()
      Dim strHtml As String = Path.ChangeExtension(strFile, ".html")
      If CBool(clsGlobal.StA("DbUpdate", True)) AndAlso File.Exists(strHtml) Then DbUpdate(Path.GetFileNameWithoutExtension(strFile), File.ReadAllText(strHtml))
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the rows "&lt;tr&gt;&lt;th&gt;column&lt;/th&gt;&lt;td&gt;value&lt;/td&gt;&lt;/tr&gt;" of the HTML whose column is one of
  ''' NCDATA to the record strFilename.
  ''' </summary>
  Private Sub DbUpdate(ByVal strFilename As String, ByVal strHtml As String)
    System.Data.OleDb.Sqlite.AccessFactory.Register()
    Dim Dc As New BrariTro.BrariTroCls(CStr(clsGlobal.StACam("DcCnn", "")))
    Dc.Init()
    Using Cn As DbConnection = Dc.Pf.CreateConnection
      Cn.ConnectionString = Dc.CnnStr
      Cn.Open()
      Dim Cmd As DbCommand = Cn.CreateCommand
      Cmd.CommandText = "SELECT * FROM NCDATA WHERE 1 = 0"
      Dim dt As New DataTable
      dt.Load(Cmd.ExecuteReader)
      For Each m As Match In Regex.Matches(strHtml, "<tr><th>(.*?)</th><td>(.*?)</td></tr>", RegexOptions.IgnoreCase)
        Dim strCol As String = WebUtility.HtmlDecode(m.Groups(1).Value)
        If dt.Columns.Contains(strCol) AndAlso dt.Columns(strCol).ColumnName.ToLower <> "filename" Then
          Cmd = Cn.CreateCommand
          Cmd.CommandText = "UPDATE NCDATA SET [" & dt.Columns(strCol).ColumnName & "] = @Value WHERE Filename = @Filename"
          Cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(Cmd, "@Value", DbType.String, WebUtility.HtmlDecode(m.Groups(2).Value)))
          Cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(Cmd, "@Filename", DbType.String, strFilename))
          BrariTro.clsDbPf.CommandFix(Cmd)
          Cmd.ExecuteNonQuery()
        End If
      Next
    End Using
  End Sub

End Class
