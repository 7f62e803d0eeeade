Imports PluginIface.PluginDllIface
Imports EvteVik.EvteVik
Imports System.Reflection

''' <summary>
''' This class is used as the PluginCode class
''' </summary>
''' <remarks></remarks>
Public Class Plugin : Implements IPlugin, IDisposable

    ''' <summary>
    ''' store the host interface
    ''' </summary>
    ''' <remarks></remarks>
    Private _Host As IPluginHost = Nothing

    ''' <summary>
    ''' used to return the mainform UserControl to
    ''' the calling program
    ''' </summary>
    ''' <remarks></remarks>
    Private _MainInterface As System.Windows.Forms.Form

    ''' <summary>
    ''' interface start parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private _Args As Object()

    ''' <summary>
    ''' Set through Parent. frmStatus reads objUltraGrid, DbPf, dbDc and objCamData from it.
    ''' </summary>
    Private _Parent As PluginIface.IFrmData


    'Add a filename so when we are using eventargs,
    'we can easily pick out eventargs from a specific class
    Private _Filename As String = Nothing
    Private _Id As String = Nothing
    ''' <summary>
    ''' Holds the clsAllUserSettings instance created by AllUserSettings, and stays Nothing until
    ''' that property is first read.
    ''' </summary>
    Private _Settings As Object = Nothing

    Private _CalledBy As String


    ''' <summary>
    ''' before Main method used, for force initialisation
    ''' </summary>
    ''' <param name="LayoutSave"></param>
    ''' <remarks></remarks>
    Public Sub Initialize(LayoutSave As Boolean) Implements PluginIface.PluginDllIface.IPlugin.Initialize
        ' The flag is kept in clsGlobal.LayoutSave, which is the value frmStatus passes to
        ' MyForm.LayoutSaveSize when it closes.
        clsGlobal.LayoutSave = LayoutSave
    End Sub

    ''' <summary>
    ''' dispose used class from plugin
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub IDispose() Implements PluginIface.PluginDllIface.IPlugin.IDispose
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Plugin icon
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Icon() As System.Drawing.Icon Implements PluginIface.PluginDllIface.IPlugin.Icon
        Get
            Return My.Resources.icPlugin
        End Get
    End Property

    ''' <summary>
    ''' function used for call from host interface
    ''' </summary>
    ''' <param name="args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Main(ByVal args() As Object) As Integer Implements PluginIface.PluginDllIface.IPlugin.Main
        ' Main only stores the arguments and always returns 1. MainInterface reads _Args, so Main
        ' must run before the form is first requested.
        _Args = args
        Return 1
    End Function

    ''' <summary>
    ''' object for Settings access
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property AllUserSettings() As SettingsIface.ISettings Implements PluginIface.PluginDllIface.IPlugin.AllUserSettings
        Get
            ' The settings object is built once and cached, so later reads return the same
            ' instance.
            If _Settings Is Nothing Then
                Dim StA As New MelneNorSettings.MelneNorSettings(AllUserSettingsFile)
                clsAllUserSettings.SettingsDefault(StA)
                _Settings = New clsAllUserSettings(StA)
            End If
            ' RmE is set on every read, cached ones included, so it always follows the current
            ' clsGlobal.RmI.
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.RmI
            Return CType(_Settings, SettingsIface.ISettings)
        End Get
    End Property


#Region "Properties"

    ''' <summary>
    ''' plugin description
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Description() As String Implements PluginIface.PluginDllIface.IPlugin.Description
        Get
            Dim ThisAttr() As Object
            ThisAttr = [Assembly].GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            ' An assembly without this attribute yields an empty string instead of an error.
            ' Company and Title behave the same way.
            If ThisAttr.Count = 0 Then
                Return ""
            End If
            Dim aAttr As System.Reflection.AssemblyDescriptionAttribute = CType(ThisAttr(0), System.Reflection.AssemblyDescriptionAttribute)
            Return aAttr.Description
        End Get
    End Property

    ''' <summary>
    ''' used for plugin name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Caption() As String Implements PluginIface.PluginDllIface.IPlugin.Caption
        Get
            ' The default text is the assembly name with "PluginDll" removed. For example,
            ' "PluginDllErpD4" gives "ErpD4".
            Return RmI.GetString("Caption",
                System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.Replace("PluginDll", ""))
        End Get
    End Property

    ''' <summary>
    ''' used for Plugin company
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Company() As String Implements PluginIface.PluginDllIface.IPlugin.Company
        Get
            Dim ThisAttr() As Object
            ThisAttr = [Assembly].GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
            If ThisAttr.Count = 0 Then
                Return ""
            End If
            Dim aAttr As System.Reflection.AssemblyCompanyAttribute = CType(ThisAttr(0), System.Reflection.AssemblyCompanyAttribute)
            Return aAttr.Company
        End Get
    End Property

    ''' <summary>
    ''' used for access to Host interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Host() As PluginIface.PluginDllIface.IPluginHost Implements PluginIface.PluginDllIface.IPlugin.Host
        Get
            Return _Host
        End Get
        Set(ByVal Value As PluginIface.PluginDllIface.IPluginHost)
            _Host = Value
        End Set
    End Property

    ''' <summary>
    '''  used for identify plugin
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Name() As String Implements PluginIface.PluginDllIface.IPlugin.Name
        Get
            ' Unlike Caption, the identifier keeps the full assembly name and is not passed
            ' through RmI.
            Return [Assembly].GetExecutingAssembly().GetName().Name
        End Get
    End Property

    ''' <summary>
    ''' used as Plugin user interface for interface start
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property MainInterface() As System.Windows.Forms.Form Implements PluginIface.PluginDllIface.IPlugin.MainInterface
        Get
            ' The form is created on first access only and kept for the life of this object, so
            ' later reads return the same form whatever _Args then holds. The keywords are checked
            ' in the order import, log, status, and anything else opens frmMain. They match the
            ' "par" values listed in Parameters.
            If IsNothing(_MainInterface) Then
                If _Args.Contains("import") Then
                    _MainInterface = New frmImport
                    With CType(_MainInterface, frmImport)
                        .PluginHost = Host
                        .Plugin = Me
                    End With
                ElseIf _Args.Contains("log") Then
                    _MainInterface = New frmLog
                    With CType(_MainInterface, frmLog)
                        .PluginHost = Host
                        .Plugin = Me
                    End With
                ElseIf _Args.Contains("status") Then
                    _MainInterface = New frmStatus
                    With CType(_MainInterface, frmStatus)
                        .PluginHost = Host
                        .Plugin = Me
                    End With
                Else
                    _MainInterface = New frmMain
                    With CType(_MainInterface, frmMain)
                        .PluginHost = Host
                        .Plugin = Me
                    End With
                End If
            End If
            Return _MainInterface
        End Get
    End Property

    ''' <summary>
    ''' Title
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Title() As String Implements PluginIface.PluginDllIface.IPlugin.Title
        Get
            Dim ThisAttr() As Object
            ThisAttr = [Assembly].GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
            If ThisAttr.Count = 0 Then
                Return ""
            End If
            Dim aAttr As System.Reflection.AssemblyTitleAttribute = CType(ThisAttr(0), System.Reflection.AssemblyTitleAttribute)
            Return aAttr.Title
        End Get
    End Property

    ''' <summary>
    ''' plugin version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Version() As String Implements PluginIface.PluginDllIface.IPlugin.Version
        Get
            Return [Assembly].GetExecutingAssembly().GetName.Version.ToString
        End Get
    End Property

    ''' <summary>
    ''' Call Parameters
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Parameters() As Dictionary(Of String, Hashtable) Implements PluginIface.PluginDllIface.IPlugin.Parameters
        Get
            ' There is one entry per entry point, keyed by AsmName and "par" joined with an
            ' underscore. For example, AsmName "X" with par "status" gives "X_status".
            ' Dictionary.Add throws on a repeated key, so every "par" value must be distinct.
            Dim prmCol As New Dictionary(Of String, Hashtable)
            Dim prm As Hashtable
            prm = New Hashtable
            prm.Add("par", "main")
            prm.Add("ext", "")
            ' ToBitmap creates a new Bitmap each time this property is read.
            prm.Add("img", My.Resources.icPlugin.ToBitmap)
            prm.Add("check", "1")
            prmCol.Add(String.Format("{0}_{1}", AsmName, prm("par")), prm)
            prm = New Hashtable
            prm.Add("par", "import")
            prm.Add("ext", "")
            prm.Add("img", My.Resources.icPluginImport.ToBitmap)
            prm.Add("check", "1")
            prmCol.Add(String.Format("{0}_{1}", AsmName, prm("par")), prm)
            prm = New Hashtable
            prm.Add("par", "log")
            prm.Add("ext", "")
            prm.Add("img", My.Resources.icPluginLog.ToBitmap)
            prm.Add("check", "1")
            prmCol.Add(String.Format("{0}_{1}", AsmName, prm("par")), prm)
            prm = New Hashtable
            prm.Add("par", "status")
            prm.Add("ext", "")
            prm.Add("img", My.Resources.icPluginStatus.ToBitmap)
            prm.Add("check", "1")
            prmCol.Add(String.Format("{0}_{1}", AsmName, prm("par")), prm)
            Return prmCol
        End Get
    End Property

    ''' <summary>
    ''' Parent DataForm property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Parent() As PluginIface.IFrmData Implements IPlugin.Parent
        Get
            Return _Parent
        End Get
        Set(ByVal value As PluginIface.IFrmData)
            _Parent = value
        End Set
    End Property

    ''' <summary>
    ''' Name of calling Assembly
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property CalledBy() As String Implements IPlugin.CalledBy
        Get
            Return _CalledBy
        End Get
        Set(ByVal value As String)
            _CalledBy = value
        End Set
    End Property

#End Region


    ''' <summary>
    '''  USed for call of this plugin setting dialog
    ''' </summary>
    ''' <param name="owner"></param>
    ''' <remarks></remarks>
    Sub AllUserSettingsShowDialog(owner As IWin32Window) Implements PluginIface.PluginDllIface.IPlugin.AllUserSettingsShowDialog
        Try
            ' A new settings dialog is created on every call and shown modally over owner. Errors
            ' show only the message text.
            Using frmSettingsDialog As New dlgSettings
                frmSettingsDialog.ShowDialog(owner)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private disposedValue As Boolean

