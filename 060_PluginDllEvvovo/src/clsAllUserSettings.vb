' Presents a MelneNorSettings store as a property-grid object with one editable value, the Excel
' file path, plus the store's own path shown read-only. The constructor keeps the store and loads
' from it at once. The XlsxFile setter marks the object dirty only when the value really changes,
' and HasChanges reports that flag. SaveSettings writes the value back and persists the store, and
' both it and LoadSettings clear the flag on success. Failures in either are shown in a message
' box instead of being thrown, and Dispose releases nothing.
Option Explicit On
Option Strict On
Option Infer On

Imports MelneNorSettings
Imports System.ComponentModel
Imports System.Drawing.Design
Imports GalbeVex
Imports SettingsIface

<Serializable(),
DefaultProperty("MySetting")>
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements ISettings
    Implements IDisposable

    ''' <summary>
    ''' Dirty flag read by HasChanges; the XlsxFile setter raises it, and a successful LoadSettings
    ''' or SaveSettings clears it.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' Excluded when this Serializable object is serialized, so the store reference is not carried
    ''' along.
    ''' </summary>
    <NonSerialized>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    Private _XlsxFile As String

    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub

    <DisplayName("AllUsersSettingsPath"),
    Description("AllUsersSettingsPath"),
    Category("General"),
    LocalizedDisplayMode("101"),
    [ReadOnly](False),
    Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property

    <DisplayName("XlsxFile"),
    Description("XlsxFile"),
    Category("Excel"),
    LocalizedDisplayMode("102"),
    [ReadOnly](False),
    Browsable(True),
    Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor)),
    LocalizedFileNameEditor("XLSX Files (*.xlsx)|*.xlsx", GalbeVex.OpenFileDialogType.OpenFileDialog, True)>
    Public Property XlsxFile As String
        Get
            Return _XlsxFile
        End Get
        Set(value As String)
            ' Assigning the current value returns early so the flag marks only real edits; VB
            ' string equality treats Nothing and "" as equal, so switching between them is not a
            ' change.
            If _XlsxFile = value Then Return
            _XlsxFile = value
            _SettingsChanged = True
        End Set
    End Property

    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        Return _SettingsChanged
    End Function

    Public Sub LoadSettings() Implements ISettings.LoadSettings
        Try
            With _MelneNorSettings
                ' .Global settings
                _XlsxFile = CStr(.Item("XlsxFile"))

            End With
            ' Reached only if the read succeeded; on an exception the flag keeps its previous
            ' value.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SaveSettings() Implements ISettings.SaveSettings

        Try
            With _MelneNorSettings
                ' .Global settings
                .Item("XlsxFile") = _XlsxFile

                ' Persists only after the value is written into the store; the flag is cleared
                ' below only if both steps succeed.
                .Save()
            End With
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zum Erkennen redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag only guards repeated calls; there is no managed or unmanaged resource to
        ' release in either branch.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
