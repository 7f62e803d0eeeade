Imports MelneNorResources

''' <summary>
''' Shared state of the library's dialogs: the settings stores they open, the resource managers and
''' the layout switches.
''' </summary>
Friend Module clsGlobal

    Public StACam As MelneNorSettings.MelneNorSettings = Nothing
    Public StA As MelneNorSettings.MelneNorSettings = Nothing
    Public StU As MelneNorSettings.MelneNorSettings = Nothing
    Public LayoutSave As Boolean = True
    Public bolLayoutRemove As Boolean = False

    Private _Rm As MelneNorResourceManager = Nothing
    Private _RmI As MelneNorResourceManager = Nothing

    ''' <summary>
    ''' This library's resources ("ElraBex.Resources"), created on first read.
    ''' </summary>
    Public ReadOnly Property Rm As MelneNorResourceManager
        Get
            If _Rm Is Nothing Then _Rm = New MelneNorResourceManager(GetType(clsGlobal).Assembly.GetName().Name & ".Resources", EvteVik.EvteVik.ResDir, False)
            Return _Rm
        End Get
    End Property

    ''' <summary>
    ''' The calling program's resources, created on first read.
    ''' </summary>
    Public ReadOnly Property RmI As MelneNorResourceManager
        Get
            If _RmI Is Nothing Then _RmI = New MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir, False)
            Return _RmI
        End Get
    End Property

    ''' <summary>
    ''' The folder of the internet cache, where the preview PDF is written; the temp folder where
    ''' the system names none.
    ''' </summary>
    Public Function InternetCache() As String
        Dim dir As String = Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)
        If dir.Length = 0 Then dir = IO.Path.GetTempPath()
        Return dir
    End Function

End Module
