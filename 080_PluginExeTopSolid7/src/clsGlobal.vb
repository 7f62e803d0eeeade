' Holds application-wide shared state: resource managers and settings objects assigned elsewhere,
' the layout-save switch, and helpers that build data file paths from the assembly name. DsLayCols
' is created lazily and keeps CharacterCasingCount in step. GetStrCharacterCasing uses that count
' to skip lookups when no column needs casing. GetChmFile picks the help file for the current
' culture, with fallbacks.
Imports System.IO
Imports EvteVik.EvteVik
Imports JalleLia

Public Class clsGlobal

#Region "Const"
    Private Const strSubDirAddIns As String = "\AddIns\"
#End Region

#Region "My"
    Public Shared Rm As MelneNorResources.MelneNorResourceManager
    Public Shared RmI As MelneNorResources.MelneNorResourceManager
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared Size16 As New Size(16, 16)
    ''' <summary>
    ''' clsFrm's save methods write layout only while this is True.
    ''' </summary>
    Public Shared LayoutSave As Boolean = True
#End Region

    Public Shared Function CamCadPropsSetFile() As String
        ' The file name is the assembly name plus a suffix; for example, an assembly named Foo
        ' gives Foo_CamCadPropsSet.xml in ComDocsAppDir().
        Return PathCombine(ComDocsAppDir(), My.Application.Info.AssemblyName & "_CamCadPropsSet.xml")
    End Function
    Public Shared Function DsTsParaFile() As String
        Return PathCombine(ComDocsAppDir(), My.Application.Info.AssemblyName & "_DsTsPara.xml")
    End Function
    Public Shared Function TopAJFile() As String
        Return PathCombine(TmpDir(), My.Application.Info.AssemblyName & ".TopAJ")
    End Function

#Region "DsLayCols"
    Private Shared _dsLayCols As DsLayCols = Nothing
    Public Shared Property DsLayCols As DsLayCols
        Get
            ' The first read creates and loads the set; setting the property to Nothing makes the
            ' next read create a new one.
            If IsNothing(_dsLayCols) Then
                _dsLayCols = New DsLayCols
                _dsLayCols.DataLoadLocalize()
                ' Counts LayCol rows whose CharacterCasing is non-zero; the cached count must be
                ' recomputed whenever the set is replaced.
                _intCharacterCasingCount = CInt(_dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0"))
            End If
            Return _dsLayCols
        End Get
        Set(value As DsLayCols)
            _dsLayCols = value
            If IsNothing(_dsLayCols) Then
                _intCharacterCasingCount = 0
            Else
                _intCharacterCasingCount = CInt(_dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0"))
            End If
        End Set
    End Property

    Private Shared _intCharacterCasingCount As Integer
    ''' <summary>
    ''' Stays 0 until DsLayCols has been read or set, so no casing is applied before then.
    ''' </summary>
    Public Shared ReadOnly Property CharacterCasingCount As Integer
        Get
            Return _intCharacterCasingCount
        End Get
    End Property
    ''' <summary>
    ''' Find die string Out mit CharacterCasing
    ''' </summary>
    ''' <param name="k">The key</param>
    ''' <param name="v">The value.</param>
    ''' <returns>String</returns>
    Public Shared Function GetStrCharacterCasing(ByVal k As String, ByVal v As String) As String
        If CharacterCasingCount > 0 Then
            ' k is matched against the LayCol primary key. An unknown key, or any casing other
            ' than Lower or Upper, returns v unchanged; Upper turns "Abc" into "ABC".
            Dim dataRow As DataRow = DsLayCols.Tables("LayCol").Rows.Find(k)
            If Not IsNothing(dataRow) Then
                Select Case CType(dataRow("CharacterCasing"), CharacterCasing)
                    Case CharacterCasing.Lower
                        v = v.ToLower
                    Case CharacterCasing.Upper
                        v = v.ToUpper
                End Select
            End If
        End If
        Return v
    End Function
#End Region

    ''' <summary>
    ''' Find die Chm-Datei: Filename.chm
    ''' </summary>
    ''' <returns>String of chmFilename with National-ISO-Code</returns>
    Public Shared Function GetChmFile() As String
        Dim Path = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Help")
        Dim filename = My.Application.Info.AssemblyName & ".chm"
        ' For a culture such as fr-CH the path is Help\fr\<assembly>.chm; English and then German
        ' are tried next.
        Dim chmFile = System.IO.Path.Combine(Path, System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & "\" & filename)
        If Not System.IO.File.Exists(chmFile) Then
            chmFile = System.IO.Path.Combine(Path, "en\" & filename)
        End If
        If Not System.IO.File.Exists(chmFile) Then
            chmFile = System.IO.Path.Combine(Path, "de\" & filename)
        End If
        ' The German path is returned even if that file does not exist either.
        Return chmFile
    End Function

End Class
