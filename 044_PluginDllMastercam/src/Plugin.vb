''' <summary>
''' Plug-in entry point for the host: one command ("main") that makes the setup sheet of the selected record in
''' frmSheet. Name, version, title, description and company come from this assembly's metadata. The plug-in has no
''' all-user settings class of its own.
''' </summary>
Public Class Plugin
    Implements PluginIface.PluginDllIface.IPlugin
    Implements IDisposable

    Private _Args() As Object
    Private _MainInterface As Form

    Public ReadOnly Property Description As String Implements PluginIface.PluginDllIface.IPlugin.Description
        Get
            Dim Attributes() As Object = Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(Reflection.AssemblyDescriptionAttribute), False)
            Return If(Attributes.Length = 0, "", CType(Attributes(0), Reflection.AssemblyDescriptionAttribute).Description)
        End Get
    End Property

    Public ReadOnly Property Company As String Implements PluginIface.PluginDllIface.IPlugin.Company
        Get
            Dim Attributes() As Object = Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(Reflection.AssemblyCompanyAttribute), False)
            Return If(Attributes.Length = 0, "", CType(Attributes(0), Reflection.AssemblyCompanyAttribute).Company)
        End Get
    End Property

    Public ReadOnly Property Title As String Implements PluginIface.PluginDllIface.IPlugin.Title
        Get
            Dim Attributes() As Object = Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(Reflection.AssemblyTitleAttribute), False)
            Return If(Attributes.Length = 0, "", CType(Attributes(0), Reflection.AssemblyTitleAttribute).Title)
        End Get
    End Property

    Public Property Host As PluginIface.PluginDllIface.IPluginHost Implements PluginIface.PluginDllIface.IPlugin.Host

    Public ReadOnly Property Name As String Implements PluginIface.PluginDllIface.IPlugin.Name
        Get
            Return Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End Get
    End Property

    Public ReadOnly Property Version As String Implements PluginIface.PluginDllIface.IPlugin.Version
        Get
            Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

    Public ReadOnly Property Icon As Icon Implements PluginIface.PluginDllIface.IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements PluginIface.PluginDllIface.IPlugin.Caption
        Get
            Return clsGlobal.RmI.GetString("Caption", Reflection.Assembly.GetExecutingAssembly.GetName.Name.Replace("PluginDll", ""))
        End Get
    End Property

    ''' <summary>Created once, when the host first reads it after Main.</summary>
    Public ReadOnly Property MainInterface() As Form Implements PluginIface.PluginDllIface.IPlugin.MainInterface
        Get
            If IsNothing(_MainInterface) Then
                _MainInterface = New frmSheet With {.PluginHost = Host, .Plugin = Me}
            End If
            Return _MainInterface
        End Get
    End Property

    Public ReadOnly Property Parameters As Dictionary(Of String, Hashtable) Implements PluginIface.PluginDllIface.IPlugin.Parameters
        Get
            Dim InfoHashTable As New Hashtable From {{"par", "main"}, {"ext", ""}, {"img", My.Resources.icPlugin.ToBitmap}, {"check", "0"}}
            Return New Dictionary(Of String, Hashtable) From {{String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, InfoHashTable("par")), InfoHashTable}}
        End Get
    End Property

    Public Sub Initialize(ByVal LayoutSave As Boolean) Implements PluginIface.PluginDllIface.IPlugin.Initialize
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    ''' <summary>Only stores the arguments and always reports 1.</summary>
    Public Function Main(ByVal args() As Object) As Integer Implements PluginIface.PluginDllIface.IPlugin.Main
        _Args = args
        Return 1
    End Function

    Public ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements PluginIface.PluginDllIface.IPlugin.AllUserSettings
        Get
            Return Nothing
        End Get
    End Property

    Public Sub AllUserSettingsShowDialog(owner As IWin32Window) Implements PluginIface.PluginDllIface.IPlugin.AllUserSettingsShowDialog
    End Sub

    Public Property Parent() As PluginIface.IFrmData Implements PluginIface.PluginDllIface.IPlugin.Parent
    Public Property CalledBy() As String Implements PluginIface.PluginDllIface.IPlugin.CalledBy

    Public Sub IDispose() Implements PluginIface.PluginDllIface.IPlugin.IDispose
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _MainInterface IsNot Nothing Then _MainInterface.Dispose()
        _MainInterface = Nothing
    End Sub

End Class
