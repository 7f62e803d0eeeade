' Declares the members a plugin exposes to its host: read-only descriptive metadata, a settings
' object with a dialog for editing it, open and copy operations that take DataSet data and return
' an Integer, and explicit initialize and teardown calls.
Imports System.Data
Imports SettingsIface
Imports System.Windows.Forms

Public Interface IPlugin

    ReadOnly Property Name As String
    ReadOnly Property Title As String

    ReadOnly Property Company As String
    ReadOnly Property Description As String
    ReadOnly Property Version As String
    ReadOnly Property Icon As System.Drawing.Icon
    ReadOnly Property AllUserSettings As ISettings

    Sub AllUserSettingsShowDialog(ByVal owner As IWin32Window, ByVal ds As DataSet)

    Function Open(ByVal Args As String, ByVal File As String, ByVal Template As String, ByVal ds As DataSet) As Integer

    Function Copy(ByVal Args As String, ByVal SrcFilename As String, ByVal DstFilename As String, ByVal SrcFile As String, ByVal DstFile As String, ByVal lstCamFilesCopy As List(Of List(Of String)), ByVal dsCam As DataSet) As Integer
    ''' <summary>
    ''' Copy2 takes the same arguments as Copy except SrcFile and DstFile.
    ''' </summary>
    Function Copy2(ByVal Args As String, ByVal SrcFilename As String, ByVal DstFilename As String, ByVal lstCamFilesCopy As List(Of List(Of String)), ByVal dsCam As DataSet) As Integer
    Sub Initialize(ByVal LayoutSave As Boolean)
    ''' <summary>
    ''' IDispose is an ordinary member because the interface does not inherit IDisposable, so a
    ''' Using block will not call it.
    ''' </summary>
    Sub IDispose()
End Interface
