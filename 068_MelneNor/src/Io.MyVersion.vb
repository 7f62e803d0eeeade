' Brings a shared settings file in line with the running application's major version, then
' rewrites version text in that file and in per-user files. SettinsConvertToCurrentVersion opens
' the settings through MelneNorSettings and resets the DbDemo, DbStd and DcXml paths to the
' current EvteVik values. It also renames version-numbered segments in RecycleBinDir and UpdateDir
' and forces UTbsMngRibbonVisible to False, then saves only if something changed. Finally it
' always calls XmlFilesChangeInfragisticsVersion2, which collects files and passes each to
' XmlFileChangeInfragisticsVersion2 for regex rewriting of ".vNN.N" suffixes and "Version="
' values.
Imports System.IO
Imports EvteVik.EvteVik

Public Class MyVersion

    Public Shared Sub SettinsConvertToCurrentVersion(ByVal owner As IWin32Window)
        Dim appVer As System.Version = My.Application.Info.Version
        ' This removes the current major digit from the digit set. For Major 7 this gives
        ' "012345689", so "camman52" matches and becomes "CAMMAN7", while "camman72" does not
        ' match. A major of 10 or more is never found as a substring, so all ten digits stay.
        Dim otherChars As String = "0123456789".Replace(CStr(appVer.Major), "")
        Dim prevVerPattern As String = "camman[" & otherChars & "]\d"
        Dim prevVerReplace As String = String.Format("CAMMAN{0}", appVer.Major)
        ' Same scheme for update folders. For Major 7, "update53" becomes "UPDATE7".
        Dim prevUpdatePattern As String = "update[" & otherChars & "]\d"
        Dim prevUpdateReplace As String = String.Format("UPDATE{0}", appVer.Major)
        Dim strAllUserSettingsFileCam As String = AllUserSettingsFileCam()
        If File.Exists(strAllUserSettingsFileCam) Then
            Dim booModified As Boolean = False
            ' The settings are read and written through an indexer that takes a key and a default
            ' value. Writes pass Nothing as the second argument.
            Dim objStU = New MelneNorSettings.MelneNorSettings(strAllUserSettingsFileCam)
            Dim dic As New Dictionary(Of String, List(Of String))
            dic.Add("DbDemo", New List(Of String)({CStr(objStU("DbDemo", "")), ""}))
            dic.Add("DbStd", New List(Of String)({CStr(objStU("DbStd", "")), ""}))
            dic.Add("DcXml", New List(Of String)({CStr(objStU("DcXml", "")), ""}))
            dic.Add("RecycleBinDir", New List(Of String)({CStr(objStU("RecycleBinDir", "")), ""}))
            dic.Add("UpdateDir", New List(Of String)({CStr(objStU("UpdateDir", "")), ""}))
            Dim strDbDemo As String = objStU("DbDemo", "").ToString.Trim
            ' Only a non-empty value is reset, and a value that differs only in case is left as it
            ' is.
            If strDbDemo.Length > 0 AndAlso Not strDbDemo.Equals(EvteVik.EvteVik.DbDemo, StringComparison.InvariantCultureIgnoreCase) Then
                objStU("DbDemo", Nothing) = EvteVik.EvteVik.DbDemo
                booModified = True
            End If
            Dim strDbStd As String = objStU("DbStd", "").ToString.Trim
            If strDbStd.Length > 0 AndAlso Not strDbStd.Equals(EvteVik.EvteVik.DbStd, StringComparison.InvariantCultureIgnoreCase) Then
                objStU("DbStd", Nothing) = EvteVik.EvteVik.DbStd
                booModified = True
            End If
            Dim strDcXml As String = objStU("DcXml", "").ToString.Trim
            If strDcXml.Length > 0 AndAlso Not strDcXml.Equals(EvteVik.EvteVik.DcXml, StringComparison.InvariantCultureIgnoreCase) Then
                objStU("DcXml", Nothing) = EvteVik.EvteVik.DcXml
                booModified = True
            End If
            Dim strRecycleBinDir As String = objStU("RecycleBinDir", "").ToString.Trim
            ' An empty RecycleBinDir is left alone. Any other value is compared with
            ' strRecycleBinDirOld at the end to decide whether to store it.
            If strRecycleBinDir.Length > 0 Then
                Dim strRecycleBinDirOld As String = strRecycleBinDir
                Dim strComDocsDir As String = EvteVik.EvteVik.ComDocsDir
                Dim strComAppDataDir As String = EvteVik.EvteVik.ComAppDataDir
                ' Holds the part of ComDocsAppDir below whichever root contains it. The sub-folder
                ' check further down uses it.
                Dim strComDocsAppDirSub As String = GetAppDirSub(EvteVik.EvteVik.ComDocsAppDir, strComDocsDir, strComAppDataDir)
                ' Paths built on a temp placeholder keep their root, and only the version segment
                ' is renamed.
                If strRecycleBinDir.StartsWith("$(TmpPath)", StringComparison.CurrentCultureIgnoreCase) _
                Or strRecycleBinDir.StartsWith("$(Temp)", StringComparison.CurrentCultureIgnoreCase) _
                Or strRecycleBinDir.StartsWith("%temp%", StringComparison.CurrentCultureIgnoreCase) Then
                    If Text.GetRegexMatchesCount(strRecycleBinDir, prevVerPattern) > 0 Then
                        strRecycleBinDir = Text.GetRegexReplace(strRecycleBinDir, prevVerPattern, prevVerReplace)
                    End If
                ElseIf strRecycleBinDir.StartsWith(EvteVik.EvteVik.ComDocsDir & "\", StringComparison.CurrentCultureIgnoreCase) _
                Or strRecycleBinDir.StartsWith(EvteVik.EvteVik.ComAppDataDir & "\", StringComparison.CurrentCultureIgnoreCase) Then
                    Dim strComDocsAppDir As String = EvteVik.EvteVik.ComDocsAppDir
                    Dim strComDocsAppDirDirectoryName As String = Path.GetDirectoryName(strComDocsAppDir)
                    Dim strComDocsAppDirFileName As String = Path.GetFileName(strComDocsAppDir)
                    ' This moves the path to the root that currently holds ComDocsAppDir. For
                    ' example, a path under ComDocsDir is switched to ComAppDataDir when
                    ' ComDocsAppDir lives under ComAppDataDir, and the reverse also applies. If
                    ' both are already under the same root, nothing is swapped.
                    If strRecycleBinDir.StartsWith(EvteVik.EvteVik.ComDocsDir & "\", StringComparison.CurrentCultureIgnoreCase) _
                    And strComDocsAppDir.StartsWith(EvteVik.EvteVik.ComAppDataDir & "\", StringComparison.CurrentCultureIgnoreCase) Then
                        strRecycleBinDir = Text.Vb6Replace(strRecycleBinDir, EvteVik.EvteVik.ComDocsDir & "\", EvteVik.EvteVik.ComAppDataDir & "\", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                    ElseIf strRecycleBinDir.StartsWith(EvteVik.EvteVik.ComAppDataDir & "\", StringComparison.CurrentCultureIgnoreCase) _
                    And strComDocsAppDir.StartsWith(EvteVik.EvteVik.ComDocsDir & "\", StringComparison.CurrentCultureIgnoreCase) Then
                        strRecycleBinDir = Text.Vb6Replace(strRecycleBinDir, EvteVik.EvteVik.ComAppDataDir & "\", EvteVik.EvteVik.ComDocsDir & "\", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                    End If
                    If Text.GetRegexMatchesCount(strRecycleBinDir, prevVerPattern) > 0 Then
                        strRecycleBinDir = Text.GetRegexReplace(strRecycleBinDir, prevVerPattern, prevVerReplace)
                        ' This runs only when a version segment was renamed, and it takes the
                        ' sub-path of the parent folder. Example: root R and path R\A\CAMMAN7\Bin
                        ' give "A\CAMMAN7". If the application sub-path is "B\CAMMAN7", the
                        ' "\A\CAMMAN7\" part is replaced with "\B\CAMMAN7\".
                        Dim strRecycleBinDirSubPart As String = GetAppDirSub(Path.GetDirectoryName(strRecycleBinDir), strComDocsDir, strComAppDataDir)
                        If strRecycleBinDirSubPart.Length > 0 _
                        And strComDocsAppDirSub.Length > 0 _
                        And Not strRecycleBinDirSubPart.Equals(strComDocsAppDirSub, StringComparison.InvariantCultureIgnoreCase) Then
                            strRecycleBinDir = Text.Vb6Replace(strRecycleBinDir, "\" & strRecycleBinDirSubPart & "\", "\" & strComDocsAppDirSub & "\", 1, -1, StringComparison.CurrentCulture)
                        End If
                    End If
                End If
                ' The setting is written only when the result differs in more than case.
                If Not strRecycleBinDir.Equals(strRecycleBinDirOld, StringComparison.InvariantCultureIgnoreCase) Then
                    objStU("RecycleBinDir", Nothing) = strRecycleBinDir
                    booModified = True
                End If
            End If
            Dim strUpdateDir As String = objStU("UpdateDir", "").ToString.Trim
            If strUpdateDir.Length > 0 Then
                If Text.GetRegexMatchesCount(strUpdateDir, prevVerPattern) > 0 Then
                    strUpdateDir = Text.GetRegexReplace(strUpdateDir, prevVerPattern, prevVerReplace)
                    objStU("UpdateDir", Nothing) = strUpdateDir
                    booModified = True
                End If
                If Text.GetRegexMatchesCount(strUpdateDir, prevUpdatePattern) > 0 Then
                    strUpdateDir = Text.GetRegexReplace(strUpdateDir, prevUpdatePattern, prevUpdateReplace)
                    objStU("UpdateDir", Nothing) = strUpdateDir
                    booModified = True
                End If
            End If
            ' A missing value and a True value both end up False. An existing False value leaves
            ' booModified unchanged.
            If objStU("UTbsMngRibbonVisible", Nothing) Is Nothing Then
                objStU("UTbsMngRibbonVisible", Nothing) = False
                booModified = True
            ElseIf CBool(CStr(objStU("UTbsMngRibbonVisible", True))) Then
                objStU("UTbsMngRibbonVisible", Nothing) = False
                booModified = True
            End If
            dic("DbDemo")(1) = CStr(objStU("DbDemo", ""))
            dic("DbStd")(1) = CStr(objStU("DbStd", ""))
            dic("DcXml")(1) = CStr(objStU("DcXml", ""))
            dic("RecycleBinDir")(1) = CStr(objStU("RecycleBinDir", ""))
            dic("UpdateDir")(1) = CStr(objStU("UpdateDir", ""))
            ' The file is saved once, and only if at least one setting changed.
            If booModified Then objStU.Save()
        End If
        ' This call runs even when the shared settings file does not exist. Each file is checked
        ' for existence later, in XmlFileChangeInfragisticsVersion2.
        XmlFilesChangeInfragisticsVersion2(strAllUserSettingsFileCam)
    End Sub

    ''' <summary>
    ''' Returns the part of a path below ComDocsDir or ComAppDataDir, checked in that order. It
    ''' returns "" when the path starts with neither root followed by a backslash.
    ''' </summary>
    Private Shared Function GetAppDirSub(ByVal strComDocsAppDir As String, _
                                         ByVal strComDocsDir As String, _
                                         ByVal strComAppDataDir As String) As String
        Dim strComAppDir As String = ""
        If strComDocsAppDir.StartsWith(strComDocsDir & "\", StringComparison.CurrentCultureIgnoreCase) Then
            strComAppDir = strComDocsDir
        ElseIf strComDocsAppDir.StartsWith(strComAppDataDir & "\", StringComparison.CurrentCultureIgnoreCase) Then
            strComAppDir = strComAppDataDir
        Else
            Return ""
        End If
        ' The +1 skips the separator. Root R and path R\A\B give "A\B".
        Return strComDocsAppDir.Substring(strComAppDir.Length + 1)
    End Function

    ''' <summary>
    ''' Collects the given file plus every file, of any extension, directly inside each immediate
    ''' subfolder of ComDocsAppUsersDir, and converts each one. If that folder does not exist, only
    ''' the given file is converted.
    ''' </summary>
    Public Shared Sub XmlFilesChangeInfragisticsVersion2(ByVal AllUserSettingsFile1 As String)
        Dim fileInfragisticsVersion As String
        Dim AppData1 As New List(Of String)(1)
        Dim UserSettingsFiles As New List(Of String)(1)
        UserSettingsFiles.Add(AllUserSettingsFile1)
        ' Only direct subfolders are scanned, and GetFiles below takes only their top-level files,
        ' so deeper levels are never converted.
        If Directory.Exists(ComDocsAppUsersDir) Then AppData1.AddRange(Directory.GetDirectories(ComDocsAppUsersDir, "*", SearchOption.TopDirectoryOnly))
        For Each Directory1 In AppData1
            UserSettingsFiles.AddRange(Directory.GetFiles(Directory1, "*", SearchOption.TopDirectoryOnly))
        Next
        For Each fileInfragisticsVersion In UserSettingsFiles
            XmlFileChangeInfragisticsVersion2(fileInfragisticsVersion)
        Next
    End Sub

    ''' <summary>
    ''' Returns True when any pattern matched. With bolSave False, the file is only tested and is
    ''' never written.
    ''' </summary>
    Public Shared Function XmlFileChangeInfragisticsVersion2(ByVal xmlFile As String, Optional ByVal bolSave As Boolean = True) As Boolean
        Try
            Dim FileEncoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Dim xmlFileContentsOld As String
            Dim xmlFileContentsChg As String
            ' These are the fixed target values. Text already carrying exactly these values is
            ' excluded by the lookaheads below.
            Dim strInfragisticsVersionPrevious As String = "25.2"
            Dim strInfragisticsVersionFile As String = "25.2.20252.41"
            Dim strInfragisticsVersionRegexList As New List(Of Tuple(Of String, String))
            ' This builds "(?!\.v25\.2\b)\.v\d\d\.\d\b". As a result ".v24.1" becomes ".v25.2",
            ' while ".v25.2" and ".v24.12" do not match.
            Dim strInfragisticsVersionFileAppearsRegex As String = "(?!\" & ".v" & strInfragisticsVersionPrevious.Replace(".", "\.") & "\b)" & "\.v\d\d\.\d\b"
            Dim strInfragisticsVersionFilePatternRegex As String = "Version\=(?!" & strInfragisticsVersionFile.Replace(".", "\.") & "\b)" & "\d\d\.\d.\d{3,6}.\d*\b"
            strInfragisticsVersionRegexList.Add(New Tuple(Of String, String)(strInfragisticsVersionFileAppearsRegex, ".v" & strInfragisticsVersionPrevious))
            strInfragisticsVersionRegexList.Add(New Tuple(Of String, String)(strInfragisticsVersionFilePatternRegex, "Version=" & strInfragisticsVersionFile))
            ' The function result serves as the changed flag and stays False unless a pattern
            ' matches.
            XmlFileChangeInfragisticsVersion2 = False
            ' A missing file returns False without any message.
            If Not File.Exists(xmlFile) Then Exit Function
            xmlFileContentsOld = File.ReadAllText(xmlFile, FileEncoding)
            xmlFileContentsChg = xmlFileContentsOld
            ' The second pattern runs on the output of the first, so a file needing both edits is
            ' fixed in one pass.
            For Each Pattern In strInfragisticsVersionRegexList
                If Text.GetRegexMatchesCount(xmlFileContentsChg, Pattern.Item1) > 0 Then
                    xmlFileContentsChg = Text.GetRegexReplace(xmlFileContentsChg, Pattern.Item1, Pattern.Item2)
                    XmlFileChangeInfragisticsVersion2 = True
                End If
            Next
            If bolSave Then
                If XmlFileChangeInfragisticsVersion2 Then
                    ' The file is rewritten only when its content changed, so unchanged files are
                    ' never touched.
                    File.WriteAllText(xmlFile, xmlFileContentsChg, FileEncoding)
                End If
            End If
        Catch ex As Exception
            ' Any read, regex or write error is shown modally, and the function then reports
            ' False.
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            XmlFileChangeInfragisticsVersion2 = False
        End Try
    End Function

End Class
