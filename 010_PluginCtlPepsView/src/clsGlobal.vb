' Holds state shared across the plugin: a 16x16 size, the all-users and per-user settings stores,
' a layout-save switch, and a resource manager built on first use. It also builds a per-assembly
' documents path and fills missing settings keys with defaults before clsAllUserSettings loads
' them.
Imports MelneNorSettings
Imports MelneNorResources
Imports EvteVik

Public Class clsGlobal
    Public Shared Size16 As New Size(16, 16)
    Public Shared StA As MelneNorSettings.MelneNorSettings ' All User Settings
    Public Shared StU As MelneNorSettings.MelneNorSettings ' User Settings
    Public Shared LayoutSave As Boolean = True

    Private Shared _RmI As MelneNorResourceManager = Nothing
    Public Shared Property RmI() As MelneNorResourceManager
        Get
            ' The manager is built on first read from the assembly name plus ".Resources" and the
            ' resource directory. Setting it to Nothing makes the next read build a new one.
            If _RmI Is Nothing Then
                _RmI = New MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
            End If
            Return _RmI
        End Get
        Set(value As MelneNorResourceManager)
            _RmI = value
        End Set
    End Property

    Public Shared Function ComDocsAppDirAsm() As String
        Return EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir(), EvteVik.EvteVik.AsmName())
    End Function

    ''' <summary>
    ''' Adds only the keys that are absent, so values already in the store are never overwritten.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)

        Try

            Dim KeyName As String = ""
            KeyName = "ProgId"
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = "SolidCut.SolidCutApplication"
            KeyName = "SleepAfterCreateInstance"
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = 300
            KeyName = "SleepAfterSetWorkingEnv"
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = 300
            KeyName = "SleepAfterGetIGeneral"
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = 2400
            KeyName = "MacroFileImport"
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = "call @@FileImport '{0}' ''"
            KeyName = "MaxFileLength"
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = 200000000
            KeyName = "ModeRegister"
            ' Both enum defaults have the value 0: mrIgnor and mfDlg0.
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = clsAllUserSettings.enumModeRegister.mrIgnor
            KeyName = "ModeFilebrowse"
            If Not objSt.ContainsKey(KeyName) Then objSt(KeyName) = clsAllUserSettings.enumModeFilebrowse.mfDlg0
        Catch ex As Exception
            ' Only the message is shown here, while clsAllUserSettings shows the full exception
            ' text.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class
