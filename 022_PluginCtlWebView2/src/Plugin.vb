' Implements the host-facing plugin contract for a WebView2-based document viewer. Identity data
' such as description, company, title, name and version comes from attributes of the executing
' assembly. Host, Filename, Parameter and Id are stored here and also passed on to the
' PluginCtlWebView2 control that is created with this object and exposed as MainInterface.
' Assigning Filename therefore reaches the control's own Filename setter, which starts navigation.
' All-user settings are built once and cached, and disposing the plugin disposes the control it
' owns.
Imports System.Drawing
Imports System.Windows.Forms
Imports MelneNor
Imports PluginIface
Imports SettingsIface

Public Class Plugin
    Implements PluginCtlIface.IPlugin, IDisposable

    Private _Host As PluginCtlIface.IPluginHost = Nothing
    ''' <summary>
    ''' The control is created together with the plugin and owned by it. The setters below cast it
    ''' back to PluginCtlWebView2, so another UserControl type here would make those casts fail.
    ''' </summary>
    Private _MainInterface As UserControl = New PluginCtlWebView2()

    Private _Filename As String = Nothing
    Private _Parameter As String = Nothing
    Private _Id As String = Nothing
    Private _Settings As Object = Nothing

    Public ReadOnly Property Description As String Implements PluginCtlIface.IPlugin.Description
        Get
            ' Reads attributes of this plugin's own assembly via GetExecutingAssembly. If the
            ' attribute is absent, the empty check returns String.Empty instead of indexing an
            ' empty array.
            Dim DA() As System.Reflection.AssemblyDescriptionAttribute = CType(System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False), System.Reflection.AssemblyDescriptionAttribute())
            If DA.Count = 0 Then Return String.Empty
            Return DA(0).Description
        End Get
    End Property

    Public ReadOnly Property Company As String Implements PluginCtlIface.IPlugin.Company
        Get
            ' Uses the same lookup pattern as Description, with AssemblyCompanyAttribute and the
            ' same String.Empty fallback.
            Dim Info() As System.Reflection.AssemblyCompanyAttribute = CType(System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False), System.Reflection.AssemblyCompanyAttribute())
            If Info.Count = 0 Then Return String.Empty
            Return Info(0).Company
        End Get
    End Property

    Public Property Host As PluginCtlIface.IPluginHost Implements PluginCtlIface.IPlugin.Host
        Get
            Return _Host
        End Get
        Set(value As PluginCtlIface.IPluginHost)
            _Host = value
            ' Gives the control both the host and this plugin object. The value is read back
            ' through the Host getter, which returns the _Host just stored.
            With CType(_MainInterface, PluginCtlWebView2)
                .PluginHost = Host
                .Plugin = Me
            End With

        End Set
    End Property

    Public ReadOnly Property Name As String Implements PluginCtlIface.IPlugin.Name
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName.Name
        End Get
    End Property

    Public ReadOnly Property MainInterface As UserControl Implements PluginCtlIface.IPlugin.MainInterface
        Get
            Return _MainInterface
        End Get
    End Property

    Public ReadOnly Property Version As String Implements PluginCtlIface.IPlugin.Version
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.ToString()
        End Get
    End Property

    Public Sub Initialize(LayoutSave As Boolean) Implements PluginCtlIface.IPlugin.Initialize

        ' The flag is stored in shared clsGlobal state rather than on this instance, so any code
        ' that reads clsGlobal.LayoutSave sees it.
        clsGlobal.LayoutSave = LayoutSave
    End Sub
    Public Sub IDispose() Implements PluginCtlIface.IPlugin.IDispose
        ' Sends the host's dispose request down the standard IDisposable path.
        Dispose()
    End Sub

    Public Property Filename As String Implements PluginCtlIface.IPlugin.Filename
        Get
            Return _Filename
        End Get
        Set(value As String)
            _Filename = value
            ' Forwarding to the control makes it navigate at once, or queue the name if its
            ' browser is not ready yet.
            CType(_MainInterface, PluginCtlWebView2).Filename = _Filename
        End Set
    End Property
    Public Property Parameter As String Implements PluginCtlIface.IPlugin.Parameter
        Get
            Return _Parameter
        End Get
        Set(value As String)
            _Parameter = value
            ' The control only stores this value and takes no further action on it.
            CType(_MainInterface, PluginCtlWebView2).Parameter = _Parameter
        End Set
    End Property

    Public ReadOnly Property Icon As Icon Implements PluginCtlIface.IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property

    Public ReadOnly Property Title As String Implements PluginCtlIface.IPlugin.Title
        Get
            Dim AT() As System.Reflection.AssemblyTitleAttribute = CType(System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False), System.Reflection.AssemblyTitleAttribute())
            If AT.Count = 0 Then Return String.Empty
            Return AT(0).Title
        End Get
    End Property

    Public Property Id As String Implements PluginCtlIface.IPlugin.Id
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
            CType(_MainInterface, PluginCtlWebView2).Id = _Id
        End Set
    End Property

    Public ReadOnly Property Extentions As String Implements PluginCtlIface.IPlugin.Extentions
        Get
            ' A semicolon-separated list of wildcard patterns for the file types the plugin
            ' declares.
            Return "*.pdf;*.set;*.html;*.htm;*.doc;*.docx;*.xls;*.xlsx;*.dxf"
        End Get
    End Property

    Public ReadOnly Property AllUserSettings As ISettings Implements PluginCtlIface.IPlugin.AllUserSettings
        Get
            ' Built on first access and cached in _Settings, so later calls return the same
            ' instance. Defaults are applied through clsGlobal.SettingsDefault before the settings
            ' are wrapped in clsAllUserSettings.
            If _Settings Is Nothing Then
                Dim OwnSettings As MelneNorSettings.MelneNorSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
                clsGlobal.SettingsDefault(OwnSettings)
                _Settings = New clsAllUserSettings(OwnSettings)
            End If
            ' Runs on every access, not only the first, and copies clsGlobal.RmI into
            ' GalbeVex.LocalizedGlobal.RmE.
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.RmI
            Return CType(_Settings, ISettings)
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements PluginCtlIface.IPlugin.Caption
        Get
            ' The second argument is the assembly name with "PluginCtl" removed. For example,
            ' "PluginCtlWebView2" becomes "WebView2".
            Return clsGlobal.RmI.GetString("Caption", System.Reflection.Assembly.GetExecutingAssembly().GetName.Name.Replace("PluginCtl", ""))
        End Get
    End Property

    Public Sub AllUserSettingsShowDialog(owner As IWin32Window) Implements PluginCtlIface.IPlugin.AllUserSettingsShowDialog
        Try
            ' The Using block disposes the dialog after it closes. Any exception is shown in a
            ' critical message box rather than passed to the host.
            Using dlgS As dlgSettings = New dlgSettings
                dlgS.ShowDialog(owner)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue stops the control from being disposed a second time when Dispose is called
        ' again.
        If Not Me.disposedValue Then
            If disposing Then
                If _MainInterface IsNot Nothing Then
                    _MainInterface.Dispose()
                End If
            End If
        End If
        disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der Methode "Dispose(disposing As Boolean)".
        Dispose(disposing:=True)
        ' Tells the runtime that no finalizer needs to run for this object, since cleanup has
        ' already happened.
        GC.SuppressFinalize(Me)
    End Sub
End Class
