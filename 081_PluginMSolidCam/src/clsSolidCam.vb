Imports System.IO
Imports EvteVik.EvteVik
Imports Microsoft.Win32

''' <summary>
''' Finds install folders under HKEY_LOCAL_MACHINE, reading both the 32-bit and the 64-bit registry
''' view. Each lookup returns an empty string when nothing usable is found.
''' </summary>
Public Class clsSolidCam

   ''' <summary>
   ''' Returns the InventorLocation value of one version subkey under Software\Autodesk\Inventor.
   ''' </summary>
   Public Shared Function GetIvPath() As String
      ' Collects one purged path per version subkey, keyed by its full key name. The 32-bit pass
      ' fills it first, the 64-bit pass then adds entries or replaces them, and the final step
      ' picks a single value from it.
      Dim dic As New Dictionary(Of String, String)
      '
      Dim regKey32 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
      ' OpenSubKey returns Nothing for a missing key, so each Nothing check here and below lets an
      ' absent branch add no entries instead of failing. No exception is caught anywhere in this
      ' class, so a registry access error propagates to the caller.
      If regKey32 IsNot Nothing Then
         ' The path is relative to the base key. In the 32-bit view on a 64-bit Windows, the
         ' registry redirects Software to its Wow6432Node branch, so this reads what 32-bit
         ' installers wrote.
         Dim strPath As String = "Software\Autodesk\Inventor"
         '
         Dim regKeyPath As RegistryKey = regKey32.OpenSubKey(strPath, False)
         If regKeyPath IsNot Nothing Then
            ' Every subkey name is treated as a version and no names are filtered, so any subkey
            ' with a nonblank InventorLocation value contributes an entry.
            For Each strVersion As String In regKeyPath.GetSubKeyNames
               Dim regKeyVersion As RegistryKey = regKeyPath.OpenSubKey(strVersion, False)
               If regKeyVersion IsNot Nothing Then
                  ' GetValue returns Nothing when the value is missing, and the result is
                  ' converted implicitly to String before the blank check.
                  Dim strIvPath As String = regKeyVersion.GetValue("InventorLocation")
                  '
                  If strIvPath IsNot Nothing AndAlso
                        strIvPath.Trim.Length > 0 Then
                     ' Keyed by the full key name, e.g.
                     ' HKEY_LOCAL_MACHINE\Software\Autodesk\Inventor\<subkey>.
                     dic.Add(regKeyVersion.Name, PathPurge(strIvPath))
                  End If
                  '
                  regKeyVersion.Close()
               End If
            Next
            ' Keys are closed child first, each inside the branch where it was opened, so every
            ' handle opened on the normal path is released before the next pass starts.
            regKeyPath.Close()
         End If
         regKey32.Close()
      End If
      '
      Dim regKey64 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
      ' On a 32-bit Windows the 64-bit view is the same as the 32-bit one, so this pass reads the
      ' same keys again and produces the same names and values.
      If regKey64 IsNot Nothing Then
         Dim strPath As String = "Software\Autodesk\Inventor"
         '
         Dim regKeyPath As RegistryKey = regKey64.OpenSubKey(strPath, False)
         If regKeyPath IsNot Nothing Then
            For Each strVersion As String In regKeyPath.GetSubKeyNames
               Dim regKeyVersion As RegistryKey = regKeyPath.OpenSubKey(strVersion, False)
               If regKeyVersion IsNot Nothing Then
                  Dim strIvPath As String = regKeyVersion.GetValue("InventorLocation")
                  '
                  If strIvPath IsNot Nothing AndAlso
                        strIvPath.Trim.Length > 0 Then
                     ' Name does not show which view a key came from, so a version present in both
                     ' views gives the same dictionary key. The indexer then replaces the 32-bit
                     ' value where Add would throw. Add is enough in the 32-bit pass because
                     ' subkey names under one key are unique.
                     dic(regKeyVersion.Name) = PathPurge(strIvPath)
                  End If
                  '
                  regKeyVersion.Close()
               End If
            Next
            regKeyPath.Close()
         End If
         regKey64.Close()
      End If
      '
      If dic.Count = 0 Then
         ' An empty string means no installation was found, so callers must check for it.
         Return ""
      Else
         ' Takes the last entry collected. The choice depends on the order of collection, not on
         ' comparing version numbers.
         Return dic(dic.Keys(dic.Count - 1))
      End If
   End Function

   ''' <summary>
   ''' Same search as GetIvPath. Here the value "SolidWorks Folder" sits one level lower, under
   ''' Software\SolidWorks\&lt;subkey&gt;\Setup.
   ''' </summary>
   Public Shared Function GetSwPath() As String
      ' Keys are the full names of the Setup keys, such as
      ' HKEY_LOCAL_MACHINE\Software\SolidWorks\<subkey>\Setup, which gives at most one entry per
      ' version subkey.
      Dim dic As New Dictionary(Of String, String)
      '
      Dim regKey32 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
      If regKey32 IsNot Nothing Then
         Dim strPath As String = "Software\SolidWorks"
         '
         Dim regKeyPath As RegistryKey = regKey32.OpenSubKey(strPath, False)
         If regKeyPath IsNot Nothing Then
            For Each strVersion As String In regKeyPath.GetSubKeyNames
               Dim regKeyVersion As RegistryKey = regKeyPath.OpenSubKey(strVersion, False)
               If regKeyVersion IsNot Nothing Then
                  ' Version subkeys without a Setup subkey are skipped.
                  Dim regKeySetup As RegistryKey = regKeyVersion.OpenSubKey("Setup", False)
                  If regKeySetup IsNot Nothing Then
                     ' A missing value comes back as Nothing and blank text fails the trim check,
                     ' so such versions add nothing.
                     Dim strSwPath As String = regKeySetup.GetValue("SolidWorks Folder")
                     '
                     If strSwPath IsNot Nothing AndAlso
                           strSwPath.Trim.Length > 0 Then
                        dic.Add(regKeySetup.Name, PathPurge(strSwPath))
                     End If
                     '
                     regKeySetup.Close()
                  End If
                  ' The version key is closed whether or not a Setup subkey was found under it.
                  regKeyVersion.Close()
               End If
            Next
            regKeyPath.Close()
         End If
         regKey32.Close()
      End If
      '
      Dim regKey64 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
      If regKey64 IsNot Nothing Then
         Dim strPath As String = "Software\SolidWorks"
         '
         Dim regKeyPath As RegistryKey = regKey64.OpenSubKey(strPath, False)
         If regKeyPath IsNot Nothing Then
            For Each strVersion As String In regKeyPath.GetSubKeyNames
               Dim regKeyVersion As RegistryKey = regKeyPath.OpenSubKey(strVersion, False)
               If regKeyVersion IsNot Nothing Then
                  Dim regKeySetup As RegistryKey = regKeyVersion.OpenSubKey("Setup", False)
                  If regKeySetup IsNot Nothing Then
                     Dim strSwPath As String = regKeySetup.GetValue("SolidWorks Folder")
                     '
                     If strSwPath IsNot Nothing AndAlso
                           strSwPath.Trim.Length > 0 Then
                        ' This pass uses the same overwrite rule as GetIvPath, so a version found
                        ' in both views keeps its 64-bit folder.
                        dic(regKeySetup.Name) = PathPurge(strSwPath)
                     End If
                     '
                     regKeySetup.Close()
                  End If
                  regKeyVersion.Close()
               End If
            Next
            regKeyPath.Close()
         End If
         regKey64.Close()
      End If
      '
      If dic.Count = 0 Then
         Return ""
      Else
         ' A nonempty result is the PathPurge output of one registry value. Nothing here checks
         ' that the folder exists.
         Return dic(dic.Keys(dic.Count - 1))
      End If
   End Function

   ''' <summary>
   ''' Reads "SolidWorks Folder" under Software\SolidCAM\&lt;version&gt;\&lt;platform&gt;\Setup, one
   ''' level deeper than GetSwPath. Returns a folder named Solidcam beside that folder.
   ''' </summary>
   Public Shared Function GetSdPath() As String
      ' Keyed by each Setup key's full name, which gives one entry per pair of version and
      ' platform subkeys.
      Dim dic As New Dictionary(Of String, String)
      '
      Dim regKey32 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
      If regKey32 IsNot Nothing Then
         Dim strPath As String = "Software\SolidCAM"
         '
         Dim regKeyPath As RegistryKey = regKey32.OpenSubKey(strPath, False)
         If regKeyPath IsNot Nothing Then
            For Each strVersion As String In regKeyPath.GetSubKeyNames
               Dim regKeyVersion As RegistryKey = regKeyPath.OpenSubKey(strVersion, False)
               If regKeyVersion IsNot Nothing Then
                  ' Every platform subkey of every version is searched.
                  For Each strPlatform In regKeyVersion.GetSubKeyNames
                     Dim regKeyPlatform As RegistryKey = regKeyVersion.OpenSubKey(strPlatform, False)
                     If regKeyPlatform IsNot Nothing Then
                        Dim regKeySetup As RegistryKey = regKeyPlatform.OpenSubKey("Setup", False)
                        If regKeySetup IsNot Nothing Then
                           Dim strSolidWorksFolder As String = regKeySetup.GetValue("SolidWorks Folder")
                           '
                           If strSolidWorksFolder IsNot Nothing AndAlso
                              strSolidWorksFolder.Trim.Length > 0 Then
                              ' Example: a purged value C:\Apps\SolidWorks yields
                              ' C:\Apps\Solidcam. If the purged path ends in a separator,
                              ' GetDirectoryName drops only that separator, and Solidcam ends up
                              ' inside the folder.
                              dic.Add(regKeySetup.Name, IO.Path.Combine(IO.Path.GetDirectoryName(PathPurge(strSolidWorksFolder)),
                                                                        "Solidcam"))
                           End If
                           '
                           regKeySetup.Close()
                        End If
                        ' Each platform key is closed after its Setup key and before the next
                        ' platform is opened.
                        regKeyPlatform.Close()
                     End If
                  Next
                  ' The version key is closed only after all of its platform subkeys have been
                  ' visited.
                  regKeyVersion.Close()
               End If
            Next
            regKeyPath.Close()
         End If
         regKey32.Close()
      End If
      '
      Dim regKey64 As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
      If regKey64 IsNot Nothing Then
         Dim strPath As String = "Software\SolidCAM"
         '
         Dim regKeyPath As RegistryKey = regKey64.OpenSubKey(strPath, False)
         If regKeyPath IsNot Nothing Then
            For Each strVersion As String In regKeyPath.GetSubKeyNames
               Dim regKeyVersion As RegistryKey = regKeyPath.OpenSubKey(strVersion, False)
               If regKeyVersion IsNot Nothing Then
                  For Each strPlatform In regKeyVersion.GetSubKeyNames
                     Dim regKeyPlatform As RegistryKey = regKeyVersion.OpenSubKey(strPlatform, False)
                     If regKeyPlatform IsNot Nothing Then
                        Dim regKeySetup As RegistryKey = regKeyPlatform.OpenSubKey("Setup", False)
                        If regKeySetup IsNot Nothing Then
                           Dim strSolidWorksFolder As String = regKeySetup.GetValue("SolidWorks Folder")
                           '
                           If strSolidWorksFolder IsNot Nothing AndAlso
                              strSolidWorksFolder.Trim.Length > 0 Then
                              ' The value is derived as in the 32-bit pass and stored with the
                              ' indexer, so a key name already seen in the 32-bit view is
                              ' replaced. If the purged value is a drive root such as C:\,
                              ' GetDirectoryName returns Nothing and Path.Combine throws
                              ' ArgumentNullException.
                              dic(regKeySetup.Name) = IO.Path.Combine(IO.Path.GetDirectoryName(PathPurge(strSolidWorksFolder)),
                                                                      "Solidcam")
                           End If
                           '
                           regKeySetup.Close()
                        End If
                        regKeyPlatform.Close()
                     End If
                  Next
                  regKeyVersion.Close()
               End If
            Next
            regKeyPath.Close()
         End If
         regKey64.Close()
      End If
      '
      If dic.Count = 0 Then
         ' This is also returned when SolidCAM keys exist but every Setup value is missing or
         ' blank.
         Return ""
      Else
         ' Same selection as GetIvPath: the last entry collected, with 64-bit entries coming after
         ' 32-bit ones.
         Return dic(dic.Keys(dic.Count - 1))
      End If
   End Function

End Class
