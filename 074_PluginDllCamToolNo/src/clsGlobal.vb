' Holds process-wide shared state for the plugin: icon sizes, settings-store fields, layout flags,
' two lazily created resource managers, path helpers, and a cached layout-column dataset. Each
' lazy getter builds its object on first access and returns the same instance after that.
' CharacterCasingCount is derived from the dataset and is recalculated wherever the dataset is
' created or replaced.
Imports MelneNorResources
Imports JalleLia
Imports System.IO
Imports EvteVik

Public Class clsGlobal
    Public Shared Size12 As Drawing.Size = New Drawing.Size(12, 12)
    Public Shared Size16 As Drawing.Size = New Drawing.Size(16, 16)
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared StL As MelneNorSettings.MelneNorSettings
    Public Shared bolLayoutRemove As Boolean = False
    Public Shared LayoutSave As Boolean = True
    ''' <summary>
    ''' Public, so code elsewhere can assign a manager directly. Rm then returns that one instead of
    ''' creating its own.
    ''' </summary>
    Public Shared _Rm As MelneNorResources.MelneNorResourceManager = Nothing
#Disable Warning IDE0032 ' Use Auto Property
    Public Shared ReadOnly Property Rm() As MelneNorResources.MelneNorResourceManager
        Get
            If _Rm Is Nothing Then
                ' Built on first access from this assembly's name plus ".Resources" and the ResDir
                ' folder, then reused.
                _Rm = New MelneNorResources.MelneNorResourceManager(My.Application.Info.AssemblyName & ".Resources", EvteVik.EvteVik.ResDir, False)
            End If
            Return _Rm
        End Get
    End Property
#Enable Warning IDE0032 ' Use Auto Property
    Private Shared _RmI As MelneNorResources.MelneNorResourceManager = Nothing
#Disable Warning IDE0032 ' Use Auto Property
    Public Shared ReadOnly Property RmI() As MelneNorResources.MelneNorResourceManager
        Get
            If _RmI Is Nothing Then
                ' Unlike Rm, this one is keyed by EvteVik.AsmName rather than this plugin's
                ' assembly name.
                _RmI = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName & ".Resources", EvteVik.EvteVik.ResDir, False)
            End If
            Return _RmI
        End Get
    End Property
#Enable Warning IDE0032 ' Use Auto Property

    Public Shared Country As String = "049" 'Deutschland
    Public Shared IsDbReadOnly As Boolean = True

    ''' <summary>
    ''' returns the filename for the dsDnc filename
    ''' </summary>
    Public Shared Function GetDsDncFile() As String
        Return EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir, "Dnc.xml")
    End Function

    Public Shared Function GetChmFile() As String
        Dim helpDir As String = Path.Combine(My.Application.Info.DirectoryPath, "Help")
        ' Picks the help file by the current culture's two-letter language code; for example de-DE
        ' gives Help\de\PluginDllDnc.chm.
        Dim ChmFile As String = Path.Combine(helpDir, System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & "\PluginDllDnc.chm")
        If Not File.Exists(ChmFile) Then
            ' Falls back to the English file. This fallback path is returned without checking that
            ' it exists.
            ChmFile = Path.Combine(helpDir, "en\PluginDllDnc.chm")
        End If
        Return ChmFile
    End Function

    Private Shared _dsLayCols As JalleLia.DsLayCols = Nothing
#Disable Warning IDE0032 ' Use Auto Property
    Public Shared Property DsLayCols() As JalleLia.DsLayCols
        Get
            ' The first read creates and localizes the dataset, then calculates the casing count,
            ' so the count is correct once the getter has run.
            If IsNothing(_dsLayCols) Then
                _dsLayCols = New JalleLia.DsLayCols
                _dsLayCols.DataLoadLocalize()
                ' Counts LayCol rows whose CharacterCasing is non-zero; values 1, 0, 2 give a
                ' count of 2.
                _intCharacterCasingCount = CInt(_dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0"))
            End If
            Return _dsLayCols
        End Get

        Set(ByVal value As JalleLia.DsLayCols)
            _dsLayCols = value
            ' Assigning Nothing resets the count to 0, and the next getter read rebuilds the
            ' dataset.
            If IsNothing(_dsLayCols) Then
                _intCharacterCasingCount = 0
            Else
                _intCharacterCasingCount = CInt(_dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0"))
            End If
        End Set
    End Property
#Enable Warning IDE0032 ' Use Auto Property

    Private Shared _intCharacterCasingCount As Integer
#Disable Warning IDE0032 ' Use Auto Property
    ''' <summary>
    ''' Changed only by the DsLayCols getter and setter, so it reads 0 until DsLayCols has been
    ''' accessed or assigned.
    ''' </summary>
    Public Shared ReadOnly Property CharacterCasingCount() As Integer
        Get
            Return _intCharacterCasingCount
        End Get
    End Property
#Enable Warning IDE0032 ' Use Auto Property


End Class
