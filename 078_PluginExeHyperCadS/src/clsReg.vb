Imports Microsoft.Win32
Imports System.Text
Imports System.IO

Public Class clsReg

    Public Shared Function GetThinkDesignPath() As String
        Try
            Dim dic As New Dictionary(Of String, String)

            'create two different Strings to hold our RegistryKeys for the two seperate versions 
            'Than we can have two seperate versions of our app for 32 bit and for 64 bit target platform
            Dim strKeyName32Bit As String = "software\think3\thinkdesign"
            Dim strKeyName64Bit As String = "software\think3\thinkdesign"

            'RegistryView.Registry64 Value: 256 
            'Specifies that the operation should be done in the 64-bit registry. 
            'On Windows 64-bit operating systems, 64-bit applications store their registry information in HKEY_LOCAL_MACHINE\Software, 
            'and 32-bit applications store their registry information in HKEY_LOCAL_MACHINE\Software\Wow6432Node. On Windows 32-bit operating systems, 
            'this value is ignored and the operation is done in the 32-bit view.
            Dim regKey64 As RegistryKey =
                RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)

            If regKey64 IsNot Nothing Then

                'Open the registry key. If the key cannot be found, null is returned.
                Dim registryKey As RegistryKey = regKey64.OpenSubKey(strKeyName64Bit)

                If registryKey IsNot Nothing Then

                    ' Gets versions: 
                    Dim arrStr2 As String() = registryKey.GetSubKeyNames()

                    For Each strVersion As String In arrStr2 'versions 1.0, 2.0 ... xx.x ...


                        Dim regKey2 As RegistryKey = registryKey.OpenSubKey(strVersion & "\Setup")

                        If regKey2 IsNot Nothing Then


                            Dim strPath As String = CStr(regKey2.GetValue("path", ""))

                            If strPath.Length > 0 Then

                                ' The registry "path" value is the installation root. The
                                ' executable lies below it in thinkdesign\bin.
                                strPath = Path.Combine(strPath, "thinkdesign\bin\tdesign.exe")

                                ' Versions whose executable is gone are skipped, so a leftover
                                ' registry entry cannot be chosen.
                                If File.Exists(strPath) Then
                                    ' Two subkey names that pad to the same key, such as
                                    ' "14.0" and "014.0", make Add throw. The Catch then
                                    ' returns an empty path.
                                    dic.Add(GetKeyFromVersion("64." & strVersion), strPath)
                                End If

                            End If

                            regKey2.Close()
                        End If



                    Next 'versions


                    registryKey.Close()

                End If 'Registry Key

                regKey64.Close()

            End If 'RegKey64

            'dic.count=0 wenn 64 bit Version nicht verfügbar ist, in dem fall gehen wir in die Registry mit
            '32bit view:
            If dic.Count = 0 Then

                Dim regKey32 As RegistryKey =
                    RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)

                If regKey32 IsNot Nothing Then


                    'Open the registry key. If the key cannot be found, null is returned.
                    Dim regKey As RegistryKey = regKey32.OpenSubKey(strKeyName32Bit)

                    If regKey IsNot Nothing Then

                        ' Gets versions: (2.0, 3.5, N.x ...)
                        Dim arrStr As String() = regKey.GetSubKeyNames()


                        For Each strVersion As String In arrStr 'versions 1.0, 2.0 ... xx.x ...


                            Dim regKey2 As RegistryKey = regKey.OpenSubKey(strVersion & "\Setup")

                            If regKey2 IsNot Nothing Then


                                Dim strPath As String = CStr(regKey2.GetValue("path", ""))

                                If strPath.Length > 0 Then

                                    strPath = Path.Combine(strPath, "thinkdesign\bin\tdesign.exe")

                                    If File.Exists(strPath) Then
                                        ' The "32." prefix never competes with "64." keys,
                                        ' because both views are never collected together.
                                        dic.Add(GetKeyFromVersion("32." & strVersion), strPath)
                                    End If

                                End If

                                regKey2.Close()
                            End If

                        Next 'versions

                        regKey.Close()

                    End If 'Registry Key

                    regKey32.Close()
                End If 'Regkey32

            End If

            If dic.Count = 0 Then Return ""

            ' Keys are compared as strings. Zero padding makes this match numeric version
            ' order, so the highest version sorts first.
            Dim dic2 = dic.OrderByDescending(Of String)(Function(x As KeyValuePair(Of String, String)) x.Key). _
                          ToDictionary(Function(x As KeyValuePair(Of String, String)) x.Key,
                                     Function(x As KeyValuePair(Of String, String)) x.Value)

            ' dic2 was built from the descending sequence, so Keys(0) is taken as the highest
            ' version and its path is returned.
            Return dic2(dic2.Keys(0))


        Catch ex As Exception

            ' Any failure, such as denied registry access, a duplicate key or a malformed
            ' path, is reported like a missing installation.
            Return ""

        End Try


        'Got it !
    End Function

    Public Shared Function GetHyperCadS2() As String
        Try
            Dim dic As New Dictionary(Of String, String)

            Dim strKeyName As String = "software\classes\clsid\{25A59B19-42D2-4f73-9BCE-D1A37557F5BD}"

            Dim regKey64 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)

            If regKey64 IsNot Nothing Then


                'Open the registry key. If the key cannot be found, null is returned.
                Dim registryKey As RegistryKey = regKey64.OpenSubKey(strKeyName)

                If registryKey IsNot Nothing Then


                    Dim regkey3 As RegistryKey = registryKey.OpenSubKey("InprocServer32")

                    If regkey3 IsNot Nothing Then

                        ' An empty name reads the key's default value, which for
                        ' InprocServer32 is the file path of the registered COM server.
                        Dim strPath As String = CStr(regkey3.GetValue("", ""))

                        If strPath.Length > 0 Then

                            ' The server path is registered under a "hyperMill" folder name.
                            ' Replacing it case-insensitively with "hyperCAD-S" points into
                            ' the matching hyperCAD-S installation.
                            strPath = Vb6Replace(strPath, "hyperMill", "hyperCAD-S", 1, -1, StringComparison.CurrentCultureIgnoreCase)

                            '"c:\program files\jalbetra\hypercad-s 14.0\cam\bin\himcam.ocx'
                            strPath = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(strPath)), "hmc.exe")

                            If File.Exists(strPath) Then

                                ' At most one entry is added per view, so the later sort has a
                                ' single candidate.
                                dic.Add(GetKeyFromVersion("64"), strPath)

                            End If

                        End If

                        regkey3.Close()
                    End If


                    registryKey.Close()
                End If


                regKey64.Close()
            End If

            'wenn 64 bit Version nicht verfügbar ist, in dem fall gehen wir in die Registry mit
            '32bit view:
            If dic.Count = 0 Then

                Dim regKey32 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)

                If regKey32 IsNot Nothing Then


                    'Open the registry key. If the key cannot be found, null is returned.
                    Dim regkey As RegistryKey = regKey32.OpenSubKey(strKeyName)

                    If regkey IsNot Nothing Then


                        Dim regkey3 As RegistryKey = regkey.OpenSubKey("InprocServer32")

                        If regkey3 IsNot Nothing Then

                            Dim strPath As String = CStr(regkey3.GetValue("", ""))

                            If strPath.Length > 0 Then

                                strPath = Vb6Replace(strPath, "hyperMill", "hyperCAD-S", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                                strPath = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(strPath)), "hmc.exe")

                                If File.Exists(strPath) Then

                                    dic.Add(GetKeyFromVersion("32"), strPath)

                                End If

                            End If

                            regkey3.Close()
                        End If


                        regkey.Close()
                    End If


                    regKey32.Close()
                End If
            End If

            If dic.Count = 0 Then Return ""

            Dim dic2 = dic.OrderByDescending(Of String)(Function(x As KeyValuePair(Of String, String)) x.Key). _
                              ToDictionary(Function(x As KeyValuePair(Of String, String)) x.Key,
                                         Function(x As KeyValuePair(Of String, String)) x.Value)

            Return dic2(dic2.Keys(0))


        Catch ex As Exception

            Return ""

        End Try


        'got it
    End Function


    Public Shared Function GetHyperCadS() As String
        Try

            ' The COM registration is preferred. The version keys below are read only when it
            ' yields nothing.
            Dim strS2 = GetHyperCadS2()

            If strS2.Length > 0 Then Return strS2

            Dim dic As New Dictionary(Of String, String)

            'create two different Strings to hold our RegistryKeys for the two seperate versions 
            'Than we can have two seperate versions of our app for 32 bit and for 64 bit target platform
            Dim strKeyName32Bit As String = "software\open mind\hypercad-s"
            Dim strKeyName64Bit As String = "software\open mind\hypercad-s"

            'RegistryView.Registry64 Value: 256 
            'Specifies that the operation should be done in the 64-bit registry. 
            'On Windows 64-bit operating systems, 64-bit applications store their registry information in HKEY_LOCAL_MACHINE\Software, 
            'and 32-bit applications store their registry information in HKEY_LOCAL_MACHINE\Software\Wow6432Node. On Windows 32-bit operating systems, 
            'this value is ignored and the operation is done in the 32-bit view.
            Dim regKey64 As RegistryKey =
                RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)

            If regKey64 IsNot Nothing Then

                'Open the registry key. If the key cannot be found, null is returned.
                Dim registryKey As RegistryKey = regKey64.OpenSubKey(strKeyName64Bit)

                If registryKey IsNot Nothing Then

                    ' Gets versions: (2.0, 3.5, N.x ...)
                    Dim arrStr2 As String() = registryKey.GetSubKeyNames()

                    For Each strVersion As String In arrStr2 'versions 1.0, 2.0 ... xx.x ...


                        Dim regKey2 As RegistryKey = registryKey.OpenSubKey(strVersion)

                        If regKey2 IsNot Nothing Then


                            Dim strPath As String = CStr(regKey2.GetValue("path", ""))

                            If strPath.Length > 0 Then
                                ' Here "path" already names the executable file, not a folder,
                                ' so nothing is combined onto it.
                                If File.Exists(strPath) Then

                                    dic.Add(GetKeyFromVersion("64." & strVersion), strPath)

                                End If

                            End If

                            regKey2.Close()
                        End If


                    Next 'versions


                    registryKey.Close()

                End If 'Registry Key

                regKey64.Close()

            End If 'RegKey64

            'dic.count=0 wenn 64 bit Version nicht verfügbar ist, in dem fall gehen wir in die Registry mit
            '32bit view:
            If dic.Count = 0 Then

                Dim regKey32 As RegistryKey =
                    RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)

                If regKey32 IsNot Nothing Then


                    'Open the registry key. If the key cannot be found, null is returned.
                    Dim regKey As RegistryKey = regKey32.OpenSubKey(strKeyName32Bit)

                    If regKey IsNot Nothing Then

                        ' Gets versions: (2.0, 3.5, N.x ...)
                        Dim arrStr As String() = regKey.GetSubKeyNames()


                        For Each strVersion As String In arrStr 'versions 1.0, 2.0 ... xx.x ...


                            Dim regKey2 As RegistryKey = regKey.OpenSubKey(strVersion)

                            If regKey2 IsNot Nothing Then


                                Dim strPath As String = CStr(regKey2.GetValue("path", ""))

                                If strPath.Length > 0 Then
                                    If File.Exists(strPath) Then

                                        dic.Add(GetKeyFromVersion("64." & strVersion), strPath)

                                    End If

                                End If

                                regKey2.Close()
                            End If

                        Next 'versions

                        regKey.Close()

                    End If 'Registry Key

                    regKey32.Close()
                End If 'Regkey32

            End If

            ' Callers test Length, so an empty string is returned rather than Nothing.
            If dic.Count = 0 Then Return ""

            Dim dic2 = dic.OrderByDescending(Of String)(Function(x As KeyValuePair(Of String, String)) x.Key). _
                              ToDictionary(Function(x As KeyValuePair(Of String, String)) x.Key,
                                         Function(x As KeyValuePair(Of String, String)) x.Value)

            Return dic2(dic2.Keys(0))


        Catch ex As Exception

            Return ""

        End Try


        'Got it !
    End Function

    Private Shared Function GetKeyFromVersion(strVersion As String) As String

        ' Each dot-separated part is padded to six digits so that plain string comparison
        ' orders versions numerically. For example, "64.9.5" becomes "000064.000009.000005"
        ' and sorts below "000064.000014.000000" from "64.14.0". Parts longer than six
        ' characters are left as they are.
        Dim arrStr As String() = strVersion.Split(CChar("."))
        For i As Integer = 0 To arrStr.Length - 1
            arrStr(i) = arrStr(i).PadLeft(6, "0"c)
        Next

        Return String.Join(".", arrStr)

    End Function

    ''' <summary>
    ''' Start is one-based, and Count = -1 means no limit on replacements.
    ''' </summary>
    Private Shared Function Vb6Replace(ByVal Expression As String, ByVal Find As String,
                         ByVal Replacement As String, Optional ByVal Start As Integer = 1,
                         Optional ByVal Count As Integer = -1,
                         Optional ByVal Compare As StringComparison = StringComparison.CurrentCulture) _
                         As String
        If Expression Is Nothing Then Return Nothing
        If String.IsNullOrEmpty(Find) Then Return Expression
        ' Callers here pass Start = 1 with a non-empty Expression, so this return is not
        ' reached from this class.
        If Start > Expression.Length Then Return Nothing

        Start -= 1
        ' A Start of 0 is treated like 1.
        If Start = -1 Then
            Start = 0
        End If

        Dim index As Integer = 0
        Dim Pos As Integer = Start
        Dim FindLen As Integer = Find.Length
        ' The first search begins at position 0, not at Start.
        Dim i As Integer = Expression.IndexOf(Find, Compare)

        Dim sb As New StringBuilder

        ' The loop ends when no match remains or the match lies before Pos. i - Pos >= 0 keeps
        ' the Append length from going negative.
        While i >= 0 And i - Pos >= 0
            ' When Count is 0 or more, replacing stops after Count matches. The remaining text
            ' is then copied unchanged.
            If Count > -1 Then
                If index = Count Then
                    Exit While
                End If
            End If

            ' This copies the text between the end of the previous match and this match. Text
            ' before Start is never copied, so the result begins at Start.
            sb.Append(Expression, Pos, i - Pos)
            sb.Append(Replacement)
            Pos = i + FindLen
            i = Expression.IndexOf(Find, Pos, Compare)

            index = index + 1
        End While

        ' The tail after the last replaced match is appended, or the whole text from Start
        ' when nothing matched.
        sb.Append(Expression, Pos, Expression.Length - Pos)

        Return sb.ToString()

    End Function


End Class
