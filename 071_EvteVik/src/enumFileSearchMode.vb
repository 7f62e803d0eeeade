Imports System.ComponentModel

''' <summary>
''' Each Description gives a readable name for the search method.
''' </summary>
Public Enum enumFileSearchMode
    <Description("EnumerateFilesNormal")> Normal = 0
    <Description("EnumerateFilesParallel")> Parallel = 1
    <Description("Dos")> Dos = 2
    <Description("DosParallel")> DosParallel = 3
    <Description("Api")> Api = 4
    <Description("ApiParallel")> ApiParallel = 5
    <Description("EnumerateFilesNormalWithSearchPattern")> NormalwSp = 6
    <Description("EnumerateFilesParallelWithSearchPattern")> ParallelwSp = 7
    ' Names the callers give for the plain search: the default setting and the file-only searches
    ' of GetFileListSearchPatternLike.
    Standard = Normal
    [Default] = Normal
    None = Normal
    Simple = Normal
    NoCheck = Normal
    All = Normal
    Files = Normal
    fsmFilesOnly = Normal
    equal = Normal
    UseExtension = Normal
    Patterns = Normal
    Allways = Normal
    ' The resource editor's searches ("*.res*" below the folder, satellite folders included).
    SearchAncestorDirs = Normal
    WildcardPrefix = Normal
    ' Also passed as the depth: 0 searches the top folder only, -1 all folders below it.
    TopDirectoryOnly = 0
    AllDirectories = -1
    Deep = -1
End Enum
