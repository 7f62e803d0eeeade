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
End Enum
