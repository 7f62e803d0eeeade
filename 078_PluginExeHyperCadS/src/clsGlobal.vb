Imports System.IO
Imports MelneNorResources
Imports MelneNorSettings
Imports EvteVik
Imports JalleLia
Public Class clsGlobal
  Public Shared Rm As MelneNorResourceManager
  Public Shared RmI As MelneNorResourceManager
  Public Shared StA As MelneNorSettings.MelneNorSettings
  Public Shared StU As MelneNorSettings.MelneNorSettings
  Public Shared StACam As MelneNorSettings.MelneNorSettings
  Public Shared Size16 As New Size(16, 16)
  Public Shared bolLayoutRemove As Boolean = False
  Public Shared LayoutSave As Boolean = True
  Public Shared Function CamCadPropsSetFile() As String
    ' The XML file sits in EvteVik.ComDocsAppDir and is named after AsmName, so an AsmName of X
    ' gives X_CamCadPropsSet.xml.
    Return PathCombine(EvteVik.ComDocsAppDir, AsmName & "_CamCadPropsSet.xml")
  End Function

  Private Shared _dsLayCols As DsLayCols = Nothing
  Public Shared Property DsLayCols() As DsLayCols
    Get
      ' On first read the set is created, loaded and localized, and the casing count is computed
      ' once. Compute counts the rows whose CharacterCasing is Upper or Lower, since Normal is 0.
      If IsNothing(_dsLayCols) Then
        _dsLayCols = New DsLayCols
        _dsLayCols.DataLoadLocalize()
        _intCharacterCasingCount = _
           _dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0")
      End If
      Return _dsLayCols
    End Get
    Set(ByVal Value As DsLayCols)
      _dsLayCols = Value
      ' Assigning Nothing resets the count so casing lookups stop, and the next read of the
      ' property then builds a fresh set.
      If IsNothing(_dsLayCols) Then _intCharacterCasingCount = 0 : Exit Property
      _intCharacterCasingCount = _
         _dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0")
    End Set
  End Property

  Private Shared _intCharacterCasingCount As Integer
  Public Shared ReadOnly Property CharacterCasingCount() As Integer
    Get
      ' Only the cached value is returned. It stays 0 until DsLayCols has been read or assigned,
      ' so no casing is applied before that.
      Return _intCharacterCasingCount
    End Get
  End Property

  Public Shared Function GetStrCharacterCasing(ByVal k As String, ByVal v As String) As String
    If Not CharacterCasingCount > 0 Then Return v
    Dim dr As DataRow = _
       DsLayCols.Tables("LayCol").Rows.Find(k)
    If Not IsNothing(dr) Then
      Select Case CType(dr("CharacterCasing"), Windows.Forms.CharacterCasing)
        Case Windows.Forms.CharacterCasing.Lower
          v = v.ToLower
        Case Windows.Forms.CharacterCasing.Upper
          v = v.ToUpper
      End Select
    End If
    Return v
  End Function
  Public Shared Function GetChmFile() As String
    Dim strDir As String = Path.Combine(My.Application.Info.DirectoryPath, "Help")
    Dim strChmFile As String = My.Application.Info.AssemblyName & ".chm"
    Dim strChmFileFinal As String = Path.Combine(strDir, _
              System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & _
              "\" & _
              strChmFile)
    If Not File.Exists(strChmFileFinal) Then
      ' The fallback order is the current culture folder (for example Help\fr\), then en, then de.
      ' The de path is returned even if that file is missing too.
      strChmFileFinal = Path.Combine(strDir, "en\" & strChmFile)
    End If
    If Not File.Exists(strChmFileFinal) Then
      strChmFileFinal = Path.Combine(strDir, "de\" & strChmFile)
    End If
    Return strChmFileFinal
  End Function
End Class
