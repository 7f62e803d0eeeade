Imports System.ComponentModel
Imports GalbeVex
Imports SettingsIface

''' <summary>
''' Settings of the plug-in for all users, shown in its settings dialog.
''' </summary>
<Serializable(), _
DefaultProperty("DataReadOnly")> _
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements ISettings

  ''' <summary>
  ''' Set only by setters whose value really changes; LoadSettings and a successful SaveSettings
  ''' clear it.
  ''' </summary>
  Private _SettingsChanged As Boolean
  ''' <summary>
  ''' The store is not serialized with the object; only the values are.
  ''' </summary>
  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    LoadSettings()
  End Sub

  ''' <summary>Writes the defaults of the keys the store does not hold yet.</summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    ' Only a missing key gets the default; a value already in the store is kept.
    If Not objSt.ContainsKey("DataReadOnly") Then objSt("DataReadOnly") = True
  End Sub

  <DisplayName("AllUsersSettingsPath"), _
   Description("AllUsersSettingsPath"), _
   Category("General"), _
   LocalizedDisplayMode("101"), _
   [ReadOnly](False), _
   Browsable(True)> _
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      ' The file path of the store, shown in the settings grid for information.
      Return _MelneNorSettings.Path
    End Get
  End Property

  ''' <summary>With a schema file the memo data sets stay read-only.</summary>
  <DisplayName("DataReadOnly"), _
   Description("DataReadOnly"), _
   Category("General"), _
   LocalizedDisplayMode("102"), _
   [ReadOnly](False), _
   Browsable(True)> _
  Public Property DataReadOnly() As Boolean
    Get
      Return _DataReadOnly
    End Get
    Set(ByVal value As Boolean)
      ' Assigning the same value leaves the object unchanged, so HasChanges stays False.
      If _DataReadOnly <> value Then
        _DataReadOnly = value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _DataReadOnly As Boolean

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return _SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    Try
      ' A missing key reads as True; a value CBool cannot convert shows an error and leaves the
      ' field False.
      _DataReadOnly = CBool(_MelneNorSettings.Item("DataReadOnly", True))
      _SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub SaveSettings() Implements ISettings.SaveSettings
    Try
      ' Written into the store first, then the store is saved; when saving fails, _SettingsChanged
      ' stays True.
      _MelneNorSettings.Item("DataReadOnly") = _DataReadOnly
      _MelneNorSettings.Save()
      _SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
