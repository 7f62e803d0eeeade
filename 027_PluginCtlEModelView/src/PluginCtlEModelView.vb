' Hosts an ActiveX viewer inside a user control and drives it through late-bound reflection calls.
' On Load it reads a ProgId and a maximum file size from the all-user settings, resolves the COM
' type and docks an AxHost for it. If that fails, it shows a label with the error instead. Setting
' Filename opens an existing file in the viewer or closes the active document. Files over the size
' limit are replaced by a generated DXF containing only a message, unless Parameter contains
' '/open'.
Imports System.IO
Imports System.Resources
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text
Imports PluginIface.PluginCtlIface
Imports GalbeVex
Imports MelneNorSettings
Imports System.Reflection
Imports MelneNorResources
Imports EvteVik
Imports MelneNor

Partial Public Class PluginCtlEModelView
    Private myHost As IPluginHost = Nothing
    Private myPlugin As IPlugin = Nothing

    ''' <summary>
    ''' Assigned from the plugin's Host setter together with Plugin.
    ''' </summary>
    Public Property PluginHost() As IPluginHost
        Get
            Return (myHost)
        End Get
        Set(ByVal Host As IPluginHost)
            myHost = Host
        End Set
    End Property

    Public Property Plugin() As IPlugin
        Get
            Return (myPlugin)
        End Get
        Set(ByVal Plugin As IPlugin)
            myPlugin = Plugin
        End Set
    End Property

    Private _Filename As String
    Public Property Filename() As String
        Get
            Return (_Filename)
        End Get
        Set(Value As String)
            _Filename = Value

            ' ResourceManager erstellen
            Dim Type As Type = MethodBase.GetCurrentMethod.DeclaringType
            Dim frmName As String = Type.Name
            Dim frmDir As String = Path.GetDirectoryName(Type.Assembly.Location)

            ResourceManager.CreateFileBasedResourceManager(frmName, frmDir, Nothing)

            ' File.Exists returns False for Nothing, empty or missing paths, so each of those
            ' closes the active document. An existing file is opened read-only, not as a temporary
            ' file and without a save prompt.
            If File.Exists(_Filename) Then
                OpenDoc(_Filename, False, False, True, "")
            Else
                CloseActiveDoc("")
            End If
        End Set
    End Property

    Private _Parameter As String
    Public Property Parameter() As String
        Get
            Return (_Parameter)
        End Get
        Set(Parameter As String)
            _Parameter = Parameter
        End Set
    End Property

    Private _Id As String
    Public Property Id() As String
        Get
            Return (_Id)
        End Get
        Set(Value As String)
            _Id = Value
        End Set
    End Property

    Private Sub PluginCtlEModelView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' PluginCtlEModelView_Load für jede Instanz aufgerufen

            If Me.Controls.Count = 1 Then
                ' If exactly one child control is already present, setup stops here. This prevents
                ' a second settings read and a second viewer or error label on top of it.
                Exit Sub
            End If

            StA = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFile)

            SettingsDefault(StA)

            ' A value of 0 disables the size check in OpenDoc. This is also the field's initial
            ' value if Load never gets this far.
            _MaxFileLength = StA("MaxFileLength")

            LoadAxControl()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private _MaxFileLength As Long = 0
    Private _ProgId As String = ""
    Private _type As Type

    Private WithEvents _axCtrl As AxControl

    Private Sub LoadAxControl()
        ' ActiveX Steuerelement Laden
        _ProgId = StA("ProgId", "")

        Try
            ' Passing throwOnError True makes an unknown or empty ProgId raise an exception. The
            ' outer handler turns that exception into an error label.
            _type = Type.GetTypeFromProgID(_ProgId, True)

            ' The AxHost is built from the GUID of the COM type resolved for the ProgId, passed as
            ' a string class id.
            _axCtrl = New AxControl(_type.GUID.ToString)

            _axCtrl.Enabled = True
            _axCtrl.Name = "axCtrl"
            _axCtrl.TabIndex = 0
            _axCtrl.Dock = DockStyle.Fill
            _axCtrl.Visible = True

            Try
                Controls.Add(_axCtrl)
            Catch ex2 As Exception
                ' If adding the control fails, it is removed and the exception is rethrown. The
                ' outer handler then clears _axCtrl and shows the error label.
                Controls.Remove(_axCtrl)

                Throw
            End Try
        Catch ex As Exception
            ' While _axCtrl is Nothing, later AxControlMethod and AxControlProperty calls return
            ' without contacting the viewer.
            _axCtrl = Nothing

            ErrorLabelAdd(_ProgId & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a centered label that fills the control. Any exception while doing so is ignored, so
    ''' reporting an error never raises another one.
    ''' </summary>
    Private Sub ErrorLabelAdd(msg As String)
        Try
            ' Fehler kann beim Drucken aufktreten

            Dim lbl As New Label

            lbl.Text = msg
            lbl.Visible = True
            lbl.AutoSize = False
            lbl.TextAlign = ContentAlignment.MiddleCenter
            lbl.Dock = DockStyle.Fill

            Me.Controls.Add(lbl)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AxControlMethod(name As String, args As Object())
        Try
            If _axCtrl Is Nothing Then
                Exit Sub
            End If

            ' The method is looked up by name on the COM type and invoked on the underlying OCX
            ' object with args in order. Failures are shown in a message box titled with the
            ' method name and are not rethrown.
            _type.InvokeMember(name, BindingFlags.InvokeMethod, Nothing, _axCtrl.GetOcx(), args)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlMethod/" & name)
        End Try
    End Sub

    ''' <summary>
    ''' Late-bound property access on the viewer. The getter returns Nothing when no viewer is
    ''' loaded or when the call fails.
    ''' </summary>
    Private Property AxControlProperty(name As String)
        Get
            Try
                If _axCtrl Is Nothing Then
                    Return Nothing
                Else
                    Return _type.InvokeMember(name, BindingFlags.GetProperty, Nothing, _axCtrl.GetOcx, New Object() {})
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlProperty/" & name)

                Return Nothing
            End Try
        End Get
        Set(value)
            Try
                If _axCtrl Is Nothing Then
                    Exit Property
                End If

                ' The new value is wrapped in a one-element array, which is the argument form
                ' InvokeMember uses for SetProperty.
                Dim store() As Object = {value}

                _type.InvokeMember(name, BindingFlags.SetProperty, Nothing, _axCtrl.GetOcx(), store)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "AxControlProperty/" & name)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' DoEvents processes pending window messages before the size check and the open call run.
    ''' </summary>
    Private Sub OpenDoc(Filename As String, IsTemp As Boolean, PromptToSave As Boolean, OpenReadOnly As Boolean, CommandString As String)
        ' ActiveX Steuerelement Arbeit freigeben
        Application.DoEvents()

        Dim st As New IO.FileInfo(Filename)

        ' Suppose MaxFileLength is 1000000, the file is 5 MB and Parameter is empty. The DXF
        ' placeholder is opened. With Parameter '/OPEN' the match ignores case, so the real file
        ' opens. With a limit of 0 the real file always opens.
        If st.Length > _MaxFileLength AndAlso _MaxFileLength > 0 AndAlso (String.IsNullOrEmpty(_Parameter) OrElse _Parameter.IndexOf("/open", StringComparison.CurrentCultureIgnoreCase) = -1) Then
            ' Only the file name is replaced. The flags and CommandString go to the viewer
            ' unchanged.
            Filename = GetDxf()

            AxControlMethod("OpenDoc", New Object() {Filename, IsTemp, PromptToSave, OpenReadOnly, CommandString})
        Else
            AxControlMethod("OpenDoc", New Object() {Filename, IsTemp, PromptToSave, OpenReadOnly, CommandString})
        End If
    End Sub

    Private Sub CloseActiveDoc(CommandString As String)
        ' Sends the command string to the viewer's CloseActiveDoc method. The call is skipped when
        ' no viewer is loaded.
        AxControlMethod("CloseActiveDoc", New Object() {CommandString})
    End Sub

    ''' <summary>
    ''' Only stores both values in fields for later use and has no other effect.
    ''' </summary>
    Public Sub Init(strFrmName As String, strComDocsAppUserDir As String)
        Try
            _frmName = strFrmName
            _ComDocsAppUserDir = strComDocsAppUserDir
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private _frmName As String = ""
    Private _ComDocsAppUserDir As String = ""

    Public Sub LoadLayout()

    End Sub

    Public Sub SaveLayout()
        Try
            ' Hands missing string resources to RmI for saving. Any error is reported in a message
            ' box instead of propagating to the caller.
            RmI.SaveMissingStrResources()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function GetDxf() As String
        ' ------------------------------------------------------------------------
        ' Erzeugt eine DXF Datei
        ' ------------------------------------------------------------------------
        Dim TmpFilename As String = io.Path.Combine(EvteVik.TmpDir, AsmName() & ".dxf")

        ' An existing placeholder is reused without rewriting. Its message stays as written the
        ' first time, even if the localized text changes later.
        If File.Exists(TmpFilename) Then Return (TmpFilename)

        Dim msg As String = RmI.GetString("Msg_MaxFileLength", "Maximal anzuzeigende Dateigroesse ueberschritten!")
        Dim fo As IO.StreamWriter

        ' The writer is opened in append mode with ASCII encoding. Because an existing file was
        ' returned above, it starts empty here and receives the full content.
        fo = My.Computer.FileSystem.OpenTextFileWriter(TmpFilename, True, System.Text.Encoding.ASCII)

        ' The placeholder is a minimal DXF made of group-code and value line pairs. It has a
        ' header section, line-type and layer tables, an empty blocks section, and an entities
        ' section with one TEXT entity that carries the message.
        fo.WriteLine("  0")
        fo.WriteLine("SECTION")
        fo.WriteLine("  2")
        fo.WriteLine("HEADER")
        fo.WriteLine("  0")
        fo.WriteLine("ENDSEC")
        fo.WriteLine("  0")
        fo.WriteLine("SECTION")
        fo.WriteLine("  2")
        fo.WriteLine("TABLES")
        fo.WriteLine("  0")
        fo.WriteLine("TABLE")
        fo.WriteLine("  2")
        fo.WriteLine("LTYPE")
        fo.WriteLine(" 70")
        fo.WriteLine("     5")
        fo.WriteLine("  0")
        fo.WriteLine("LTYPE")
        fo.WriteLine("  2")
        fo.WriteLine("CONTINUOUS")
        fo.WriteLine(" 70")
        fo.WriteLine("     0")
        fo.WriteLine("  3")
        fo.WriteLine("CONTINUOUS")
        fo.WriteLine(" 72")
        fo.WriteLine("    65")
        fo.WriteLine(" 73")
        fo.WriteLine("     0")
        fo.WriteLine(" 40")
        fo.WriteLine("0")
        fo.WriteLine("  0")
        fo.WriteLine("LTYPE")
        fo.WriteLine("  2")
        fo.WriteLine("DASHED")
        fo.WriteLine(" 70")
        fo.WriteLine("     0")
        fo.WriteLine("  3")
        fo.WriteLine("DASHED")
        fo.WriteLine(" 72")
        fo.WriteLine("    65")
        fo.WriteLine(" 73")
        fo.WriteLine("     2")
        fo.WriteLine(" 40")
        fo.WriteLine("0.75")
        fo.WriteLine(" 49")
        fo.WriteLine("0.5")
        fo.WriteLine(" 49")
        fo.WriteLine("-0.25")
        fo.WriteLine("  0")
        fo.WriteLine("LTYPE")
        fo.WriteLine("  2")
        fo.WriteLine("DOT")
        fo.WriteLine(" 70")
        fo.WriteLine("     0")
        fo.WriteLine("  3")
        fo.WriteLine("DOT")
        fo.WriteLine(" 72")
        fo.WriteLine("    65")
        fo.WriteLine(" 73")
        fo.WriteLine("     2")
        fo.WriteLine(" 40")
        fo.WriteLine("0.25")
        fo.WriteLine(" 49")
        fo.WriteLine("0")
        fo.WriteLine(" 49")
        fo.WriteLine("-0.25")
        fo.WriteLine("  0")
        fo.WriteLine("LTYPE")
        fo.WriteLine("  2")
        fo.WriteLine("CENTER")
        fo.WriteLine(" 70")
        fo.WriteLine("     0")
        fo.WriteLine("  3")
        fo.WriteLine("CENTER")
        fo.WriteLine(" 72")
        fo.WriteLine("    65")
        fo.WriteLine(" 73")
        fo.WriteLine("     4")
        fo.WriteLine(" 40")
        fo.WriteLine("2")
        fo.WriteLine(" 49")
        fo.WriteLine("1.25")
        fo.WriteLine(" 49")
        fo.WriteLine("-0.25")
        fo.WriteLine(" 49")
        fo.WriteLine("0.25")
        fo.WriteLine(" 49")
        fo.WriteLine("-0.25")
        fo.WriteLine("  0")
        fo.WriteLine("LTYPE")
        fo.WriteLine("  2")
        fo.WriteLine("DASHDOT")
        fo.WriteLine(" 70")
        fo.WriteLine("     0")
        fo.WriteLine("  3")
        fo.WriteLine("DASHDOT")
        fo.WriteLine(" 72")
        fo.WriteLine("    65")
        fo.WriteLine(" 73")
        fo.WriteLine("     4")
        fo.WriteLine(" 40")
        fo.WriteLine("1")
        fo.WriteLine(" 49")
        fo.WriteLine("0.5")
        fo.WriteLine(" 49")
        fo.WriteLine("-0.25")
        fo.WriteLine(" 49")
        fo.WriteLine("0")
        fo.WriteLine(" 49")
        fo.WriteLine("-0.25")
        fo.WriteLine("  0")
        fo.WriteLine("ENDTAB")
        fo.WriteLine("  0")
        fo.WriteLine("TABLE")
        fo.WriteLine("  2")
        fo.WriteLine("LAYER")
        fo.WriteLine(" 70")
        fo.WriteLine("     2")
        fo.WriteLine("  0")
        fo.WriteLine("LAYER")
        fo.WriteLine("  2")
        fo.WriteLine("0")
        fo.WriteLine(" 70")
        fo.WriteLine("     0")
        fo.WriteLine(" 62")
        fo.WriteLine("     1")
        fo.WriteLine("  6")
        fo.WriteLine("CONTINUOUS")
        fo.WriteLine("  0")
        fo.WriteLine("LAYER")
        fo.WriteLine("  2")
        fo.WriteLine("c-elements")
        fo.WriteLine(" 70")
        fo.WriteLine("     0")
        fo.WriteLine(" 62")
        fo.WriteLine("     1")
        fo.WriteLine("  6")
        fo.WriteLine("CONTINUOUS")
        fo.WriteLine("  0")
        fo.WriteLine("ENDTAB")
        fo.WriteLine("  0")
        fo.WriteLine("ENDSEC")
        fo.WriteLine("  0")
        fo.WriteLine("SECTION")
        fo.WriteLine("  2")
        fo.WriteLine("BLOCKS")
        fo.WriteLine("  0")
        fo.WriteLine("ENDSEC")
        fo.WriteLine("  0")
        fo.WriteLine("SECTION")
        fo.WriteLine("  2")
        fo.WriteLine("ENTITIES")
        fo.WriteLine("  0")
        fo.WriteLine("TEXT")
        fo.WriteLine("  8")
        fo.WriteLine("0")
        fo.WriteLine(" 62")
        fo.WriteLine("     7")
        fo.WriteLine("  6")
        fo.WriteLine("CONTINUOUS")
        fo.WriteLine(" 10")
        fo.WriteLine("0")
        fo.WriteLine(" 20")
        fo.WriteLine("0")
        fo.WriteLine(" 30")
        fo.WriteLine("0")
        fo.WriteLine(" 40")
        fo.WriteLine("0.2")
        fo.WriteLine(" 50")
        fo.WriteLine("0")
        fo.WriteLine(" 51")
        fo.WriteLine("0")
        fo.WriteLine("  1")
        ' The localized message becomes the value of the TEXT entity. With ASCII encoding,
        ' characters outside ASCII are written as replacement characters.
        fo.WriteLine(msg)
        fo.WriteLine("  0")
        fo.WriteLine("ENDSEC")
        fo.WriteLine("  0")
        fo.WriteLine("EOF")

        fo.Close()

        Return (TmpFilename)
    End Function

    ''' <summary>
    ''' AxHost only has protected constructors, so this derived class is needed to host an arbitrary
    ''' class id given as a string.
    ''' </summary>
    Private Class AxControl
        Inherits AxHost

        Public Sub New(strCLSID As String)
            MyBase.New(strCLSID)
        End Sub

    End Class

End Class
