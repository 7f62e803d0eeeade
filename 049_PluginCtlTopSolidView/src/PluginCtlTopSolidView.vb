' A UserControl that hosts an ActiveX control chosen at run time by a ProgId read from settings,
' and drives it through late-bound reflection calls. On Load it reads the settings into
' clsGlobal.StA and applies defaults, sets the TOPHOME environment variable if one is configured,
' and then creates the ActiveX wrapper. If creation fails, a label showing the ProgId and the
' error fills the control instead. Setting Filename calls the ActiveX members "FilePath" and
' "Shading", or "Unload" when the file does not exist. Every late-bound call is skipped while no
' ActiveX control is loaded, and each failure is reported in a message box.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports Microsoft.Win32

Public Class PluginCtlTopSolidView
    Private myHost As PluginIface.PluginCtlIface.IPluginHost = Nothing
    Private myPlugin As PluginIface.PluginCtlIface.IPlugin = Nothing
    Private _Filename As String
    Private _Parameter As String
    Private _Id As String
    Private _ProgId As String = ""
    ''' <summary>
    ''' The COM type resolved from the ProgId. It is the target type of every InvokeMember call, so
    ''' it must stay paired with _axCtrl.
    ''' </summary>
    Private _type As Type
    ''' <summary>
    ''' Nothing until LoadAxControl succeeds, and reset to Nothing on any failure; every late-bound
    ''' helper checks it first.
    ''' </summary>
    Private WithEvents _axCtrl As AxControl
    Private _frmName As String = ""
    Private _ComDocsAppUserDir As String = ""
    Public Property PluginHost() As PluginIface.PluginCtlIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(Value As PluginIface.PluginCtlIface.IPluginHost)
            myHost = Value
        End Set
    End Property
    Public Property Plugin() As PluginIface.PluginCtlIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(Value As PluginIface.PluginCtlIface.IPlugin)
            myPlugin = Value
        End Set
    End Property
    Public Property Filename() As String
        Get
            Return _Filename
        End Get
        Set(strFilename As String)
            _Filename = strFilename
            ' The resource manager's base name is this class's name, and its lookup folder is the
            ' directory the assembly was loaded from.
            Dim type As System.Type = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType
            Dim BaseName As String = type.Name
            Dim DllPath As String = System.IO.Path.GetDirectoryName(type.Assembly.Location)
            System.Resources.ResourceManager.CreateFileBasedResourceManager(BaseName, DllPath, Nothing)

            ' A missing, empty or Nothing path fails File.Exists, so the current document is
            ' unloaded instead of opened.
            If File.Exists(_Filename) Then
                OpenDoc(_Filename)
            Else
                CloseActiveDoc()
            End If
        End Set
    End Property
    Public Property Parameter() As String
        Get
            Return _Parameter
        End Get
        Set(strParameter As String)
            _Parameter = strParameter
        End Set
    End Property
    Public Property Id() As String
        Get
            Return _Id
        End Get
        Set(strId As String)
            _Id = strId
        End Set
    End Property
    Private Sub PluginCtlTopSolidView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Design Mode
            If Controls.Count = 1 Then Exit Sub
            ' Settings are re-read into the shared clsGlobal.StA on each Load, and defaults are
            ' applied before TopHome and ProgId are read from them.
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsGlobal.SettingsDefault(clsGlobal.StA)
            ' TOPHOME is set before the ActiveX control is created, so the variable is already in
            ' this process's environment when the COM object starts.
            SetEnvironmentVariableTopHome()
            LoadAxControl()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
        End Try
    End Sub
    Private Sub LoadAxControl()
        _ProgId = clsGlobal.StA("ProgId", "")
        Try
            ' With throwOnError True, an unknown ProgId throws here, so the outer catch shows it
            ' in the error label.
            _type = Type.GetTypeFromProgID(_ProgId, True)
            ' AxHost takes a CLSID string; for a type obtained from a ProgId, GUID is that CLSID.
            _axCtrl = New AxControl(_type.GUID.ToString)
            With _axCtrl
                .Enabled = True
                .Name = "axCtrl"
                .TabIndex = 0
                .Dock = DockStyle.Fill
                .Visible = True
            End With
            ' If adding the control fails, it is removed and the exception is rethrown, so the
            ' outer catch clears _axCtrl and shows the error label.
            Try
                Me.Controls.Add(_axCtrl)
            Catch ex As Exception
                Me.Controls.Remove(_axCtrl)
                Throw
            End Try
        Catch ex As Exception
            ' Clearing the field turns AxControlMethod and AxControlProperty into no-ops.
            _axCtrl = Nothing
            ErrorLabelAdd(_ProgId & vbCrLf & ex.Message)
        End Try
    End Sub
    Private Sub ErrorLabelAdd(ByVal msg As String)
        Try
            ' The label fills the whole control with centred text. A failure to add it is ignored
            ' silently.
            Dim label As Label = New Label()
            label.Text = msg
            label.Visible = True
            label.AutoSize = False
            label.TextAlign = ContentAlignment.MiddleCenter
            label.Dock = DockStyle.Fill
            Me.Controls.Add(label)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub AxControlMethod(ByVal name As String, ByVal args As Object())
        Try
            If _axCtrl Is Nothing Then Exit Sub
            ' The call goes to the underlying COM object returned by GetOcx, not to the AxHost
            ' wrapper. Errors are captioned "AxControlMethod/" plus the member name.
            _type.InvokeMember(name, BindingFlags.InvokeMethod, Nothing, _axCtrl.GetOcx(), args)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlMethod/" & name)
        End Try
    End Sub
    Private Property AxControlProperty(ByVal name As String) As Object
        Get
            Try
                If _axCtrl Is Nothing Then Return Nothing
                ' Returns Nothing both when no control is loaded and when the call fails, so the
                ' result alone cannot tell those cases apart.
                Return _type.InvokeMember(name, BindingFlags.GetProperty, Nothing, _axCtrl.GetOcx(), New Object() {})
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlProperty/" & name)
                Return Nothing
            End Try
        End Get
        Set(value As Object)
            Try
                If _axCtrl Is Nothing Then Exit Property
                ' The value is passed as the only argument of the property setter.
                Dim args As Object() = New Object() {value}
                _type.InvokeMember(name, BindingFlags.SetProperty, Nothing, _axCtrl.GetOcx(), args)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlProperty/" & name)
            End Try
        End Set
    End Property
    Private Sub OpenDoc(ByVal Filename As String)
        ' Pending window messages are processed before the document is loaded.
        Application.DoEvents()
        Dim args As Object() = New Object() {Filename}
        ' Each helper call catches its own errors, so Shading is still invoked with 1 even if
        ' FilePath fails.
        AxControlMethod("FilePath", args)
        AxControlMethod("Shading", New Object() {1})
    End Sub

    Private Sub CloseActiveDoc()
        AxControlMethod("Unload", New Object() {})
    End Sub

    Public Sub Init(ByVal strFrmName As String, ByVal strComDocsAppUserDir As String)
        Try
            ' Only stores the two values in fields.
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
            ' The only action is asking clsGlobal.RmI to save missing string resources; errors are
            ' shown with their full exception text.
            clsGlobal.RmI.SaveMissingStrResources()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub SetEnvironmentVariableTopHome()
        Try

            Dim tophome As String = clsGlobal.StA("TopHome", "")
            ' A blank or whitespace-only TopHome leaves the environment unchanged.
            If tophome.Trim.Length = 0 Then Exit Sub

            Dim envtophome As String = System.Environment.GetEnvironmentVariable("TOPHOME")
            If envtophome Is Nothing Then envtophome = ""
            ' The comparison ignores case, so "C:\Top" and "c:\top" count as equal and nothing is
            ' written. SetEnvironmentVariable without a target affects only this process.
            If envtophome.ToLower <> tophome.ToLower Then
                System.Environment.SetEnvironmentVariable("TOPHOME", tophome)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Strips trailing backslashes, then collapses doubled backslashes after the first two
    ''' characters, which keeps a leading "\\" intact. For example, "\\srv\\a\\" becomes "\\srv\\a",
    ''' which is split into "\\" and "srv\\a" and gives "\\srv\a". Paths of two characters or fewer
    ''' are only trimmed.
    ''' </summary>
    Private Function PathPurge(ByVal path As String) As String
        Try
            While path.EndsWith("\")
                path = path.Substring(0, path.Length - 1)
            End While
            If path.Length > 2 Then
                Dim disk As String = path.Substring(0, 2)
                Dim subPath As String = path.Substring(2)
                ' Repeated because one Replace pass turns "\\\\" into "\\"; the loop ends when no
                ' pair remains.
                While subPath.IndexOf("\\") > -1
                    subPath = subPath.Replace("\\", "\")
                End While
                Return disk & subPath
            End If
            Return path
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' AxHost is abstract and its CLSID constructor is protected, so this subclass exists to create
    ''' the wrapper from a CLSID string.
    ''' </summary>
    Private Class AxControl
        Inherits System.Windows.Forms.AxHost
        Public Sub New(ByVal strCLSID As String)
            MyBase.New(strCLSID)
        End Sub
    End Class
End Class
