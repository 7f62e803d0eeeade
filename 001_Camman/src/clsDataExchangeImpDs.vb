' Holds the import options of one data-exchange instance. It caches them in fields and persists
' them in a user settings store, under keys built from an instance prefix. The constructor takes
' the prefix and two settings stores, then calls LoadSettings. LoadSettings first seeds missing
' keys through SettingsDefault, then copies each stored value into its field. Property setters
' change only the fields and mark them as changed, and nothing reaches the store until
' SaveSettings writes every field back. Three read-only properties skip the store and fetch their
' values from EvteVik on every read.
Imports BrariTro
Imports GalbeVex
Imports MelneNorSerializable
Imports MelneNorSettings.MelneNorSettings


<Serializable(), System.ComponentModel.DefaultProperty("MySetting")> Public Class clsDataExchangeImpDs
  Inherits LocalizedObject

#Region "Members"
  ''' <summary>
  ''' Prefix for every settings key. With a prefix of "Imp", the clear option lives under
  ''' "Imp_ImpDbClear", so instances with different prefixes keep separate values in the same store.
  ''' </summary>
  Private _Key As String = ""
  ''' <summary>
  ''' Set to True when a setter actually changes a value, and reset by LoadSettings and
  ''' SaveSettings. DcFrmSize never sets it.
  ''' </summary>
  Private _SettingsChanged As Boolean = False
  ''' <summary>
  ''' Both stores are excluded from serialization, so a serialized copy carries the cached field
  ''' values but no store references.
  ''' </summary>
  <NonSerialized()> Private _StA As MelneNorSettings.MelneNorSettings
  <NonSerialized()> Private _StU As MelneNorSettings.MelneNorSettings

  Private _DcKey As String
  Private _DcFrmSize As System.Drawing.Size
  Private _ImpDbClear As Boolean
  Private _ImpDbOnlyMachines As Boolean
  Private _ImpDbMergePreserveChanges As Boolean
  Private _ImpDbRowStatus As enumImpDsRowState
  Private _ImpTableView As enumTable
#End Region

#Region "Constructor"
  Public Sub New(strKey As String, objStA As MelneNorSettings.MelneNorSettings, objStU As MelneNorSettings.MelneNorSettings)
    MyBase.New()

    _Key = strKey
    _StA = objStA
    _StU = objStU

    ' Loading here means every property already holds the stored value, or its seeded default,
    ' before any caller reads it.
    LoadSettings()
  End Sub
