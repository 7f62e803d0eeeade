Imports System.Reflection
Imports PluginIface.PluginCtlIface

''' <summary>
''' What the host loads (&lt;file name&gt;.Plugin): it hands the host one PluginCtlDataSets pane and
''' passes the host's values on to it.
''' </summary>
Public Class Plugin
    Implements IPlugin, IDisposable

    ''' <summary>
    ''' Created with the Plugin; Dispose sets it to Nothing, so the setters below must not be used
    ''' after Dispose.
    ''' </summary>
    Private _MainInterface As New PluginCtlDataSets
    Private _Host As IPluginHost = Nothing
    Private _Filename As String = Nothing
    Private _Parameter As String = Nothing
    Private _Id As String = Nothing
    Private _Settings As clsAllUserSettings = Nothing

    Public Property Host() As IPluginHost Implements IPlugin.Host
        Get
            Return _Host
        End Get
        Set(ByVal Value As IPluginHost)
            _Host = Value
            ' Setting Host also gives the pane its back-reference to this Plugin, so the pane has
            ' both once the host has attached itself.
            _MainInterface.PluginHost = Value
            _MainInterface.Plugin = Me
        End Set
    End Property

    Public ReadOnly Property Name() As String Implements IPlugin.Name
        Get
            ' The assembly name; Caption derives its default from it.
            Return Assembly.GetExecutingAssembly().GetName().Name
        End Get
    End Property

    Public ReadOnly Property Title() As String Implements IPlugin.Title
        Get
            Dim attrs() As Object = Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyTitleAttribute), False)
            ' An assembly without a title attribute gives an empty string; Company and Description
            ' fall back the same way.
            Return If(attrs.Length = 0, "", CType(attrs(0), AssemblyTitleAttribute).Title)
        End Get
    End Property

    Public ReadOnly Property Company() As String Implements IPlugin.Company
        Get
            Dim attrs() As Object = Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyCompanyAttribute), False)
            Return If(attrs.Length = 0, "", CType(attrs(0), AssemblyCompanyAttribute).Company)
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements IPlugin.Description
        Get
            Dim attrs() As Object = Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)
            Return If(attrs.Length = 0, "", CType(attrs(0), AssemblyDescriptionAttribute).Description)
        End Get
    End Property

    Public ReadOnly Property Version() As String Implements IPlugin.Version
        Get
            Return Assembly.GetExecutingAssembly().GetName().Version.ToString
        End Get
    End Property

    ''' <summary>The icon resource; the application icon when there is none.</summary>
    Public ReadOnly Property Icon() As Icon Implements IPlugin.Icon
        Get
            ' GetIcon returning Nothing falls back to the system application icon.
            Return If(clsGlobal.AssemblyResourceManager.GetIcon("icPlugin"), SystemIcons.Application)
        End Get
    End Property

    ''' <summary>The pane lists the records and files of the current file, so every file of the record matches.</summary>
    Public ReadOnly Property Extentions() As String Implements IPlugin.Extentions
        Get
            Return "*.*"
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements IPlugin.Caption
        Get
            ' Without a "Caption" resource the name loses "PluginCtl": "PluginCtlDataSets" gives
            ' "DataSets".
            Return clsGlobal.AssemblyResourceManager.GetString("Caption", Name.Replace("PluginCtl", ""))
        End Get
    End Property

    Public ReadOnly Property MainInterface() As UserControl Implements IPlugin.MainInterface
        Get
            Return _MainInterface
        End Get
    End Property

    Public Property Filename() As String Implements IPlugin.Filename
        Get
            Return _Filename
        End Get
        Set(ByVal Value As String)
            _Filename = Value
            ' Filename, Parameter and Id each store the value and pass it on at once, so the pane
            ' always holds the host's latest values.
            _MainInterface.Filename = Value
        End Set
    End Property

    Public Property Parameter() As String Implements IPlugin.Parameter
        Get
            Return _Parameter
        End Get
        Set(ByVal Value As String)
            _Parameter = Value
            _MainInterface.Parameter = Value
        End Set
    End Property

    Public Property Id() As String Implements IPlugin.Id
        Get
            Return _Id
        End Get
        Set(ByVal Value As String)
            _Id = Value
            _MainInterface.Id = Value
        End Set
    End Property

    Public ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements IPlugin.AllUserSettings
        Get
            If _Settings Is Nothing Then
                ' Uses the store already held in clsGlobal.AppSettings when there is one, so both
                ' work on the same store; otherwise it opens the all-user settings file.
                Dim st As MelneNorSettings.MelneNorSettings = If(clsGlobal.AppSettings, New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile()))
                ' Missing keys get their defaults before clsAllUserSettings reads the store; the
                ' result is cached for all later calls.
                clsAllUserSettings.SettingsDefault(st)
                _Settings = New clsAllUserSettings(st)
            End If
            Return _Settings
        End Get
    End Property

    ''' <summary>Shows the settings in a property grid and saves them when it is closed.</summary>
    Public Sub AllUserSettingsShowDialog(ByVal owner As IWin32Window) Implements IPlugin.AllUserSettingsShowDialog
        Try
            Using dlg As New Form With {.Text = Caption, .StartPosition = FormStartPosition.CenterParent, .Size = New Size(500, 400)}
                ' The grid edits the cached settings object directly.
                dlg.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = AllUserSettings})
                dlg.ShowDialog(owner)
            End Using
            ' Saves every time the dialog closes, whether or not a value was changed.
            AllUserSettings.SaveSettings()
        Catch ex As Exception
            ' On error the message is shown; values edited in the grid stay in the cached object.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub Initialize(ByVal LayoutSave As Boolean) Implements IPlugin.Initialize
        ' Stored in the shared clsGlobal value, where every class of the plug-in can read it.
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    Public Sub IDispose() Implements IPlugin.IDispose
        ' IDispose and Dispose do the same, so the host may call either one.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The Nothing check makes a second call harmless.
        If _MainInterface IsNot Nothing Then _MainInterface.Dispose()
        _MainInterface = Nothing
    End Sub
End Class
