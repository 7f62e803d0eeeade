' Exposes one editable folder setting, plus the read-only path of the MelneNorSettings store
' behind it, as an object a property grid can show. The constructor keeps the store and loads from
' it straight away. The Folder setter marks the object dirty, and HasChanges reports that.
' SaveSettings writes Folder back, calls the store's Save and clears the flag. The shared
' SettingsDefault seeds the Folder key in a store so that a later load finds a value.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Xml.Serialization
Imports GalbeVex
Imports MelneNorSettings
Imports SettingsIface

<Serializable()>
<DefaultProperty("MySetting")>
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements ISettings, IDisposable

    ''' <summary>
    ''' Dirty flag: set only by the Folder setter when the value really differs, and cleared after a
    ''' load or save that raises no exception.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' Kept out of serialization. AllUsersSettingsPath, LoadSettings and SaveSettings all
    ''' dereference this store, so it must be set before any of them is used.
    ''' </summary>
    <NonSerialized>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' If the store passed in is Nothing, the load fails inside its Try block: the error appears in
    ''' a message box and Folder stays Nothing.
    ''' </summary>
    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        Call LoadSettings()
    End Sub

    <DisplayName("AllUsersSettingsPath")>
    <Description("AllUsersSettingsPath")>
    <Category("General")>
    <LocalizedDisplayMode("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property

    Private _Folder As String

    <DisplayName("Folder")>
    <Description("Folder")>
    <Category("General")>
    <LocalizedDisplayMode("201")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
    Public Property Folder As String
        Get
            Return _Folder
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as equal to "". Setting "" while _Folder is
            ' Nothing therefore does not mark a change.
            If _Folder <> value Then
                _Folder = value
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
                ' Assigns the field directly, not through the setter, so loading never raises the
                ' dirty flag.
                _Folder = CStr(.Item("Folder"))
                
            End With
            ' Loaded values start out unchanged. If the read throws, this line is skipped and the
            ' flag keeps its earlier value.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SaveSettings() Implements ISettings.SaveSettings
        Try
            With _MelneNorSettings
                .Item("Folder") = _Folder
               
                .Save()
            End With
            ' Reached only when Save did not throw, so a failed save leaves HasChanges true.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' No resources are released here. The call only records that disposal has happened.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) oben ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Changes only a missing Folder key, so a value the user already saved survives. The
    ''' $(ComDocsAppPath) placeholder is stored exactly as written and is not expanded here.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim strKey As String = ""
            strKey = "Folder"
            If Not objSt.ContainsKey(strKey) Then
                objSt.Item(strKey) = "$(ComDocsAppPath)\PluginDllCamToolNo\Sample\Konstruktion\Werkzeuge"
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
