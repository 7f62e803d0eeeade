' Exposes this assembly's metadata and one embedded viewer control to a plugin host, and passes
' the values the host assigns (host, file name, parameter, id) straight on to that control. The
' control is created along with the Plugin object and owned by it: each setter casts it to
' PluginCtlTopSolidView and copies the new value across, and Dispose releases it. Setting Filename
' has an immediate effect, because the control opens or unloads a document as soon as it receives
' the path. The settings wrapper is built lazily on the first AllUserSettings read and cached for
' the plugin's lifetime.
Imports PluginIface.PluginCtlIface

Public Class Plugin
    Implements IPlugin, IDisposable
    Private _Host As IPluginHost = Nothing
    ''' <summary>
    ''' Created together with the plugin, so the setters below can cast it without a null check; the
    ''' cast only succeeds while this field holds a PluginCtlTopSolidView.
    ''' </summary>
    Private _MainInterface As System.Windows.Forms.UserControl = New PluginCtlTopSolidView()
    Private _Filename As String = Nothing
    Private _Parameter As String = Nothing
    Private _Id As String = Nothing
    ''' <summary>
    ''' Stays Nothing until AllUserSettings is first read, then holds the clsAllUserSettings wrapper
    ''' for every later read.
    ''' </summary>
    Private _Settings As Object = Nothing
    Public ReadOnly Property Description As String Implements PluginIface.PluginCtlIface.IPlugin.Description
        Get
            Dim Attributes() As System.Reflection.AssemblyDescriptionAttribute = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)

            ' GetCustomAttributes returns an empty array when the attribute is absent, so the
            ' property yields an empty string rather than indexing past the end.
            If Attributes.Count = 0 Then
                Return ""
            End If

            Return Attributes(0).Description
        End Get
    End Property
    Public ReadOnly Property Company As String Implements PluginIface.PluginCtlIface.IPlugin.Company
        Get
            Dim Attributes() As System.Reflection.AssemblyCompanyAttribute = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)

            ' The same empty-array guard as Description, applied to AssemblyCompanyAttribute.
            If Attributes.Count = 0 Then
                Return ""
            End If

            Return Attributes(0).Company
        End Get
    End Property
    Public Property Host As IPluginHost Implements PluginIface.PluginCtlIface.IPlugin.Host
        Get
            Return _Host
        End Get
        Set
            _Host = Value
            ' Host returns the _Host value just assigned, so the control receives the new host
            ' together with a reference back to this plugin.
            With (DirectCast(_MainInterface, PluginCtlTopSolidView))
                .PluginHost = Host
                .Plugin = Me
            End With
        End Set
    End Property
    Public ReadOnly Property Name As String Implements PluginIface.PluginCtlIface.IPlugin.Name
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End Get
    End Property
    Public ReadOnly Property MainInterface As System.Windows.Forms.UserControl Implements PluginIface.PluginCtlIface.IPlugin.MainInterface
        Get
            Return _MainInterface
        End Get
    End Property
    Public ReadOnly Property Version As String Implements PluginIface.PluginCtlIface.IPlugin.Version
        Get
            ' Version.ToString gives the four-part form major.minor.build.revision, for example
            ' 1.0.0.0.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
        End Get
    End Property
    Public Sub Initialize(LayoutSave As Boolean) Implements PluginIface.PluginCtlIface.IPlugin.Initialize
        ' The flag is stored in shared state on clsGlobal, so it applies to all code that reads
        ' clsGlobal, not only to this instance.
        clsGlobal.LayoutSave = LayoutSave
    End Sub
    ''' <summary>
    ''' IPlugin.IDispose routes to IDisposable.Dispose, so both paths share the same single-run
    ''' guard.
    ''' </summary>
    Public Sub IDispose() Implements PluginIface.PluginCtlIface.IPlugin.IDispose
        Me.Dispose()
    End Sub
    Public Property Filename As String Implements PluginIface.PluginCtlIface.IPlugin.Filename
        Get
            Return _Filename
        End Get
        Set
            _Filename = Value
            ' The control reacts at once: an existing file is opened, and any other value unloads
            ' the current document.
            DirectCast(_MainInterface, PluginCtlTopSolidView).Filename = _Filename
        End Set
    End Property
    Public Property Parameter As String Implements PluginIface.PluginCtlIface.IPlugin.Parameter
        Get
            Return _Parameter
        End Get
        Set
            _Parameter = Value
            ' The control only stores the parameter; nothing else happens on assignment.
            DirectCast(_MainInterface, PluginCtlTopSolidView).Parameter = _Parameter
        End Set
    End Property
    Public ReadOnly Property Icon As System.Drawing.Icon Implements PluginIface.PluginCtlIface.IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property
    Public ReadOnly Property Title As String Implements PluginIface.PluginCtlIface.IPlugin.Title
        Get
            Dim Attributes() As System.Reflection.AssemblyTitleAttribute = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)

            ' The same empty-array guard as Description, applied to AssemblyTitleAttribute.
            If Attributes.Count = 0 Then
                Return ""
            End If

            Return Attributes(0).Title
        End Get
    End Property
    Public Property Id As String Implements PluginIface.PluginCtlIface.IPlugin.Id
        Get
            Return _Id
        End Get
        Set
            _Id = Value
            DirectCast(_MainInterface, PluginCtlTopSolidView).Id = _Id
        End Set
    End Property

    Public ReadOnly Property Extentions As String Implements PluginIface.PluginCtlIface.IPlugin.Extentions
        Get
            ' The literals are concatenated into one semicolon-separated wildcard list, beginning
            ' "*.TopViw;*.top;*.dft;".
            Return "*.TopViw;" &
                    "*.top;" &
                    "*.dft;" &
                    "*.cam;*.mld;*.pch;*.meg;*.ctl;*.wir;*.miz;*.cas;*.c2d;*.pgs;*.wod;" &
                    "*.rsc;*.bak"
        End Get
    End Property
    Public ReadOnly Property AllUserSettings As SettingsIface.ISettings Implements PluginIface.PluginCtlIface.IPlugin.AllUserSettings
        Get
            ' Only the first read loads the settings file, applies defaults and wraps the result.
            ' Later reads return the cached wrapper, so defaults are applied once per plugin
            ' instance.
            If _Settings Is Nothing Then
                Dim lAllUserSettings As MelneNorSettings.MelneNorSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
                clsGlobal.SettingsDefault(lAllUserSettings)
                _Settings = New clsAllUserSettings(lAllUserSettings)
            End If
            ' Runs on every read, not only the first, so GalbeVex.LocalizedGlobal.RmE is
            ' reassigned each time the settings are requested.
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.RmI
            Return _Settings
        End Get
    End Property
    Public ReadOnly Property Caption As String Implements PluginIface.PluginCtlIface.IPlugin.Caption
        Get
            ' Falls back to the assembly name with "PluginCtl" removed when no "Caption" string is
            ' found. For example, an assembly named PluginCtlAbc gives "Abc".
            Return clsGlobal.RmI.GetString("Caption", System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.Replace("PluginCtl", ""))
        End Get
    End Property
    Public Sub AllUserSettingsShowDialog(owner As IWin32Window) Implements PluginIface.PluginCtlIface.IPlugin.AllUserSettingsShowDialog
        Try
            ' Using disposes the dialog even if ShowDialog throws. Any error is shown in a message
            ' box instead of being passed back to the host.
            Using dlg As dlgSettings = New dlgSettings()
                dlg.ShowDialog(owner)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
        End Try
    End Sub
    Private disposedValue As Boolean ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The control is disposed only on the first call and only when disposing is True, which is
        ' the path Dispose() takes.
        If Not Me.disposedValue Then
            If disposing Then
                If _MainInterface IsNot Nothing Then
                    _MainInterface.Dispose()
                End If
            End If
        End If
        ' Set on every call, so any later Dispose or IDispose call skips the cleanup block.
        Me.disposedValue = True
    End Sub

    ' Ce code est ajouté par Visual Basic pour permettre l'implémentation correcte du modèle Dispose.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Placez le code de nettoyage dans Dispose(disposing As Boolean).
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub


End Class
