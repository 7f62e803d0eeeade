' Holds process-wide shared state: settings stores, an icon size, layout flags, a timeout value
' and two resource managers created on first use. SettingsDefault seeds missing setting keys so
' that clsAllUserSettings.LoadSettings finds the "XlsxFile" key it reads.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports MelneNorSettings
Imports MelneNorResources
Imports EvteVik

Public Class clsGlobal
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared Size16 As New Size(16, 16)
    Public Shared bolLayoutRemove As Boolean = False
    Public Shared LayoutSave As Boolean = True

#Region "Settings framework"
    Private Shared _RmI As MelneNorResources.MelneNorResourceManager = Nothing
    Private Shared _Rm As MelneNorResources.MelneNorResourceManager = Nothing
    Public Shared TaskTimeoutTask As Integer = 0

    Public Shared ReadOnly Property RmI As MelneNorResources.MelneNorResourceManager
        Get
            ' Created on first access from AsmName and ResDir and then reused for every later
            ' call.
            If _RmI Is Nothing Then
                _RmI = New MelneNorResources.MelneNorResourceManager(AsmName & ".Resources", ResDir, False)
            End If
            Return _RmI
        End Get
    End Property

    Public Shared ReadOnly Property Rm As MelneNorResources.MelneNorResourceManager
        Get
            If _Rm Is Nothing Then
                ' Uses the running application's assembly name, whereas RmI uses AsmName.
                _Rm = New MelneNorResources.MelneNorResourceManager(My.Application.Info.AssemblyName & ".Resources", ResDir, False)
            End If
            Return _Rm
        End Get
    End Property

    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim strKey As String = ""

            ' .Global settings
            strKey = "XlsxFile"
            ' Only missing keys are seeded, so a value the user already saved is kept.
            If Not objSt.ContainsKey(strKey) Then objSt.Item(strKey) = ""

        Catch ex As Exception
            ' Only the message text is shown, unlike the full exception text in the other classes.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'Settings framework

End Class
