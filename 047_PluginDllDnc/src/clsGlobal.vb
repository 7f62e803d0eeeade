' Shared state and helpers for the plugin: two settings store fields, a resource manager created
' on first use, and the paths of the data XML and of the help file. SettingsDefault seeds missing
' option keys with False, so later reads of those keys find a value.
Option Strict Off
Option Explicit On

Imports MelneNorSettings
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports MelneNorResources

Public Class clsGlobal

    ' All-Users-Einstellungen vom HauptProgramm
    Public Shared StA As MelneNorSettings.MelneNorSettings
    ' Current-User-Einstellungen vom HauptProgramm
    Public Shared StU As MelneNorSettings.MelneNorSettings
    ' Icon-Größe für Menueinträge
    Public Shared Size16 As New Size(16, 16)

    ' Layout entfernen
    Public Shared bolLayoutRemove As Boolean = False
    ' Layout speichern
    Public Shared LayoutSave As Boolean = True

    ' ResourceManager (initalisiert beim ersten Zugriff auf _RmI)
    Private Shared _RmI As MelneNorResourceManager = Nothing
    Public Shared ReadOnly Property RmI As MelneNorResourceManager
        Get
            ' Created on the first read; every later read returns the same instance.
            If _RmI Is Nothing Then
                _RmI = New MelneNorResourceManager(EvteVik.EvteVik.AsmName & ".Resources", EvteVik.EvteVik.ResDir, False)
            End If
            Return _RmI
        End Get
    End Property


    Public Shared Function GetDsDncFile() As String
        ' Built from EvteVik's ComDocsAppDir and the fixed name "Dnc.xml".
        Return Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "Dnc.xml")
    End Function


    Public Shared Function GetChmFile() As String
        Dim strHelpDir = Path.Combine(My.Application.Info.DirectoryPath, "Help")
        ' For culture "de" this gives Help\de\PluginDllDnc.chm. If that file is missing, the
        ' Help\en path is returned without checking that it exists.
        Dim strChmFile = Path.Combine(strHelpDir, Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & "\PluginDllDnc.chm")
        If Not File.Exists(strChmFile) Then
            strChmFile = Path.Combine(strHelpDir, "en\PluginDllDnc.chm")
        End If
        Return strChmFile
    End Function


    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        ' Einstellungen Defaultwerte
        Try
            Dim strT As String = ""

            ' DNCs überschreiben
            strT = "DncOverWrite"
            ' Only absent keys are added, so values the store already holds are left alone.
            If Not objSt.ContainsKey(strT) Then objSt.Item(strT) = False
            ' DNCs Datum ändern
            strT = "DncDateUpdate"
            If Not objSt.ContainsKey(strT) Then objSt.Item(strT) = False
        Catch exError As Exception
            MsgBox(exError.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
