Imports System.Reflection
Imports PluginIface.PluginCtlIface

''' <summary>
''' What the host loads (&lt;file name&gt;.Plugin): it hands the host one PluginCtlPepsView pane and
''' passes the host's values on to it.
''' </summary>
Public Class Plugin
    Implements IPlugin, IDisposable

    ''' <summary>
    ''' One pane is created together with the plug-in, so MainInterface returns the same control
    ''' every time and Dispose disposes it.
    ''' </summary>
    Private _MainInterface As New PluginCtlPepsView
    Private _Host As IPluginHost = Nothing
    Private _Filename As String = Nothing
    Private _Parameter As String = Nothing
    Private _Id As String = Nothing

    Public Property Host() As IPluginHost Implements IPlugin.Host
        Get
            Return _Host
        End Get
        Set(ByVal Value As IPluginHost)
            ' Setting the host also hands the host and this plug-in to the pane, so the pane can
            ' reach both from then on.
            _Host = Value
            _MainInterface.PluginHost = Value
            _MainInterface.Plugin = Me
        End Set
    End Property

    Public ReadOnly Property Name() As String Implements IPlugin.Name
        Get
            ' The assembly's simple name; Caption builds its fallback text from it.
            Return Assembly.GetExecutingAssembly().GetName().Name
        End Get
    End Property

    Public ReadOnly Property Title() As String Implements IPlugin.Title
        Get
            Dim attrs() As Object = Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyTitleAttribute), False)
            ' An empty string when the assembly carries no title attribute; otherwise the first
            ' one found is used.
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
            ' The two-argument If returns SystemIcons.Application whenever GetIcon gives Nothing.
            Return If(clsGlobal.RmI.GetIcon("icPlugin"), SystemIcons.Application)
        End Get
    End Property

    ''' <summary>
    ''' The PEPS drawings the view opens, SVG, and the files it imports through the import macro (the
    ''' host's PEPS import list).
    ''' </summary>
    Public ReadOnly Property Extentions() As String Implements IPlugin.Extentions
        Get
            Return "*.vdm;*.svg;*.par;*.sat;*.iges;*.igs;*.x_t;*.xmt;*.step;*.stp;*.prt;*.asm;*.model;*.mod;*.exp;*.session;*.CATproduct;*.idas;*.vda;*.stl;*.cim;*.dgk;*.powershape;*.psm;*.vrml;*.ipt;*.sedirect;*.ics;*.med;*.dwg;*.dxf;*.span;*.sldprt"
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements IPlugin.Caption
        Get
            ' Without a "Caption" resource the name minus "PluginCtl" is shown; an assembly named
            ' PluginCtlPepsView would give "PepsView".
            Return clsGlobal.RmI.GetString("Caption", Name.Replace("PluginCtl", ""))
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
            ' Each value setter keeps its own copy for the getter and forwards the value to the
            ' pane at once.
            _Filename = Value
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

    Private _Settings As clsAllUserSettings = Nothing
    ''' <summary>The view's settings for all users, with the defaults for keys not stored yet.</summary>
    Public ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements IPlugin.AllUserSettings
        Get
            ' Built on first access only; later calls return the same object, so values edited in
            ' the dialog stay in memory between calls.
            If _Settings Is Nothing Then
                Dim st As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
                ' SettingsDefault fills missing keys before clsAllUserSettings reads them in its
                ' constructor.
                SettingsDefault(st)
                _Settings = New clsAllUserSettings(st)
            End If
            ' This is set on every access, so the localized converters read their texts from this
            ' plug-in's resources whenever the settings are shown.
            GalbeVex.LocalizedGlobal.RmE = RmI
            Return _Settings
        End Get
    End Property

    ''' <summary>The settings in MelneNor's property grid; changes are saved when it closes.</summary>
    Public Sub AllUserSettingsShowDialog(ByVal owner As IWin32Window) Implements IPlugin.AllUserSettingsShowDialog
        ' The grid edits the very object AllUserSettings returns, so after the dialog closes its
        ' HasChanges reflects the edits made through the setters.
        Using dlg As New MelneNor.dlgPropertyGrid
            dlg.Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = AllUserSettings
            dlg.ShowDialog(owner)
        End Using
        ' Saved only when a setter has recorded a change.
        If AllUserSettings.HasChanges Then AllUserSettings.SaveSettings()
    End Sub

    Public Sub Initialize(ByVal LayoutSave As Boolean) Implements IPlugin.Initialize
        ' Stored in clsGlobal, where the other classes of the plug-in read it.
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    Public Sub IDispose() Implements IPlugin.IDispose
        ' The host's dispose call goes through Dispose, so both paths dispose the pane the same
        ' way.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the pane is disposed here; settings are not saved on dispose.
        _MainInterface.Dispose()
    End Sub
End Class
