''' <summary>
''' Opens a drawing file in an AutoCAD instance reached through COM late binding. Open loads
''' settings into the shared fields, GetApp attaches to a running instance or starts one, and
''' AppActivate2 brings it forward. An already open document is reactivated, an existing file is
''' opened, and a missing file is created from a chosen template and saved at once. PropertySet then
''' copies matching data-row values into the document's custom summary properties.
''' </summary>
Public Class clsAcad
    Private Shared _Classname As String = "AutoCAD.Application"
    Private Shared _Prg As String = ""
    Private Shared _Args As String = ""
    Private Shared _Wrd As String = ""
    Private Shared _wt As Integer = 1000
    Private Shared _TplDir As String = ""

    Public Shared Sub Open(ByVal file As String)
        Try
            ' Settings are reloaded on every call, before GetApp and GetTemplate read the shared
            ' fields; _Classname keeps its current value as fallback.
            _Classname = CType(clsGlobal.StA("AcadClassname", _Classname), String)
            _Prg = CType(clsGlobal.StA("AcadPrg", ""), String)
            _Args = CType(clsGlobal.StA("AcadArgs", ""), String)
            _Wrd = CType(clsGlobal.StA("AcadWrd", ""), String)
            _wt = CType(clsGlobal.StA("AcadWt", 1000), Integer)
            _TplDir = CType(clsGlobal.StA("AcadTplDir", ""), String)
            If (_TplDir.Length > 0) Then
                _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)
            End If

            Dim app As Object = GetApp()
            AppActivate2(app)
            Dim doc As Object = Nothing
            ' An existing file is first looked up among open documents so it is not opened twice.
            If System.IO.File.Exists(file) Then
                doc = GetDoc(app, file)
                If (doc IsNot Nothing) Then
                    ' open document is already present !
                    doc.Activate()
                    If (doc.WindowState = 2) Then doc.WindowState = 1
                Else
                    doc = app.Documents.Open(file)
                End If
            Else
                ' A missing file gets the picked template, or the default when the dialog is
                ' cancelled or no template matches; its folder is created so SaveAs can write
                ' there.
                Dim tpl As String = GetTemplate(app, file)
                If (tpl.Length = 0) Then
                    doc = app.Documents.Add
                Else
                    doc = app.Documents.Add(tpl)
                End If
                EvteVik.EvteVik.FileDirectoryCreate(file)

                doc.SaveAs(file)
            End If
            ' Runs for existing and new documents alike, after a new one is saved.
            PropertySet(doc)
        Catch ex As Exception
            ' Failures from the helpers, which rethrow, end in this message box instead of
            ' reaching the caller.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Function GetApp() As Object
        Try
            Dim oApp As Object = Nothing
            Try
                ' A running instance is tried first; GetObject throws when none is registered,
                ' which selects one of the start paths below.
                oApp = GetObject(, _Classname)
            Catch ex As Exception
                If System.IO.File.Exists(_Prg) Then
                    GetAppFromPrg()
                    oApp = GetObject(, _Classname)
                Else
                    oApp = CreateObject(_Classname)
                End If
            End Try
            oApp.visible = True
            Return oApp
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Sub GetAppFromPrg()
        Try
            Dim oApp As Object = Nothing
            Dim s As New System.Diagnostics.Stopwatch
            ' 50,000 ms. Stop and Start do not reset the Stopwatch, so elapsed time accumulates
            ' over the three waits below and they share this one limit; the _wt sleep is not
            ' counted.
            Dim mill As Long = 5000 * 10L

            s.Start()
            Dim p As System.Diagnostics.Process = Nothing
            Dim psi As New System.Diagnostics.ProcessStartInfo(_Prg, _Args)
            If System.IO.Directory.Exists(_Wrd) Then
                psi.WorkingDirectory = _Wrd
            End If
            p = System.Diagnostics.Process.Start(psi)
            ' Polls in 500 ms steps until the process is input-idle; on timeout it shows a message
            ' and returns without throwing.
            While True
                If p.WaitForInputIdle(500) Then
                    Exit While
                Else
                    If s.ElapsedMilliseconds >= mill Then
                        MelneNor.MyMsgBox.Show("Timeout by start process : '" & _Prg & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                        p.Dispose()
                        Exit Sub
                    End If
                    Threading.Thread.Sleep(500)
                End If
            End While
            s.Stop()
            p.Dispose()
            p = Nothing

            Threading.Thread.Sleep(_wt)
            s.Start()
            Do While IsNothing(oApp)
                Try
                    oApp = GetObject(, _Classname)
                    oApp.Visible = True
                    Exit Do
                Catch ex As Exception
                    oApp = Nothing
                End Try
                If s.ElapsedMilliseconds >= mill Then
                    MelneNor.MyMsgBox.Show("Timeout by GetObject : '" & _Classname & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                    Exit Sub
                End If
                Threading.Thread.Sleep(500)
            Loop
            s.Stop()

            s.Start()
            ' Waits until the application reports a quiescent state before Open continues with its
            ' documents.
            While oApp.GetAcadState.IsQuiescent() = False
                If s.ElapsedMilliseconds >= mill Then
                    MelneNor.MyMsgBox.Show("Timeout by App Ready : '" & _Classname & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                    Exit Sub
                End If
                Threading.Thread.Sleep(500)
            End While
            s.Stop()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Shared Sub AppActivate2(ByRef app As Object)
        app.visible = True
        If (app.WindowState = 2) Then app.WindowState = 1

        ' The window is activated by caption twice, through VB AppActivate and
        ' MelneNor.WinApi.ActivateWindow.
        AppActivate(app.Caption)
        MelneNor.WinApi.ActivateWindow(app.Caption)
    End Sub

    Private Shared Function GetDoc(ByRef app As Object, ByVal file As String) As Object
        Try
            Dim doc As Object = Nothing
            For Each doc In app.documents
                ' Full paths are compared case-insensitively as plain strings, so a differently
                ' written path to the same file does not match.
                If doc.FullName.tolower = file.ToLower Then
                    Return doc
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Function GetTemplate(ByRef app As Object, ByVal file As String) As String
        Try
            Dim _ret As String = ""
            ' Derives the template extension: ".DWG" becomes "dwg", then "dwt"; every g is
            ' replaced, not only a trailing one.
            Dim _ext As String = System.IO.Path.GetExtension(file).ToLower.Replace(".", "").Replace("g", "t")
            Dim _dir As String = _TplDir
            ' A configured directory that does not exist, empty included, falls back to the
            ' application's template path preference.
            If Not System.IO.Directory.Exists(_TplDir) Then
                _dir = CStr(app.Preferences.Files.TemplateDwgPath)
            End If
            ' The dialog appears only when the folder holds a file with that extension; otherwise
            ' the empty result makes Open add a document without template.
            If System.IO.Directory.GetFiles(_dir, "*." & _ext).Length > 0 Then
                Dim _ofd As New System.Windows.Forms.OpenFileDialog
                _ofd.CheckFileExists = True
                _ofd.Multiselect = False
                _ofd.InitialDirectory = _dir
                _ofd.Filter = String.Format("{0} files (*.{0})|*.{0}", _ext)
                Dim hwnd As New IntPtr(CType(app.hwnd, Int32))
                If (_ofd.ShowDialog(New MelneNor.WindowWrapper(hwnd)) = Windows.Forms.DialogResult.OK) Then
                    _ret = _ofd.FileName
                End If
                _ofd.Dispose()
                _ofd = Nothing
            End If
            Return _ret
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Sub PropertySet(ByRef doc As Object)
        Try
            Dim _dr As DataRow = clsMain.GetDr
            If IsNothing(_dr) Then Exit Sub

            Dim _Key As String
            Dim _Temp As String
            Dim _Value As String
            ' Only custom properties already in the document are visited, so columns without a
            ' matching key add nothing.
            For i As Integer = 0 To CType(doc.SummaryInfo.NumCustomInfo - 1, Integer)
                _Key = ""
                _Temp = ""
                doc.SummaryInfo.GetCustomByIndex(i, _Key, _Temp)
                If _dr.Table.Columns.Contains(_Key) Then
                    _Value = _dr.Item(_Key).ToString
                    ' Only differing values are written, compared as the row value's ToString
                    ' text.
                    If (_Temp <> _Value) Then
                        doc.SummaryInfo.SetCustomByKey(_Key, _Value)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
