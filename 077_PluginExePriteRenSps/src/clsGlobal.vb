' Holds process-wide shared state: settings stores, the resource manager and the parsed user
' settings, which the entry point assigns before anything reads them. It also keeps two lazily
' built caches, the layout-columns DataSet and the description dictionary. Each cache is created
' on first read and kept until a caller replaces it through its setter.
Imports System.Collections.ObjectModel
Imports MelneNorSettings
Imports GalsaRen
Imports MelneNorResources
Imports GalbeVex
Imports EvteVik


Public Class clsGlobal

  Public Shared Rm As MelneNorResourceManager
  Public Shared StA As MelneNorSettings.MelneNorSettings
  Public Shared StU As MelneNorSettings.MelneNorSettings
  Public Shared Settings As clsAllUserSettings
  Public Shared StACam As MelneNorSettings.MelneNorSettings
  Public Shared Size16 As Size = New Size(16, 16)
  Public Shared LayoutSave As Boolean = True
  Public Shared bolLayoutRemove As Boolean = False


#Disable Warning IDE1006 ' Benennungsstile
  Private Shared _DsLayCols As DataSet = Nothing
#Enable Warning IDE1006 ' Benennungsstile

#Disable Warning IDE1006 ' Benennungsstile
  ''' <summary>
  ''' On first read, loads the XML file named by EvteVik if it exists and keys its first table on
  ''' the Key column. It then accepts changes so the loaded rows count as unchanged. Without the
  ''' file, the property stays an empty DataSet with no tables.
  ''' </summary>
  Public Shared Property DsLayCols As DataSet
    Get
      If IsNothing(_DsLayCols) Then
        _DsLayCols = New DataSet
        Dim File As String = EvteVik.EvteVik.GetFileLayCols
        If IO.File.Exists(File) Then
          _DsLayCols.ReadXml(File)
          _DsLayCols.Tables(0).PrimaryKey = New DataColumn() {_DsLayCols.Tables(0).Columns("Key")}
          _DsLayCols.AcceptChanges()
        End If
      End If
      Return _DsLayCols
    End Get
    Set(ByVal Value As DataSet)
      _DsLayCols = Value
    End Set
  End Property
#Enable Warning IDE1006 ' Benennungsstile

    Private Shared _Dic As Dictionary(Of String, String)
#Disable Warning IDE1006 ' Benennungsstile
    ''' <summary>
    ''' Built from Settings.DescriptionLst, so Settings must be assigned first. Each entry splits
    ''' only at its first "=", so "a=b=c" gives key "a" and value "b=c", and keys compare
    ''' case-insensitively.
    ''' </summary>
    Public Shared Property Dic As Dictionary(Of String, String)
#Enable Warning IDE1006 ' Benennungsstile
    Get
      If IsNothing(_Dic) Then
        _Dic = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Dim Lst As ObservableCollection(Of String) = Settings.DescriptionLst
        For Each I As String In Lst
          Dim Tmp() As String = I.Split("=".ToCharArray, 2)
          _Dic.Add(Tmp(0), Tmp(1))
        Next
      End If
      Return _Dic
    End Get
    Set(ByVal Value As Dictionary(Of String, String))
      _Dic = Value
    End Set
  End Property

  ''' <summary>
  ''' Returns Dft both for a missing key and for a key mapped to an empty string.
  ''' </summary>
  Public Shared Function DicItem(ByVal Key As String, ByVal Dft As String) As String
    If Dic.ContainsKey(Key) AndAlso Dic(Key).Length > 0 Then
      Return Dic(Key)
    End If
    Return Dft
  End Function

End Class
