' Opens a file in Solid Edge through late-bound COM automation, attaching to a running instance or
' starting one and bringing its window to the front. Open first reloads the shared settings
' through clsGlobal.StA, then reuses the document if it is already loaded, opens it from disk if
' it exists, or otherwise creates it from an optionally chosen template and saves it under the
' requested path. Each new or opened document then gets its custom properties filled from the
' record returned by clsMain.GetDr. The helpers rethrow their errors, so any failure ends up in
' Open's message box.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports MelneNor
Public Class clsSolidEdge
    Private Shared _Classname As String = "SolidEdge.Application"
    Private Shared _Prg As String = ""
    Private Shared _Args As String = ""
    Private Shared _Wrd As String = ""
    Private Shared _wt As Integer = 1000
    Private Shared _TplDir As String = ""

    Public Shared Sub Open(ByVal file As String)
        Try
            ' The settings are re-read on every call, so changes to them take effect without
            ' restarting.
            _Classname = clsGlobal.StA("SolidEdgeClassname", _Classname)
            _Prg = clsGlobal.StA("SolidEdgePrg", "")
            _Args = clsGlobal.StA("SolidEdgeArgs", "")
            _Wrd = clsGlobal.StA("SolidEdgeWrd", "")
            _wt = clsGlobal.StA("SolidEdgeWt", 1000)
            _TplDir = clsGlobal.StA("SolidEdgeTplDir", "")
            If _TplDir.Length > 0 Then
                _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)
            End If


            Dim oApp = GetApp()
            AppActivate2(oApp)
            Dim oDoc As Object = Nothing
            If IO.File.Exists(file) Then  'open existing
                ' An already loaded document is only activated, not reopened, so unsaved changes
                ' in it are kept.
                oDoc = GetDoc(oApp, file)
                If oDoc IsNot Nothing Then
                    oDoc.Activate()
                Else
                    oDoc = oApp.Documents.Open(file)
                End If
            Else
                ' create new 
                Dim vTpl = GetTemplate(oApp, file)
                If vTpl.Length = 0 Then
                    oDoc = oApp.Documents.Add
                Else
                    oDoc = oApp.Documents.Add(vTpl)
                End If
                ' The target folder must exist before SaveAs2 can write the new document there.
                EvteVik.EvteVik.FileDirectoryCreate(file)
                oDoc.SaveAs2(file)
            End If
            PropertySet(oDoc)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Shared Function GetApp() As Object
        Try
            Dim oApp As Object = Nothing
            Try
                ' GetObject with no path returns a running instance and throws when there is none;
                ' the catch then starts a new one.
                oApp = GetObject(Nothing, _Classname)
            Catch ex As Exception
                oApp = CreateObject(_Classname)
            End Try
            oApp.visible = True
            Return oApp
        Catch ex As Exception
            Throw
        End Try

    End Function

    Private Shared Sub AppActivate2(ByRef app As Object)
        app.visible = True
        WinApi.ActivateWindow(app.hWnd)
    End Sub
    Private Shared Function GetDoc(ByRef app As Object, file As String) As Object
        Try
            Dim oDoc As Object = Nothing
            For Each oDoc In app.documents
                ' The full path is compared case-insensitively, so "C:\A\x.par" matches
                ' "c:\a\X.PAR".
                If oDoc.FullName.tolower = file.ToLower Then
                    Return oDoc
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Throw
        End Try

    End Function
    Private Shared Function GetTemplate(ByRef app As Object, file As String) As String
        Try
            Dim ret As String = ""
            ' Every "c" in the lowercased extension becomes "t", so ".ABC" gives the pattern
            ' "abt".
            Dim extCands = IO.Path.GetExtension(file).ToLower.Replace(".", "").Replace("c", "t")
            Dim dir = _TplDir
            ' If the configured folder is missing, the path of the application's first template
            ' entry is used; COM collections here start at 1.
            If Not IO.Directory.Exists(_TplDir) AndAlso app.Templates.Count > 0 Then
                dir = app.Templates.Item(1).Path
            End If
            ' The dialog appears only when the folder holds matching files; otherwise the empty
            ' result makes Open add a blank document.
            If IO.Directory.Exists(dir) AndAlso IO.Directory.GetFiles(dir, "*." & extCands).Length > 0 Then
                Dim dlgOpen As New OpenFileDialog
                With dlgOpen
                    .CheckFileExists = True
                    .Multiselect = False
                    .InitialDirectory = dir
                    .Filter = String.Format("{0} files (*.{0})|*.{0}", extCands)
                    ' The application's window becomes the dialog's owner, so the dialog stays in
                    ' front of it.
                    Dim hwnd As New System.IntPtr(CLng(app.hwnd))
                    If .ShowDialog(New WindowWrapper(hwnd)) = DialogResult.OK Then
                        ret = .FileName
                    End If
                    .Dispose()
                End With
            End If
            Return ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Sub PropertySet(ByRef doc As Object)
        Try
            Dim dr As DataRow = clsMain.GetDr
            If dr Is Nothing Then Exit Sub
            ' Only custom properties already in the document are updated, those named after a
            ' column of the current record; changed values only.
            For Each prop As Object In doc.Properties.Item("Custom")
                If dr.Table.Columns.Contains(prop.Name) AndAlso CStr(prop.Value) <> dr.Item(prop.Name).ToString Then
                    prop.Value = dr.Item(prop.Name).ToString
                End If
            Next
            ' The properties are saved even when no value changed.
            doc.Properties.Save()
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
