Imports Microsoft.Win32

''' <summary>
''' The Mastercam installs under HKEY_LOCAL_MACHINE\Software\CNC Software, Inc. (32- and 64-bit view): one subkey per
''' version with the values Directory (program folder) and SharedDir (shared folder). Nothing found leaves all empty.
''' </summary>
Public Class clsRegistry

    Private Shared Function GetInstalls() As Dictionary(Of String, String())
        Dim dic As New Dictionary(Of String, String())
        For Each view As RegistryView In {RegistryView.Registry32, RegistryView.Registry64}
            Using regKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view).OpenSubKey("Software\CNC Software, Inc.", False)
                If regKey Is Nothing Then Continue For
                For Each strVersion As String In regKey.GetSubKeyNames
                    Using regKeyVersion As RegistryKey = regKey.OpenSubKey(strVersion, False)
                        Dim strDir As String = CStr(regKeyVersion.GetValue("Directory", ""))
                        If strDir.Trim.Length > 0 Then dic(strVersion) = {EvteVik.EvteVik.PathPurge(strDir), EvteVik.EvteVik.PathPurge(CStr(regKeyVersion.GetValue("SharedDir", "")))}
                    End Using
                Next
            End Using
        Next
        Return dic
    End Function

    ''' <summary>The last install found.</summary>
    Public Shared Sub GetMastercam(ByRef LastInstalledVersion As String, ByRef Directory As String, ByRef SharedDir As String)
        Dim dic As Dictionary(Of String, String()) = GetInstalls()
        If dic.Count = 0 Then Exit Sub
        LastInstalledVersion = dic.Keys.Last
        Directory = dic.Values.Last()(0)
        SharedDir = dic.Values.Last()(1)
    End Sub

    ''' <summary>The install whose folder holds the program strPrg; else the last install found.</summary>
    Public Shared Sub GetMastercamByPrg(ByVal strPrg As String, ByRef LastInstalledVersion As String, ByRef Directory As String, ByRef SharedDir As String)
        For Each kvp As KeyValuePair(Of String, String()) In GetInstalls()
            If strPrg.Length > 0 AndAlso String.Equals(IO.Path.GetDirectoryName(strPrg), kvp.Value(0).TrimEnd("\"c, "/"c), StringComparison.CurrentCultureIgnoreCase) Then
                LastInstalledVersion = kvp.Key
                Directory = kvp.Value(0)
                SharedDir = kvp.Value(1)
                Exit Sub
            End If
        Next
        GetMastercam(LastInstalledVersion, Directory, SharedDir)
    End Sub

End Class
