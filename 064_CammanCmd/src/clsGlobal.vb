''' <summary>
''' Settings of the run: the Camman settings file, the PEPS country and the multi-program field.
''' </summary>
Friend Class clsGlobal

    Public Shared StACam As MelneNorSettings.MelneNorSettings = Nothing
    Public Shared Country As String = "049"
    Public Shared MultiProgramCallValuesField As String = ""

End Class
