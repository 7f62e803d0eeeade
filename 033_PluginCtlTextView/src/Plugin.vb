' Exposes the text viewer control to a host through the plugin interface. Name, title,
' description, company and version come from the executing assembly, and the icon comes from the
' resources. One control instance is created with the object. The Host, Filename, Parameter and Id
' setters copy their values onto that control, and setting Filename makes it load the file at
' once. Settings are built lazily on first access, and disposing the plugin disposes the control.
Imports System.ComponentModel

Public Class Plugin
  Implements PluginIface.PluginCtlIface.IPlugin
  Implements IDisposable

#Region "PluginCtlIface.IPlugin"
  Readonly Property Name As String Implements PluginIface.PluginCtlIface.IPlugin.Name
    Get
      ' Name is the assembly's simple name, without version or culture.
      Return Reflection.Assembly.GetExecutingAssembly().GetName().Name
    End Get
  End Property

  Property Host As PluginIface.PluginCtlIface.IPluginHost Implements PluginIface.PluginCtlIface.IPlugin.Host
    Get
      Return _Host
    End Get
    Set(ByVal value As PluginIface.PluginCtlIface.IPluginHost)
      _Host = value
      ' The control gets both the host and this plugin object, so code inside the control can
      ' reach either one. This conversion relies on _MainInterface always holding the
      ' PluginCtlTextView created in its initializer.
      Dim PluginCtl As PluginCtlTextView = _MainInterface

      PluginCtl.PluginHost = Host
      PluginCtl.Plugin = Me
    End Set
  End Property
  Private _Host As PluginIface.PluginCtlIface.IPluginHost = Nothing

  Readonly Property Description As String Implements PluginIface.PluginCtlIface.IPlugin.Description
    Get
      With System.Reflection.Assembly.GetExecutingAssembly()
        Dim attributes() As System.Reflection.AssemblyDescriptionAttribute = _
        DirectCast(.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False), System.Reflection.AssemblyDescriptionAttribute())

        ' An empty string is returned when the assembly has no description attribute, rather than
        ' failing.
        If attributes.Count = 0 Then Return ""
        Return attributes(0).Description
      End With
    End Get
  End Property

  Readonly Property Company As String Implements PluginIface.PluginCtlIface.IPlugin.Company
    Get
      With System.Reflection.Assembly.GetExecutingAssembly()
        Dim attributes() As System.Reflection.AssemblyCompanyAttribute = _
        DirectCast(.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False), System.Reflection.AssemblyCompanyAttribute())

        If attributes.Count = 0 Then Return ""
        Return attributes(0).Company
      End With
    End Get
  End Property

  Readonly Property Version As String Implements PluginIface.PluginCtlIface.IPlugin.Version
    Get
      Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Get
  End Property

  ''' <summary>
  ''' This single instance is shared by MainInterface and every forwarding setter, and it is
  ''' disposed together with the plugin.
  ''' </summary>
  Private _MainInterface As UserControl = New PluginCtlTextView
  Readonly Property MainInterface As System.Windows.Forms.UserControl Implements PluginIface.PluginCtlIface.IPlugin.MainInterface
    Get
      Return _MainInterface
    End Get
  End Property

  Sub Initialize(ByVal LayoutSave As Boolean) Implements PluginIface.PluginCtlIface.IPlugin.Initialize
    ' The flag is stored in a module-wide variable, so every instance in this assembly sees the
    ' last value passed in.
    clsGlobal.LayoutSave = LayoutSave
  End Sub

  Public Sub IDispose() Implements PluginIface.PluginCtlIface.IPlugin.IDispose
    ' IDispose follows the same path as IDisposable.Dispose, including suppressing finalization.
    Dispose()
  End Sub

  Property Filename As String Implements PluginIface.PluginCtlIface.IPlugin.Filename
    Get
      Return _Filename
    End Get
    Set(ByVal value As String)
      _Filename = value
      ' Assigning Filename on the control runs its LoadData immediately. That code reads the
      ' shared StA settings, which the control's Load handler creates, so a value set before Load
      ' ends up as exception text in the text box.
      DirectCast(_MainInterface, PluginCtlTextView).Filename = _Filename
    End Set
  End Property
  Private _Filename As String = Nothing
  Property Parameter As String Implements PluginIface.PluginCtlIface.IPlugin.Parameter
    Get
      Return _Parameter
    End Get
    Set(ByVal value As String)
      _Parameter = value
      ' Unlike Filename, Parameter is only stored on the control and starts no work.
      DirectCast(_MainInterface, PluginCtlTextView).Parameter = _Parameter
    End Set
  End Property
  Private _Parameter As String = Nothing
  ReadOnly Property Icon As System.Drawing.Icon Implements PluginIface.PluginCtlIface.IPlugin.Icon
    Get
      Return My.Resources.icPlugin
    End Get
  End Property

  Readonly Property Title As String Implements PluginIface.PluginCtlIface.IPlugin.Title
    Get
      With System.Reflection.Assembly.GetExecutingAssembly()
        Dim attributes() As System.Reflection.AssemblyTitleAttribute = _
        DirectCast(.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False), System.Reflection.AssemblyTitleAttribute())

        If attributes.Count = 0 Then Return ""
        Return attributes(0).Title
      End With
    End Get
  End Property

  Property Id As String Implements PluginIface.PluginCtlIface.IPlugin.Id
    Get
      Return _Id
    End Get
    Set(ByVal value As String)
      _Id = value
      DirectCast(_MainInterface, PluginCtlTextView).Id = _Id
    End Set
  End Property
  Private _Id As String = Nothing

  ReadOnly Property Extentions As String Implements PluginIface.PluginCtlIface.IPlugin.Extentions
    Get
      ' The patterns are separated by semicolons.
      Return "*.txt;*.set;*.tap;*.nc;*.opt;*.iso"
    End Get
  End Property

