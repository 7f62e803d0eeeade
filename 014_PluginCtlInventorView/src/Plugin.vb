' Exposes an embedded view control to a plugin host through the IPlugin contract. One
' PluginCtlInventorView is created with the object, and the Host, Filename, Parameter and Id
' setters forward each new value to it, so the host only works through this class. Descriptive
' properties read attributes or the name of the executing assembly. AllUserSettings builds its
' settings object once and then reuses it. Disposing the plugin disposes the view.
Imports System.Reflection
Imports System.Windows.Forms
Imports MelneNor

Public Class Plugin
 Implements PluginIface.PluginCtlIface.IPlugin, IDisposable

  Private _Host As PluginIface.PluginCtlIface.IPluginHost = Nothing
  ''' <summary>
  ''' Created with the object, so MainInterface is never Nothing and the setters below can cast it
  ''' without a null check; the cast holds because this is the field's only assignment.
  ''' </summary>
  Private _MainInterface As UserControl = New PluginCtlInventorView
  Private _Filename As String = Nothing
  Private _Parameter As String = Nothing
  Private _Id As String = Nothing
  Private _Settings As Object = Nothing

  Public ReadOnly Property Description() As String Implements PluginIface.PluginCtlIface.IPlugin.Description
    Get
      ' Reads the attribute from the assembly metadata; with no description attribute the array is
      ' empty and an empty string is returned instead of failing.
      Dim attributes As Object() =
        Assembly.GetExecutingAssembly().GetCustomAttributes(
          GetType(AssemblyDescriptionAttribute), False)
      If (attributes.Length = 0) Then
        Return ""
      Else
        Return DirectCast(attributes(0), AssemblyDescriptionAttribute).Description
      End If
    End Get
  End Property

  Public ReadOnly Property Company() As String Implements PluginIface.PluginCtlIface.IPlugin.Company
    Get
      Dim attributes As Object() =
        Assembly.GetExecutingAssembly().GetCustomAttributes(
          GetType(AssemblyCompanyAttribute), False)
      If (attributes.Length = 0) Then
        Return ""
      Else
        Return DirectCast(attributes(0), AssemblyCompanyAttribute).Company
      End If
    End Get
  End Property

  Public Property Host() As PluginIface.PluginCtlIface.IPluginHost Implements PluginIface.PluginCtlIface.IPlugin.Host
    Get
      Return _Host
    End Get
    Set(ByVal value As PluginIface.PluginCtlIface.IPluginHost)
      _Host = value
      ' Hands the host and this plugin to the view so the control can reach both; setting Host
      ' again replaces both references.
      DirectCast(_MainInterface, PluginCtlInventorView).PluginHost = Me.Host
      DirectCast(_MainInterface, PluginCtlInventorView).Plugin = Me
    End Set
  End Property

  Public ReadOnly Property Name() As String Implements PluginIface.PluginCtlIface.IPlugin.Name
    Get
      Return Assembly.GetExecutingAssembly().GetName().Name
    End Get
  End Property

  Public ReadOnly Property MainInterface() As System.Windows.Forms.UserControl Implements PluginIface.PluginCtlIface.IPlugin.MainInterface
    Get
      Return _MainInterface
    End Get
  End Property

  Public ReadOnly Property Version() As String Implements PluginIface.PluginCtlIface.IPlugin.Version
    Get
      Return Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Get
  End Property

  Public Sub Initialize(ByVal LayoutSave As Boolean) Implements PluginIface.PluginCtlIface.IPlugin.Initialize
    ' Stored in a shared global, so the flag applies to the whole assembly rather than to this
    ' instance.
    clsGlobal.LayoutSave = LayoutSave
  End Sub

  Public Sub IDispose() Implements PluginIface.PluginCtlIface.IPlugin.IDispose
    ' Sends the host's dispose call into the IDisposable path, so both entry points share one
    ' guard flag.
    Dispose()
  End Sub

  Public Property Filename() As String Implements PluginIface.PluginCtlIface.IPlugin.Filename
    Get
      Return _Filename
    End Get
    Set(ByVal value As String)
      _Filename = value
      ' The view's setter loads the file into the embedded control only if it exists, and
      ' otherwise clears it.
      DirectCast(_MainInterface, PluginCtlInventorView).Filename = _Filename
    End Set
  End Property

  Public Property Parameter() As String Implements PluginIface.PluginCtlIface.IPlugin.Parameter
    Get
      Return _Parameter
    End Get
    Set(ByVal value As String)
      _Parameter = value
      DirectCast(_MainInterface, PluginCtlInventorView).Parameter = _Parameter
    End Set
  End Property

  Public ReadOnly Property Icon() As System.Drawing.Icon Implements PluginIface.PluginCtlIface.IPlugin.Icon
    Get
      Return My.Resources.icPlugin
    End Get
  End Property

  Public ReadOnly Property Title() As String Implements PluginIface.PluginCtlIface.IPlugin.Title
    Get
      Dim attributes As Object() =
        Assembly.GetExecutingAssembly().GetCustomAttributes(
          GetType(AssemblyTitleAttribute), False)
      If (attributes.Length = 0) Then
        Return ""
      Else
        Return DirectCast(attributes(0), AssemblyTitleAttribute).Title
      End If
    End Get
  End Property

  Public Property Id() As String Implements PluginIface.PluginCtlIface.IPlugin.Id
    Get
      Return _Id
    End Get
    Set(ByVal value As String)
      _Id = value
      DirectCast(_MainInterface, PluginCtlInventorView).Id = _Id
    End Set
  End Property

  Public ReadOnly Property Extentions() As String Implements PluginIface.PluginCtlIface.IPlugin.Extentions
    Get
      ' Semicolon-separated wildcard patterns, fixed here and not read from settings.
      Return "*.ipt;*.iam;*.idw;*.ipn;*.dwg;*.sldprt;*.sldasm"
    End Get
  End Property

  Public ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements PluginIface.PluginCtlIface.IPlugin.AllUserSettings
    Get
      'Datei-Pfad
      If _Settings Is Nothing Then
        ' Built only on first access; later calls reuse the cached object without opening the
        ' settings file again.
        Dim settings As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
        Call clsGlobal.SettingsDefault(settings)
        _Settings = New clsAllUserSettings(settings)
      End If
      ' Runs on every access, not only the first, so RmE is reassigned from clsGlobal.RmI each
      ' time settings are requested.
      GalbeVex.LocalizedGlobal.RmE = clsGlobal.RmI
      Return _Settings
    End Get
  End Property

  Public ReadOnly Property Caption() As String Implements PluginIface.PluginCtlIface.IPlugin.Caption
    Get
      ' The second argument is the assembly name with "PluginCtl" removed, so an assembly named
      ' PluginCtlAbc passes "Abc".
      Return clsGlobal.RmI.GetString("Caption", Assembly.GetExecutingAssembly().GetName().Name.Replace("PluginCtl", ""))
    End Get
  End Property

  Public Sub AllUserSettingsShowDialog(owner As System.Windows.Forms.IWin32Window) _
   Implements PluginIface.PluginCtlIface.IPlugin.AllUserSettingsShowDialog
    Try
      ' Using disposes the dialog after it closes; an exception while creating or showing it is
      ' reported in a message box and does not reach the host.
      Using dlg As dlgSettings = New dlgSettings
        dlg.ShowDialog(owner)
      End Using
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.
  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' The flag is set even when disposing is False, so a later Dispose(True) will not dispose the
    ' view.
    If Not Me.disposedValue Then
      If disposing AndAlso _MainInterface IsNot Nothing Then
        ' Anderen, zustandsbehafteten Code freigeben.
        _MainInterface.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub
  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in einer obigen Dispose(disposing As Boolean)-Überschreibung ein.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
