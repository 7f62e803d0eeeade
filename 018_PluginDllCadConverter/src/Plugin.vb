' Exposes this converter to a host through the IPlugin contract. Assembly attributes supply the
' description, company, title, name and version, while Parameters describes five target CAD
' packages, each with a file filter, an icon and a check value. Main must store the arguments
' before MainInterface is first read, because the form's Args are joined from them. The form is
' then built once from the stored arguments and the current Host and kept, so a later Host
' assignment does not reach it. AllUserSettings likewise builds its settings object once, and
' disposing the plugin disposes the kept form.
Option Explicit On
Option Infer Off

Public Class Plugin
    Implements PluginIface.PluginDllIface.IPlugin
    Implements IDisposable

#Region "Property"
#Region "Description"
    Public ReadOnly Property Description As String Implements PluginIface.PluginDllIface.IPlugin.Description
        Get
            Dim Attributes() As System.Reflection.AssemblyDescriptionAttribute
            Attributes = Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            ' GetCustomAttributes with inherit False looks only at this assembly. When no
            ' description attribute is applied the count is zero and an empty string is returned,
            ' so callers never receive Nothing.
            If Not Attributes.Count = 0 Then
                Return Attributes(0).Description
            Else
                Return ""
            End If
        End Get
    End Property
#End Region
#Region "Company"
    Public ReadOnly Property Company As String Implements PluginIface.PluginDllIface.IPlugin.Company
        Get
            Dim Attributes() As System.Reflection.AssemblyCompanyAttribute
            Attributes = Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
            ' Same lookup as Description, applied to the company attribute.
            If Not Attributes.Count = 0 Then
                Return Attributes(0).Company
            Else
                Return ""
            End If
        End Get
    End Property
#End Region
#Region "Host"
    ''' <summary>
    ''' Host is stored exactly as assigned; MainInterface copies it into the form only at the moment
    ''' the form is first created.
    ''' </summary>
    Private _Host As PluginIface.PluginDllIface.IPluginHost = Nothing
    Private _Filename As String = Nothing
    Private _Id As String = Nothing
    Public Property Host() As PluginIface.PluginDllIface.IPluginHost Implements PluginIface.PluginDllIface.IPlugin.Host
        Get
            Return _Host
        End Get
        Set(ByVal Value As PluginIface.PluginDllIface.IPluginHost)
            _Host = Value
        End Set
    End Property

#End Region
#Region "Name"
    Public ReadOnly Property Name As String Implements PluginIface.PluginDllIface.IPlugin.Name
        Get
            ' This simple assembly name is also the source of the key that Caption derives.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End Get
    End Property

#End Region
#Region "MainInterface"
    Private _MainInterface As Form

    Public ReadOnly Property MainInterface() As Form Implements PluginIface.PluginDllIface.IPlugin.MainInterface
        Get
            ' The form is created on the first read and the same instance is returned afterwards.
            ' Any later Main call or Host change is not pushed into it.
            If IsNothing(_MainInterface) Then
                _MainInterface = New frmMain()
                Dim frm As frmMain = CType(_MainInterface, frmMain)
                frm.PluginHost = Host
                frm.Plugin = Me
                ' The stored arguments are joined with "/"; for example, Main called with
                ' {"a.dxf", "Inventor"} gives the form "a.dxf/Inventor".
                frm.Args = Join(_Args.ToArray(), "/")
            End If
            Return _MainInterface
        End Get
    End Property

#End Region
#Region "Version"
    Public ReadOnly Property Version As String Implements PluginIface.PluginDllIface.IPlugin.Version
        Get
            Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

