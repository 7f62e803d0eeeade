' Presents four plug-in options as a property-grid object backed by a shared settings store, with
' the attributes on each property giving its category, display text, editor and converter. The
' constructor copies stored values into private fields. The setters change only those fields and
' raise a dirty flag, and SaveSettings writes all four back and persists the store.
' SettingsDefault must run on the store first so that every key has a starting value before an
' instance reads it.
Imports SettingsIface
Imports System.ComponentModel
Imports System.Drawing.Design
Imports GalbeVex
Imports MelneNorSettings

<Serializable()> _
<DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements ISettings, IDisposable

  ''' <summary>
  ''' Dirty flag, set by any setter that receives a different value and cleared only after a load or
  ''' save finishes without an exception.
  ''' </summary>
  Private _SettingsChanged As Boolean = False
  ''' <summary>
  ''' Excluded from serialization, so a deserialized copy has this reference left at Nothing until
  ''' it is set again.
  ''' </summary>
  <NonSerialized()> _
  Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
  Private _Prg As String
  Private _Args As String
  Private _DbUpdate As Boolean
  Private _HtmlImport As Boolean

  ''' <summary>
  ''' Values are read immediately, so later changes to the store are not seen until LoadSettings
  ''' runs again.
  ''' </summary>
  Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    Call LoadSettings()
  End Sub

  <DisplayName("AllUsersSettingsPath"), Description("AllUsersSettingsPath")> _
  <Category("General")> _
  <LocalizedDisplayMode("101")> _
  <[ReadOnly](False), Browsable(True)> _
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      Return _MelneNorSettings.Path
    End Get
  End Property

  <DisplayName("Prg"), Description("Prg")> _
  <Category("Prg")> _
  <LocalizedDisplayMode("101")> _
  <[ReadOnly](False), Browsable(True)> _
  <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <LocalizedFileNameEditor("Exe Files (*.exe)|*.exe", 0, True)> _
  Public Property Prg() As String
    Get
      Return _Prg
    End Get
    Set(ByVal value As String)
      ' Returning early on an equal value keeps a reassignment of the current value from marking
      ' the settings changed. Every setter below uses the same guard.
      If _Prg = value Then Exit Property
      _Prg = value
      _SettingsChanged = True
    End Set
  End Property

  <DisplayName("Args"), Description("Args")> _
  <Category("Prg")> _
  <LocalizedDisplayMode("102")> _
  <[ReadOnly](False), Browsable(True)> _
  <Editor(GetType(System.Drawing.Design.UITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <LocalizedFileNameEditor("Exe Files (*.exe)|*.exe", 0, True)> _
  Public Property Args() As String
    Get
      Return _Args
    End Get
    Set(ByVal value As String)
      If _Args = value Then Exit Property
      _Args = value
      _SettingsChanged = True
    End Set
  End Property

  <DisplayName("DbUpdate"), Description("DbUpdate")> _
  <Category("Db")> _
  <LocalizedDisplayMode("103")> _
  <[ReadOnly](False), Browsable(True)> _
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))> _
  Public Property DbUpdate() As Boolean
    Get
      Return _DbUpdate
    End Get
    Set(ByVal value As Boolean)
      If _DbUpdate = value Then Exit Property
      _DbUpdate = value
      _SettingsChanged = True
    End Set
  End Property

  <DisplayName("HtmlImport"), Description("HtmlImport")> _
<Category("Html")> _
<LocalizedDisplayMode("104")> _
<[ReadOnly](False), Browsable(True)> _
<TypeConverter(GetType(LocalizedBoolYesNoConverter))> _
Public Property HtmlImport() As Boolean
    Get
      Return _HtmlImport
    End Get
    Set(ByVal value As Boolean)
      If _HtmlImport = value Then Exit Property
      _HtmlImport = value
      _SettingsChanged = True
    End Set
  End Property

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return _SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    Try
      With _MelneNorSettings
        _Prg = CStr(.Item("Prg", Nothing))
        _Args = CStr(.Item("Args", Nothing))
        _DbUpdate = CBool(.Item("DbUpdate", Nothing))
        _HtmlImport = CBool(.Item("HtmlImport", Nothing))
      End With

      ' Reached only if all four reads succeed. If one throws, the fields already read keep their
      ' new values and the flag keeps its old state.
      _SettingsChanged = False

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Uses the same keys LoadSettings reads. A failure is shown in a message box and leaves the
  ''' dirty flag set, so HasChanges still reports unsaved values.
  ''' </summary>
  Public Sub SaveSettings() Implements ISettings.SaveSettings
    Try
      With _MelneNorSettings
        .Item("Prg", Nothing) = _Prg
        .Item("Args", Nothing) = _Args
        .Item("DbUpdate", Nothing) = _DbUpdate
        .Item("HtmlImport", Nothing) = _HtmlImport
        .Save()
      End With

      _SettingsChanged = False

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    Me.disposedValue = True
  End Sub


  ' Dieser Code wird von Visual Basic hinzugefügt, um das Objekt richtig zu implementieren. Ändern Sie diesen 
  ' Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein. 
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein. 
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

  ''' <summary>
  ''' Seeds missing keys only, because each key is first checked with ContainsKey and values already
  ''' stored are kept. The $(...) placeholders in the defaults are stored as text and are not
  ''' resolved here.
  ''' </summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    Try
      With objSt
        Dim strKey As String = ""

        strKey = "Prg" : If Not .ContainsKey(strKey) Then .Item(strKey, Nothing) = "$(ComDocsPath)\MazatrolViewer4\MazatrolViewer.exe"
        strKey = "Args" : If Not .ContainsKey(strKey) Then .Item(strKey, Nothing) = "-p ""$(FullFile)"" -l 0 -u 0"
        strKey = "DbUpdate" : If Not .ContainsKey(strKey) Then .Item(strKey, Nothing) = True
        strKey = "HtmlImport" : If Not .ContainsKey(strKey) Then .Item(strKey, Nothing) = True

      End With


    Catch ex As Exception
      ' Unlike load and save, this shows only the message text, not the full exception.
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try

  End Sub

End Class