#End Region

  ''' <summary>
  ''' Writes a default only for keys that are still absent and leaves existing entries alone, so
  ''' saved choices survive. ImpDbRowStatus gets no seeded entry and relies on the fallback named in
  ''' LoadSettings.
  ''' </summary>
  Private Sub SettingsDefault()
    'Set Default if not existing
    Try
      Dim strKey As String = ""

      strKey = _Key & "_" & "DcKey"
      If Not (_StU.ContainsKey(strKey)) Then
        _StU(strKey) = ""
      End If

      strKey = _Key & "_" & "ImpDbClear"
      If Not (_StU.ContainsKey(strKey)) Then
        _StU(strKey) = False
      End If

      strKey = _Key & "_" & "ImpDbOnlyMachines"
      If Not (_StU.ContainsKey(strKey)) Then
        _StU(strKey) = False
      End If

      strKey = _Key & "_" & "ImpDbMergePreserveChanges"
      If Not (_StU.ContainsKey(strKey)) Then
        ' Seeded as True although LoadSettings names False as its fallback. Because seeding runs
        ' first, a fresh store loads as True.
        _StU(strKey) = True
      End If

      strKey = _Key & "_" & "ImpTableView"
      If Not (_StU.ContainsKey(strKey)) Then
        _StU(strKey) = enumTable.NcData
      End If

      strKey = _Key & "_" & "DcFrmSize"
      If Not (_StU.ContainsKey(strKey)) Then
        _StU(strKey) = New Drawing.Size(0, 0)
      End If

    Catch ex As Exception
      ' Shows only the message and swallows the error, so LoadSettings still goes on to read the
      ' keys.
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "Events"

#End Region

#Region "Exposed Settings"

  <System.ComponentModel.DisplayName("DcKey")>
  <System.ComponentModel.Description("DcKey")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("301")>
  <System.ComponentModel.ReadOnly(False)>
  <System.ComponentModel.Browsable(True)>
  <System.ComponentModel.Editor(GetType(LocalizedDcKeyEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property DcKey() As Object
    Get
      DcKey = _DcKey
    End Get
    Set(ByVal Value As Object)
      ' Only a value that differs from the cached string is converted with CStr and marks the
      ' settings as changed. Assigning the same key again leaves the flag as it was.
      If _DcKey <> Value Then
        _DcKey = CStr(Value)
        _SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("DcXml")>
  <System.ComponentModel.Description("DcXml")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("302")>
  <System.ComponentModel.ReadOnly(True)>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property DcXml() As String
    Get
      ' This is read live from EvteVik on each get and is never stored in the settings.
      DcXml = EvteVik.EvteVik.DcXml()
    End Get
  End Property

  <System.ComponentModel.DisplayName("DbDemo")>
  <System.ComponentModel.Description("DcXml")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("303")>
  <System.ComponentModel.ReadOnly(True)>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property DbDemo() As String
    Get
      ' Like DcXml, this is fetched from EvteVik on each read and is never touched by LoadSettings
      ' or SaveSettings.
      DbDemo = EvteVik.EvteVik.DbDemo()
    End Get
  End Property

  <System.ComponentModel.DisplayName("DbStd")>
  <System.ComponentModel.Description("DcXml")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("304")>
  <System.ComponentModel.ReadOnly(True)>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property DbStd() As String
    Get
      DbStd = EvteVik.EvteVik.DbStd()
    End Get
  End Property

  <System.ComponentModel.DisplayName("Size")>
  <System.ComponentModel.Description("Size")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("305")>
  <System.ComponentModel.ReadOnly(False)>
  <System.ComponentModel.Browsable(False)>
  Public Property DcFrmSize() As System.Drawing.Size
    Get
      DcFrmSize = _DcFrmSize
    End Get
    Set(ByVal Value As System.Drawing.Size)
      ' Unlike the other setters, this one leaves _SettingsChanged untouched, yet SaveSettings
      ' still writes the new size.
      _DcFrmSize = Value
    End Set
  End Property

  <System.ComponentModel.DisplayName("ImpDbClear")>
  <System.ComponentModel.Description("ImpDbClear")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("403")>
  Public Property ImpDbClear() As Boolean
    Get
      ImpDbClear = _ImpDbClear
    End Get
    Set(ByVal Value As Boolean)
      ' Only a real change sets the flag, so re-assigning the current value does not count as an
      ' edit.
      If _ImpDbClear <> Value Then
        _ImpDbClear = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("ImpDbOnlyMachines")>
  <System.ComponentModel.Description("ImpDbOnlyMachines")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("404")>
  Public Property ImpDbOnlyMachines() As Boolean
    Get
      ImpDbOnlyMachines = _ImpDbOnlyMachines
    End Get
    Set(ByVal Value As Boolean)
      If _ImpDbOnlyMachines <> Value Then
        _ImpDbOnlyMachines = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("ImpDbMergePreserveChanges")>
  <System.ComponentModel.Description("ImpDbMergePreserveChanges")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("405")>
  Public Property ImpDbMergePreserveChanges() As Boolean
    Get
      ImpDbMergePreserveChanges = _ImpDbMergePreserveChanges
    End Get
    Set(ByVal Value As Boolean)
      If _ImpDbMergePreserveChanges <> Value Then
        _ImpDbMergePreserveChanges = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("ImpDbRowStatus")>
  <System.ComponentModel.Description("ImpDbRowStatus")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("406")>
  <System.ComponentModel.TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property ImpDbRowStatus() As enumImpDsRowState
    Get
      ImpDbRowStatus = _ImpDbRowStatus
    End Get
    Set(ByVal Value As enumImpDsRowState)
      If _ImpDbRowStatus <> Value Then
        _ImpDbRowStatus = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("ImpTableView")>
  <System.ComponentModel.Description("ImpTableView")>
  <System.ComponentModel.Category("General")>
  <LocalizedDisplayMode("407")>
  Public Property ImpTable() As enumTable
    Get
      ' The property is named ImpTable, but it is backed by _ImpTableView and stored under the
      ' "ImpTableView" key, which matches its display name.
      ImpTable = _ImpTableView
    End Get
    Set(ByVal Value As enumTable)
      If _ImpTableView <> Value Then
        _ImpTableView = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "Init ShareSettings"

#End Region

#Region "Init User Settings"

#End Region

#Region "Init Application Settings"

#End Region

#Region "load / save Application/User Settings"
  Public Sub LoadSettings()
    Try
      ' Seeding runs first, so every read below except ImpDbRowStatus finds a stored entry.
      SettingsDefault()

      With _StU
        _DcKey = CStr(.Item(_Key & "_" & "DcKey", ""))
        _ImpDbClear = CBool(.Item(_Key & "_" & "ImpDbClear", False))
        _ImpDbOnlyMachines = CBool(.Item(_Key & "_" & "ImpDbOnlyMachines", False))
        _ImpDbMergePreserveChanges = CBool(.Item(_Key & "_" & "ImpDbMergePreserveChanges", False))
        ' With no seeded entry, a first load uses Added as the row state. That value reaches the
        ' store only when SaveSettings runs.
        _ImpDbRowStatus = CType(.Item(_Key & "_" & "ImpDbRowStatus", enumImpDsRowState.Added), enumImpDsRowState)
        _ImpTableView = CType(.Item(_Key & "_" & "ImpTableView", enumTable.NcData), enumTable)

        ' A first load gives a 0 by 0 size, since that is the seeded default.
        _DcFrmSize = CType(.Item(_Key & "_" & "DcFrmSize", New Drawing.Size(0, 0)), System.Drawing.Size)
      End With

      With _StA
      End With

      'Mark settings as current
      _SettingsChanged = False

    Catch ex As Exception
      ' On failure the flag reset above is skipped. Fields read before the error keep their new
      ' values, and later fields keep their old ones.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Writes every field back, changed or not, whatever the value of _SettingsChanged.
  ''' </summary>
  Public Sub SaveSettings()
    Try
      With _StU
        .Item(_Key & "_" & "DcKey") = _DcKey
        .Item(_Key & "_" & "ImpDbClear") = _ImpDbClear
        .Item(_Key & "_" & "ImpDbOnlyMachines") = _ImpDbOnlyMachines
        .Item(_Key & "_" & "ImpDbMergePreserveChanges") = _ImpDbMergePreserveChanges
        .Item(_Key & "_" & "ImpDbRowStatus") = _ImpDbRowStatus
        .Item(_Key & "_" & "ImpTableView") = _ImpTableView

        .Item(_Key & "_" & "DcFrmSize") = _DcFrmSize
      End With

      With _StA
      End With

      'Mark settings as current
      _SettingsChanged = False

    Catch ex As Exception
      ' A failed write skips the reset, so _SettingsChanged keeps its previous value and earlier
      ' keys may already hold new values.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

End Class
