' Adapts this report module to the host's plugin contract. The host first calls Main, which stores
' the launch arguments. MainInterface then builds a single frmMain and hands it the host, this
' plugin and the first argument. Title, Description, Company, Name and Version come from the
' executing assembly. Parameters lists four toolbar entries, AllUserSettings builds the settings
' wrapper once, and Dispose releases the cached form. PluginEventArgs carries a feedback string
' together with the plugin that raised it.
Imports SettingsIface
Imports GalbeVex
Imports MelneNorSettings
Imports MelneNorResources
Imports PluginIface.PluginDllIface
Imports system.io

Public Class Plugin
    Implements IPlugin
    Implements IDisposable
    ''' <summary>
    ''' Copied into the main form only when that form is first created, so a Host assigned
    ''' afterwards does not reach an existing form.
    ''' </summary>
    Private _Host As IPluginHost = Nothing
    Private _Filename As String = Nothing
    Private _Id As String = Nothing
    Private _Settings As Object = Nothing
    ''' <summary>
    ''' Set only by Main; MainInterface reads it on every access, so Main has to run before the
    ''' first MainInterface read.
    ''' </summary>
    Private _Args() As Object
    Private _Parent As PluginIface.IFrmData
    Private _CalledBy As String

    ReadOnly Property Description() As String Implements IPlugin.Description
        Get
            ' Title and Company use the same lookup: the first matching assembly attribute, or an
            ' empty string when the assembly declares none.
            Dim info() As System.Reflection.AssemblyDescriptionAttribute
            info = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            If info.Length = 0 Then
                Return ""
            Else
                Return info(0).Description
            End If
        End Get
    End Property

    ReadOnly Property Company() As String Implements IPlugin.Company
        Get
            Dim info() As System.Reflection.AssemblyCompanyAttribute
            info = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
            If info.Length = 0 Then
                Return ""
            Else
                Return info(0).Company
            End If
        End Get
    End Property

    Sub AllUserSettingsShowDialog(owner As IWin32Window) Implements IPlugin.AllUserSettingsShowDialog
        Try
            ' A new dialog is created on each call and disposed by Using; any exception is shown
            ' in a critical message box and not passed on to the host.
            Using dlg As New dlgSettings
                dlg.ShowDialog(owner)
            End Using

        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
        End Try
    End Sub

    Property Host() As PluginIface.PluginDllIface.IPluginHost Implements PluginIface.PluginDllIface.IPlugin.Host
        Get
            Return _Host
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPluginHost)
            _Host = value
        End Set
    End Property

    Public ReadOnly Property Name() As String Implements PluginIface.PluginDllIface.IPlugin.Name
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End Get
    End Property

    ''' <summary>
    ''' Holds the one form instance that MainInterface builds and Dispose releases.
    ''' </summary>
    Private _MainInterface As System.Windows.Forms.Form

    Public ReadOnly Property MainInterface() As System.Windows.Forms.Form Implements PluginIface.PluginDllIface.IPlugin.MainInterface
        Get
            Dim strArg As String = "main"
            ' Only the first argument is used, through CStr. For example, Main({"lock"}) makes the
            ' argument "lock", while an empty array keeps "main".
            If _Args.Count > 0 Then
                strArg = CStr(_Args(0))
            End If
            ' Only the first read creates the form, so later changes to the arguments or Host do
            ' not reach it; the form keeps the Arg it was given then.
            If IsNothing(_MainInterface) Then
                _MainInterface = New frmMain
                With CType(_MainInterface, frmMain)
                    .PluginHost = Me.Host
                    .Plugin = Me
                    .Arg = strArg
                End With
            End If
            Return _MainInterface
        End Get
    End Property

    Public ReadOnly Property Version() As String Implements PluginIface.PluginDllIface.IPlugin.Version
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

    ReadOnly Property Parameters() As System.Collections.Generic.Dictionary(Of String, System.Collections.Hashtable) Implements PluginIface.PluginDllIface.IPlugin.Parameters
        Get
            ' A new dictionary, with new bitmaps, is built on every read. Each key is the assembly
            ' name joined to the entry's "par" value by "_", so the four "par" values must stay
            ' distinct, because Dictionary.Add throws on a duplicate key.
            Dim dct As New Dictionary(Of String, Hashtable)
            Dim hsb As Hashtable
            hsb = New Hashtable
            hsb.Add("par", "main")
            hsb.Add("ext", "")
            hsb.Add("img", My.Resources.icPlugin.ToBitmap)
            ' Every entry starts with "check" set to "0" and "ext" left empty; only "par" and
            ' "img" differ between the four entries.
            hsb.Add("check", "0")
            dct.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, hsb("par")), hsb)

            hsb = New Hashtable
            hsb.Add("par", "lock")
            hsb.Add("ext", "")
            hsb.Add("img", My.Resources.icPluginLock.ToBitmap)
            hsb.Add("check", "0")
            dct.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, hsb("par")), hsb)

            hsb = New Hashtable
            hsb.Add("par", "unlock")
            hsb.Add("ext", "")
            hsb.Add("img", My.Resources.icPluginUnlock.ToBitmap)
            hsb.Add("check", "0")
            dct.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, hsb("par")), hsb)

            hsb = New Hashtable
            hsb.Add("par", "replace")
            hsb.Add("ext", "")
            hsb.Add("img", My.Resources.icPluginReplace.ToBitmap)
            hsb.Add("check", "0")
            dct.Add(String.Format("{0}_{1}", EvteVik.EvteVik.AsmName, hsb("par")), hsb)

            Return dct
        End Get
    End Property

    Sub Initialize(LayoutSave As Boolean) Implements PluginIface.PluginDllIface.IPlugin.Initialize
        ' Only records the flag in clsGlobal; nothing else happens during initialization.
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    Sub IDispose() Implements PluginIface.PluginDllIface.IPlugin.IDispose
        ' Lets the host trigger the same cleanup as IDisposable.Dispose.
        Dispose()
    End Sub

    ReadOnly Property Icon() As Icon Implements PluginIface.PluginDllIface.IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property

    ReadOnly Property Title() As String Implements PluginIface.PluginDllIface.IPlugin.Title
        Get
            Dim info() As System.Reflection.AssemblyTitleAttribute
            info = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
            If info.Length = 0 Then
                Return ""
            Else
                Return info(0).Title
            End If
        End Get
    End Property

    Function Main(args() As Object) As Integer Implements PluginIface.PluginDllIface.IPlugin.Main
        ' Keeps the caller's array reference instead of a copy and always reports 1, whatever the
        ' arguments are.
        _Args = args
        Return 1

    End Function

    ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements PluginIface.PluginDllIface.IPlugin.AllUserSettings
        Get
            ' Created on first read only: the settings file named by EvteVik is opened,
            ' clsGlobal.SettingsDefault fills it with defaults, and the result is wrapped in
            ' clsAllUserSettings.
            If _Settings Is Nothing Then
                Dim settings As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
                clsGlobal.SettingsDefault(settings)
                _Settings = New clsAllUserSettings(settings)
            End If
            ' Runs on every read, not only the first one, so RmE is set to RmI each time the
            ' settings are requested.
            LocalizedGlobal.RmE = clsGlobal.RmI
            Return CType(_Settings, SettingsIface.ISettings)
        End Get
    End Property

    ReadOnly Property Caption() As String Implements PluginIface.PluginDllIface.IPlugin.Caption
        Get
            ' The second argument is the assembly name with "PluginDll" removed, so an assembly
            ' named "PluginDllAbc" passes "Abc".
            Return clsGlobal.RmI.GetString("Caption", System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.Replace("PluginDll", ""))
        End Get
    End Property

    Property Parent() As PluginIface.IFrmData Implements PluginIface.PluginDllIface.IPlugin.Parent
        Get
            Return _Parent
        End Get
        Set(ByVal value As PluginIface.IFrmData)
            _Parent = value
        End Set
    End Property

    Property CalledBy() As String Implements PluginIface.PluginDllIface.IPlugin.CalledBy
        Get
            Return _CalledBy
        End Get
        Set(ByVal value As String)
            _CalledBy = value
        End Set
    End Property
#Region "IDisposable Support"
    ''' <summary>
    ''' Makes repeated Dispose calls do nothing after the first one.
    ''' </summary>
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Anrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the cached main form is released, and only when disposing is True.
                If _MainInterface IsNot Nothing Then
                    _MainInterface.Dispose()
                End If

            End If

        End If
        ' Set even when disposing is False, so any later call skips the form cleanup.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) ein.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer, because cleanup has already
        ' happened.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

Public Class PluginEventArgs
    Inherits EventArgs
    Implements IPluginEventArgs
    ''' <summary>
    ''' The constructor accepts only the concrete Plugin type, while the property below exposes it
    ''' as IPlugin.
    ''' </summary>
    Public Sub New(strFeedback As String, objPlugin As Plugin)
        _Feedback = strFeedback
        _Plugin = objPlugin
    End Sub

    Property Feedback() As String Implements IPluginEventArgs.Feedback
        Get
            Return _Feedback
        End Get
        Set(value As String)
            _Feedback = value
        End Set
    End Property

    Property Plugin() As IPlugin Implements IPluginEventArgs.Plugin
        Get
            Return _Plugin
        End Get
        Set(value As IPlugin)
            ' TryCast turns any IPlugin that is not this Plugin class into Nothing, so reading the
            ' property back can return Nothing.
            _Plugin = TryCast(value, Plugin)
        End Set
    End Property

    Private _Feedback As String = String.Empty
    Private _Plugin As Plugin
End Class
