' Finds the newest registered Microsoft ACE OLE DB provider by probing its ProgIDs under the
' 64-bit view of HKEY_CLASSES_ROOT, and keeps the answer in a shared field so the registry is read
' only once.
Imports Microsoft.Win32

Namespace BrariTro

Public Class clsAccdb
    ' https://www.connectionstrings.com/ace-oledb-12-0/
    ' https://www.microsoft.com/en-us/download/details.aspx?id=13255
    Private Shared _FindOleDbProvider As String = Nothing

    ' OLE DB Providers -------------------------------------------------------------
    Public Shared Function FindOleDbProvider() As String
        Try
            If (_FindOleDbProvider Is Nothing) Then
                Dim strDefault As String = String.Empty
                ' Versions are checked newest first, so if both 16.0 and 12.0 are present the
                ' result is "Microsoft.ACE.OLEDB.16.0".
                Dim strVersions() As String = {"16.0", "15.0", "14.0", "12.0"}

                For Each strVersion As String In strVersions
                    Using hkcr As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry64)
                        Dim key As String = "Microsoft.ACE.OLEDB." & strVersion
                        Using subKey As RegistryKey = hkcr.OpenSubKey(key)
                            If (subKey IsNot Nothing) Then
                                strDefault = key
                                Exit For
                            End If
                        End Using
                    End Using
                Next strVersion

                ' The result is cached even when it is String.Empty, so a missing provider is not
                ' searched for again.
                _FindOleDbProvider = strDefault
            End If

            Return _FindOleDbProvider
        Catch ex As Exception
            ' On a registry error the 16.0 name is returned but not cached, so the next call
            ' probes the registry again.
            Return "Microsoft.ACE.OLEDB.16.0"
        End Try
    End Function
End Class
End Namespace
