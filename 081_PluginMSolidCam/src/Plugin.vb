''' <summary>
''' The PluginM that Camman creates by name (PluginMSolidCam.Plugin): hands its calls to the shared
''' Open, Copy and Copy2 of PluginMSolidCam and shows the all-user settings.
''' </summary>
Public Class Plugin
    Implements PluginMIface.IPlugin

    Public ReadOnly Property Name As String Implements PluginMIface.IPlugin.Name
        Get
            ' The assembly name also serves as the key for the icon and as the title of the
            ' settings dialog.
            Return My.Application.Info.AssemblyName
        End Get
    End Property

    Public ReadOnly Property Title As String Implements PluginMIface.IPlugin.Title
        Get
            Return My.Application.Info.Title
        End Get
    End Property

    Public ReadOnly Property Company As String Implements PluginMIface.IPlugin.Company
        Get
            Return My.Application.Info.CompanyName
        End Get
    End Property

    Public ReadOnly Property Description As String Implements PluginMIface.IPlugin.Description
        Get
            Return My.Application.Info.Description
        End Get
    End Property

    Public ReadOnly Property Version As String Implements PluginMIface.IPlugin.Version
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property

    Public ReadOnly Property Icon As Icon Implements PluginMIface.IPlugin.Icon
        Get
            ' The icon is looked up under Name, so the resource must be stored under the
            ' assembly's name.
            Return clsGlobal.ResourceManager.GetIcon(Name)
        End Get
    End Property

    Public ReadOnly Property AllUserSettings As SettingsIface.ISettings Implements PluginMIface.IPlugin.AllUserSettings
        Get
            ' Each read builds a new settings object over GeneralSettings, so Initialize must have
            ' set GeneralSettings first, and each object tracks its own changes.
            Return New clsAllUserSettings(clsGlobal.GeneralSettings)
        End Get
    End Property

    Public Sub Initialize(LayoutSave As Boolean) Implements PluginMIface.IPlugin.Initialize
        clsGlobal.LayoutSave = LayoutSave
        ' The all-user store is loaded and given its defaults before the user store, so
        ' AllUserSettings sees the completed values.
        clsGlobal.GeneralSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
        clsAllUserSettings.SettingsDefault(clsGlobal.GeneralSettings)
        clsGlobal.UserSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
    End Sub

    Public Sub AllUserSettingsShowDialog(owner As IWin32Window, ds As DataSet) Implements PluginMIface.IPlugin.AllUserSettingsShowDialog
        ' The property is read once and the object kept, because a second read would return a
        ' fresh object whose HasChanges no longer reflects the edits made in the grid.
        Dim objSettings As SettingsIface.ISettings = AllUserSettings
        Using dlg As New MelneNor.dlgPropertyGrid With {.StU = clsGlobal.UserSettings, .LayoutSave = clsGlobal.LayoutSave, .Text = Name}
            ' The edited object is handed to the first GalsaRen2 grid found in the dialog's
            ' controls; First throws if the dialog has none.
            dlg.Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = objSettings
            dlg.ShowDialog(owner)
        End Using
        ' Changes are saved whichever button closed the dialog, and only if something was edited.
        If objSettings.HasChanges Then objSettings.SaveSettings()
    End Sub

    Public Function Open(Args As String, File As String, Template As String, ds As DataSet) As Integer Implements PluginMIface.IPlugin.Open
        ' The result code is passed through unchanged from the shared PluginMSolidCam method, as
        ' it is for Copy and Copy2 below.
        Return PluginMSolidCam.Open(Args, File, Template, ds)
    End Function

    Public Function Copy(Args As String, SrcFilename As String, DstFilename As String, SrcFile As String, DstFile As String, lstCamFilesCopy As List(Of List(Of String)), dsCam As DataSet) As Integer Implements PluginMIface.IPlugin.Copy
        Return PluginMSolidCam.Copy(Args, SrcFilename, DstFilename, SrcFile, DstFile, lstCamFilesCopy, dsCam)
    End Function

    Public Function Copy2(Args As String, SrcFilename As String, DstFilename As String, lstCamFilesCopy As List(Of List(Of String)), dsCam As DataSet) As Integer Implements PluginMIface.IPlugin.Copy2
        Return PluginMSolidCam.Copy2(Args, SrcFilename, DstFilename, lstCamFilesCopy, dsCam)
    End Function

    Public Sub IDispose() Implements PluginMIface.IPlugin.IDispose
    End Sub

End Class
