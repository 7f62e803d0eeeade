' Converts one CAD source file into several target formats by driving a desktop CAD application
' over late-bound COM automation. IvConvertFiles loads the program path, working folder, wait
' time, close flag and ProgId from clsGlobal.SettingsA into shared fields, then GetApp attaches to
' a running instance or starts one, and each extension is saved through IvConvertFile. GetPath
' supplies the install folder that replaces the $(IvPath) token in the program and working-folder
' settings. All state is Shared, so only one conversion can run at a time and IvConvertFiles must
' fill the fields before the private methods read them.
Imports System.IO


Public Class clsInventor


#Region "Fields"

    Private Shared _Prg As String = ""
    Private Shared _Args As String = ""
    Private Shared _Wrd As String = ""
    ''' <summary>
    ''' COM ProgId used by every GetObject and CreateObject call.
    ''' </summary>
    Private Shared _ProgId As String
    ''' <summary>
    ''' Extra pause in milliseconds after the started process becomes input-idle, applied in
    ''' GetAppFromPrg.
    ''' </summary>
    Private Shared _Wt As Long
    Private Shared _Close As Boolean


    ''' <summary>
    ''' Automation object shared by GetApp, IvConvertFile and IvConvertFiles; it is set to Nothing
    ''' after each run.
    ''' </summary>
    Private Shared _IvApp As Object
    Private Shared _Exts As String


#End Region

#Region "Methods"

    Public Shared Function IvConvertFiles(sFullFileSrc As String, sFullFileDstTpl As String, xExts() As String) As Boolean
        Try

            _ProgId = CType(clsGlobal.SettingsA("IvProgId", "Inventor.Application"), String)

            ' With no IvPrg key the path is built from the install folder; a stored IvPrg value is
            ' taken as it stands.
            If clsGlobal.SettingsA.ContainsKey("IvPrg") = False Then
                _Prg = CType(clsGlobal.SettingsA("IvPrg", "$(IvPath)\Inventor.exe"), String)
            Else
                _Prg = CType(clsGlobal.SettingsA("IvPrg", ""), String)
            End If
            If _Prg.IndexOf("$(IvPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                ' The token is matched case-insensitively; if GetPath finds no install folder it
                ' becomes an empty string.
                _Prg = Replace(_Prg, "$(IvPath)", GetPath(), 1, -1, CompareMethod.Text)
            End If
            _Args = CType(clsGlobal.SettingsA("IvArgs", ""), String)

            If clsGlobal.SettingsA.ContainsKey("IvWrd") = False Then
                _Wrd = CType(clsGlobal.SettingsA("IvWrd", "$(IvPath)"), String)
            Else
                _Wrd = CType(clsGlobal.SettingsA("IvWrd", ""), String)
            End If
            If _Wrd.IndexOf("$(IvPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                _Wrd = Replace(_Wrd, "$(IvPath)", GetPath(), 1, -1, CompareMethod.Text)
            End If

            _Wt = CType(clsGlobal.SettingsA("IvWt", 100), Long)
            _Close = CType(clsGlobal.SettingsA("IvClose", False), Boolean)

            _IvApp = GetApp()
            If _IvApp Is Nothing Then
                Return False
            End If

            For Each sExt As String In xExts
                ' Only the extension of the template changes, for example "C:\out\part.tmp" with
                ' "stp" gives "C:\out\part.stp".
                Dim sFileDst As String = Path.ChangeExtension(sFullFileDstTpl, "." & sExt)
                ' The source is opened again for each extension, so N extensions mean N open and
                ' close cycles.
                IvConvertFile(sFullFileSrc, sFileDst)
            Next

            ' Without IvClose the application stays running and visible, and only this reference
            ' is dropped.
            If _Close Then
                _IvApp.Quit()
            End If
            _IvApp = Nothing
            Return True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Private Shared Sub IvConvertFile(sFullFileSrc As String, sFullFileDst As String)
        ' Calls are late-bound, so a missing member or a failed open only surfaces at run time and
        ' goes to the caller's handler.
        Dim o As Object = _IvApp.Documents.Open(sFullFileSrc)
        o.SaveAs(sFullFileDst, True)
        o.Close(True)
    End Sub

    Private Shared Function GetApp() As Object
        Try
            Dim _myApp As Object = Nothing
            Try
                ' The first GetObject attaches to an already running instance; it throws when none
                ' is registered.
                _myApp = GetObject(, _ProgId)
            Catch exE As Exception
                If System.IO.File.Exists(_Prg) = True Then
                    GetAppFromPrg()
                    ' If GetAppFromPrg timed out, this GetObject can throw again, and the handler
                    ' below rethrows it.
                    _myApp = GetObject(, _ProgId)
                Else
                    ' Without a program file on disk, COM starts the server itself.
                    _myApp = CreateObject(_ProgId)
                End If
            End Try
            _myApp.visible = True
            Return _myApp

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Sub GetAppFromPrg()
        Try
            Dim _myApp As Object = Nothing
            Dim swWait As New Stopwatch
            ' Shared timeout of 50 seconds; each wait loop below polls every 500 ms.
            Dim _To As Long = 50000

            swWait.Start()
            ' No arguments are passed, and the working folder is set only if it exists.
            Dim pInfo As New ProcessStartInfo(_Prg, Nothing)
            If Directory.Exists(_Wrd) = True Then pInfo.WorkingDirectory = _Wrd
            Dim newProc As Process = Process.Start(pInfo)
            While newProc.WaitForInputIdle() = False
                If swWait.ElapsedMilliseconds >= _To Then
                    MelneNor.MyMsgBox.Show("Timeout by start process : '" & _Prg & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                    ' On timeout the method returns without throwing and leaves the decision to
                    ' the GetObject call in GetApp.
                    Exit Sub
                End If
                Threading.Thread.Sleep(500)
            End While
            swWait.Stop()
            newProc.Dispose()
            newProc = Nothing

            ' Input-idle does not mean the automation object is registered yet, so this configured
            ' pause comes before polling.
            Threading.Thread.Sleep(CInt(_Wt))

            ' Start after Stop resumes instead of resetting, so the three waits share one
            ' 50-second budget that excludes the pause above.
            swWait.Start()
            While IsNothing(_myApp)
                Try
                    _myApp = GetObject(, _ProgId)
                    _myApp.Visible = True
                    Exit While
                Catch ex As Exception
                    _myApp = Nothing
                End Try
                If swWait.ElapsedMilliseconds >= _To Then
                    MelneNor.MyMsgBox.Show("Timeout by GetObject : '" & _ProgId & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                    Exit Sub
                End If
                Threading.Thread.Sleep(500)
            End While
            swWait.Stop()
            swWait.Start()
            ' Polls the application's Ready property until it reports that it has finished
            ' starting.
            While Not CBool(_myApp.Ready)
                If swWait.ElapsedMilliseconds >= _To Then
                    MelneNor.MyMsgBox.Show("Timeout by App Ready : '" & _ProgId & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                    Exit Sub
                End If
                Threading.Thread.Sleep(500)
            End While
            swWait.Stop()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Function GetPath() As String
        ' Keyed by full registry key name, so the same subkey found in both views keeps one entry.
        Dim dPaths As New Dictionary(Of String, String)
        ' HKEY_LOCAL_MACHINE\SOFTWARE\Autodesk\Inventor\20.0\InventorLocation
        ' "C:\Program Files\Autodesk\Inventor 2022\Bin\"
        Dim RegKey32 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
        If Not RegKey32 Is Nothing Then
            Dim sRegP As String = "Software\Autodesk\Inventor"
            Dim RegKeyP As Microsoft.Win32.RegistryKey = RegKey32.OpenSubKey(sRegP, False)
            If Not RegKeyP Is Nothing Then
                Dim sSubKeys() As String = RegKeyP.GetSubKeyNames()
                For Each sSubKey As String In sSubKeys
                    Dim RegKeyN As Microsoft.Win32.RegistryKey = RegKeyP.OpenSubKey(sSubKey, False)
                    If Not RegKeyN Is Nothing Then
                        Dim sIvPath As String = RegKeyN.GetValue("InventorLocation")
                        If Not sIvPath Is Nothing AndAlso sIvPath.Trim.Length > 0 Then
                            ' Add is used here because the dictionary is still empty and subkey
                            ' names in one view are unique.
                            dPaths.Add(RegKeyN.Name, EvteVik.EvteVik.PathPurge(sIvPath))
                        End If
                        RegKeyN.Close()
                    End If
                Next
                RegKeyP.Close()
            End If
            RegKey32.Close()
        End If

        Dim RegKey64 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        If Not RegKey64 Is Nothing Then
            Dim sRegP As String = "Software\Autodesk\Inventor"
            Dim RegKeyP As Microsoft.Win32.RegistryKey = RegKey64.OpenSubKey(sRegP, False)
            If Not RegKeyP Is Nothing Then
                Dim sSubKeys() As String = RegKeyP.GetSubKeyNames()
                For Each sSubKey As String In sSubKeys
                    Dim RegKeyN As Microsoft.Win32.RegistryKey = RegKeyP.OpenSubKey(sSubKey, False)
                    If Not RegKeyN Is Nothing Then
                        Dim sIvPath As String = RegKeyN.GetValue("InventorLocation")
                        If Not sIvPath Is Nothing AndAlso sIvPath.Trim.Length > 0 Then
                            ' The indexer lets a value from the 64-bit view replace the 32-bit
                            ' value for the same key name.
                            dPaths(RegKeyN.Name) = EvteVik.EvteVik.PathPurge(sIvPath)
                        End If
                        RegKeyN.Close()
                    End If
                Next
                RegKeyP.Close()
            End If
            RegKey64.Close()
        End If
        If dPaths.Count = 0 Then
            Return ""
        Else
            ' Returns the entry enumerated last, which with no removals is the last one added;
            ' subkeys A and B give B's path, and no entries give "".
            Return dPaths.Item(dPaths.Keys(dPaths.Count - 1))
        End If
    End Function

#End Region ' Methods

End Class
