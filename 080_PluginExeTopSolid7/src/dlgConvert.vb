''' <summary>
''' /cmd convert: the export formats for the imported file _File, one per row of _dt (ExportIx, FileTypeName,
''' FileExtension). OK gives the checked ones in _Exts as ".ext,FileTypeName;..." (Export's format); the choice is
''' kept for the next conversion.
''' </summary>
Public Class dlgConvert
    Inherits Form

    Public _dt As DataTable = Nothing
    Public _File As String = ""
    Public _Exts As String = ""

    Private lst As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private WithEvents OK_Button As New Button With {.Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New()
        Controls.Add(lst)
        Controls.Add(OK_Button)
        AcceptButton = OK_Button
    End Sub

    Private Sub dlgConvert_Load(sender As Object, e As EventArgs) Handles Me.Load
        Text = clsGlobal.RmI.GetString(Name & "_Text", "Konvertieren: {0}", _File)
        OK_Button.Text = clsGlobal.RmI.GetString("Button_OK", "OK")
        Dim lastExts() As String = CStr(clsGlobal.StU(Name & "._Exts", "")).Split(";"c)
        For Each dr As DataRow In _dt.Rows
            Dim strExt As String = dr("FileExtension") & "," & dr("FileTypeName")
            lst.Items.Add(strExt, lastExts.Contains(strExt))
        Next
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        _Exts = String.Join(";", lst.CheckedItems.Cast(Of String))
        clsGlobal.StU(Name & "._Exts") = _Exts
    End Sub

End Class
