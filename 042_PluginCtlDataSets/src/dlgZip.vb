''' <summary>
''' Asks for the name and version folder of the zip file and shows the files that go into it. OK fills
''' each row's ZipFilenameEntry: the path below its DirBase when the job has folders, else the file name.
''' </summary>
Public Class dlgZip
    Inherits System.Windows.Forms.Form

    Public ZipDirJob As String = ""
    ''' <summary>
    ''' Any value but file makes entries keep their folder below DirBase.
    ''' </summary>
    Public DirTypeJob As JalleLia.EnumCamDirType = JalleLia.EnumCamDirType.file
    Public dicBmp As Dictionary(Of String, Bitmap) = Nothing
    Private _Dt As DataTable = Nothing
    Private TextBoxName As New TextBox With {.Dock = DockStyle.Top}
    Private TextBoxSubDir As New TextBox With {.Dock = DockStyle.Top}
    ''' <summary>
    ''' The label is filled from ZipDirJob on Load, so ZipDirJob must be set before the dialog is
    ''' shown.
    ''' </summary>
    Private LabelDir As New Label With {.Dock = DockStyle.Top, .AutoEllipsis = True}
    Private UltraGrid1 As New Infragistics.Win.UltraWinGrid.UltraGrid With {.Dock = DockStyle.Fill}
    Private OK_Button As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        OK_Button.Text = clsGlobal.AssemblyResourceManager.GetString("OK", "OK")
        Cancel_Button.Text = clsGlobal.AssemblyResourceManager.GetString("Cancel", "Abbrechen")
        pnl.Controls.AddRange(New Control() {OK_Button, Cancel_Button})
        ' Docking runs from the last control to the first. The panel takes the bottom, LabelDir
        ' the top, then TextBoxName and TextBoxSubDir below it, and the grid fills the rest.
        Controls.AddRange(New Control() {UltraGrid1, TextBoxSubDir, TextBoxName, LabelDir, pnl})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Text = clsGlobal.AssemblyResourceManager.GetString("dlgZip_Text", "Zip")
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(700, 450)
    End Sub

    Public Property ZipFileName() As String
        Get
            ' The name is trimmed, so a name of only blanks counts as empty and keeps the dialog
            ' open on OK.
            Return TextBoxName.Text.Trim
        End Get
        Set(value As String)
            TextBoxName.Text = value
        End Set
    End Property

    Public Property ZipSubDir() As String
        Get
            Return TextBoxSubDir.Text.Trim
        End Get
        Set(value As String)
            TextBoxSubDir.Text = value
        End Set
    End Property

    Public Property Dt() As DataTable
        Get
            Return _Dt
        End Get
        Set(value As DataTable)
            _Dt = value
            ' The table must have the Path, DirBase and ZipFilenameEntry columns that closing with
            ' OK uses.
            UltraGrid1.SetDataBinding(_Dt, Nothing)
        End Set
    End Property

    Private Sub dlgZip_Load(sender As Object, e As EventArgs) Handles Me.Load
        LabelDir.Text = ZipDirJob
    End Sub

    Private Sub dlgZip_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cancel, or no table, leaves the rows untouched.
        If DialogResult <> DialogResult.OK OrElse _Dt Is Nothing Then Exit Sub
        If ZipFileName.Length = 0 Then
            e.Cancel = True
            Exit Sub
        End If
        For Each dr As DataRow In _Dt.Rows
            Dim strPath As String = dr("Path").ToString
            ' Trailing slashes are cut so the separator is skipped by +1 below. With DirBase
            ' "C:\Jobs\A\" and Path "C:\Jobs\A\sub\p.nc", the entry becomes "sub\p.nc"; case is
            ' ignored.
            Dim strBase As String = dr("DirBase").ToString.TrimEnd("\"c, "/"c)
            If DirTypeJob <> JalleLia.EnumCamDirType.file AndAlso strBase.Length > 0 AndAlso strPath.StartsWith(strBase, StringComparison.CurrentCultureIgnoreCase) Then
                dr("ZipFilenameEntry") = strPath.Substring(strBase.Length + 1)
            Else
                ' For a file job, an empty DirBase, or a path outside DirBase, the entry is just
                ' "p.nc".
                dr("ZipFilenameEntry") = IO.Path.GetFileName(strPath)
            End If
        Next
    End Sub
End Class
