''' <summary>
''' The host's "convert with ..." command on the record's active file (frmData's file pane). Args names the CAD
''' system (Inventor, SolidCADCAM, Solidworks, ThinkDesign, DCAM); the list offers that system's formats (IvExts,
''' SdExts, SwExts, TdExts, DcamExts) and OK writes each checked one beside the file under its name. ThinkDesign has
''' no converter in the plug-in: OK does nothing for it.
''' </summary>
Public Class frmMain
    Inherits Form

    Public Property PluginHost As PluginIface.PluginDllIface.IPluginHost
    Public Property Plugin As PluginIface.PluginDllIface.IPlugin
    Public Property Args As String = ""

    Friend WithEvents lstExts As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False}
    Friend WithEvents OK_Button As New Button With {.Text = "OK", .Dock = DockStyle.Right}
    Friend WithEvents Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
    Private _Src As String = ""

    Public Sub New()
        Name = "frmMain"
        Cancel_Button.Text = clsGlobal.ResourceManager.GetString("frmMain_Cancel_Button_Text", "Abbrechen")
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        pnl.Controls.AddRange({OK_Button, Cancel_Button})
        Controls.AddRange({lstExts, pnl})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(300, 400)
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            clsGlobal.SettingsA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.SettingsA)
            Icon = My.Resources.icPlugin
            _Src = Plugin.Parent.ctlFilesActiveFile
            Text = String.Format("{0} {1} - [{2}]", Plugin.Caption, Args, IO.Path.GetFileName(_Src))
            Dim strKey As String = New Dictionary(Of String, String) From {{"Inventor", "IvExts"}, {"SolidCADCAM", "SdExts"},
                {"Solidworks", "SwExts"}, {"ThinkDesign", "TdExts"}, {"DCAM", "DcamExts"}}(Args)
            lstExts.Items.AddRange(CStr(clsGlobal.SettingsA(strKey, "")).Split(";"c))
            OK_Button.Enabled = IO.File.Exists(_Src)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim xExts() As String = lstExts.CheckedItems.Cast(Of String).ToArray
        Dim bolOk As Boolean = False
        Select Case Args
            Case "Inventor"
                bolOk = clsInventor.IvConvertFiles(_Src, _Src, xExts)
            Case "SolidCADCAM"
                bolOk = clsSldWorks.SdConvertFiles(_Src, _Src, xExts)
            Case "Solidworks"
                bolOk = clsSldWorks.SwConvertFiles(_Src, _Src, xExts)
            Case "DCAM"
                bolOk = clsDcam.DcamConvertFiles(_Src, _Src, xExts)
        End Select
        If bolOk Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

End Class
