' Implements the host-facing plugin contract. Metadata comes from the executing assembly's name,
' version and attributes, and the visible form is built lazily from the arguments the host passes
' in. Main only stores those arguments, so it must run before MainInterface is first read. An
' argument equal to "ready" selects frmReady and anything else selects frmMain; either form
' receives the current Host and this plugin. Parameters advertises two entries whose "par" values,
' "main" and "ready", match that choice, and disposal releases only the cached form.
Imports System.Reflection
Imports System.ComponentModel
Public Class Plugin

    Implements PluginIface.PluginDllIface.IPlugin

    Implements IDisposable

#Region "PlugIn Properties"

    Public ReadOnly Property Description() As String Implements PluginIface.PluginDllIface.IPlugin.Description
        Get
            ' Passing False skips inherited attributes; an assembly without the attribute yields
            ' an empty array, so the guard below returns an empty string instead of indexing
            ' element 0.
            Dim objAttributes() As AssemblyDescriptionAttribute = Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)
            If objAttributes.Count = 0 Then
                Return ""
            End If
            Return objAttributes(0).Description
        End Get
    End Property

    Public ReadOnly Property Company() As String Implements PluginIface.PluginDllIface.IPlugin.Company
        Get
            Dim objAttributes() As AssemblyCompanyAttribute = Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(AssemblyCompanyAttribute), False)
            If objAttributes.Count = 0 Then
                Return ""
            End If
            Return objAttributes(0).Company
        End Get
    End Property

    ''' <summary>
    ''' Handed to a form only when that form is created, so setting Host after the first
    ''' MainInterface read does not reach the cached form.
    ''' </summary>
    Private _Host As PluginIface.PluginDllIface.IPluginHost = Nothing
    Public Property Host() As PluginIface.PluginDllIface.IPluginHost Implements PluginIface.PluginDllIface.IPlugin.Host
        Get
            Return _Host
        End Get
        Set(value As PluginIface.PluginDllIface.IPluginHost)
            _Host = value
        End Set
    End Property

    Public ReadOnly Property Name() As String Implements PluginIface.PluginDllIface.IPlugin.Name
        Get
            Return Assembly.GetExecutingAssembly.GetName().Name
        End Get
    End Property

    Private _MainInterface As Form
    Public ReadOnly Property MainInterface() As System.Windows.Forms.Form Implements PluginIface.PluginDllIface.IPlugin.MainInterface
        Get

            ' The form is created once and cached, so the form type is fixed on the first read;
            ' later calls to Main with other arguments do not switch it.
            If IsNothing(_MainInterface) Then

                ' Contains compares whole elements, not substrings: args {"ready"} gives frmReady,
                ' while {"main"} or an empty array gives frmMain.
                If _Args.Contains("ready") Then
                    _MainInterface = New frmReady()
                    With DirectCast(_MainInterface, frmReady)
                        .PluginHost = Host
                        .Plugin = Me
                    End With
                Else
                    _MainInterface = New frmMain()
                    With DirectCast(_MainInterface, frmMain)
                        .PluginHost = Host
                        .Plugin = Me
                    End With

                End If
            End If
            Return _MainInterface

        End Get
    End Property

    Public ReadOnly Property Version() As String Implements PluginIface.PluginDllIface.IPlugin.Version
        Get
            Return Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Get
    End Property

    Public ReadOnly Property Parameters() As Generic.Dictionary(Of String, Hashtable) Implements PluginIface.PluginDllIface.IPlugin.Parameters
        Get
            ' Rebuilt on every read, with fresh bitmaps each time. Each key is the helper's
            ' assembly name, an underscore and the "par" value, so the two entries end in "_main"
            ' and "_ready" and cannot collide.
            Dim dicParameters As New System.Collections.Generic.Dictionary(Of String, Hashtable)()

            Dim settings As New Hashtable From {
                    {"par", "main"},
                    {"ext", ""},
                    {"img", My.Resources.icPlugin.ToBitmap()},
                    {"check", "0"}
                    }
            dicParameters.Add($"{EvteVik.EvteVik.AsmName()}_{settings("par")}", settings)

            settings = New Hashtable From {
                    {"par", "ready"},
                    {"ext", ""},
                    {"img", My.Resources.icPluginReady.ToBitmap()},
                    {"check", "5"}
                    }
            dicParameters.Add($"{EvteVik.EvteVik.AsmName()}_{settings("par")}", settings)
            Return dicParameters

        End Get
    End Property

    ''' <summary>
    ''' Stored globally so frmReady can pass it to the layout save when it closes.
    ''' </summary>
    Public Sub Initialize(LayoutSave As Boolean) Implements PluginIface.PluginDllIface.IPlugin.Initialize
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    ''' <summary>
    ''' Gives the host an interface-level way to reach the IDisposable cleanup below.
    ''' </summary>
    Public Sub IDispose() Implements PluginIface.PluginDllIface.IPlugin.IDispose
        Dispose()
    End Sub

    Private _Filename As String = Nothing
    Private _Id As String = Nothing

    Public ReadOnly Property Icon() As System.Drawing.Icon Implements PluginIface.PluginDllIface.IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property

    Public ReadOnly Property Title() As String Implements PluginIface.PluginDllIface.IPlugin.Title
        Get
            Dim objAttributes() As AssemblyTitleAttribute = Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(AssemblyTitleAttribute), False)
            If objAttributes.Count = 0 Then
                Return ""
            End If
            Return objAttributes(0).Title
        End Get
    End Property

    Private _Args() As Object = Nothing

    ''' <summary>
    ''' Does no work beyond keeping the arguments for MainInterface, and always reports 1.
    ''' </summary>
    Public Function Main(args() As Object) As Integer Implements PluginIface.PluginDllIface.IPlugin.Main
        _Args = args
        Return 1
    End Function

    Dim _Settings As Object = Nothing

    Public ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements PluginIface.PluginDllIface.IPlugin.AllUserSettings
        Get
            ' Built once: defaults are applied to the settings store before it is wrapped, so the
            ' first read already sees every default value.
            If _Settings Is Nothing Then
                Dim stA As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
                clsAllUserSettings.SettingsDefault(stA)
                _Settings = New clsAllUserSettings(stA)
            End If
            ' Runs on every read, not only the first, so the shared resource reference is
            ' reassigned each time the settings are requested.
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.RmI
            Return _Settings
        End Get
    End Property

#End Region

    Public ReadOnly Property Caption() As String Implements PluginIface.PluginDllIface.IPlugin.Caption
        Get
            ' The fallback strips "PluginDll" from the assembly name, so PluginDllQuaritra gives
            ' Quaritra.
            Return clsGlobal.RmI.GetString("Caption", Assembly.GetExecutingAssembly.GetName().Name.Replace("PluginDll", ""))
        End Get
    End Property

    Public Property Parent() As PluginIface.IFrmData Implements PluginIface.PluginDllIface.IPlugin.Parent

    Public Property CalledBy() As String Implements PluginIface.PluginDllIface.IPlugin.CalledBy

    ''' <summary>
    ''' The Using block disposes the dialog after it closes; any exception is shown in a message box
    ''' and not passed back to the host.
    ''' </summary>
    Public Sub AllUserSettingsShowDialog(owner As System.Windows.Forms.IWin32Window) Implements PluginIface.PluginDllIface.IPlugin.AllUserSettingsShowDialog
        Try

            Using frm As New dlgSettings

                frm.ShowDialog(owner)
            End Using

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ''' <summary>
    ''' Disposes the cached form only if one was created; the flag makes a second call skip the
    ''' form.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not (_MainInterface Is Nothing) Then _MainInterface.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