#Region "IPluginCtlIface Settings"
  Private _Settings As Object = Nothing
  ReadOnly Property AllUserSettings As SettingsIface.ISettings Implements PluginIface.PluginCtlIface.IPlugin.AllUserSettings
    Get
      ' The settings object is built once, on first access, with defaults applied to the store
      ' before it is wrapped. Later calls return that same object.
      If _Settings Is Nothing Then
        Dim St As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)

        clsGlobal.SettingsDefault(St)
        _Settings = New clsAllUserSettings(St)
      End If
      ' RmE is reassigned on every access, not only when the settings are first created.
      GalbeVex.LocalizedGlobal.RmE = RmI
      Return _Settings
    End Get
  End Property

  ReadOnly Property Caption As String Implements PluginIface.PluginCtlIface.IPlugin.Caption
    Get
      ' If the "Caption" resource is missing, the assembly name with "PluginCtl" removed is used;
      ' for example, "PluginCtlTextView" becomes "TextView".
      Return RmI.GetString("Caption", Reflection.Assembly.GetExecutingAssembly().GetName().Name.Replace("PluginCtl", ""))
    End Get
  End Property

  Sub AllUserSettingsShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) Implements PluginIface.PluginCtlIface.IPlugin.AllUserSettingsShowDialog
    ' Any error from creating or showing the dialog is reported in a message box and not passed on
    ' to the host.
    Try
      Using dlg = New dlgSettings

        dlg.ShowDialog(owner)
      End Using
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region
#End Region

#Region "IDisposable Support"
  ''' <summary>
  ''' Records that Dispose has already run, so that the control is disposed at most once.
  ''' </summary>
  Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Managed cleanup happens only on the first call with disposing True. The flag is set either
    ' way, so any later call does nothing.
    If Not Me.disposedValue Then
      If disposing Then
        If _MainInterface IsNot Nothing Then _MainInterface.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in der Dispose(disposing As Boolean)-Methode hinzu.
    Dispose(True)
    ' No finalizer work remains after an explicit Dispose.
    GC.SuppressFinalize(Me)
  End Sub
#End Region
End Class
