' Holds two Boolean options from a settings store passed to the constructor and shows them in a
' property grid through localized display attributes. The constructor keeps the store and loads
' both values at once. Each setter marks the object as changed only when the value really differs.
' SaveSettings writes both values back, saves the store and clears that mark, while LoadSettings
' rereads them and clears it too. Errors in loading or saving are shown in a message box and are
' not rethrown to the caller.
Option Strict Off
Option Explicit On

Imports JalleLia.JalleLia
Imports SettingsIface

''' <summary>
''' Only the cached flags are serialized; the settings store reference is marked NonSerialized and
''' is not carried into a deserialized copy.
''' </summary>
<Serializable(), ComponentModel.DefaultProperty("MySetting")> Public Class clsAllUserSettings
    Inherits GalbeVex.LocalizedObject
    Implements ISettings
    Implements IDisposable

    ' Funktionen für alle Benutzer
    '-----------------------------

    ' Zuweisung, ob Kopfdaten aktualisiert werden sollen
    Private _SettingsChanged As Boolean
    ' Einstellungen
    <NonSerialized()>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' Cached copy of the store key "DncOverWrite"; a change reaches the store only when
    ''' SaveSettings runs.
    ''' </summary>
    Private _DncOverWrite As Boolean
    Private _DncDateUpdate As Boolean
    ' To detect redundant calls
    Private disposedValue As Boolean


    ''' <summary>
    ''' Loads at once, so the properties show the store's current values; clsGlobal.SettingsDefault
    ''' seeds both keys with False when they are absent.
    ''' </summary>
    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        MyBase.New()
        ' Einstellungen
        _SettingsChanged = False
        _MelneNorSettings = objMelneNorSettings
        ' Einstellungen laden
        LoadSettings()
    End Sub


    <ComponentModel.DisplayName("AllUsersSettingsPath"), ComponentModel.Description("AllUsersSettingsPath"),
     ComponentModel.Category("General"), GalbeVex.LocalizedDisplayModeAttribute("101"),
     ComponentModel.ReadOnly(False), ComponentModel.Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            ' Read from the store on every access, so nothing is cached here.
            Return _MelneNorSettings.Path
        End Get
    End Property


    <ComponentModel.DisplayName("DncOverWrite"), ComponentModel.Description("DncOverWrite"),
     ComponentModel.Category("General"), GalbeVex.LocalizedDisplayModeAttribute("103"),
     ComponentModel.ReadOnly(False), ComponentModel.Browsable(True), ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))>
    Public Property DncOverWrite As Boolean
        Get
            Return _DncOverWrite
        End Get
        Set
            ' The comparison means that assigning the current value again leaves HasChanges False.
            If _DncOverWrite <> value Then
                _DncOverWrite = value
                _SettingsChanged = True
            End If
        End Set
    End Property


    <ComponentModel.DisplayName("DncDateUpdate"), ComponentModel.Description("DncDateUpdate"),
     ComponentModel.Category("General"), GalbeVex.LocalizedDisplayModeAttribute("104"),
     ComponentModel.ReadOnly(False), ComponentModel.Browsable(True), ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))>
    Public Property DncDateUpdate As Boolean
        Get
            Return _DncDateUpdate
        End Get
        Set
            If _DncDateUpdate <> value Then
                _DncDateUpdate = value
                _SettingsChanged = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' True after a setter changed a value, until the next LoadSettings or SaveSettings that
    ''' completes without an exception.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        Return _SettingsChanged
    End Function


    Public Sub LoadSettings() Implements ISettings.LoadSettings
        ' Einstellungen laden
        Try
            With _MelneNorSettings
                If True Then    ' Funktionen
                    ' The store returns the stored item and, under Option Strict Off, it is
                    ' converted to Boolean implicitly.
                    _DncOverWrite = .Item("DncOverWrite")
                    _DncDateUpdate = .Item("DncDateUpdate")
                End If
            End With
            ' Reached only when both reads succeed; on an exception the flag keeps its earlier
            ' value.
            _SettingsChanged = False
        Catch exError As Exception
            MsgBox(exError.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Public Sub SaveSettings() Implements ISettings.SaveSettings
        ' Einstellungen speichern
        Try
            With _MelneNorSettings
                If True Then    ' Funktionen
                    .Item("DncOverWrite") = _DncOverWrite
                    .Item("DncDateUpdate") = _DncDateUpdate
                End If
                ' Saves the whole store, so other keys held in it are written as well.
                .Save()
            End With
            ' Cleared only after Save returns, so a failed save still reports pending changes.
            _SettingsChanged = False
        Catch exError As Exception
            MsgBox(exError.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
