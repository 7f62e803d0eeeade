' Defines the contract for DLL plugins. They have the same shape as control plugins, but they show
' a Form instead of a UserControl and are run through Main, which takes an object array and
' returns an Integer. Their own IPluginEventArgs and IPluginHost are declared in this namespace. A
' control host and a DLL host are therefore separate types, even though the members match.
Imports SettingsIface

Namespace PluginDllIface
    Public Interface IPluginEventArgs
        Property Feedback() As String
        Property Plugin() As IPlugin
    End Interface
    Public Interface IPluginHost
        Sub Feedback(ByVal sender As Object, ByVal e As IPluginEventArgs)
    End Interface
    Public Interface IPlugin
#Region "Header/Property(Plugin infos; read form Plugin as an Attribut"
        Property Host() As IPluginHost
        ReadOnly Property Name() As String
        ReadOnly Property Title() As String
        ReadOnly Property Company() As String
        ReadOnly Property Description() As String
        ReadOnly Property Version() As String
        ReadOnly Property Icon() As System.Drawing.Icon
#End Region
#Region "Header/Property(Infos, Descriptions)"
        ReadOnly Property Caption() As String
#End Region
#Region "Header/Property(MainInterface)"
        ReadOnly Property MainInterface() As Windows.Forms.Form
#End Region
#Region "Header/Method(Main)"
        Function Main(ByVal args() As Object) As Integer
#End Region
#Region "Header/Property(User Config Data; in Main User Interface or in AdditionalUserSettings"
        ReadOnly Property AllUserSettings() As ISettings
#End Region
#Region "Header/Method(AdditionalUserSettings)"
        Sub AllUserSettingsShowDialog(ByVal owner As System.Windows.Forms.IWin32Window)
#End Region
#Region "Header/Method(Initialize and IDispose)"
        Sub Initialize(ByVal LayoutSave As Boolean)
        Sub IDispose()
#End Region

        ''' <summary>
        ''' Parameters maps each string key to its own Hashtable, so every key carries a separate,
        ''' untyped set of values.
        ''' </summary>
        ReadOnly Property Parameters() As Dictionary(Of String, Hashtable)
        ''' <summary>
        ''' Parent links the plugin back to an IFrmData, which gives it the form's data, database,
        ''' grid and service access. CalledBy is a separate writable string.
        ''' </summary>
        Property Parent As IFrmData
        Property CalledBy As String
    End Interface
End Namespace
