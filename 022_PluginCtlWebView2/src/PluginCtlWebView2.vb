' Hosts a WebView2 browser in a UserControl and displays a file or an HTML string in it. On Load
' it reads settings, takes the file-copy timeout, and starts browser initialization
' asynchronously. Until CoreWebView2 exists, Navigate only remembers the latest requested name in
' _fileQueue, and Initizated replays that name once the environment is ready. An existing file is
' shown through the path returned by MelneNor.MyWebBrowser.GetWebBrowserFile, HTML text is
' rendered directly, and anything else shows about:blank. Errors are reported in critical message
' boxes instead of being thrown.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports Microsoft.Web.WebView2.Core

Imports MelneNor
Imports MelneNorSettings

Public Class PluginCtlWebView2

    Private myHost As PluginIface.PluginCtlIface.IPluginHost = Nothing
    Private myPlugin As PluginIface.PluginCtlIface.IPlugin = Nothing
    Private _Filename As String
    ''' <summary>
    ''' Holds only the most recent name requested before the browser was ready, so a later request
    ''' overwrites an earlier one. An empty string means nothing is pending.
    ''' </summary>
    Private _fileQueue As String = ""
    Private _fileQueueBgw As String = ""
    Private _Parameter As String
    Private _Id As String
    ''' <summary>
    ''' Passed to GetWebBrowserFile. It is set on Load from clsGlobal.StACam, with 2000 as the
    ''' default.
    ''' </summary>
    Private _WebBrowserFileCopyTimeout As Integer = 0
    Private _frmName As String = ""
    Private _ComDocsAppUserDir As String = ""

#Region "Eigenschaften"

    ''' <summary>
    ''' Gibt zurück oder legt den PluginHost fest
    ''' </summary>
    Public Property PluginHost() As PluginIface.PluginCtlIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal Value As PluginIface.PluginCtlIface.IPluginHost)
            myHost = Value

        End Set
    End Property

    Public Property Plugin() As PluginIface.PluginCtlIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal Value As PluginIface.PluginCtlIface.IPlugin)
            myPlugin = Value
        End Set
    End Property

    '
    ' Eigenschaft <Pfad> 
    '

    Public Property Filename() As String
        Get
            Return _Filename
        End Get
        Set(ByVal Value As String)
            _Filename = Value
            ' Navigation runs on every assignment, even when the value has not changed.
            Navigate(_Filename)
        End Set
    End Property

    '
    ' Eigenschaft <Parameter> 
    '

    Public Property Parameter() As String
        Get
            Return _Parameter
        End Get
        Set(ByVal Value As String)
            _Parameter = Value

        End Set
    End Property

    '
    ' Eigenschaft <Id> 
    '

    Public Property Id() As String
        Get
            Return _Id
        End Get
        Set(ByVal value As String)
            _Id = value

        End Set
    End Property
#End Region

#Region "Destructor"

    Private Sub PluginCtlWebView2_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        Try
            ' The browser is released when the control is disposed, not when the handle is recreated.
            If Me.Disposing Then WebView21.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Methoden"


    Private Sub PluginCtlWebView2_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            ' Creates the shared settings objects on clsGlobal each time a control loads,
            ' replacing any set by an earlier load.
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            clsGlobal.SettingsDefault(clsGlobal.StA)

            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())

            ' Read before InitBrowser, so a navigation replayed after initialization uses the
            ' configured timeout.
            _WebBrowserFileCopyTimeout = CInt(clsGlobal.StACam("WebBrowserFileCopyTimeout", 2000))

            ' InitBrowser is an Async Sub, so Load returns before the browser is ready. Filename
            ' assignments made in the meantime are queued.
            InitBrowser()


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Public Sub Init(strFrmName As String, strComDocsAppUserDir As String)

        Try

            _frmName = strFrmName

            _ComDocsAppUserDir = strComDocsAppUserDir


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Public Sub LoadLayout()

    End Sub

    Public Sub SaveLayout()

        Try

            clsGlobal.RmI.SaveMissingStrResources()


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub Navigate(filename As String)

        Try
            ' Before initialization finishes, CoreWebView2 is Nothing. The request is parked here,
            ' and Initizated later calls Navigate again with it.
            If WebView21.CoreWebView2 Is Nothing Then
                _fileQueue = filename
                Exit Sub
            End If

            ' Stays about:blank when the name is neither an existing file nor HTML text, which
            ' includes an empty string.
            Dim uri As Uri = New Uri("about:blank")

            If File.Exists(filename) Then

                ' The browser loads the path returned here rather than the original file. New Uri
                ' turns an absolute path into a file URI.
                Dim cachePath As String = MelneNor.MyWebBrowser.GetWebBrowserFile(filename, _WebBrowserFileCopyTimeout, True)

                uri = New Uri(cachePath)

            ElseIf MelneNor.Text.IsHtmlString(filename) Then
                ' HTML text is rendered directly and Source is left untouched, which is why the
                ' method exits early.
                WebView21.NavigateToString(filename)

                Exit Sub
            End If

            WebView21.Source = uri

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Async Function Initizated() As Task
        Try

            Dim sAssembly As String
            ' Builds a folder name per assembly and version. For example, name "App" with Major 1
            ' and MajorRevision 0 gives "App10", and the data folder becomes "App10_WebView2"
            ' under the temp directory.
            sAssembly = My.Application.Info.AssemblyName & CStr(My.Application.Info.Version.Major) & CStr(My.Application.Info.Version.MajorRevision)

            Dim sTempdir = EvteVik.EvteVik.TmpDir()

            Dim sUserDataFolder As String = Path.Combine(sTempdir, sAssembly & "_WebView2")

            Dim webViewEnvironment As CoreWebView2Environment

            Dim environmentOptions As New CoreWebView2EnvironmentOptions()

            ' Passing Nothing as the browser folder uses the installed WebView2 runtime. The user
            ' data folder keeps the profile under the temp directory.
            webViewEnvironment = Await CoreWebView2Environment.CreateAsync(Nothing, sUserDataFolder, environmentOptions)

            Await WebView21.EnsureCoreWebView2Async(webViewEnvironment)

            ' CoreWebView2 is only available after the await above, so this must follow it. Any
            ' failure here leaves the browser uninitialized and is reported.
            WebView21.CoreWebView2.Settings.AreHostObjectsAllowed = True

            ' The pending name is copied and cleared before Navigate runs, so it is replayed
            ' exactly once.
            If _fileQueue <> "" Then
                Dim queued As String = _fileQueue
                _fileQueue = ""
                Navigate(queued)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Function

    Private Async Sub InitBrowser()

        Try

            ' Initizated catches and reports its own errors, so this outer handler only sees what
            ' escapes that method.
            Await Initizated()


        Catch ex As Exception

        End Try

    End Sub


#End Region
End Class
