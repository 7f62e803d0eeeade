Imports System.IO

''' <summary>
''' The job of the program: shows the NC template (setting Template) filled with the values of the record of CamInfo.xml
''' (/caminfo) and of its machine; OK writes it as &lt;Filename&gt;.NC with the record's DXF files into the machine's DXF
''' folder (DirDxf) and starts DataPilot (Exe) with the machine's REG file (Reg).
''' </summary>
Public Class dlgRun
  Inherits Form

  Public _CmdArgs As Dictionary(Of String, String)
  Private _dsCamInfo As New DataSet("CamInfo")
  Private _drD As DataRow = Nothing
  Private _drM As DataRow = Nothing
  Private ReadOnly TextBox1 As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False}
  Private WithEvents OK_Button As New Button With {.Text = "OK", .AutoSize = True}
  Private ReadOnly Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Text = "Abbrechen", .AutoSize = True}

  Public Sub New()
    Name = "dlgRun"
    ClientSize = New Size(640, 400)
    Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
    pnl.Controls.AddRange({Cancel_Button, OK_Button})
    Controls.Add(TextBox1)
    Controls.Add(pnl)
    AcceptButton = OK_Button
    CancelButton = Cancel_Button
  End Sub

  ''' <summary>The setting strKey with the record's $(Column) and the folder placeholders replaced.</summary>
  Private Function Setting(ByVal strKey As String) As String
    Return EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.ReplaceParamsDb(CStr(clsGlobal.StA(strKey, "")), False, _drD, _drM))
  End Function

  Private Sub dlgRun_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      _dsCamInfo.ReadXml(_CmdArgs("caminfo").Replace("""", ""))
      _drD = _dsCamInfo.Tables("NcData").Rows(0)
      If _dsCamInfo.Tables.Contains("NcMachine") Then
        _drM = _dsCamInfo.Tables("NcMachine").AsEnumerable.FirstOrDefault(Function(dr) dr("Machine").ToString = _drD("Machine").ToString)
      End If
      Text = clsGlobal.Rm.GetString(Name & "_Text", "CAMMAN -> DataPilot - [{0}]", _drD("Filename"))
      TextBox1.Text = clsGlobal.ReplaceParamsDb(File.ReadAllText(Setting("Template"), System.Text.Encoding.GetEncoding(1252)), False, _drD, _drM)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    Try
      Dim strDirDxf As String = Setting("DirDxf")
      Directory.CreateDirectory(strDirDxf)
      File.WriteAllText(Path.Combine(strDirDxf, _drD("Filename").ToString & ".NC"), TextBox1.Text, System.Text.Encoding.GetEncoding(1252))
      If _dsCamInfo.Tables.Contains("NcFile") Then
        For Each dr As DataRow In _dsCamInfo.Tables("NcFile").Rows
          Dim strFile As String = dr("FullFile").ToString
          If Path.GetExtension(strFile).ToLower = ".dxf" Then File.Copy(strFile, Path.Combine(strDirDxf, Path.GetFileName(strFile)), True)
        Next
      End If
      Process.Start(New ProcessStartInfo(Setting("Exe"), """" & Setting("Reg") & """") With {.UseShellExecute = False})
      DialogResult = DialogResult.OK
      Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
