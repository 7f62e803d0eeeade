' Lets a host application load the PluginCtlEModelView viewer control through the IPlugin
' contract. Title, description, company, name and version come from the metadata of the executing
' assembly. The control is created once, when this class is instantiated. The Host, Filename,
' Parameter and Id setters copy each value into it, so the control keeps its own copies and does
' not read them back from here. The control uses its current Parameter when its Filename setter
' runs, so the host should set Parameter before Filename. Disposing this object disposes the
' control.
Imports System.Reflection
Imports System.Windows.Forms
Imports MelneNorSettings
Imports MelneNorResources
Imports GalsaRen
Imports EvteVik
Imports MelneNor
Imports GalbeVex
Imports PluginIface.PluginCtlIface

Public Class Plugin
    Implements IPlugin, IDisposable

#Region "Interface IPlugin"
    ''' <summary>
    ''' Reads the first AssemblyDescriptionAttribute declared on this assembly. When none is present
    ''' an empty string is returned, so callers never receive Nothing.
    ''' </summary>
    Public ReadOnly Property Description() As String Implements IPlugin.Description
        Get
            Dim str As String = ""

            Dim CustomAttributes() As AssemblyDescriptionAttribute
            CustomAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)

            If (CustomAttributes.Count = 0) Then
                str = ""
            Else
                str = CustomAttributes(0).Description
            End If

            Return (str)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same lookup as Description, with AssemblyCompanyAttribute and an empty string when
    ''' it is missing.
    ''' </summary>
    Public ReadOnly Property Company() As String Implements IPlugin.Company
        Get
            Dim str As String = ""

            Dim CustomAttributes() As AssemblyCompanyAttribute
            CustomAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyCompanyAttribute), False)

            If (CustomAttributes.Count = 0) Then
                str = ""
            Else
                str = CustomAttributes(0).Company
            End If

            Return (str)
        End Get
    End Property

    Private _Host As IPluginHost = Nothing

    ''' <summary>
    ''' Setting the host also gives the control references to the host and to this plugin instance.
    ''' The control already exists because it is created when the field is initialized, so the cast
    ''' target is never missing here.
    ''' </summary>
    Public Property Host() As IPluginHost Implements IPlugin.Host
        Get
            Return (_Host)
        End Get
        Set(ByVal Value As IPluginHost)
            Dim Ctrl As PluginCtlEModelView

            _Host = Value

            Ctrl = _MainInterface

            Ctrl.PluginHost = Host
            Ctrl.Plugin = Me
        End Set
    End Property

    Public ReadOnly Property Name() As String Implements IPlugin.Name
        Get
            Return (Assembly.GetExecutingAssembly().GetName().Name)
        End Get
    End Property

    Private _MainInterface As UserControl = New PluginCtlEModelView
    Public ReadOnly Property MainInterface() As System.Windows.Forms.UserControl Implements IPlugin.MainInterface
        Get
            Return (_MainInterface)
        End Get
    End Property

    Public ReadOnly Property Version() As String Implements IPlugin.Version
        Get
            Return (Assembly.GetExecutingAssembly().GetName().Version.ToString)
        End Get
    End Property

    ''' <summary>
    ''' The flag is stored in clsGlobal rather than in this instance, so code that reads it through
    ''' clsGlobal sees the value from the latest call.
    ''' </summary>
    Public Sub Initialize(LayoutSave As Boolean) Implements IPlugin.Initialize
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    Public Sub IDispose() Implements IPlugin.IDispose
        Dispose()
    End Sub

    Private _Filename As String = Nothing
    ''' <summary>
    ''' Assigning a path has a visible effect in the control. It opens the file if the file exists,
    ''' and otherwise closes the active document.
    ''' </summary>
    Public Property Filename() As String Implements IPlugin.Filename
        Get
            Return (_Filename)
        End Get
        Set(Value As String)
            _Filename = Value

            Dim Ctrl As PluginCtlEModelView = _MainInterface

            Ctrl.Filename = _Filename
        End Set
    End Property

    Private _Parameter As String = Nothing
    ''' <summary>
    ''' The control checks this value for '/open' when deciding whether an oversized file may be
    ''' shown. It must therefore be assigned before Filename to affect that open.
    ''' </summary>
    Public Property Parameter() As String Implements IPlugin.Parameter
        Get
            Return (_Parameter)
        End Get
        Set(Value As String)
            _Parameter = Value

            Dim Ctrl As PluginCtlEModelView = _MainInterface

            Ctrl.Parameter = _Parameter
        End Set
    End Property

    Public ReadOnly Property Icon() As System.Drawing.Icon Implements IPlugin.Icon
        Get
            Return (My.Resources.icPlugin)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same lookup as Description, with AssemblyTitleAttribute and an empty string when it
    ''' is missing.
    ''' </summary>
    Public ReadOnly Property Title() As String Implements IPlugin.Title
        Get
            Dim str As String = ""

            Dim CustomAttributes() As AssemblyTitleAttribute
            CustomAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyTitleAttribute), False)

            If (CustomAttributes.Count = 0) Then
                str = ""
            Else
                str = CustomAttributes(0).Title
            End If

            Return (str)
        End Get
    End Property

    Private _Id As String = Nothing
    Public Property Id() As String Implements IPlugin.Id
        Get
            Return (_Id)
        End Get
        Set(Value As String)
            _Id = Value

            Dim Ctrl As PluginCtlEModelView = _MainInterface

            Ctrl.Id = _Id
        End Set
    End Property

    ''' <summary>
    ''' A semicolon-separated list of wildcard patterns. Entries such as '*.asm.*' and '*.prt.*'
    ''' also match names that carry a further suffix after the known extension.
    ''' </summary>
    Public ReadOnly Property Extentions() As String Implements IPlugin.Extentions
        Get
            Return ("*.eprt;*.easm;*.edrw;*.eprtx;*.easmx;*.edrwx;*.sldprt;*.sldasm;*.slddrw;*.prtdot;*.asmdot;*.drwdot;*.stl;*.ipt;*.iam;*.catpart;*.cadproduct;*.3dxml;*.iges;*.igs;*.x_b;*.x_t;*.xmt;*.xmt_txt;*.par;*.psm;*.asm;*.asm.*;*.neu;*.neu.*;*.prt;*.prt.*;*.xas;*.xpr;*.sat;*.sab;*.jt;*.step;*.stp;*.cal;*.ct1;*.dxf;*.dwg")
        End Get
    End Property

#Region "Allgemeine Einstellungen"
    Private _Settings As Object = Nothing
    ''' <summary>
    ''' The object is created lazily on first access. A settings store is opened on the all-user
    ''' settings file, defaults are applied, and the result is wrapped in clsAllUserSettings and
    ''' cached. LocalizedGlobal.RmE is reassigned on every call, not only the first.
    ''' </summary>
    Public ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements IPlugin.AllUserSettings
        Get
            If (_Settings Is Nothing) Then
                Dim st As MelneNorSettings.MelneNorSettings = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFile)

                SettingsDefault(st)

                _Settings = New clsAllUserSettings(st)
            End If

            LocalizedGlobal.RmE = RmI

            Return (_Settings)
        End Get
    End Property
#End Region

    Public ReadOnly Property Caption() As String Implements IPlugin.Caption
        Get
            ' The second argument is the assembly name with 'PluginCtl' removed. For example,
            ' PluginCtlEModelView becomes EModelView.
            Return (RmI.GetString("Caption", Assembly.GetExecutingAssembly().GetName().Name.Replace("PluginCtl", "")))
        End Get
    End Property

    ''' <summary>
    ''' The Using block disposes the dialog after it closes. Any exception is shown in a critical
    ''' message box instead of propagating to the host.
    ''' </summary>
    Public Sub AllUserSettingsShowDialog(owner As Windows.Forms.IWin32Window) Implements IPlugin.AllUserSettingsShowDialog
        Try
            Using fSettings As New dlgSettings

                fSettings.ShowDialog(owner)
            End Using

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So feststellen, dass eine überflüssige Anrufe

    ''' <summary>
    ''' Only the first call with disposing True disposes the control. The flag is set after either
    ''' branch, so repeated calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If (_MainInterface IsNot Nothing) Then _MainInterface.Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in der Methode Dispose(disposing As Boolean) Bereinigungscode hinzu.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
