' Wraps a settings store handed in by the caller and exposes it to a property grid as a settings
' page implementing ISettings. The constructor keeps the store and calls LoadSettings, which
' clears the change flag. SaveSettings writes the store through its Save method and clears the
' flag again. HasChanges reports that flag. Errors during load or save are shown in a critical
' message box and are not rethrown.
Imports System.ComponentModel
Imports GalbeVex
Imports MelneNorResources
Imports MelneNorSettings
Imports EvteVik
Imports SettingsIface

<Serializable()> _
<DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
  Inherits GalbeVex.LocalizedObject
  Implements ISettings
  Implements IDisposable

  ''' <summary>
  ''' Flag returned by HasChanges; within this class it is only ever set to False.
  ''' </summary>
  Private _SettingsChanged As Boolean = False
  ''' <summary>
  ''' Excluded from serialization, so a deserialized instance holds Nothing here.
  ''' </summary>
  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

#Region "Public Shared Subs & Functions"
#End Region ' Public Shared Subs & Functions

#Region "Private Shared Subs & Functions"
#End Region ' Private Shared Subs & Functions

#Region "Private / Public Class Subs & Functions"

  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    Me._MelneNorSettings = objMelneNorSettings
    Me.LoadSettings()
  End Sub

  ''' <summary>
  ''' These attributes control how the property grid shows the entry under "General"; the value
  ''' comes from the path of the wrapped store.
  ''' </summary>
  <DisplayName("AllUsersSettingsPath")> _
  <Description("AllUsersSettingsPath")> _
  <Category("General")> _
  <LocalizedDisplayMode("101")> _
  <[ReadOnly](False)> _
  <Browsable(True)> _
  Public ReadOnly Property AllUsersSettingsPath As String
    Get
      Return Me._MelneNorSettings.Path
    End Get
  End Property

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return Me._SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    Try
      Dim objSt As MelneNorSettings.MelneNorSettings = Me._MelneNorSettings
      Me._SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub SaveSettings() Implements ISettings.SaveSettings
    Try
      ' The flag is cleared only after Save returns; if Save throws, the catch skips the next line
      ' and HasChanges keeps its previous value.
      Me._MelneNorSettings.Save()
      Me._SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Overloads Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    Me.disposedValue = True
  End Sub

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region ' IDisposable Support
#End Region ' Private / Public Class Subs & Functions

#Region "Settings Default, Add, Remove"
  ''' <summary>
  ''' Main calls this right after creating the shared stores; an exception only raises a message
  ''' box.
  ''' </summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    Try
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region ' Settings Default, Add, Remove

End Class
