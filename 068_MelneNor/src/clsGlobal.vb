Imports MelneNorResources

''' <summary>
''' This library's own resources and image sizes.
''' </summary>
Friend Module clsGlobal

    Public ReadOnly Size16 As New Size(16, 16)
    Public ReadOnly Size24 As New Size(24, 24)

    Private _RmI As MelneNorResourceManager = Nothing

    ''' <summary>
    ''' Created on first read, named after this assembly, so MelneNor.dll looks for
    ''' "MelneNor.Resources" in the program's resource folder.
    ''' </summary>
    Public ReadOnly Property RmI As MelneNorResourceManager
        Get
            If _RmI Is Nothing Then
                _RmI = New MelneNorResourceManager(GetType(clsGlobal).Assembly.GetName().Name & ".Resources", EvteVik.EvteVik.ResDir, False)
            End If
            Return _RmI
        End Get
    End Property

End Module
