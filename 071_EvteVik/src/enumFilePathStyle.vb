''' <summary>
''' FileName is passed as the depth of a search: the file names of the top folder only.
''' </summary>
Public Enum enumFilePathStyle
    FileName = 0
End Enum
