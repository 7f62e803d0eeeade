Imports System.Globalization
Imports System.IO

''' <summary>
''' The files of a resource set: the base file ("App.Resources.resources", "Resources.resx") and its
''' languages beside it ("App.Resources.de.resources", "Resources.de.resx"); satellite assemblies
''' lie in a folder per language ("de\App.resources.dll"), their base file names that folder "*".
''' </summary>
Partial Public Class MelneNorResourceManager

  ''' <summary>The language of a resource file ("de", "de-CH"); empty for a base file.</summary>
  Public Shared Function GetLanguage(ByVal file As String) As String
    Dim strName As String = Path.GetFileName(file)
    If strName.EndsWith(".resources.dll", StringComparison.OrdinalIgnoreCase) Then
      strName = Path.GetFileName(Path.GetDirectoryName(file))
    Else
      strName = Path.GetFileNameWithoutExtension(strName)
      If strName.IndexOf("."c) < 0 Then Return String.Empty
      strName = strName.Substring(strName.LastIndexOf("."c) + 1)
    End If
    If CultureInfo.GetCultures(CultureTypes.AllCultures).Any(Function(ci) ci.Name.Length > 0 AndAlso String.Equals(ci.Name, strName, StringComparison.OrdinalIgnoreCase)) Then Return strName
    Return String.Empty
  End Function

  ''' <summary>The base file of a resource file; a base file or another file stays as it is.</summary>
  Public Shared Function GetBasefile(ByVal file As String) As String
    Dim strLanguage As String = GetLanguage(file)
    If strLanguage.Length = 0 Then Return file
    If file.EndsWith(".resources.dll", StringComparison.OrdinalIgnoreCase) Then
      Return Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(file)), "*", Path.GetFileName(file))
    End If
    Dim strName As String = Path.GetFileNameWithoutExtension(file)
    Return Path.Combine(Path.GetDirectoryName(file), strName.Substring(0, strName.Length - strLanguage.Length - 1) & Path.GetExtension(file))
  End Function

  ''' <summary>The existing files of a base file's resource set, the base file first.</summary>
  Public Shared Function GetResourceFiles(ByVal baseFile As String) As List(Of String)
    Dim lst As New List(Of String)
    If IO.File.Exists(baseFile) Then lst.Add(baseFile)
    Dim strDir As String = Path.GetDirectoryName(baseFile)
    If Path.GetFileName(strDir) = "*" Then
      strDir = Path.GetDirectoryName(strDir)
      If Not Directory.Exists(strDir) Then Return lst
      For Each strSubDir As String In Directory.GetDirectories(strDir)
        Dim strFile As String = Path.Combine(strSubDir, Path.GetFileName(baseFile))
        If IO.File.Exists(strFile) AndAlso GetLanguage(strFile).Length > 0 Then lst.Add(strFile)
      Next
    ElseIf Directory.Exists(strDir) Then
      Dim strPattern As String = Path.GetFileNameWithoutExtension(baseFile) & ".*" & Path.GetExtension(baseFile)
      For Each strFile As String In Directory.GetFiles(strDir, strPattern)
        If GetLanguage(strFile).Length > 0 AndAlso String.Equals(GetBasefile(strFile), baseFile, StringComparison.OrdinalIgnoreCase) Then lst.Add(strFile)
      Next
    End If
    Return lst
  End Function

  ''' <summary>Sorting, filters and comparisons of the data set follow the current culture.</summary>
  Public Shared Sub DataSetLocalize(ByVal ds As DataSet)
    ds.Locale = CultureInfo.CurrentCulture
  End Sub

End Class
