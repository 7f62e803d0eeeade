' Wraps four plugin options (a folder, a number format, a file mode and a filter) that live in a
' shared key/value settings store, and exposes them as localized, categorized properties for a
' property grid. The constructor keeps the passed store and immediately calls LoadSettings, which
' copies each key into a private field and clears the change flag. A setter raises that flag only
' when the value really differs, HasChanges reports it, and SaveSettings writes all four fields
' back and saves the store. SettingsDefault is shared and fills only missing keys, so it must run
' on the store before construction for its defaults to be loaded.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.ObjectSelectorEditor
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Xml.Serialization
Imports GalbeVex
Imports SettingsIface


<Serializable(), ComponentModel.DefaultProperty("MySetting")>
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements IDisposable
  Implements ISettings

  ''' <summary>
  ''' The XmlEnum attributes make XML serialization write Move as "0" and Copy as "1" instead of the
  ''' member names.
  ''' </summary>
  Public Enum enumFileMode
    <XmlEnum("0"), Description("Move")> Move
    <XmlEnum("1"), Description("Copy")> Copy
  End Enum

  ''' <summary>
  ''' Set by any setter that changes a value, and cleared only after a load or save finishes without
  ''' an exception.
  ''' </summary>
  Private _SettingsChanged As Boolean = False
  ''' <summary>
  ''' Excluded from serialization, so a deserialized copy carries the field values and change flag
  ''' but no store reference.
  ''' </summary>
  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
  Private _Folder As String
  Private _NumberFormat As String
  Private _FileMode As enumFileMode
  Private _Filter As String

  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    LoadSettings()
  End Sub

  <DisplayName("AllUsersSettingsPath"), Description("AllUsersSettingsPath"), Category("General")> <LocalizedDisplayMode("101")>
  <[ReadOnly](False), Browsable(True)>
  Public ReadOnly Property AllUsersSettingsPath As String
    Get
      Return _MelneNorSettings.Path
    End Get
  End Property

  <DisplayName("Folder"), Description("Folder"), Category("General")> <LocalizedDisplayMode("201")>
  <[ReadOnly](False), Browsable(True)> <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property Folder As String
    Get
      Return _Folder
    End Get
    Set(ByVal Value As String)
      ' VB string comparison treats Nothing like an empty string, so assigning "" to a Nothing
      ' folder does not mark a change.
      If _Folder <> Value Then
        _Folder = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NumberFormat"), Description("NumberFormat"), Category("General")> <LocalizedDisplayMode("202")>
  <[ReadOnly](False), Browsable(True)>
  Public Property NumberFormat As String
    Get
      Return _NumberFormat
    End Get
    Set(ByVal Value As String)
      If _NumberFormat <> Value Then
        _NumberFormat = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("FileMode"), Description("FileMode"), Category("General")> <LocalizedDisplayMode("203")> _
  <[ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property FileMode As enumFileMode
    Get
      Return _FileMode
    End Get
    Set(ByVal Value As enumFileMode)
      If _FileMode <> Value Then
        _FileMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("Filter"), Description("Filter"), Category("General")> <LocalizedDisplayMode("204")> _
  <[ReadOnly](False), Browsable(True)>
  Public Property Filter As String
    Get
      Return _Filter
    End Get
    Set(ByVal Value As String)
      If _Filter <> Value Then
        _Filter = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return _SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    Try
      With _MelneNorSettings
        _Folder = .Item("Folder")
        _NumberFormat = .Item("NumberFormat")
        ' The stored value is converted implicitly to enumFileMode; a value that cannot convert
        ' throws and ends in the message box.
        _FileMode = .Item("FileMode")
        _Filter = .Item("Filter")
      End With

      ' Reached only when all four reads succeed; after a failure, fields read before it keep
      ' their new values and the flag stays as it was.
      _SettingsChanged = False

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub SaveSettings() Implements ISettings.SaveSettings
    Try
      With _MelneNorSettings
        .Item("Folder") = _Folder
        .Item("NumberFormat") = _NumberFormat
        .Item("FileMode") = _FileMode
        .Item("Filter") = _Filter
        ' Fields are written into the store first and persisted in one Save call; if anything
        ' throws, the flag stays set and HasChanges still reports unsaved edits.
        .Save()
      End With

      _SettingsChanged = False

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region " IDisposable Support "
  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Private disposedValue As Boolean ' Ermittelt, ob Objekt vorhanden ist.

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region
#End Region

  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    Try
      Dim strK As String = ""

      strK = "Folder"
      ' Keys already present are left untouched, so existing user choices survive repeated calls.
      If Not objSt.ContainsKey(strK) Then
        ' The $(ComDocsAppPath) token is stored as literal text; nothing in this method expands
        ' it.
        objSt.Item(strK) = "$(ComDocsAppPath)\PluginExeQuaritraSim\Sample\Import"
      End If

      strK = "NumberFormat"
      If Not objSt.ContainsKey(strK) Then
        objSt.Item(strK) = ""
      End If

      strK = "FileMode"
      If Not objSt.ContainsKey(strK) Then
        objSt.Item(strK) = enumFileMode.Move
      End If

      strK = "Filter"
      If Not objSt.ContainsKey(strK) Then
        objSt.Item(strK) = ""
      End If

    Catch ex As Exception
      ' Unlike load and save, only the exception message is shown here, not the full exception
      ' text.
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub


End Class
