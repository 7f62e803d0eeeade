' Holds shared static state for the plugin, namely settings objects, UI flags and a lazily created
' resource manager, plus a routine that adds missing default settings.
Imports Infragistics.Win.UltraWinToolbars

Public Class clsGlobal

    'public
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared Size16 As New Drawing.Size(16, 16)
    'General
    Public Shared bolLayoutRemove As Boolean = False
    Public Shared LayoutSave As Boolean = True

    'private
    Private Shared _RmI As MelneNorResources.MelneNorResourceManager = Nothing


#Region "General"
    Public Shared ReadOnly Property RmI() As MelneNorResources.MelneNorResourceManager
        Get
            ' Created on first access from the assembly name and resource directory, then reused
            ' by every later caller, including the caption lookups in clsDsOpl.Localize.
            If _RmI Is Nothing Then
                _RmI = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName & ".Resources", EvteVik.EvteVik.ResDir, False)
            End If
            Return _RmI
        End Get
    End Property
#End Region

#Region "StDefault"
    ''' <summary>
    ''' Only adds keys that are missing, so stored values win; e.g. HtmlCreate stays False if
    ''' already saved as False.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim name As String = ""
            name = "HtmlCreate"
            If Not objSt.ContainsKey(name) Then
                objSt(name) = True
            End If
            name = "HtmlDirSub"
            If Not objSt.ContainsKey(name) Then
                objSt(name) = "00_Auftrag\Beauftragung"
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


End Class
