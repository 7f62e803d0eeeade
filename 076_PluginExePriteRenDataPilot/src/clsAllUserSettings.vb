' Exposes four string settings, Template, DirDxf, Reg and Exe, each kept under a key of the same
' name in the store passed to the constructor. The constructor copies the stored values into
' fields. Setters change only those fields and raise a changed flag, and nothing reaches the store
' until SaveSettings writes all four and saves. SettingsDefault is a shared helper that Main runs
' on the all-user store at startup; it adds defaults for any of the four keys that are absent.
Imports SettingsIface

Imports Microsoft.Win32
Imports System.IO
Imports System.ComponentModel
Imports MelneNorSettings
Imports System.Windows.Forms

''' <summary>
''' Settings object shown in a property grid. It wraps a MelneNorSettings store, and edits count as
''' changes until SaveSettings writes them back.
''' </summary>
<System.Serializable()> <DefaultProperty("MySetting")> Public Class clsAllUserSettings
  Inherits GalbeVex.LocalizedObject
  Implements ISettings, IDisposable


  ''' <summary>
  ''' Set when a setter stores a different value; cleared by LoadSettings and by a successful
  ''' SaveSettings, and reported by HasChanges.
  ''' </summary>
  Private _SettingsChanged As Boolean = False 'Variable to hold property value
  ''' <summary>
  ''' Left out of serialization, so a serialized copy keeps the field values but has no store to
  ''' load from or save to.
  ''' </summary>
  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

  Public Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    Me.LoadSettings()
  End Sub

  Private disposedValue As Boolean ' To detect redundant calls

  <DisplayName("AllUsersSettingsPath")>
  <Description("AllUsersSettingsPath")>
  <Category("General")>
  <GalbeVex.LocalizedDisplayModeAttribute("101")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public ReadOnly Property AllUsersSettingsPath As String
    Get
      ' Has no setter, so the grid cannot change it; it shows the wrapped store's path.
      AllUsersSettingsPath = _MelneNorSettings.Path
    End Get
  End Property

  Private _Template As String
  <DisplayName("Template")>
  <Description("Template")>
  <Category("DataPilot")>
  <GalbeVex.LocalizedDisplayModeAttribute("201")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(GalbeVex.LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
  <GalbeVex.LocalizedFileNameEditorAttribute("NC Files (*.nc)|*.nc", 0, True)>
  Public Property Template() As String
    Get
      Template = _Template
    End Get
    Set(value As String)
      ' Assigning an equal value leaves the flag alone. In VB string comparison Nothing equals an
      ' empty string, so clearing an unset value does not count as a change.
      If _Template <> value Then
        _Template = value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _DirDxf As String
  <DisplayName("DirDxf")>
  <Description("DirDxf")>
  <Category("DataPilot")>
  <GalbeVex.LocalizedDisplayModeAttribute("202")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DirDxf() As String
    Get
      DirDxf = _DirDxf
    End Get
    Set(value As String)
      If _DirDxf <> value Then
        _DirDxf = value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _Reg As String
  <DisplayName("Reg")>
  <Description("Reg")>
  <Category("DataPilot")>
  <GalbeVex.LocalizedDisplayModeAttribute("203")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Reg() As String
    Get
      Reg = _Reg
    End Get
    Set(value As String)
      If _Reg <> value Then
        _Reg = value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _Exe As String
  <DisplayName("Exe")>
  <Description("Exe")>
  <Category("DataPilot")>
  <GalbeVex.LocalizedDisplayModeAttribute("204")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property Exe() As String
    Get
      Exe = _Exe
    End Get
    Set(value As String)
      If _Exe <> value Then
        _Exe = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    HasChanges = _SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    Try
      With _MelneNorSettings
        ' Fields are assigned directly, bypassing the setters, so loading does not mark changes.
        Me._Template = CStr(.Item("Template", Nothing))
        Me._DirDxf = CStr(.Item("DirDxf", Nothing))
        Me._Reg = CStr(.Item("Reg", Nothing))
        Me._Exe = CStr(.Item("Exe", Nothing))
      End With
      _SettingsChanged = False
    Catch ex As Exception
      ' If a read fails, earlier fields hold the new values and later ones keep the old, and the
      ' flag stays as it was.
      MsgBox(ex.ToString, vbOKOnly + vbCritical, Nothing)
    End Try
  End Sub
  Public Sub SaveSettings() Implements ISettings.SaveSettings
    Try
      With _MelneNorSettings
        ' All four keys are written whatever changed, overwriting changes made to them in the
        ' store since LoadSettings.
        .Item("Template", Nothing) = Me._Template
        .Item("DirDxf", Nothing) = Me._DirDxf
        .Item("Reg", Nothing) = Me._Reg
        .Item("Exe", Nothing) = Me._Exe
        .Save()
      End With
      ' Skipped when a write or Save throws, so HasChanges stays true after a failed save.
      _SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, vbOKOnly + vbCritical, Nothing)
    End Try
  End Sub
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

  ''' <summary>
  ''' Only absent keys get a default, so values already saved are kept. Defaults are stored with
  ''' their $(...) placeholders unexpanded, and this method does not save the store.
  ''' </summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    'Legt die Defaultwerte fest
    Try
      Dim strKey As String = ""
      strKey = "Template"
      If objSt.ContainsKey(strKey) = False Then
        objSt(strKey, Nothing) = "$(ComDocsAppPath)\PluginExePriteRenDataPilot\TEMPLATE.NC"
      End If

      strKey = "DirDxf"
      If objSt.ContainsKey(strKey) = False Then
        objSt(strKey, Nothing) = "C:\DP90V702\MASCH\$(Machine)\DXF"
      End If

      strKey = "Reg"
      If objSt.ContainsKey(strKey) = False Then
        objSt(strKey, Nothing) = "$(ComDocsAppPath)\PluginExePriteRenDataPilot\$(Machine).REG"
      End If

      strKey = "Exe"
      If objSt.ContainsKey(strKey) = False Then
        objSt(strKey, Nothing) = "C:\DP90V702\WINEXE\DPSTART.exe"
      End If
    Catch ex As Exception
      MsgBox(ex.Message, vbOKOnly + vbCritical, Nothing)
    End Try
  End Sub 'Legt die Defaultwerte fest

End Class
