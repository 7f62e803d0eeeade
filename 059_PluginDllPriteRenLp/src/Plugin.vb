Imports PluginIface.PluginDllIface

''' <summary>
''' Plug-in entry point for the host: one command that opens frmMain, the import of the order list.
''' </summary>
Public Class Plugin
    Implements IPlugin
    Implements IDisposable

    ''' <summary>
    ''' Keeps what the host last passed to Main.
    ''' </summary>
    Private _Args() As Object
    ''' <summary>
    ''' Built on first use by MainInterface and dropped by Dispose, so a later call builds a fresh
    ''' form.
    ''' </summary>
    Private _MainInterface As frmMain
    ''' <summary>
    ''' Built lazily by AllUserSettings; AllUserSettingsShowDialog reads that property before it
    ''' touches this field, so the field is set by then.
    ''' </summary>
    Private _Settings As clsAllUserSettings

    Public Property Host As IPluginHost Implements IPlugin.Host
    Public Property Parent As PluginIface.IFrmData Implements IPlugin.Parent
    Public Property CalledBy As String Implements IPlugin.CalledBy

    Public ReadOnly Property Name As String Implements IPlugin.Name
        Get
            Return Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End Get
    End Property

    Public ReadOnly Property Title As String Implements IPlugin.Title
        Get
            ' The first AssemblyTitle attribute; with none, ?. yields Nothing and If turns it into
            ' "".
            Return If(Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(Reflection.AssemblyTitleAttribute), False).Cast(Of Reflection.AssemblyTitleAttribute).FirstOrDefault?.Title, "")
        End Get
    End Property

    Public ReadOnly Property Company As String Implements IPlugin.Company
        Get
            Return If(Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(Reflection.AssemblyCompanyAttribute), False).Cast(Of Reflection.AssemblyCompanyAttribute).FirstOrDefault?.Company, "")
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IPlugin.Description
        Get
            Return If(Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(Reflection.AssemblyDescriptionAttribute), False).Cast(Of Reflection.AssemblyDescriptionAttribute).FirstOrDefault?.Description, "")
        End Get
    End Property

    Public ReadOnly Property Version As String Implements IPlugin.Version
        Get
            Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

    Public ReadOnly Property Icon As Icon Implements IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements IPlugin.Caption
        Get
            ' The default strips "PluginDll" from the assembly name, so an assembly named
            ' PluginDllAbc gets the caption Abc unless the resource "Caption" says otherwise.
            Return RmI.GetString("Caption", Name.Replace("PluginDll", ""))
        End Get
    End Property

    ''' <summary>
    ''' One command, key "&lt;AsmName&gt;_main"; it needs no current record, so the host checks nothing.
    ''' </summary>
    Public ReadOnly Property Parameters As Dictionary(Of String, Hashtable) Implements IPlugin.Parameters
        Get
            ' A new table and a new bitmap are built on each read. The key joins the assembly name
            ' with par, so an assembly X gives "X_main".
            Dim ht As New Hashtable From {{"par", "main"}, {"ext", ""}, {"img", My.Resources.icPlugin.ToBitmap}, {"check", "0"}}
            Return New Dictionary(Of String, Hashtable) From {{String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, ht("par")), ht}}
        End Get
    End Property

    Public ReadOnly Property MainInterface As Form Implements IPlugin.MainInterface
        Get
            ' Host and Me are handed over only when the form is first built; a Host assigned later
            ' does not reach an existing form.
            If _MainInterface Is Nothing Then _MainInterface = New frmMain With {.PluginHost = Host, .Plugin = Me}
            Return _MainInterface
        End Get
    End Property

    Public ReadOnly Property AllUserSettings As SettingsIface.ISettings Implements IPlugin.AllUserSettings
        Get
            If _Settings Is Nothing Then
                ' SettingsDefault runs on the store before clsAllUserSettings loads from it, so
                ' keys absent from the file come in with their defaults.
                Dim objSt As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
                SettingsDefault(objSt)
                _Settings = New clsAllUserSettings(objSt)
            End If
            Return _Settings
        End Get
    End Property

    ''' <summary>
    ''' Main only stores the arguments; the form does the work.
    ''' </summary>
    Public Function Main(args() As Object) As Integer Implements IPlugin.Main
        _Args = args
        ' The return value is always 1, whatever the arguments.
        Return 1
    End Function

    Public Sub Initialize(LayoutSave As Boolean) Implements IPlugin.Initialize
        ' Kept globally so the plug-in's forms can decide whether to save their layout.
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    ''' <summary>
    ''' MelneNor's property grid over the all-user settings; changes are saved when it closes.
    ''' </summary>
    Public Sub AllUserSettingsShowDialog(owner As IWin32Window) Implements IPlugin.AllUserSettingsShowDialog
        Try
            Using dlg As New MelneNor.dlgPropertyGrid
                ' Reading AllUserSettings here creates _Settings if needed, which the next lines
                ' rely on. First throws if the dialog holds no GalsaRen2, and the Catch reports
                ' that.
                dlg.Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = AllUserSettings
                dlg.ShowDialog(owner)
            End Using
            ' Saves only when the grid changed a value, and after the dialog is already disposed.
            If _Settings.HasChanges Then _Settings.SaveSettings()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub IDispose() Implements IPlugin.IDispose
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The ?. lets this run when no form was ever built and when called twice.
        _MainInterface?.Dispose()
        _MainInterface = Nothing
    End Sub

End Class
