Imports System.Drawing.Imaging
Imports System.IO
Imports System.Resources

''' <summary>
''' File-based resources: "&lt;baseName&gt;.resources" and "&lt;baseName&gt;.&lt;culture&gt;.resources" in resDir.
''' Texts come for the current UI culture, else the caller's default; the keys asked for and not
''' found are kept, and SaveMissingStrResources writes them to "&lt;baseName&gt;.Missing.resx" in resDir.
''' </summary>
Public Class MelneNorResourceManager

  Private ReadOnly _Rm As ResourceManager
  Private ReadOnly _BaseName As String
  Private ReadOnly _ResDir As String
  Private ReadOnly _GrayImages As Boolean
  Private ReadOnly _Missing As New Dictionary(Of String, String)

  Public Sub New(ByVal baseName As String, ByVal resDir As String, Optional ByVal grayImages As Boolean = False)
    _BaseName = baseName
    _ResDir = resDir
    _GrayImages = grayImages
    If Directory.Exists(resDir) AndAlso Directory.GetFiles(resDir, baseName & ".*resources").Length > 0 Then
      _Rm = ResourceManager.CreateFileBasedResourceManager(baseName, resDir, Nothing)
    End If
  End Sub

  ''' <summary>Texts and images from a resource manager of the assembly; missing keys are not saved.</summary>
  Protected Sub New(ByVal rm As ResourceManager)
    _Rm = rm
  End Sub

  Public Function GetString(ByVal key As String) As String
    Return GetString(key, key)
  End Function

  Public Function GetString(ByVal key As String, ByVal defaultValue As String, ByVal ParamArray args() As Object) As String
    Dim text As String = TryCast(ResObject(key), String)
    If text Is Nothing Then
      text = defaultValue
      SyncLock _Missing
        _Missing(key) = defaultValue
      End SyncLock
    End If
    If text IsNot Nothing AndAlso args IsNot Nothing AndAlso args.Length > 0 Then text = String.Format(text, args)
    Return text
  End Function

  ''' <summary>The image; a blank 16x16 one when the key is missing.</summary>
  Public Function GetImage(ByVal key As String) As Image
    Return GetImage(key, Size.Empty)
  End Function

  ''' <summary>The image in that size; a blank one of that size when the key is missing.</summary>
  Public Function GetImage(ByVal key As String, ByVal size As Size) As Image
    Dim res As Object = ResObject(key)
    Dim img As Image = TryCast(res, Image)
    If TypeOf res Is Icon Then img = DirectCast(res, Icon).ToBitmap
    If img Is Nothing Then Return New Bitmap(If(size.IsEmpty, 16, size.Width), If(size.IsEmpty, 16, size.Height))
    If _GrayImages Then img = MakeGrayScale(img)
    If Not size.IsEmpty AndAlso img.Size <> size Then img = New Bitmap(img, size)
    Return img
  End Function

  Public Function GetBitmap(ByVal key As String) As Bitmap
    Dim img As Image = GetImage(key)
    If TypeOf img Is Bitmap Then Return DirectCast(img, Bitmap)
    Return New Bitmap(img)
  End Function

  Public Function GetIcon(ByVal key As String) As Icon
    Return TryCast(ResObject(key), Icon)
  End Function

  ''' <summary>The cultures that have a resource file in resDir.</summary>
  Public Function GetAvailableLanguages() As List(Of String)
    Dim lst As New List(Of String)
    If _ResDir Is Nothing OrElse Not Directory.Exists(_ResDir) Then Return lst
    For Each f As String In Directory.GetFiles(_ResDir, _BaseName & ".*.resources")
      Dim culture As String = Path.GetFileNameWithoutExtension(f).Substring(_BaseName.Length + 1)
      If Not lst.Contains(culture) Then lst.Add(culture)
    Next
    Return lst
  End Function

  Public Sub SaveMissingStrResources()
    If _ResDir Is Nothing OrElse _Missing.Count = 0 Then Exit Sub
    Dim file As String = Path.Combine(_ResDir, _BaseName & ".Missing.resx")
    Dim entries As New SortedDictionary(Of String, String)
    If IO.File.Exists(file) Then
      Using reader As New ResXResourceReader(file)
        For Each entry As DictionaryEntry In reader
          entries(CStr(entry.Key)) = CStr(entry.Value)
        Next
      End Using
    End If
    SyncLock _Missing
      For Each pair As KeyValuePair(Of String, String) In _Missing
        entries(pair.Key) = pair.Value
      Next
    End SyncLock
    Directory.CreateDirectory(_ResDir)
    Using writer As New ResXResourceWriter(file)
      For Each pair As KeyValuePair(Of String, String) In entries
        writer.AddResource(pair.Key, pair.Value)
      Next
    End Using
  End Sub

  Public Shared Function MakeGrayScale(ByVal img As Image) As Image
    Dim bmp As New Bitmap(img.Width, img.Height)
    Dim matrix As New ColorMatrix(New Single()() {
      New Single() {0.3F, 0.3F, 0.3F, 0, 0},
      New Single() {0.59F, 0.59F, 0.59F, 0, 0},
      New Single() {0.11F, 0.11F, 0.11F, 0, 0},
      New Single() {0, 0, 0, 1, 0},
      New Single() {0, 0, 0, 0, 1}})
    Using g As Graphics = Graphics.FromImage(bmp), attributes As New ImageAttributes
      attributes.SetColorMatrix(matrix)
      g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height), 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, attributes)
    End Using
    Return bmp
  End Function

  ''' <summary>The resource for the current UI culture, Nothing when there is none.</summary>
  Private Function ResObject(ByVal key As String) As Object
    If _Rm Is Nothing Then Return Nothing
    Try
      Return _Rm.GetObject(key)
    Catch ex As MissingManifestResourceException
      Return Nothing
    End Try
  End Function

End Class