#End Region
#Region "Parameters"
    Public ReadOnly Property Parameters As Dictionary(Of String, Hashtable) Implements PluginIface.PluginDllIface.IPlugin.Parameters
        Get
            ' A new dictionary, with new bitmaps, is built on every read. Each key is AsmName, an
            ' underscore and the "par" value, so two entries with the same "par" would make Add
            ' throw.
            Dim InfoDictionary As New Dictionary(Of String, Hashtable)
            Dim InfoHashTable As Hashtable

            InfoHashTable = New Hashtable
            With InfoHashTable
                .Add("par", "Inventor")
                ' Only the Inventor filter adds *.ipt; the other entries share the same list apart
                ' from ThinkDesign.
                .Add("ext", "*.dxf;*.igs;*.sat;*.step;*.stl;*.stp;*.xmt;*.sldprt;*.ipt")
                .Add("img", My.Resources.icPluginIv.ToBitmap)
                .Add("check", "7")
            End With
            InfoDictionary.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, InfoHashTable("par")), InfoHashTable)
            InfoHashTable = New Hashtable
            With InfoHashTable
                .Add("par", "SolidCADCAM")
                .Add("ext", "*.dxf;*.igs;*.sat;*.step;*.stl;*.stp;*.xmt;*.sldprt")
                .Add("img", My.Resources.icPluginSd.ToBitmap)
                .Add("check", "7")
            End With
            InfoDictionary.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, InfoHashTable("par")), InfoHashTable)
            InfoHashTable = New Hashtable
            With InfoHashTable
                .Add("par", "Solidworks")
                .Add("ext", "*.dxf;*.igs;*.sat;*.step;*.stl;*.stp;*.xmt;*.sldprt")
                .Add("img", My.Resources.icPluginSw.ToBitmap)
                .Add("check", "7")
            End With
            InfoDictionary.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, InfoHashTable("par")), InfoHashTable)
            InfoHashTable = New Hashtable
            With InfoHashTable
                .Add("par", "ThinkDesign")
                ' ThinkDesign has its own filter, including *.e3, *.dwg, *.iges and *.vda, and it
                ' omits *.sat, *.xmt and *.sldprt.
                .Add("ext", "*.e3;*.dxf;*.dwg;*.igs;*.iges;*.stp;*.step;*.vda;*.stl")
                .Add("img", My.Resources.icPluginTd.ToBitmap)
                .Add("check", "7")
            End With
            InfoDictionary.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, InfoHashTable("par")), InfoHashTable)
            InfoHashTable = New Hashtable
            With InfoHashTable
                .Add("par", "DCAM")
                .Add("ext", "*.dxf;*.igs;*.sat;*.step;*.stl;*.stp;*.xmt;*.sldprt")
                .Add("img", My.Resources.icPluginDcam.ToBitmap)
                .Add("check", "7")
            End With
            InfoDictionary.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, InfoHashTable("par")), InfoHashTable)

            Return InfoDictionary
        End Get
    End Property

    ''' <summary>
    ''' Only records the flag in shared clsGlobal state; nothing else is prepared here.
    ''' </summary>
    Public Sub Initialize(ByVal LayoutSave As Boolean) Implements PluginIface.PluginDllIface.IPlugin.Initialize
        clsGlobal.LayoutSave = LayoutSave
    End Sub
    ''' <summary>
    ''' Lets the host release the plugin through the interface by routing to the standard Dispose.
    ''' </summary>
    Public Sub IDispose() Implements PluginIface.PluginDllIface.IPlugin.IDispose
        Me.Dispose()
    End Sub
#End Region
#Region "Icon"
    Public ReadOnly Property Icon As Icon Implements PluginIface.PluginDllIface.IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property
#End Region
#Region "Title"
    Public ReadOnly Property Title As String Implements PluginIface.PluginDllIface.IPlugin.Title
        Get
            Dim Attributes() As System.Reflection.AssemblyTitleAttribute
            Attributes = Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
            If Not Attributes.Count = 0 Then
                Return Attributes(0).Title
            Else
                Return ""
            End If
        End Get
    End Property
#End Region
#End Region
#Region "Methods"
    Private _Args() As Object
    ''' <summary>
    ''' Only stores the arguments and reports 1. A form already created by MainInterface keeps the
    ''' arguments it was built with.
    ''' </summary>
    Public Function Main(ByVal args() As Object) As Integer Implements PluginIface.PluginDllIface.IPlugin.Main
        _Args = args
        Return 1
    End Function
#Region "Settings"
    Private _Settings As Object = Nothing
    Public ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements PluginIface.PluginDllIface.IPlugin.AllUserSettings
        Get
            ' The settings object is built once from the all-user settings file after its defaults
            ' are applied, then reused.
            If _Settings Is Nothing Then
                Dim iDef As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
                clsAllUserSettings.SettingsDefault(iDef)
                _Settings = New clsAllUserSettings(iDef)
            End If
            ' The resource manager is assigned to the localized global on every read, not only on
            ' the first.
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.ResourceManager
            Return CType(_Settings, SettingsIface.ISettings)
        End Get
    End Property
#End Region
#Region "Caption"
    Public ReadOnly Property Caption() As String Implements PluginIface.PluginDllIface.IPlugin.Caption
        Get
            ' Looks up the "Caption" resource and passes the assembly name without "PluginDll";
            ' for example, an assembly named PluginDllCadConverter passes "CadConverter".
            Return clsGlobal.ResourceManager.GetString("Caption", System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.Replace("PluginDll", ""))
        End Get
    End Property
#End Region
#Region "Parent"
    Private _Parent As PluginIface.IFrmData
    Public Property Parent() As PluginIface.IFrmData Implements PluginIface.PluginDllIface.IPlugin.Parent
        Get
            Return _Parent
        End Get
        Set(ByVal value As PluginIface.IFrmData)
            _Parent = value
        End Set
    End Property
#End Region
#Region "CalledBy"
    Private _CalledBy As String
    Public Property CalledBy() As String Implements PluginIface.PluginDllIface.IPlugin.CalledBy
        Get
            Return _CalledBy
        End Get
        Set(ByVal value As String)
            _CalledBy = value
        End Set
    End Property
#End Region
#End Region
#Region "Functions"

    Public Sub AllUserSettingsShowDialog(owner As IWin32Window) Implements PluginIface.PluginDllIface.IPlugin.AllUserSettingsShowDialog
        Try
            ' Using disposes the dialog once it closes. Any exception is shown to the user as a
            ' critical message box and is not rethrown.
            Using SettingsFrom As New dlgSettings
                SettingsFrom.ShowDialog(owner)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated calls do nothing. Only the cached form is released, and only
        ' when called from Dispose rather than a finalizer.
        If Not Me.disposedValue Then
            If disposing Then
                If _MainInterface IsNot Nothing Then
                    _MainInterface.Dispose()
                End If
            End If
        End If
        ' The flag is set even when disposing is False, so a later explicit Dispose would no
        ' longer release the form.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