#Region "IDisposable Support"
    ''' <summary>
    ''' dispose objects
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes repeated calls do nothing. The plugin disposes only the form it
        ' created through MainInterface.
        If Not Me.disposedValue Then
            If disposing Then
                'dispose managed objects
                If Not _MainInterface Is Nothing Then _MainInterface.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Disposes of any resources being used by this object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose

        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub
#End Region

End Class


''' <summary>
''' Custom EventArgs that supports sending of Feedback strings back to the 
''' Host class (BV40)
''' </summary>
''' <remarks></remarks>
Public Class PluginEventArgs : Inherits EventArgs
    Implements PluginIface.PluginDllIface.IPluginEventArgs

    ''' <summary>
    ''' stream string for called filename
    ''' </summary>
    ''' <remarks></remarks>
    Private _Feedback As String = String.Empty

    ''' <summary>
    ''' object for plugin
    ''' </summary>
    ''' <remarks></remarks>
    Private _Plugin As Plugin

    ''' <summary>
    ''' Create a PluginEventArgs class
    ''' </summary>
    ''' <param name="strFeedback"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strFeedback As String, ByVal objPlugin As Plugin)
        _Feedback = strFeedback
        _Plugin = objPlugin
    End Sub
    ''' <summary>
    ''' Property stream string
    ''' </summary>
    ''' <value></value>
    ''' <returns>returns or set stream string</returns>
    ''' <remarks></remarks>
    Public Property Feedback() As String Implements PluginIface.PluginDllIface.IPluginEventArgs.Feedback
        Get
            Return _Feedback
        End Get
        Set(value As String)
            _Feedback = value
        End Set
    End Property

    ''' <summary>
    ''' plugin code object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin Implements PluginIface.PluginDllIface.IPluginEventArgs.Plugin
        Get
            Return _Plugin
        End Get
        Set(value As PluginIface.PluginDllIface.IPlugin)
            ' TryCast gives Nothing for an IPlugin that is not this Plugin class, and the getter
            ' then returns Nothing.
            _Plugin = TryCast(value, Plugin)
        End Set
    End Property
End Class
