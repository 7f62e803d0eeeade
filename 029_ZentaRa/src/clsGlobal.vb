Imports MelneNorResources

Namespace ZentaRa
''' <summary>
''' The program's arguments, resources and settings (all users, user, CAMMAN), set when frmMdi loads.
''' </summary>
Public Class clsGlobal

    Public Shared Args As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Shared Rm As MelneNorResourceManager = Nothing
    Public Shared StA As MelneNorSettings.MelneNorSettings = Nothing
    Public Shared StU As MelneNorSettings.MelneNorSettings = Nothing
    Public Shared StACam As MelneNorSettings.MelneNorSettings = Nothing
    ''' <summary>Set by Ctrl+Alt+F4: the layout files are deleted when frmMdi is disposed.</summary>
    Public Shared bolLayoutRemove As Boolean = False
    Public Shared Size16 As New Size(16, 16)

    ''' <summary>
    ''' The settings key of a form's value, e.g. GetStKey("frmMdi", "Size") gives "frmMdi.Size".
    ''' </summary>
    Public Shared Function GetStKey(ByVal ParamArray parts() As String) As String
        Return String.Join(".", parts)
    End Function

    ''' <summary>
    ''' The languages the resources are available in: Name (culture name) and DisplayName.
    ''' </summary>
    Public Shared Function GetDataTableLanguage() As DataTable
        Dim dt As New DataTable("Language")
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("DisplayName", GetType(String))
        For Each strName As String In Rm.GetAvailableLanguages()
            Dim strDisplayName As String = strName
            Try
                strDisplayName = Globalization.CultureInfo.GetCultureInfo(strName).DisplayName
            Catch ex As Exception
            End Try
            dt.Rows.Add(strName, strDisplayName)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' The texts of an Infragistics control family in that culture, from
    ''' "&lt;family&gt;.Resources.&lt;culture&gt;.resources" in the resource folder; without that file the
    ''' control keeps its own texts.
    ''' </summary>
    Public Shared Sub UWinLocalize(ByVal customizer As Infragistics.Shared.ResourceCustomizer, ByVal ci As Globalization.CultureInfo, ByVal family As enumUWinCustomizer)
        Dim resMgr As Resources.ResourceManager = Resources.ResourceManager.CreateFileBasedResourceManager(family.ToString & ".Resources", EvteVik.EvteVik.ResDir, Nothing)
        Dim rs As Resources.ResourceSet = Nothing
        Try
            rs = resMgr.GetResourceSet(ci, False, False)
        Catch ex As Resources.MissingManifestResourceException
        End Try
        If IsNothing(rs) Then Exit Sub
        For Each de As DictionaryEntry In rs
            customizer.SetCustomizedString(CStr(de.Key), de.Value.ToString)
        Next
        rs.Close()
    End Sub

End Class

''' <summary>The Infragistics control families whose texts UWinLocalize sets.</summary>
Public Enum enumUWinCustomizer
    UltraWinDock
    UltraWinGrid
    UltraWinTabbedMdi
    UltraWinToolbars
End Enum
End Namespace
