''' <summary>
''' Lists the files of the loaded records that have the same content (Hash) as another one, limited to
''' the extensions of the DuplicateExts setting. The first file of each group is kept: the one of the
''' current database (DataCnnKey1), then by the order of its folder in DuplicateSubDirsSort. Mode 1
''' (remove) deletes the other files of each group on OK.
''' </summary>
Public Class dlgDuplicate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mode 1 makes OK delete every listed file not marked Keep; any other value only lists the
    ''' groups. It also picks the title resource, dlgDuplicate_Text0 or dlgDuplicate_Text1.
    ''' </summary>
    Public Mode As Integer = 0
    Public ObjDs As DataSet = Nothing
    Public DataCnnKey1 As String = ""
    Public dicBmp As Dictionary(Of String, Bitmap) = Nothing
    ''' <summary>
    ''' One row per file of a duplicate group: its Hash, whether it is kept, and its record's Key,
    ''' Filename and Path. This is the table the grid shows.
    ''' </summary>
    Private _Dt As New DataTable("Duplicate")
    Private UltraGrid1 As New Infragistics.Win.UltraWinGrid.UltraGrid With {.Dock = DockStyle.Fill}
    Private WithEvents OK_Button As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        OK_Button.Text = clsGlobal.AssemblyResourceManager.GetString("OK", "OK")
        Cancel_Button.Text = clsGlobal.AssemblyResourceManager.GetString("Cancel", "Abbrechen")
        pnl.Controls.AddRange(New Control() {OK_Button, Cancel_Button})
        Controls.AddRange(New Control() {UltraGrid1, pnl})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(800, 450)
        For Each s In New String() {"Hash", "Keep", "Key", "Filename", "Path"}
            _Dt.Columns.Add(s, If(s = "Keep", GetType(Boolean), GetType(String)))
        Next
    End Sub

    Private Sub dlgDuplicate_Load(sender As Object, e As EventArgs) Handles Me.Load
        Text = clsGlobal.AssemblyResourceManager.GetString("dlgDuplicate_Text" & Mode, If(Mode = 1, "Duplikate entfernen", "Duplikate"))
        ' Extensions are compared lowercased and without the leading dot. An empty DuplicateExts
        ' lets every file through; "DXF; nc" gives dxf and nc, so ".Dxf" passes.
        Dim lstExts As New List(Of String)(CStr(clsGlobal.AppSettings("DuplicateExts", "")).ToLower.Split(New Char() {";"c, ","c, " "c}, StringSplitOptions.RemoveEmptyEntries))
        Dim lstDirs As New List(Of String)(CStr(clsGlobal.AppSettings("DuplicateSubDirsSort", "")).ToLower.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries))
        ' Within one hash, False sorts before True, so files of DataCnnKey1 come first. Next come
        ' folders in DuplicateSubDirsSort order, with unlisted folders last (Integer.MaxValue),
        ' then Path.
        Dim rows = From dr As DataRow In ObjDs.Tables("Files").Rows
                   Where lstExts.Count = 0 OrElse lstExts.Contains(dr("Extension").ToString.ToLower.TrimStart("."c))
                   Let idx = lstDirs.IndexOf(IO.Path.GetFileName(dr("DirectoryName").ToString).ToLower)
                   Order By dr("Hash").ToString, dr("Key").ToString <> DataCnnKey1, If(idx < 0, Integer.MaxValue, idx), dr("Path").ToString
                   Select dr
        ' GroupBy keeps the sorted order inside each group, so a group's first row is the file to
        ' keep. Hashes held by a single file are skipped.
        For Each grp In rows.GroupBy(Function(dr) dr("Hash").ToString).Where(Function(g) g.Count > 1)
            Dim bolKeep As Boolean = True
            For Each dr In grp
                _Dt.Rows.Add(grp.Key, bolKeep, dr("Key"), dr("Filename"), dr("Path"))
                ' Only the first row of each group gets Keep = True.
                bolKeep = False
            Next
        Next
        UltraGrid1.SetDataBinding(_Dt, Nothing)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            ' The button's DialogResult closes the dialog in every mode; only mode 1 touches
            ' files.
            If Mode <> 1 Then Exit Sub
            For Each dr As DataRow In _Dt.Rows
                ' Keep is read as it stands in the table when OK is pressed. An exception ends the
                ' loop, and files already deleted stay deleted.
                If Not CBool(dr("Keep")) AndAlso IO.File.Exists(dr("Path").ToString) Then IO.File.Delete(dr("Path").ToString)
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
