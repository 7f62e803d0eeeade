' Parses and checks command lines that start an external CAM program, and builds two shared
' DataTables that describe its machine environments. The DtCamMachine getter fills its table from
' DtPepsEnv, whose getter loads rows from the 32-bit registry view, then the 64-bit view, then the
' INI file in the Windows directory, so earlier sources win when IDs collide. Status values go to
' the current user's registry under a lock. The remaining methods find a running instance of the
' program, bring it to the front and post macro text to its window to import files.
Imports System.IO
Imports System.Collections.Specialized
Imports MelneNor
Imports MelneNor.Text
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports MelneNorIniFile
Imports EvteVik
Imports System.Text.RegularExpressions
Imports JalleLia

''' <summary>
''' Every member is Shared, so the two cached tables and the lock are process-wide and every caller
''' sees the same data.
''' </summary>
Public Class clsPeps
    ''' <summary>
    ''' The same subkey is read under LocalMachine (environments, single values) and written under
    ''' CurrentUser (status), in both registry views.
    ''' </summary>
    Const pRegSecKeyCamman As String = "Software\Lanvono\Camman"
    ''' <summary>
    ''' Nothing means "not built yet"; the DtPepsEnv getter builds it on first access, and assigning
    ''' Nothing through the setter forces a rebuild on the next read.
    ''' </summary>
    Private Shared _DtPepsEnv As DataTable = Nothing
    ''' <summary>
    ''' Built lazily by the DtCamMachine getter from DtPepsEnv; the setter can replace it or reset
    ''' it to Nothing.
    ''' </summary>
    Private Shared _DtCamMachine As DataTable = Nothing
    ''' <summary>
    ''' Serializes SetPepsCamStatus so that the registry writes and cfg-file writes for both views
    ''' finish as one unit per caller.
    ''' </summary>
    Private Shared ReadOnly _LockPepsCamStatus As New Object

    ''' <summary>
    ''' Returns the full path of the INI file when it exists and an empty string otherwise, so
    ''' callers can pass the result straight to File.Exists.
    ''' </summary>
    Public Shared Function GetCamPepsIni() As String
        Dim strFilename As String = "CamPeps.ini"
        ' If WinDir is unset, the If(...) yields "" and Path.Combine returns the bare file name,
        ' which File.Exists then resolves against the current directory.
        Dim strFile As String = Path.Combine(If(Environment.GetEnvironmentVariable("WinDir"), ""), strFilename)
        If File.Exists(strFile) Then
            Return strFile
        Else
            Return ""
        End If
    End Function
    '2023-08-07:
    Private Shared Function PepsProductVersionSupported(sFile As String) As Boolean
        Dim bRes, bVers As Boolean
        bVers = False
        Dim sPepsExeProductVersion As String = String.Empty
        bRes = EvteVik.MelneNorPeps.PepsProductVersionSupported(sFile, bVers, sPepsExeProductVersion)
        If bRes = False Then
            Dim strVer As String = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
            MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_CheckPepsVersion", "Bitte aktualisieren Sie Ihre CAMMAN Version!{0}{0}CAMMAN {3} unterstützt die PEPS Version {1} nicht!{0}{2}", vbCrLf, sPepsExeProductVersion, sFile, strVer), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
            PepsProductVersionSupported = False
        Else
            PepsProductVersionSupported = True
        End If
    End Function

    ''' <summary>
    ''' Checks a dictionary produced by GetPrgCallDic before it is used. "filename" must name an
    ''' existing file. If that file matches the configured program list, its version must be
    ''' supported and the "-d" directory and "-s" file must exist. Any other existing executable
    ''' passes without further checks. All problems are gathered and shown in one message box, and
    ''' the result is False.
    ''' </summary>
    Public Shared Function CheckPrgCall(ByVal dicPrg As System.Collections.Specialized.StringDictionary) As Boolean
        Try
            '>>Bsp: D:\Peps97WIN\SOLIDCUTA.exe -d. -s..\..\NC_Data1_FD.env -cSingle
            Dim strKey As String = ""
            Dim listError As New System.Collections.Generic.List(Of String)
            strKey = "filename"
            If dicPrg.ContainsKey(strKey) = True Then
                If File.Exists(dicPrg(strKey)) = True Then
                    ' Only calls recognised by IsPepsCall get the version check and the -d/-s
                    ' checks; any other program passes once its file exists.
                    If clsPeps.IsPepsCall(dicPrg(strKey)) = True Then
                        '2023-08-07:
                        If clsPeps.PepsProductVersionSupported(dicPrg(strKey)) = False Then
                            ' Leaves before the error-list message because
                            ' PepsProductVersionSupported has already shown its own message.
                            CheckPrgCall = False
                            Exit Function
                        End If
                        'PEPS Aufruf
                        strKey = "-d"
                        ' GetPrgCallDic stores switches under their lowercased form, so "-D" in
                        ' the original call is found here as "-d".
                        If dicPrg.ContainsKey(strKey) = True Then
                            If Directory.Exists(dicPrg(strKey)) = False Then
                                listError.Add(clsGlobal.Rm.GetString("Msg_CheckProgCall_Sys", " - Systemverzeichnis (-d):{0}'{1}'", vbTab, dicPrg(strKey)))
                            End If
                        Else
                            listError.Add(clsGlobal.Rm.GetString("Msg_CheckProgCall_Sys", " - Systemverzeichnis (-d):{0}'{1}'", vbTab, ""))
                        End If
                        strKey = "-s"
                        If dicPrg.ContainsKey(strKey) = True Then
                            If File.Exists(dicPrg(strKey)) = False Then
                                listError.Add(clsGlobal.Rm.GetString("Msg_CheckProgCall_Env", " - ENV-Datei (-s):{0}{0}'{1}'", vbTab, dicPrg(strKey)))
                            End If
                        Else
                            listError.Add(clsGlobal.Rm.GetString("Msg_CheckProgCall_Env", "  - ENV-Datei (-s):{0}{0}'{1}'", vbTab, ""))
                        End If
                    End If
                Else
                    listError.Add(clsGlobal.Rm.GetString("Msg_CheckProgCall_Prg", " - Progammaufruf:{0}'{1}'", vbTab, dicPrg(strKey)))
                End If
            Else
                listError.Add(clsGlobal.Rm.GetString("Msg_CheckProgCall_Prg", " - Progammaufruf:{0}'{1}'", vbTab, ""))
            End If
            ' An empty list means every applicable check passed; the caller receives True and no
            ' message is shown.
            If listError.Count = 0 Then
                CheckPrgCall = True
            Else
                MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_CheckProgCall_Check", "Folgende Angaben fehlen im Programmaufruf:{0}{1}{0}Abbrechen!", vbCrLf, String.Join(vbCrLf, listError.ToArray)), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                CheckPrgCall = False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Prüfung ob Programmaufruf einem PEPS-Aufruf entspricht.
    ''' </summary>
    ''' <param name="strVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsPepsCall(ByVal strVal As String) As Boolean
        Try
            Dim stExes As String = StA("PepsExes", "")
            IsPepsCall = MelneNor.Text.StrContainsVal(strVal, stExes)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits a raw command line into a StringDictionary with the keys "filename", lowercased
    ''' switches such as "-d", numeric keys for positional values, "prg" (a rebuilt command line)
    ''' and "args" (the raw text after the program). For example, D:\P\S.exe -d. -s..\a.env -cSingle
    ''' gives filename=D:\P\S.exe, -d=".", -s="..\a.env", -c="Single", prg="D:\P\S.exe -d . -s
    ''' ..\a.env -c Single" and args="-d. -s..\a.env -cSingle".
    ''' </summary>
    Public Shared Function GetPrgCallDic(ByVal strVal As String) As System.Collections.Specialized.StringDictionary
        Try
            'Aufruf ist Call & Cmd
            '"Universalprogramm startet mit Arbeitsvorbereitung (Call,Cmd) oder mit NC-Vorbereitung(Call,Cmd)", aber auch Call-File
            '
            '15.08.2019: Programmaufruf in Dictionary aufteilen
            'Group "1" = quoted argument
            Dim regexText As Regex = New Regex("""([^""]+)""|\s*([^""\s]+)")
            ' Each match is either a quoted run without inner quotes (group 1) or an unquoted run
            ' of non-space, non-quote characters, so a quoted path with blanks stays one token.
            Dim matches As MatchCollection = regexText.Matches(strVal)
            Dim strKey As String = ""
            Dim strVal2 As String = ""
            Dim strPrg As String = ""
            Dim strArgs As String = ""
            Dim listResult As New List(Of String)
            For Each oMatch As Match In matches
                'add arguments & parameters
                If listResult.Count > 0 And strArgs.Length = 0 Then
                    strArgs = strVal.Substring(oMatch.Index).Trim
                End If
                strVal2 = oMatch.ToString.Replace("""", "").Trim
                ' A quoted token made only of blanks trims to empty and is dropped.
                If strVal2.Length > 0 Then
                    'ersten Wert in Liste auf Index 0 als Prg definieren
                    If listResult.Count = 0 Then
                        listResult.Add(strVal2)
                    Else
                        'kann Parameter mit Wert sein
                        '-s....env
                        '-dX:\xy
                        If strVal2.IndexOf("-", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            If strVal2.Length <= 2 Then
                                'Parameter ohne Wert oder Parameterwert länger als 1 Zeichen
                                listResult.Add(strVal2)
                            Else
                                ' Only these six switch letters are split into switch and value;
                                ' for example "-sC:\x.env" becomes "-s" and "C:\x.env", while
                                ' "-xyz" stays one item.
                                If strVal2.IndexOf("-a", StringComparison.CurrentCultureIgnoreCase) = 0 _
                                    Or strVal2.IndexOf("-c", StringComparison.CurrentCultureIgnoreCase) = 0 _
                                    Or strVal2.IndexOf("-d", StringComparison.CurrentCultureIgnoreCase) = 0 _
                                    Or strVal2.IndexOf("-f", StringComparison.CurrentCultureIgnoreCase) = 0 _
                                    Or strVal2.IndexOf("-k", StringComparison.CurrentCultureIgnoreCase) = 0 _
                                    Or strVal2.IndexOf("-s", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                                    listResult.Add(strVal2.Substring(0, 2))
                                    listResult.Add(strVal2.Substring(2))
                                Else
                                    listResult.Add(strVal2)
                                End If
                            End If
                            'argument
                        ElseIf (strVal2.IndexOf("\", StringComparison.CurrentCultureIgnoreCase) > -1 _
                            Or strVal2.IndexOf(".", StringComparison.CurrentCultureIgnoreCase) > -1) _
                            And Not (strVal2.IndexOf("\\", StringComparison.CurrentCultureIgnoreCase) = 0 _
                                    Or strVal2.IndexOf(":\", StringComparison.CurrentCultureIgnoreCase) = 1 _
                                    Or strVal2.IndexOf("/", StringComparison.CurrentCultureIgnoreCase) = 0) Then
                            'Pfad ohne " (z.B. Command im Programmaufruf Mailclient) an den vorherigen Wert anhängen
                            listResult(listResult.Count - 1) = listResult(listResult.Count - 1) & " " & strVal2
                        Else
                            'z.B. PepsParam
                            listResult.Add(strVal2)
                        End If
                    End If
                End If
            Next
            'Dic Prepare:
            Dim dicPrg As New System.Collections.Specialized.StringDictionary
            ' Second pass: item 0 is the program, a switch takes the next item as its value, and
            ' everything else gets a key equal to the dictionary's current size.
            For i As Integer = 0 To listResult.Count - 1
                strVal2 = listResult(i)
                If i = 0 Then
                    strKey = "filename"
                    If dicPrg.ContainsKey(strKey) = False Then
                        dicPrg.Add(strKey, strVal2)
                    Else
                        'ERR
                    End If
                    ' Values containing blanks are quoted again in "prg" so the rebuilt line
                    ' splits the same way when it is run.
                    If strVal2.IndexOf(" ", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        strVal2 = """" & strVal2 & """"
                    End If
                    strPrg = strVal2
                ElseIf strVal2.IndexOf("-", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    ' A switch consumes the next item even if that item is itself a switch; a
                    ' switch in last position has no value and is stored as a positional entry
                    ' instead.
                    If (i + 1) < listResult.Count Then
                        strKey = strVal2.ToLower
                        ' Advancing the loop variable skips the value that has just been consumed,
                        ' so it is not processed again as an item of its own.
                        i = i + 1
                        strVal2 = listResult(i)
                        ' With repeated switches, the dictionary keeps the first value, but both
                        ' occurrences are still appended to "prg".
                        If dicPrg.ContainsKey(strKey) = False Then
                            dicPrg.Add(strKey, strVal2)
                        End If
                        If strVal2.IndexOf(" ", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            strVal2 = """" & strVal2 & """"
                        End If
                        strPrg = strPrg & " " & strKey & " " & strVal2
                    Else
                        ' Positional keys are the entry count, e.g. after "filename" and "-d" the
                        ' next free value gets key "2"; StringDictionary also lowercases every key
                        ' it stores.
                        strKey = dicPrg.Count.ToString
                        If dicPrg.ContainsKey(strKey) = False Then
                            dicPrg.Add(strKey, strVal2)
                        End If
                        If strVal2.IndexOf(" ", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            strVal2 = """" & strVal2 & """"
                        End If
                        strPrg = strPrg & " " & strVal2
                    End If
                Else
                    strKey = dicPrg.Count.ToString
                    If dicPrg.ContainsKey(strKey) = False Then
                        dicPrg.Add(strKey, strVal2)
                    End If
                    If strVal2.IndexOf(" ", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        strVal2 = """" & strVal2 & """"
                    End If
                    strPrg = strPrg & " " & strVal2
                End If
            Next
            'dic:
            strKey = "prg"
            If dicPrg.ContainsKey(strKey) = False Then
                dicPrg.Add(strKey, strPrg)
            Else
                'ERR
            End If
            ' "args" is empty when the input held only the program, because strArgs is set only
            ' from a second match onward.
            strKey = "args"
            If dicPrg.ContainsKey(strKey) = False Then
                dicPrg.Add(strKey, strArgs.Trim)
            Else
                'ERR
            End If
            GetPrgCallDic = dicPrg
        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' An empty result means the environment file has no "project=" entry; the other methods here
    ''' stop in that case.
    ''' </summary>
    Public Shared Function GetProjectSectionFromEnv(sEnv As String) As String
        Return TxtFile.ReadLine(sEnv, "project=")
    End Function
    ''' <summary>
    ''' Finds the INI file named in an environment file. It tries "pepsini=" and then "ini=",
    ''' expands %VAR% references and then %commondocs% (matched case-insensitively), and for a path
    ''' that does not exist tries it under sDirPeps and then under WINDIR. The last candidate is
    ''' returned even if it still does not exist, so callers must check it.
    ''' </summary>
    Public Shared Function GetPepsIniFromEnv(sEnv As String, sDirPeps As String) As String
        If GetProjectSectionFromEnv(sEnv).Length = 0 Then
            Return ""
        Else
            Dim sRes As String = TxtFile.ReadLine(sEnv, "pepsini=")
            '23.06.2023: keine pepsini= ?
            If sRes.Length = 0 Then
                sRes = TxtFile.ReadLine(sEnv, "ini=")
            End If
            If sRes.Length = 0 Then
                Return ""
            Else
                '%Env% expandieren
                If sRes.IndexOf("%") > -1 Then
                    ' ExpandEnvironmentVariables leaves unknown names such as %commondocs%
                    ' untouched, so the dedicated replacement below still finds them.
                    sRes = Environment.ExpandEnvironmentVariables(sRes)
                End If
                '%CommonDocs% expandieren
                If sRes.IndexOf("%commondocs%", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    sRes = Vb6Replace(sRes, "%commondocs%", EvteVik.ComDocsDir, 1, -1, StringComparison.CurrentCultureIgnoreCase)
                End If
                'relativen Pfad behandeln
                If Not File.Exists(sRes) Then
                    sRes = PathCombine(sDirPeps, sRes)
                End If
                If Not File.Exists(sRes) Then
                    sRes = PathCombine(Environment.GetEnvironmentVariable("WINDIR"), sRes)
                End If
                GetPepsIniFromEnv = sRes
            End If
        End If
    End Function

    ''' <summary>
    ''' Records the NC directory and its type in the project section of the environment's INI file.
    ''' It runs only when the "PepsIniSetDirNc" setting is true and quietly does nothing when the
    ''' project section or the INI file is missing.
    ''' </summary>
    Public Shared Sub PepsIniSetDirNc(ByVal sEnv As String, ByVal iDirType As Integer, ByVal sDirNc As String, ByVal sDirPeps As String)
        Try
            If Not CBool(StA("PepsIniSetDirNc", False)) Then
                Exit Sub
            End If
            Dim sProjectSection As String = GetProjectSectionFromEnv(sEnv)
            If sProjectSection.Length = 0 Then
                Exit Sub
            End If
            Dim sIni As String = GetPepsIniFromEnv(sEnv, sDirPeps)
            If File.Exists(sIni) = False Then
                Exit Sub
            End If
            MelneNorIniFile.WriteINIValue(sIni, sProjectSection, "CammanDirType", iDirType.ToString)
            MelneNorIniFile.WriteINIValue(sIni, sProjectSection, "CammanDirNc", sDirNc)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Puts quotes around $(FileName), or otherwise $(FullFileJob), when a blank precedes it, so a
    ''' path with blanks substituted later stays one argument. Doubled quotes are then collapsed, so
    ''' a placeholder that was already quoted ends up quoted once, e.g. x.exe "$(FileName)" goes to
    ''' x.exe ""$(FileName)"" and back to x.exe "$(FileName)".
    ''' </summary>
    Public Shared Function PepsCallSetQuoteMark(ByVal strPrgCall As String) As String
        '08.01.2020: Bei Call-File ist CAMFILEPATH mit Blank in Anführungszeichen zu setzen.
        'call peps with call file
        If strPrgCall.IndexOf(" $(FileName)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            ' The search needs a leading blank, but once it matches, every occurrence of the
            ' placeholder is wrapped, with case ignored.
            strPrgCall = Vb6Replace(strPrgCall,
                                    "$(FileName)",
                                    """$(FileName)""",
                                    1, -1, StringComparison.CurrentCultureIgnoreCase)
        ElseIf strPrgCall.IndexOf(" $(FullFileJob)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strPrgCall = Vb6Replace(strPrgCall,
                                    "$(FullFileJob)",
                                    """$(FullFileJob)""",
                                    1, -1, StringComparison.CurrentCultureIgnoreCase)
        End If
        '"" raus
        If strPrgCall.IndexOf("""""") > -1 Then
            ' Runs after the wrapping step on purpose: it removes the extra quote pair the
            ' wrapping added around an already quoted placeholder.
            strPrgCall = Vb6Replace(strPrgCall,
                                    """""",
                                    """",
                                    1, -1, StringComparison.CurrentCultureIgnoreCase)
        End If
        PepsCallSetQuoteMark = strPrgCall
    End Function
    ''' <summary>
    ''' Alle noch verbleibenden PEPS prozesse beenden (soll)
    ''' (SoliD CutA .net to do 'dienstbar')
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub PepsKillAll()
        Try
            'END. All left peps becomes dienstbar. If Solidcutter by default - we kill them when CAMMAN is closed.
            Dim arrPep As Process() = Common.ProcessesByName("solidcuta")
            For Each oPepsProc As Process In arrPep
                If clsProcess.MainWindowHandle(oPepsProc) = 0 Then
                    oPepsProc.Kill()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    'special functions
    Public Shared Property DtPepsEnv As DataTable
        Get
            ' The first read defines the columns and fills the table; later reads return the
            ' cached table.
            If _DtPepsEnv Is Nothing Then
                _DtPepsEnv = New DataTable
                With _DtPepsEnv
                    .Columns.Add("ID", GetType(String))
                    .Columns.Add("Name", GetType(String))
                    .Columns.Add("Check", GetType(Integer))
                    .Columns.Add("DNCCall", GetType(String))
                    .Columns.Add("ExportDirectory", GetType(String))
                    .Columns.Add("NcDirectory", GetType(String))
                    .Columns.Add("NcFileExtension", GetType(String))
                    .Columns.Add("NESTDistance", GetType(String))
                    .Columns.Add("NestingFileExtension", GetType(String))
                    .Columns.Add("OptimalNcFileExtension", GetType(String))
                    .Columns.Add("PepsDirectory", GetType(String))
                    .Columns.Add("PepsEnv", GetType(String))
                    .Columns.Add("PepsExe", GetType(String))
                    .Columns.Add("PepsFileExtension", GetType(String))
                    .Columns.Add("PepsPath", GetType(String))
                    .Columns.Add("Refcopy1", GetType(String))
                    .Columns.Add("SavePepsFileExtension", GetType(String))
                    .Columns.Add("SaveRefcopy1", GetType(String))
                    .Columns.Add("SetFileExtension", GetType(String))
                    .Columns.Add("IsX64", GetType(Boolean))
                    .Columns.Add("RegKey", GetType(String))
                    ' The ID primary key is what Rows.Find relies on in both fill methods to
                    ' detect environments that already exist.
                    .PrimaryKey = New DataColumn() {.Columns("ID")}
                End With
                ' The 32-bit view is read first, so a name that also exists in the 64-bit view
                ' keeps its plain ID there and the 64-bit row gets the suffix.
                Dim bolIsX64 As Boolean = False
                FillDtPepsEnvFromRegistry(bolIsX64) 'X86
                bolIsX64 = True
                FillDtPepsEnvFromRegistry(bolIsX64) 'X64
                ' INI sections come last and are skipped when their ID is already present, so
                ' registry entries win over the INI file.
                FillDtPepsEnvFromCamPeps()
            End If
            Return _DtPepsEnv
        End Get
        Set(value As DataTable)
            _DtPepsEnv = value
        End Set
    End Property
    ''' <summary>
    ''' Adds one row per subkey of the application key under LocalMachine in the chosen view,
    ''' copying only values whose names match a column. Name, IsX64 and RegKey record where the row
    ''' came from. Subkey names within one key are unique, so an ID collision can only come from an
    ''' earlier pass; the row then gets the view suffix, e.g. "Laser" and "Laser_X64".
    ''' </summary>
    Private Shared Sub FillDtPepsEnvFromRegistry(ByRef bolIsX64 As Boolean)
        '24.07.2023:
        Dim arc As String = "_X86"
        Dim reg As Microsoft.Win32.RegistryView = Microsoft.Win32.RegistryView.Registry32
        If bolIsX64 = True Then '2023-08-14:
            arc = "_X64"
            reg = Microsoft.Win32.RegistryView.Registry64
        End If
        'siehe auch: GetCammanValueX
        'Read from registry:
        Dim regKey2 As Microsoft.Win32.RegistryKey
        Dim regKey0 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, reg)
        If Not regKey0 Is Nothing Then
            Dim regKey1 As Microsoft.Win32.RegistryKey = regKey0.OpenSubKey(pRegSecKeyCamman, False)
            If Not regKey1 Is Nothing Then
                For Each stm As String In regKey1.GetSubKeyNames
                    regKey2 = regKey1.OpenSubKey(stm, False)
                    If Not regKey2 Is Nothing Then
                        Dim arrValueNames As String() = regKey2.GetValueNames
                        Dim dr As DataRow = _DtPepsEnv.NewRow
                        For Each stName As String In arrValueNames
                            ' Registry values with no matching column are ignored; columns with no
                            ' matching value keep their DBNull default.
                            If dr.Table.Columns.Contains(stName) Then
                                dr(stName) = regKey2.GetValue(stName, DBNull.Value)
                            End If
                        Next
                        If _DtPepsEnv.Rows.Find(stm) Is Nothing Then
                            dr("ID") = stm
                        Else
                            dr("ID") = stm & arc
                        End If
                        dr("Name") = stm
                        dr("IsX64") = bolIsX64
                        dr("RegKey") = pRegSecKeyCamman
                        _DtPepsEnv.Rows.Add(dr)
                        regKey2.Close()
                    End If
                Next
                regKey1.Close()
            End If
            regKey0.Close()
            ' Marks the loaded rows as unchanged, so later edits can be told apart from the loaded
            ' state.
            _DtPepsEnv.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Adds one row per section of the INI file in the Windows directory, skipping the "camman"
    ''' section and blank section names. Rows from this source are marked IsX64=False with a null
    ''' RegKey.
    ''' </summary>
    Private Shared Sub FillDtPepsEnvFromCamPeps()
        Dim bolIsX64 As Boolean = False
        Dim strFileIni As String = GetCamPepsIni()
        Dim sKeysExclude As New StringCollection
        Dim strFileA As StringCollection
        Dim dicPepsEnvColumns As Dictionary(Of String, String)
        Dim dr As DataRow
        Dim arrEnv1() As String
        If File.Exists(strFileIni) Then
            strFileA = MelneNorIniFile.GetINISectionNames(strFileIni)
            For Each strItem As String In strFileA
                If strItem.Trim.ToLower = "camman" Then
                Else
                    If strItem.Trim.Length > 0 Then
                        Dim strFileA2 As StringCollection
                        strFileA2 = MelneNorIniFile.GetINISection(strFileIni, strItem)
                        dicPepsEnvColumns = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        For Each sKeyVal As String In strFileA2
                            ' With a limit of 2 the split happens only at the first "=", so values
                            ' may contain "="; "Key=" leaves one element after empty entries are
                            ' removed and is ignored.
                            arrEnv1 = sKeyVal.Split("=", 2, StringSplitOptions.RemoveEmptyEntries)
                            If arrEnv1.Length = 2 Then
                                ' The dictionary ignores case, so a repeated key keeps its first
                                ' value, e.g. "PepsExe=a" followed by "pepsexe=b" keeps "a".
                                If Not dicPepsEnvColumns.ContainsKey(arrEnv1(0)) Then
                                    dicPepsEnvColumns.Add(arrEnv1(0), arrEnv1(1))
                                End If
                            End If
                        Next
                        dr = _DtPepsEnv.NewRow
                        For Each pair As KeyValuePair(Of String, String) In dicPepsEnvColumns
                            If dr.Table.Columns.Contains(pair.Key) Then
                                ' Only values made of blanks reach here as blank (fully empty ones
                                ' were dropped by the split), and they are stored as DBNull.
                                If pair.Value.Trim.Length = 0 Then
                                    dr(pair.Key) = DBNull.Value
                                Else
                                    dr(pair.Key) = pair.Value
                                End If
                            End If
                        Next
                        dr("ID") = strItem.Trim
                        dr("Name") = strItem.Trim
                        dr("IsX64") = bolIsX64
                        dr("RegKey") = DBNull.Value
                        ' The table compares IDs without case by default, so a section "laser" is
                        ' skipped when the registry already provided "Laser".
                        If _DtPepsEnv.Rows.Find(dr("ID")) Is Nothing Then
                            _DtPepsEnv.Rows.Add(dr)
                        End If
                    End If
                End If
            Next
            _DtPepsEnv.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Reads a single value from the application's LocalMachine key. When the library reports a
    ''' 64-bit setup, the 64-bit view is tried first and the 32-bit view is used only if that gives
    ''' "". The result is "" when neither view has the value.
    ''' </summary>
    Public Shared Function GetCammanValue(name As String) As String
        Dim temp As String = ""
        If EvteVik.MelneNorPeps.X64 = True Then
            temp = GetCammanValueX(name, True)
            If temp.Length > 0 Then
                Return temp
            End If
        End If
        temp = GetCammanValueX(name, False)
        Return temp
    End Function
    ''' <summary>
    ''' Opens the key read-only in the requested view; a missing key or value yields "", the default
    ''' passed to GetValue.
    ''' </summary>
    Public Shared Function GetCammanValueX(name As String, bolIsX64 As Boolean) As String
        Dim returnValue As String = ""
        'siehe auch: Private Sub FillDtPepsEnvFromRegistry(ByRef bolIsX64 As Boolean)
        Dim regKey2 As Microsoft.Win32.RegistryKey
        '16.06.2023:
        Dim reg As Microsoft.Win32.RegistryView = Microsoft.Win32.RegistryView.Registry32
        If bolIsX64 = True Then
            reg = Microsoft.Win32.RegistryView.Registry64
        End If
        Dim regKey0 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, reg)
        If Not regKey0 Is Nothing Then
            regKey2 = regKey0.OpenSubKey(pRegSecKeyCamman, False)
            If Not regKey2 Is Nothing Then
                returnValue = regKey2.GetValue(name, "")
                regKey2.Close()
            End If
            regKey0.Close()
        End If
        GetCammanValueX = returnValue
    End Function

    ''' <summary>
    ''' Takes the connection details from objDc, or empty strings when it is Nothing, then writes
    ''' the status under the lock: first to the 64-bit view when the library reports 64-bit, then
    ''' always to the 32-bit view.
    ''' </summary>
    Public Shared Sub SetPepsCamStatus(bolActive As Boolean, objDc As BrariTro.BrariTroCls)
        Dim strComDocsAppDir As String = EvteVik.ComDocsAppDir
        Dim strAppDir As String = AppDir()
        Dim strDataSource As String = String.Empty
        Dim strDataProvider As String = String.Empty
        Dim strCnnStrEncrypt As String = String.Empty
        Dim strDataSourceFile As String = String.Empty
        If Not objDc Is Nothing Then
            strDataSource = objDc.DataSource
            strDataProvider = objDc.DataProvider
            strCnnStrEncrypt = objDc.CnnStrEncrypt
            strDataSourceFile = objDc.DataSourceFile
        End If
        '
        ' The data windows' load tasks set the status at once; Mono's registry and camman.cfg take one at a time.
        SyncLock _LockPepsCamStatus
            If EvteVik.MelneNorPeps.X64 = True Then
                SetPepsCamStatusX(bolActive, strComDocsAppDir, strAppDir, strDataSource, strDataProvider, strCnnStrEncrypt, strDataSourceFile, True)
            End If
            SetPepsCamStatusX(bolActive, strComDocsAppDir, strAppDir, strDataSource, strDataProvider, strCnnStrEncrypt, strDataSourceFile, False)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Writes status values below the application key for the current user in one registry view,
    ''' creating the key if needed. When active, it sets Active to "2" and stores PATH, EXE, the
    ''' data-source values and two database entries in the cfg file under strComDocsAppDir. When
    ''' inactive, it sets Active to "1" and updates only PATH and EXE, leaving the data-source
    ''' entries as they were.
    ''' </summary>
    Public Shared Sub SetPepsCamStatusX(bolActive As Boolean, _
                                        strComDocsAppDir As String, _
                                        strAppDir As String, _
                                        strDataSource As String, _
                                        strDataProvider As String, _
                                        strCnnStrEncrypt As String, _
                                        strDataSourceFile As String, _
                                        bolIsX64 As Boolean)

        Try
            Dim regKey3 As Microsoft.Win32.RegistryKey
            Dim reg As Microsoft.Win32.RegistryView = Microsoft.Win32.RegistryView.Registry32
            If bolIsX64 = True Then
                reg = Microsoft.Win32.RegistryView.Registry64
            End If
            Dim regKey0 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, reg)
            If Not regKey0 Is Nothing Then
                regKey3 = regKey0.OpenSubKey(pRegSecKeyCamman, True)
                If regKey3 Is Nothing Then
                    regKey3 = regKey0.CreateSubKey(pRegSecKeyCamman)
                End If
                If bolActive = True Then
                    ' Each value is rewritten only when the stored value compares unequal, so
                    ' unchanged entries are not written again on every call.
                    If regKey3.GetValue("Active") <> 2 Then
                        regKey3.SetValue("Active", "2")
                    End If
                    If regKey3.GetValue("PATH") <> strComDocsAppDir Then
                        regKey3.SetValue("PATH", strComDocsAppDir)
                    End If
                    If regKey3.GetValue("EXE") <> strAppDir Then
                        regKey3.SetValue("EXE", strAppDir)
                    End If
                    If regKey3.GetValue("DataSource") <> strDataSource Then
                        regKey3.SetValue("DataSource", strDataSource)
                    End If
                    If regKey3.GetValue("DataProvider") <> strDataProvider Then
                        regKey3.SetValue("DataProvider", strDataProvider)
                    End If
                    If regKey3.GetValue("CnnStr") <> strCnnStrEncrypt Then
                        regKey3.SetValue("CnnStr", strCnnStrEncrypt)
                    End If
                    'MACH_DB.INI
                    'schreiben
                    '[CAMMAN] DbNameCurrent='D:\CAMMAN\peps_mach.mdb'
                    Dim strFileIni As String = PathCombine(strComDocsAppDir, "camman.cfg")
                    ' Both keys in the CAMMAN section receive the same file path.
                    MelneNorIniFile.WriteINIValue(strFileIni, "CAMMAN", "DbNameCurrent", strDataSourceFile)
                    MelneNorIniFile.WriteINIValue(strFileIni, "CAMMAN", "DBName", strDataSourceFile)
                Else
                    If regKey3.GetValue("Active") <> 1 Then
                        regKey3.SetValue("Active", "1")
                    End If
                    If regKey3.GetValue("PATH") <> strComDocsAppDir Then
                        regKey3.SetValue("PATH", strComDocsAppDir)
                    End If
                    If regKey3.GetValue("EXE") <> strAppDir Then
                        regKey3.SetValue("EXE", strAppDir)
                    End If
                End If
                regKey3.Close()
                regKey0.Close()
            End If
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so SetPepsCamStatus always returns
            ' normally and releases its lock.
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub


    ''' <summary>
    ''' The first read builds the machine table with the Machine schema and one row per environment;
    ''' reading it also builds DtPepsEnv if that has not happened yet.
    ''' </summary>
    Public Shared Property DtCamMachine As DataTable
        '
        Get
            If _DtCamMachine Is Nothing Then
                Dim dsNcData As New JalleLia.DsNcData
                dsNcData.Localize()
                ' Clone copies only the structure of the localized Machine table, with no rows, so
                ' every row comes from FillDtCamMachineFromDtPepsEnv.
                _DtCamMachine = DirectCast(dsNcData, DataSet).Tables("Machine").Clone
                FillDtCamMachineFromDtPepsEnv()
            End If
            Return _DtCamMachine
        End Get
        Set(value As DataTable)
            _DtCamMachine = value
        End Set
    End Property
    ''' <summary>
    ''' Turns each environment row into a Machine row. It builds a PepsCall template from the exe,
    ''' path and env values plus the "PepsCmdArgs" setting, copies the extension and directory
    ''' columns, fixes the dat and cfg extensions, and trims over-long strings with DrMCheck.
    ''' </summary>
    Private Shared Sub FillDtCamMachineFromDtPepsEnv()
        Dim strCmdArgs As String = StA("PepsCmdArgs", "")
        For Each dr As DataRow In DtPepsEnv.Rows
            Dim drCammachine As DataRow = _DtCamMachine.NewRow
            drCammachine("Machine") = dr("ID")
            drCammachine("DirectoryType") = 1 '1=NC 3=SET
            Dim arrEnvValues As New List(Of String)
            arrEnvValues.Add(NZ(dr("PepsExe"), ""))
            arrEnvValues.Add(NZ(dr("PepsPath"), ""))
            arrEnvValues.Add(NZ(dr("PepsEnv"), ""))
            ' Text after the last "-c" is treated as extra call parameters only if it comes after
            ' the last ".env", so a "-c" inside the path is ignored. For example, "D:\x\m.env
            ' -cSolid" splits into "D:\x\m.env" and "-cSolid", while in "D:\a-cfg\m.env" the "-c"
            ' comes before ".env" and the value stays whole.
            Dim iPepsParams As Integer = arrEnvValues(2).LastIndexOf("-c", StringComparison.CurrentCultureIgnoreCase)
            Dim iEnvExt As Integer = arrEnvValues(2).LastIndexOf(".env", StringComparison.CurrentCultureIgnoreCase)
            If iPepsParams > -1 Then
                If iPepsParams < iEnvExt Then
                    iPepsParams = -1
                End If
            End If
            If iPepsParams > -1 Then
                'Environmentdatei mit Parameter
                '...team_so_1013.env -cSolid ...
                arrEnvValues.Add(arrEnvValues(2).Substring(iPepsParams))
                arrEnvValues(2) = arrEnvValues(2).Remove(iPepsParams)
            End If
            ' Quotes, braces and outer blanks are removed from every part, including the split-off
            ' parameters.
            For iEnv As Integer = 0 To arrEnvValues.Count - 1
                arrEnvValues(iEnv) = arrEnvValues(iEnv).Replace("""", "")
                arrEnvValues(iEnv) = arrEnvValues(iEnv).Trim
                arrEnvValues(iEnv) = arrEnvValues(iEnv).Replace("{", "")
                arrEnvValues(iEnv) = arrEnvValues(iEnv).Replace("}", "")
            Next

            ' Only exe, path and env (indexes 0 to 2) are quoted again when they contain blanks;
            ' the split-off parameters stay unquoted.
            For iEnv As Integer = 0 To 2
                'Werte mit Blank in Anführungszeichen setzen
                arrEnvValues(iEnv) = arrEnvValues(iEnv).Replace("""", "")
                If arrEnvValues(iEnv).IndexOf(" ", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    arrEnvValues(iEnv) = """" & arrEnvValues(iEnv) & """"
                End If
            Next

            '24.03.2021: Path bereinigen:
            arrEnvValues(1) = PathPurge(arrEnvValues(1))
            ' Without split-off parameters the call uses -c$(Country); otherwise the parameters
            ' from the env value take that place. For example, exe C:\P\s.exe, path C:\P and env
            ' "C:\E\m.env -cSolid" give C:\P\s.exe -d<path> -sC:\E\m.env -cSolid $(FileName), with
            ' <path> as PathPurge returns it, and an empty PepsCmdArgs is removed by Trim.
            If iPepsParams = -1 Then
                drCammachine("PepsCall") = String.Format("{0} -d{1} -s{2} -c$(Country) $(FileName) {3}", _
                                                         arrEnvValues(0), _
                                                         arrEnvValues(1), _
                                                         arrEnvValues(2), _
                                                         strCmdArgs).Trim
            Else
                drCammachine("PepsCall") = String.Format("{0} -d{1} -s{2} {3} $(FileName) {4}", _
                                                         arrEnvValues(0), _
                                                         arrEnvValues(1), _
                                                         arrEnvValues(2), _
                                                         arrEnvValues(3), _
                                                         strCmdArgs).Trim
            End If

            drCammachine("PepsDirectory") = NZ(dr("PepsDirectory"), DBNull.Value)
            drCammachine("PepsFileExtension") = NZ(dr("PepsFileExtension"), DBNull.Value)
            drCammachine("PepsBakFileExtension") = NZ(dr("SavePepsFileExtension"), DBNull.Value)
            drCammachine("PepsRefFileExtension") = NZ(dr("RefCopy1"), DBNull.Value)
            drCammachine("PepsRefBakFileExtension") = NZ(dr("SaveRefCopy1"), DBNull.Value)
            drCammachine("NcDirectory") = NZ(dr("NcDirectory"), DBNull.Value)
            drCammachine("NcFileExtension") = NZ(dr("NCFileExtension"), DBNull.Value)
            drCammachine("SetFileExtension") = NZ(dr("SetFileExtension"), DBNull.Value)
            drCammachine("DatFileExtension") = "dat"
            drCammachine("NestFileExtension") = "cfg"
            drCammachine("OptNcDirectory") = DBNull.Value
            'Peps 6: Das optimale Format ist nicht mehr "GI8".
            drCammachine("OptNcFileExtension") = NZ(dr("OptimalNcFileExtension"), DBNull.Value)

            ' Quotes and outer blanks are removed; an empty result is stored as DBNull so an empty
            ' string never ends up in DncCall.
            Dim strDncCall As String = NZ(dr("DncCall"), "")
            strDncCall = strDncCall.Replace("""", "").Trim
            If strDncCall.Length = 0 Then
                drCammachine("DncCall") = DBNull.Value
            Else
                drCammachine("DncCall") = strDncCall
            End If
            drCammachine("TemplateFile") = DBNull.Value
            'neuer: 05.06.2020:
            drCammachine("NcExportDirectory") = NZ(dr("ExportDirectory"), DBNull.Value)
            '
            Dim listExt As New List(Of String)
            ' The list joins the non-null NC, SET and DAT extensions with ";", e.g. "nc;dat" when
            ' no SET extension is configured.
            If Not drCammachine("NcFileExtension") Is DBNull.Value Then
                listExt.Add(drCammachine("NcFileExtension").ToString)
            End If
            If Not drCammachine("SetFileExtension") Is DBNull.Value Then
                listExt.Add(drCammachine("SetFileExtension").ToString)
            End If
            If Not drCammachine("DatFileExtension") Is DBNull.Value Then
                listExt.Add(drCammachine("DatFileExtension").ToString)
            End If
            If listExt.Count > 0 Then
                drCammachine("NcExportFileExtensions") = String.Join(";", listExt.ToArray)
            End If
            '
            drCammachine("ExportDirectory") = DBNull.Value 'Knopf "Import" (max. 3 PEPS)
            drCammachine("Machineextra01") = DBNull.Value
            drCammachine("Machineextra02") = DBNull.Value
            drCammachine("Machineextra03") = DBNull.Value
            'max. len check:
            DrMCheck(drCammachine)
            _DtCamMachine.Rows.Add(drCammachine)
        Next
        _DtCamMachine.AcceptChanges()
    End Sub
    ''' <summary>
    ''' For string columns with a MaxLength of 255 or less, shortens non-null values longer than the
    ''' column allows. It first applies PathInsertPlaceholder; if the value is still too long, it
    ''' puts "?" in front and cuts to MaxLength. For example, with MaxLength 10 a 14-character
    ''' result becomes "?" plus its first 9 characters, and the tail is lost.
    ''' </summary>
    Private Shared Sub DrMCheck(ByRef dr As DataRow)
        With dr
            For Each oCol As DataColumn In .Table.Columns
                If oCol.DataType Is GetType(String) Then
                    If oCol.MaxLength <= 255 Then
                        If Not IsDBNull(dr(oCol.ColumnName)) Then
                            If dr(oCol.ColumnName).ToString.Length > oCol.MaxLength Then
                                Dim sText As String = dr(oCol.ColumnName).ToString
                                sText = PathInsertPlaceholder(sText)
                                If sText.Length > oCol.MaxLength Then
                                    sText = "?" & sText
                                    sText = sText.Substring(0, oCol.MaxLength)
                                End If
                                dr(oCol.ColumnName) = sText
                            End If
                        End If
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Fügt Einlegedaten mit Hilfe des Makros "@@vdmins" in den aktuellen Peps-Job ein (einfache Methode, wenn andere Methoden nicht zuverlässig funktionieren)
    ''' </summary>
    ''' <param name="objCamData"></param>
    ''' <param name="strFullFile">Pfad und Namen des FigIns-Files (falls einen anderen Namen als jenen, der sich aus dem CamJob-Namen ergibt, verwendet werden soll)</param>
    ''' <remarks></remarks>
    Public Shared Sub FigInsert(ByRef objCamData As JalleLia.CamData, ByVal strFullFile As String)
        Try
            If objCamData Is Nothing Then
                Exit Sub
            End If
            If strFullFile.Length = 0 Then
                Dim strCamFileJob As String = objCamData.GetFile("FullFileJob")
                Dim arrExt As String = StA("PepsMacroFigInsExts", Nothing)
                strFullFile = GetFirstFileWithExt(strCamFileJob, arrExt)
            End If
            If Not File.Exists(strFullFile) Then
                Exit Sub
            End If
            ' GetProId shows its own messages and returns 0 when no instance is running, the user
            ' cancels or the version is unsupported.
            Dim intProId As Integer = GetProId()
            If intProId = 0 Then
                Exit Sub
            End If
            Dim hWnd As IntPtr = Pro.GetProcessIdHwnd(intProId)
            PepsAppActivate(intProId)
            ' Two Escape messages go to the window before the macro text, each with the shared
            ' sleep and DoEvents settings from clsGlobal.
            WinApi.PostMessageEsc(hWnd, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
            WinApi.PostMessageEsc(hWnd, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
            Dim strMacroFigIns As String = StA("PepsMacroFigIns", "")
            If strMacroFigIns.Length = 0 Then
                strMacroFigIns = "call @@vdmins '{0}'"
            End If
            ' The template may use {0}, $(FullFileJob) or both; for example, the default with
            ' D:\Jobs\part.ext gives call @@vdmins 'D:\Jobs\part.ext'.
            If strMacroFigIns.IndexOf("{0}") > -1 Then
                strMacroFigIns = String.Format(strMacroFigIns, strFullFile)
            End If
            ' CompareMethod.Text matches the placeholder regardless of case.
            strMacroFigIns = Replace(strMacroFigIns, "$(FullFileJob)", strFullFile, 1, -1, CompareMethod.Text)
            WinApi.PostMessage(hWnd, strMacroFigIns, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Führt einen Datei-Import mittels Makro aus (z.B. HP-GL Fileimport (@@hpimnc)
    ''' </summary>
    ''' <param name="objCamData"></param>
    ''' <param name="strFullFile">Pfad und Namen des zu importierenden Files (falls einen anderen Namen als jenen, der sich aus dem CamJob-Namen ergibt, verwendet werden soll)</param>
    ''' <remarks></remarks>
    Public Shared Sub FileImport(ByRef objCamData As JalleLia.CamData, ByVal strFullFile As String)
        Try
            If objCamData Is Nothing Then
                Exit Sub
            End If
            If strFullFile.Length = 0 Then
                ' The job path with its extension changed to .xxx (e.g. D:\Jobs\A.job becomes
                ' D:\Jobs\A.xxx) is the base name handed to GetFirstFileWithExt.
                strFullFile = Path.ChangeExtension(objCamData.GetFile("FullFileJob"), ".xxx")
                Dim arrExt As String = StA("PepsFileImportExts", Nothing)
                strFullFile = GetFirstFileWithExt(strFullFile, arrExt)
            End If
            If Not File.Exists(strFullFile) Then
                Exit Sub
            End If
            Dim intProId As Integer = GetProId()
            If intProId = 0 Then
                Exit Sub
            End If
            Dim hWnd As IntPtr = Pro.GetProcessIdHwnd(intProId)
            PepsAppActivate(intProId)
            WinApi.PostMessageEsc(hWnd, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
            WinApi.PostMessageEsc(hWnd, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
            Dim strMacroFileImport As String = StA("PepsMacroFileImport", "")
            If strMacroFileImport.Length = 0 Then
                strMacroFileImport = "call @@FileImport '{0}' ''"
            End If
            If strMacroFileImport.IndexOf("{0}") > -1 Then
                strMacroFileImport = String.Format(strMacroFileImport, strFullFile)
            End If
            strMacroFileImport = Replace(strMacroFileImport, "$(FullFileJob)", strFullFile, 1, -1, CompareMethod.Text)
            WinApi.PostMessage(hWnd, strMacroFileImport, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the target process among those matching "PepsExes". With none it shows a message; with
    ''' one it uses that process; with several it asks the user. The result is 0 when the version
    ''' check fails or the user cancels.
    ''' </summary>
    Private Shared Function GetProId() As Integer
        'Ermitteln ProId
        Dim intProId As Integer = 0
        'Untersuchen ob peps läuft
        Dim stPepsExe As String = StA("PepsExes", "")
        Dim listProc As List(Of Process) = Pro.GetListProcessesByNames(stPepsExe)
        If listProc.Count = 0 Then
            MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_PepsNotOpen", "PEPS ist nicht geöffnet!"), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
            Return 0
        ElseIf listProc.Count = 1 Then
            '2023-08-07:
            If PepsProductVersionSupported(clsProcess.ProcessExecutablePath(listProc(0))) = True Then
                intProId = listProc(0).Id
            End If
        Else
            'Auswahl welches peps offen sein soll
            Dim f As New dlgPro
            f.ListBox1.SelectionMode = SelectionMode.One
            f.ListBox1.Items.Clear()
            For Each proc As Process In listProc
                f.ListBox1.Items.Add(clsProcess.MainWindowTitle(proc))
            Next
            If f.ListBox1.Items.Count > 0 Then
                ' The last instance in the list is preselected, so confirming the dialog without
                ' changes picks it.
                f.ListBox1.SelectedIndex = f.ListBox1.Items.Count - 1
            End If
            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                '2023-08-07:
                If PepsProductVersionSupported(clsProcess.ProcessExecutablePath(listProc(f.ListBox1.SelectedIndex))) = True Then
                    intProId = listProc(f.ListBox1.SelectedIndex).Id
                End If
            Else
                Return 0
            End If
            f = Nothing
        End If
        Return intProId
    End Function
    ''' <summary>
    ''' Returns the ID of the first running instance whose window title begins with "&lt;name&gt; -
    ''' " or contains "\&lt;name&gt; - ", ignoring case, where &lt;name&gt; is camFile without
    ''' folder and extension. It returns 0 when there is no match. For example, D:\Jobs\Bracket.job
    ''' matches "Bracket - ..." and "D:\Jobs\Bracket - ...". No version check is made here.
    ''' </summary>
    Public Shared Function GetProIdByCamFile(camFile As String) As Integer
        Dim CamFileTitle As String = Path.GetFileNameWithoutExtension(camFile)
        Dim intProId As Integer = 0
        Dim stPepsExe As String = StA("PepsExes", "")
        Dim listProc As List(Of Process) = Pro.GetListProcessesByNames(stPepsExe)
        For Each proc As Process In listProc
            Dim strTitle As String = clsProcess.MainWindowTitle(proc)
            If strTitle.StartsWith(CamFileTitle & " - ", StringComparison.CurrentCultureIgnoreCase) OrElse
               strTitle.IndexOf("\" & CamFileTitle & " - ", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                intProId = proc.Id
                Return intProId
            End If
        Next
        Return intProId
    End Function

    ''' <summary>
    ''' Führt einen CAD-File-Import via Peps-Makro direkt aus (aufgerufen vom Programm 'CamMan CADlog')
    ''' </summary>
    ''' <param name="camFile"></param>
    ''' <param name="cadFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FileImportCad(camFile As String, cadFile As String) As Boolean
        Try
            If Not File.Exists(cadFile) Then
                MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_CamCadLogCadIsMissing", "Das CAD-Dateil: '{0}' fehlt!", cadFile), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                Return False
            End If
            Dim intProId As Integer = GetProIdByCamFile(camFile)
            If intProId = 0 Then
                Dim stTitle As String = Path.GetFileNameWithoutExtension(camFile)
                MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_PepsNotOpen2", "PEPS '{0}' ist nicht geöffnet!", stTitle), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                Return False
            End If
            Dim hWnd As IntPtr = Pro.GetProcessIdHwnd(intProId)
            PepsAppActivate(intProId)
            WinApi.PostMessageEsc(hWnd, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
            WinApi.PostMessageEsc(hWnd, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
            Dim strMacroFileImport As String = StA("PepsMacroFileImport", "")
            If strMacroFileImport.Length = 0 Then
                strMacroFileImport = "call @@FileImport '{0}' ''"
            End If
            If strMacroFileImport.IndexOf("{0}") > -1 Then
                strMacroFileImport = String.Format(strMacroFileImport, cadFile)
            End If
            strMacroFileImport = Replace(strMacroFileImport, "$(FullFileJob)", cadFile, 1, -1, CompareMethod.Text)
            WinApi.PostMessage(hWnd, strMacroFileImport, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
            '
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Brings the process's window to the front in two ways; errors from either step are ignored so
    ''' callers go on to post their messages.
    ''' </summary>
    Public Shared Sub PepsAppActivate(intProId As Integer)
        Try
            WinApi.ActivateWindowProcesssId(intProId)
            AppActivate(intProId)
        Catch ex As Exception
        End Try
    End Sub
End Class
