' Opens or creates a CAD document in an external desktop CAD application driven through late-bound
' COM, then copies values from a data row into the document's custom properties. Open is the
' single entry point: it reloads the settings into the shared fields, attaches to or launches the
' application (GetApp, GetAppFromPrg), brings it forward, and then either activates or opens an
' existing file or builds a new one from a user-picked template (GetTemplate). PropertySet runs
' last on the resulting document. The helpers rethrow their exceptions, so the handler in Open is
' where any failure is reported.
Imports MelneNor
Imports System.Globalization
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Linq
Imports System.IO
Imports EvteVik

''' <summary>
''' Every member is Shared and the settings live in shared fields, so each call to Open overwrites
''' the values used by the helpers it then calls.
''' </summary>
Public Class clsSldWorks

#Region "Deklartionen"
    ''' <summary>
    ''' Preference id passed to GetUserPreferenceStringValue to read the application's template
    ''' folder list, which is semicolon-separated.
    ''' </summary>
    Const swFileLocationsDocumentTemplates As Integer = 6

    ''' <summary>
    ''' Implicit numbering gives Unknown=0, Part=1, Assembly=2, Drawing=3; these integers are what
    ''' OpenDoc6 receives as the document type.
    ''' </summary>
    Private Enum swDmEnumDocType
        swDmDocumentUnknown
        swDmDocumentPart
        swDmDocumentAssembly
        swDmDocumentDrawing
    End Enum

    ''' <summary>
    ''' Explicit type codes are compared against the result of GetCustomInfoType2 and passed to
    ''' AddCustomInfo2, so their numbers matter and their order does not.
    ''' </summary>
    Private Enum swEnumFieldType
        swCustomInfoUnknow
        swCustomInfoText = 30
        SwCustomInfoDate = 64
        swCustomInfoNumber = 3
        swCustomInfoYesOrNo = 11
    End Enum

    ''' <summary>
    ''' COM class name used by GetObject and CreateObject; Open can replace it from settings.
    ''' </summary>
    Private Shared _Classname As String = "SldWorks.Application"
    Private Shared _Prg As String = ""
    Private Shared _Args As String = ""
    Private Shared _Wrd As String = ""
    ''' <summary>
    ''' Extra wait in milliseconds after the started process reports input idle and before polling
    ''' for its COM object.
    ''' </summary>
    Private Shared _wt As Integer = 1000
    Private Shared _TplDir As String = ""
    Private Shared _Props As String = ""
#End Region


    ''' <summary>
    ''' An existing path is activated if already loaded or opened by extension; a missing path gets
    ''' a new document from a template, saved under that path. Errors end in a message box instead
    ''' of reaching the caller.
    ''' </summary>
    Shared Sub Open(ByVal file As String)
        Try

            _Classname = CStr(clsGlobal.StA("SldWorksClassname", _Classname))
            ' The default with the placeholder applies only when the key is absent. A key that is
            ' present keeps its configured value, even if that value is empty.
            If Not clsGlobal.StA.ContainsKey("SldWorksPrg") Then
                _Prg = CStr(clsGlobal.StA("SldWorksPrg", "$(SwPath)\SldWorks.exe"))
            Else
                _Prg = CStr(clsGlobal.StA("SldWorksPrg", ""))
            End If
            ' The replacement is case-insensitive and hits every occurrence (start 1, count -1).
            ' With GetPath returning C:\Prog, "$(swpath)\SldWorks.exe" becomes
            ' C:\Prog\SldWorks.exe.
            If _Prg.IndexOf("$(SwPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then _Prg = Replace(_Prg, "$(SwPath)", clsSldWorks.GetPath(), 1, -1, CompareMethod.Text)

            _Args = CStr(clsGlobal.StA("SldWorksArgs", ""))
            If Not clsGlobal.StA.ContainsKey("SldWorksWrd") Then
                _Wrd = CStr(clsGlobal.StA("SldWorksWrd", "$(SwPath)"))
            Else
                _Wrd = CStr(clsGlobal.StA("SldWorksWrd", ""))
            End If
            If _Wrd.IndexOf("$(SwPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then _Wrd = Replace(_Wrd, "$(SwPath)", clsSldWorks.GetPath(), 1, -1, CompareMethod.Text)

            ' CInt throws on a non-numeric setting, which the Catch below reports.
            _wt = CInt(clsGlobal.StA("SldWorksWt", 1000))
            _TplDir = CStr(clsGlobal.StA("SldWorksTplDir", ""))
            ' Placeholder expansion is skipped for an empty value, so GetTemplate then falls back
            ' to the application's own template folders.
            If _TplDir.Length > 0 Then
                _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)
            End If
            _Props = CStr(clsGlobal.StA("SldWorksProps", ""))

            ' The application must be attached and visible before any document call below, since
            ' every later step goes through this object.
            Dim app As Object = clsSldWorks.GetApp()
            clsSldWorks.AppActivate2(app)

            Dim View As Integer = 0
            Dim er As Integer = 0
            Dim dok As Object = Nothing

            If System.IO.File.Exists(file) Then
                ' A document that is already loaded is activated by its title instead of being
                ' opened a second time.
                dok = clsSldWorks.GetDoc(app, file)
                If dok IsNot Nothing Then
                    Dim title As String = dok.GetTitle
                    app.ActivateDoc2(title, False, View)
                    clsSldWorks.DocActivate2(app)
                Else
                    ' Only the six listed extensions are opened. Any other extension leaves dok as
                    ' Nothing, so the properties step at the end is skipped.
                    Dim ext As String = Path.GetExtension(file).ToLower
                    If ext = ".sldprt" Or ext = ".prtdot" Then
                        dok = app.OpenDoc6(file, CInt(swDmEnumDocType.swDmDocumentPart), 0, "", er, View)
                    ElseIf ext = ".sldasm" Or ext = ".asmdot" Then
                        dok = app.OpenDoc6(file, CInt(swDmEnumDocType.swDmDocumentAssembly), 0, "", er, View)
                    ElseIf ext = ".slddrw" Or ext = ".drwdot" Then
                        dok = app.OpenDoc6(file, CInt(swDmEnumDocType.swDmDocumentDrawing), 0, "", er, View)
                    End If
                End If
            Else
                ' An empty result means no template folder, no matching template, or a cancelled
                ' dialog. In each case nothing is created and activation is skipped.
                Dim res As String = clsSldWorks.GetTemplate(app, file)
                If res.Length > 0 Then
                    dok = app.NewDocument(res, 0, 0, 0)
                    If dok Is Nothing Then Exit Sub
                    ' Sets the new view's frame state to 1, the value DocActivate2 also uses to
                    ' leave the minimized state.
                    dok.ActiveView.FrameState = 1
                    ' Called before SaveAs so that the target folder exists for the new file.
                    EvteVik.EvteVik.FileDirectoryCreate(file)
                    dok.SaveAs(file)

                Else
                    Exit Sub
                End If
            End If

            ' Runs on both the open and the create paths, after the document has become the active
            ' one.
            DocActivate2(app)
            If dok IsNot Nothing Then PropertySet(dok)

        Catch ex As Exception
            ' Shows the full exception text, including the stack, for any failure raised in the
            ' helpers.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Attaches to a running instance first. Only when that fails does it launch the configured
    ''' program, or otherwise let COM create the class.
    ''' </summary>
    Private Shared Function GetApp() As Object
        Try
            Dim app As Object = Nothing

            Try
                app = GetObject(, _Classname)
            Catch ex As Exception
                ' After a launch that timed out, this second GetObject throws again, and the
                ' exception travels up to Open.
                If File.Exists(_Prg) Then
                    GetAppFromPrg()
                    app = GetObject(, _Classname)
                Else
                    app = CreateObject(_Classname)
                End If
            End Try

            ' Forces visibility, because an instance created through COM or started by program may
            ' be hidden.
            app.visible = True
            Return app
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Starts the program and waits in two phases: until the process accepts input, then until its
    ''' COM object can be retrieved. The object is not returned; GetApp fetches it again.
    ''' </summary>
    Private Shared Sub GetAppFromPrg()
        Try
            Dim app As Object = Nothing
            Dim sw As Stopwatch = New Stopwatch()
            Dim timeout As Long = 50000 '50 Sekunden
            sw.Start()

            'SolidWorks starten
            Dim myStartInfo As ProcessStartInfo = New ProcessStartInfo(_Prg, _Args)
            ' A configured working folder that does not exist is ignored, and the process inherits
            ' the current one.
            If Directory.Exists(_Wrd) Then myStartInfo.WorkingDirectory = _Wrd
            Dim processSW As Process = Process.Start(myStartInfo)
            Try
                ' Each round waits up to 500 ms for input idle and then sleeps another 500 ms, so
                ' one round can take about a second.
                Do While Not processSW.WaitForInputIdle(500)
                    If sw.ElapsedMilliseconds >= timeout Then
                        MyMsgBox.Show("Timeout by start process : '" & _Prg & "'!",
                                      MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal,
                                      My.Application.Info.AssemblyName)
                        Exit Sub
                    End If
                    Threading.Thread.Sleep(500)
                Loop
            Finally
                processSW.Dispose()
            End Try
            ' The stopwatch is stopped and later restarted without a reset. The 50-second limit
            ' therefore covers both waiting phases together, not each phase on its own.
            sw.Stop()

            processSW = Nothing

            Threading.Thread.Sleep(_wt)

            sw.Start()

            ' Polls every 500 ms. GetObject fails until the new process has registered its object,
            ' and those failures are swallowed here.
            Do While IsNothing(app)
                Try
                    app = GetObject(, _Classname)
                    app.Visible = True
                    Exit Do
                Catch ex As Exception
                    app = Nothing
                End Try
                ' On timeout only a message is shown. The caller's next GetObject decides whether
                ' the launch actually succeeded.
                If sw.ElapsedMilliseconds >= timeout Then
                    MyMsgBox.Show("Timeout by GetObject : '" & _Classname & "'!",
                                  MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal,
                                  My.Application.Info.AssemblyName)
                    Exit Sub
                End If
                Threading.Thread.Sleep(500)
            Loop
            sw.Stop()

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Makes the application window visible, lifts it out of the minimized state, and brings its
    ''' process and main frame to the foreground.
    ''' </summary>
    Private Shared Sub AppActivate2(ByRef app As Object)
        app.visible = True
        If app.FrameState = 2 Then 'Minimiert = 2, Maximiert = 3
            app.FrameState = 1
        End If
        ' Uses the process id reported by the application itself, so this works whether the
        ' instance was found, launched or created.
        AppActivate(app.GetProcessID)
        WinApi.ActivateWindow(app.Frame.GethWnd())
    End Sub
    ''' <summary>
    ''' Works on the active document and ignores every error, so a failed window adjustment never
    ''' stops the open or create flow.
    ''' </summary>
    Private Shared Sub DocActivate2(ByRef app As Object)
        Try
            Dim doc As Object = app.ActiveDoc
            If doc Is Nothing Then Exit Sub
            Dim view As Object = doc.ActiveView
            If view Is Nothing Then Exit Sub

            If view.FrameState = 2 Then 'Minimiert = 2, Maximiert = 3
                ' Moves the frame to the top-left corner before restoring it. The view is then
                ' fetched again, and the frame state is set on that fresh reference.
                view.FrameLeft = 0
                view.FrameTop = 0
                view = doc.ActiveView
                view.FrameState = 1
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Walks the loaded documents through GetFirstDocument and GetNext. It returns the first one
    ''' whose path matches, or Nothing when none does.
    ''' </summary>
    Private Shared Function GetDoc(ByRef app As Object, ByVal file As String) As Object
        Try
            Dim doc As Object = app.GetFirstDocument()

            While doc IsNot Nothing
                ' The paths are compared case-insensitively, so C:\A\Part.SLDPRT matches
                ' c:\a\part.sldprt. Unsaved documents can only match a path that is equal to their
                ' path name.
                If doc.GetPathName().tolower = file.ToLower() Then
                    Return doc
                End If
                doc = doc.GetNext()
            End While
            Return Nothing

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the full path of a template chosen by the user, or an empty string when no choice is
    ''' made or no template is available.
    ''' </summary>
    Private Shared Function GetTemplate(ByRef app As Object, ByVal file As String) As String
        Try
            Dim result As String = ""
            ' Maps a document extension to its template extension. For example, "Part.SLDPRT"
            ' gives "sldprt", which becomes "prtdot". A name that already has a template extension
            ' stays as it is.
            Dim ext As String = Path.GetExtension(file).ToLower.Replace(".", "")
            ext = ext.Replace("sldasm", "asmdot")
            ext = ext.Replace("slddrw", "drwdot")
            ext = ext.Replace("sldprt", "prtdot")

            ' A configured folder takes priority. Otherwise the first entry of the application's
            ' semicolon-separated template list is used.
            Dim docTem As String = _TplDir
            If Not Directory.Exists(_TplDir) Then

                Dim tpl As String() = app.GetUserPreferenceStringValue(swFileLocationsDocumentTemplates).Split(";")
                For Each value As String In tpl
                    docTem = value
                    Exit For
                Next
            End If

            ' The dialog opens only if at least one matching template exists somewhere under the
            ' folder, subfolders included.
            If Directory.Exists(docTem) AndAlso Directory.GetFiles(docTem, "*." & ext, SearchOption.AllDirectories).Length > 0 Then
                Dim ofd As New OpenFileDialog
                ofd.CheckFileExists = True
                ofd.Multiselect = False
                ofd.InitialDirectory = docTem
                ' For "prtdot" this yields the filter "prtdot files (*.prtdot)|*.prtdot".
                ofd.Filter = String.Format("{0} files (*.{0})|*.{0}", ext)
                Dim iptr As IntPtr = IntPtr.Zero
                ' Gets the application's main window handle to use as the dialog owner. An
                ' exception, including CInt overflowing on a 64-bit value, falls back to GetHWnd,
                ' and so does a zero handle.
                Try
                    iptr = New IntPtr(CInt(app.Frame.GetHWndx64))
                    If iptr = IntPtr.Zero Then iptr = New IntPtr(CInt(app.Frame.GetHWnd))
                Catch exy As Exception
                    iptr = New IntPtr(CInt(app.Frame.GetHWnd))
                End Try
                ' Any result other than OK leaves the result empty, so Open creates nothing.
                If ofd.ShowDialog(New WindowWrapper(iptr)) = DialogResult.OK Then
                    result = ofd.FileName
                End If
                ofd.Dispose()
                ofd = Nothing
            End If
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Works in two passes over the row from clsMain.GetDr. The first adds the missing custom
    ''' properties named in the settings. The second copies row values into every custom property
    ''' whose name matches a column.
    ''' </summary>
    Private Shared Sub PropertySet(ByRef doc As Object)
        Try
            Dim cadEntry As DataRow = clsMain.GetDr()

            ' Without a row, neither properties nor values are touched.
            If cadEntry IsNot Nothing Then
                If _Props.Length > 0 Then
                    Dim list As String() = _Props.Split(";"c)
                    Dim drw As String() = doc.GetCustomInfoNames
                    For Each item As String In list
                        ' Names that already exist on the document, in any letter case, are not
                        ' added again, so existing values survive the first pass.
                        If Not drw.Contains(item, StringComparer.OrdinalIgnoreCase) Then
                            If cadEntry.Table.Columns.Contains(item) = True Then
                                Dim col As DataColumn = cadEntry.Table.Columns(item)
                                ' The property type follows the column type. Boolean becomes
                                ' Yes/No, Date becomes a date holding today's short date, Short,
                                ' Integer and Double become a number holding 0, and all other
                                ' types become text.
                                If col.DataType Is GetType(Boolean) Then
                                    doc.AddCustomInfo2(col.ColumnName, swEnumFieldType.swCustomInfoYesOrNo, False)
                                ElseIf col.DataType Is GetType(Date) Then
                                    doc.AddCustomInfo2(col.ColumnName, swEnumFieldType.SwCustomInfoDate, Now.ToString("d"))
                                ElseIf col.DataType Is GetType(Short) Then
                                    doc.AddCustomInfo2(col.ColumnName, swEnumFieldType.swCustomInfoNumber, 0)
                                ElseIf col.DataType Is GetType(Integer) Then
                                    doc.AddCustomInfo2(col.ColumnName, swEnumFieldType.swCustomInfoNumber, 0)
                                ElseIf col.DataType Is GetType(Double) Then
                                    doc.AddCustomInfo2(col.ColumnName, swEnumFieldType.swCustomInfoNumber, 0.0)
                                Else
                                    doc.AddCustomInfo2(col.ColumnName, swEnumFieldType.swCustomInfoText, "")
                                End If
                            Else
                                ' A listed name with no matching column still gets an empty text
                                ' property.
                                doc.AddCustomInfo2(item, swEnumFieldType.swCustomInfoText, "")
                            End If
                        End If
                    Next
                End If

                ' Reads the names again, so properties added in the first pass also receive their
                ' row values here.
                For Each item As String In doc.GetCustomInfoNames
                    If cadEntry.Table.Columns.Contains(item) = True Then
                        Dim value As String = cadEntry(item).ToString()
                        ' The target type decides how the row text is converted before it is
                        ' written.
                        Dim f As Integer = CInt(doc.GetCustomInfoType2(item))
                        Dim v As String = doc.GetCustomInfoValue("", item)

                        ' The property is written only when the row text differs from the stored
                        ' value text.
                        If value <> v Then
                            If f = swEnumFieldType.swCustomInfoYesOrNo Then
                                Dim b As Boolean = False
                                ' Boolean.TryParse accepts only true or false in any case. Text
                                ' such as "1" fails and clears the property.
                                If Boolean.TryParse(value, b) Then
                                    doc.CustomInfo(item) = b.ToString()
                                Else
                                    doc.CustomInfo(item) = ""
                                End If
                            ElseIf f = swEnumFieldType.SwCustomInfoDate Then
                                Dim dt As Date = Nothing
                                ' Parsing and output both use the current culture's short date
                                ' format, so an unparsable or empty (DBNull) value clears the
                                ' property.
                                If Date.TryParse(value, dt) Then
                                    doc.CustomInfo(item) = dt.ToString("d")
                                Else
                                    doc.CustomInfo(item) = ""
                                End If
                            ElseIf f = swEnumFieldType.swCustomInfoNumber Then
                                Dim d As Double = 0
                                If Double.TryParse(value, d) Then
                                    ' Writes a point as the decimal separator whatever the
                                    ' culture. Under a comma culture, "3,5" parses to 3.5, prints
                                    ' as "3,5", and is stored as "3.5".
                                    doc.CustomInfo(item) = d.ToString().Replace(clsSldWorks.GetDecimalSeparator(), ".")
                                Else
                                    doc.CustomInfo(item) = ""
                                End If
                            Else
                                doc.CustomInfo(item) = value
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Shared Function GetDecimalSeparator() As String
        Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function
    ''' <summary>
    ''' Collects install folders from every subkey of Software\SolidWorks in both the 32-bit and
    ''' 64-bit registry views. Returns one folder, or an empty string when none is found.
    ''' </summary>
    Public Shared Function GetPath() As String
        Dim list As New Dictionary(Of String, String)

        ' Reads the 32-bit view first. Subkeys without a Setup key or with an empty folder value
        ' are skipped.
        Dim baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
        If baseKey IsNot Nothing Then
            Dim sFOAMkeyPath As String = "Software\SolidWorks"
            Dim foamKey As RegistryKey = baseKey.OpenSubKey(sFOAMkeyPath, False)
            If foamKey IsNot Nothing Then
                Dim instances As String() = foamKey.GetSubKeyNames
                For Each strSubKey As String In instances
                    Dim instance As RegistryKey = foamKey.OpenSubKey(strSubKey, False)
                    If instance IsNot Nothing Then
                        Dim inst As RegistryKey = instance.OpenSubKey("Setup", False)
                        If inst IsNot Nothing Then
                            Dim v As String = CStr(inst.GetValue("SolidWorks Folder")) 'SolidWorks' Folder
                            If v IsNot Nothing AndAlso v.Trim.Length > 0 Then
                                ' The key is the full registry path, which is the same in both
                                ' views, so a version found twice keeps one entry.
                                list(inst.Name) = EvteVik.EvteVik.PathPurge(v)
                            End If
                            inst.Close()
                        End If
                        instance.Close()
                    End If
                Next
                foamKey.Close()
            End If
            baseKey.Close()
        End If

        ' The 64-bit pass writes into the same dictionary, and on a shared key its folder replaces
        ' the one from the 32-bit pass.
        baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        If baseKey IsNot Nothing Then
            Dim sFOAMkeyPath As String = "Software\SolidWorks"
            Dim foamKey As RegistryKey = baseKey.OpenSubKey(sFOAMkeyPath, False)
            If foamKey IsNot Nothing Then
                Dim instances As String() = foamKey.GetSubKeyNames
                For Each strSubKey As String In instances
                    Dim instance As RegistryKey = foamKey.OpenSubKey(strSubKey, False)
                    If instance IsNot Nothing Then
                        Dim inst As RegistryKey = instance.OpenSubKey("Setup", False)
                        If inst IsNot Nothing Then
                            Dim v As String = CStr(inst.GetValue("SolidWorks Folder")) 'SolidWorks' Folder
                            If v IsNot Nothing AndAlso v.Trim.Length > 0 Then
                                list(inst.Name) = EvteVik.EvteVik.PathPurge(v)
                            End If
                            inst.Close()
                        End If
                        instance.Close()
                    End If
                Next
                foamKey.Close()
            End If
            baseKey.Close()
        End If

        ' An empty result makes Open replace the placeholder with nothing, so the default program
        ' path turns into "\SldWorks.exe".
        If list.Count = 0 Then
            Return ""
        End If
        ' Returns the folder stored under the last key in the dictionary's key enumeration.
        Return list(list.Keys(list.Count - 1))
    End Function

End Class
