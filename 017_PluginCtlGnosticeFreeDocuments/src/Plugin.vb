' Implements the host's plugin contract as a thin shell around the embedded viewer control. Name,
' version, title, company and description are read from the executing assembly's metadata. Host,
' Filename, Parameter and Id are stored here and pushed straight into the control, which does the
' viewing. The all-user settings object is built on first request, and disposing the plugin
' disposes the control. Host should be assigned before Filename, because a load reports back to
' the host.
Imports SettingsIface
Imports GalbeVex
Imports MelneNorSettings
Imports EvteVik
Imports PluginIface.PluginCtlIface

Public Class Plugin
  Implements IPlugin, IDisposable

  ' -----------------------------------------------------------------------------------------------------------------------------------------
  Private _Host As IPluginHost = Nothing
  ''' <summary>
  ''' Created when the field is initialized, so the control already exists before any setter below
  ''' casts to it and forwards values.
  ''' </summary>
  Private _MainInterface As System.Windows.Forms.UserControl = New PluginCtlGnosticeFreeDocuments
  Private _Filename As String = Nothing
  Private _Parameter As String = Nothing
  Private _Id As String = Nothing
  Private _Settings As Object = Nothing   ' Settings object must be created later after know our program name which also is the plugin name

  Public ReadOnly Property Description As String Implements PluginIface.PluginCtlIface.IPlugin.Description
    Get
      ' GetCustomAttributes returns an empty array when the assembly lacks the attribute, so the
      ' empty string is returned in that case rather than an index error.
      Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
      If (attributes.Length = 0) Then
        Return ""
      Else
        Return DirectCast(attributes(0), System.Reflection.AssemblyDescriptionAttribute).Description
      End If
    End Get
  End Property

  Public ReadOnly Property Company As String Implements PluginIface.PluginCtlIface.IPlugin.Company
    Get
      Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
      If (attributes.Length = 0) Then
        Return ""
      Else
        Return DirectCast(attributes(0), System.Reflection.AssemblyCompanyAttribute).Company
      End If
    End Get
  End Property

  Public Property Host As IPluginHost Implements IPlugin.Host
    Get
      Return _Host
    End Get
    Set(ByVal value As IPluginHost)
      ' The backing field is written first, so the Host getter used on the next line already
      ' returns the new value.
      _Host = value

      ' Gives the control both the host and this plugin, which it needs to send the feedback event
      ' after a document loads.
      With TryCast(_MainInterface, PluginCtlGnosticeFreeDocuments)
        .PluginHost = Host
        .Plugin = Me
      End With
    End Set
  End Property

  Public ReadOnly Property Name As String Implements IPlugin.Name
    Get
      Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Name
    End Get
  End Property

  Public ReadOnly Property MainInterface As System.Windows.Forms.UserControl Implements PluginIface.PluginCtlIface.IPlugin.MainInterface
    Get
      Return _MainInterface
    End Get
  End Property

  Public ReadOnly Property Version As String Implements IPlugin.Version
    Get
      Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString
    End Get
  End Property

  Public Sub Initialize(ByVal LayoutSave As Boolean) Implements PluginIface.PluginCtlIface.IPlugin.Initialize
    ' Stored globally so the control's SaveLayout can decide whether to write zoom settings.
    clsGlobal.LayoutSave = LayoutSave
  End Sub

  Public Sub IDispose() Implements PluginIface.PluginCtlIface.IPlugin.IDispose
    Me.Dispose()
  End Sub

  Public Property Filename As String Implements PluginIface.PluginCtlIface.IPlugin.Filename
    Get
      Return _Filename
    End Get
    Set(ByVal value As String)
      _Filename = value
      ' Assigning Filename on the control closes the current document and loads the new one at
      ' once, so this setter triggers a full reload.
      CType(_MainInterface, PluginCtlGnosticeFreeDocuments).Filename = _Filename
    End Set
  End Property

  Public Property Parameter As String Implements PluginIface.PluginCtlIface.IPlugin.Parameter
    Get
      Return _Parameter
    End Get
    Set(ByVal value As String)
      _Parameter = value
      CType(_MainInterface, PluginCtlGnosticeFreeDocuments).Parameter = _Parameter
    End Set
  End Property

  Public ReadOnly Property Icon As System.Drawing.Icon Implements PluginIface.PluginCtlIface.IPlugin.Icon
    Get
      Return My.Resources.icPlugin
    End Get
  End Property

  Public ReadOnly Property Title As String Implements PluginIface.PluginCtlIface.IPlugin.Title
    Get
      Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
      If (attributes.Length = 0) Then
        Return ""
      Else
        Return DirectCast(attributes(0), System.Reflection.AssemblyTitleAttribute).Title
      End If
    End Get
  End Property

  Public Property Id As String Implements PluginIface.PluginCtlIface.IPlugin.Id
    Get
      Return _Id
    End Get
    Set(ByVal value As String)
      _Id = value
      CType(_MainInterface, PluginCtlGnosticeFreeDocuments).Id = _Id
    End Set
  End Property

  Public ReadOnly Property Extentions As String Implements IPlugin.Extentions
    Get
      ' Semicolon-separated wildcard patterns for the file types offered to this plugin.
      Return "*.pdf;*.docx;*.bmp;*.jpeg;*.jpg;*.png;*.wmf;*.emf;*.tif;*.tiff;*.mtiff"
    End Get
  End Property

  Public ReadOnly Property AllUserSettings As SettingsIface.ISettings Implements PluginIface.PluginCtlIface.IPlugin.AllUserSettings
    Get
      ' Built only once: the settings file is opened, defaults are applied, and the result is
      ' wrapped and cached for later calls.
      If _Settings Is Nothing Then
        Dim s As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
        clsGlobal.SettingsDefault(s)
        _Settings = New clsAllUserSettings(s)
      End If
      ' Runs on every call, not only the first, so the resource reference is refreshed each time
      ' settings are requested.
      LocalizedGlobal.RmE = clsGlobal.RmI
      Return _Settings
    End Get
  End Property

  Public ReadOnly Property Caption As String Implements PluginIface.PluginCtlIface.IPlugin.Caption
    Get
      ' Looks up the localized "Caption" string; when it is absent, the assembly name minus
      ' "PluginCtl" is the fallback, so a name like PluginCtlAbc yields "Abc".
      Return clsGlobal.RmI.GetString("Caption", System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.Replace("PluginCtl", ""))
    End Get
  End Property

  Public Sub AllUserSettingsShowDialog(ByVal owner As IWin32Window) Implements IPlugin.AllUserSettingsShowDialog
    ' Any error from creating or showing the dialog is reported in a message box instead of
    ' reaching the host.
    Try
      Using d As New dlgSettings
        d.ShowDialog(owner)
      End Using
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' The flag makes repeated Dispose calls harmless; the control is disposed only on the first
    ' call with disposing True.
    If Not Me.disposedValue Then
      If disposing Then
        If _MainInterface IsNot Nothing Then _MainInterface.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub
#Region " IDisposable Support "
  Private disposedValue As Boolean ' To detect redundant calls
  Public Sub Dispose() Implements System.IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
