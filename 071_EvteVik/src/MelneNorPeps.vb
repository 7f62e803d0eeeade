' Discovers installed versions of a program under the local machine registry, reading the 32-bit
' view and then the 64-bit view, and caches one row per version and view in a shared DataTable.
' The DtPeps getter builds that table on first use, so the first GetId* query or placeholder
' expansion performs the registry scan. The GetId* queries choose a row ID by sorting on a
' zero-padded ExeVersion, and PathReplacePlaceholder uses those IDs to turn path placeholders into
' folders from the matching rows. PepsProductVersionSupported judges an executable by its version
' resource and bitness without the table, and GetPepsExeFromRegistry reads a COM server path.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Data
Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.Text
Imports MelneNorResources

Public Class MelneNorPeps
    ''' <summary>
    ''' Subkey under HKEY_LOCAL_MACHINE whose child keys, one per version, are read by
    ''' FillDtPepsFromRegistry.
    ''' </summary>
    Private Const pRegSecKeyCadCamClassic As String = "Software\Lanvono\CadCamClassic"
    Private Const pRegSecKeyLanvono As String = "Software\Lanvono"

    ''' <summary>
    ''' Architecture switches read by PepsProductVersionSupported; both start True and nothing in
    ''' this class changes them, so neither bitness is rejected.
    ''' </summary>
    Private Shared _X32 As Boolean = True
    Private Shared _X64 As Boolean = True

    Public Shared ReadOnly Property X32() As Boolean
        Get
            Return _X32
        End Get
    End Property

    Public Shared ReadOnly Property X64() As Boolean
        Get
            Return _X64
        End Get
    End Property

    ''' <summary>
    ''' True when the path ends with the fixed tail below, compared case-insensitively; a Nothing
    ''' path throws inside the Try and yields False.
    ''' </summary>
    Private Shared Function IsPentaCutOrTubeCut(ByVal sFile As String) As Boolean
        Try
            Return sFile.EndsWith("p\system\solidcuta.exe", StringComparison.CurrentCultureIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns whether the executable's bitness and product version fall within the accepted range,
    ''' and reports through ByRef its bitness and a display version such as "2025.1.0.0 (x64)".
    ''' Files matched by IsPentaCutOrTubeCut return True at once, leaving both ByRef arguments as
    ''' the caller passed them.
    ''' </summary>
    Public Shared Function PepsProductVersionSupported(ByVal sFile As String, ByRef bFileIs64 As Boolean, ByRef sProductVersion As String) As Boolean
        Dim iPepsProductVersionMajorAllowed As Integer = 2026 '2026 is the last version
        Dim iPepsProductVersionMinorAllowed As Integer = 11
        Dim iPepsProductVersionPrivAllowed As Integer = 0

        ' Resolves a relative path against the current directory so the suffix test sees the full
        ' path; an invalid path throws here, outside any Try.
        sFile = System.IO.Path.GetFullPath(sFile)
        If IsPentaCutOrTubeCut(sFile) = True Then
            Return True
        End If

        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(sFile)

        bFileIs64 = EvteVik.CheckIsFile64Bit(sFile)

        If fvi.ProductVersion Is Nothing Then
            sProductVersion = "1.0.0.0"
        Else
            ' Comma-separated versions such as "2025, 1, 0, 0" become dotted so one Split serves
            ' both forms; the spaces left behind are dropped by GetIntFromString.
            sProductVersion = fvi.ProductVersion.Replace(",", ".")
        End If

        ' Split before the architecture suffix is appended, so the suffix never reaches the parsed
        ' parts.
        Dim sv() As String = sProductVersion.Split(CChar("."))

        If (bFileIs64 = True) Then
            sProductVersion = sProductVersion & " (x64)"
        Else
            sProductVersion = sProductVersion & " (x86)"
        End If

        If bFileIs64 And Not _X64 Then
            'do not support x64
            Return False
        End If
        If Not bFileIs64 And Not _X32 Then
            'do not support x32
            Return False
        End If

        Dim iPepsProductVersionMajorIs As Integer = 0
        Dim iPepsProductVersionMinorIs As Integer = 0
        If sv.Length >= 1 Then
            iPepsProductVersionMajorIs = GetIntFromString(sv(0))
            If sv.Length >= 2 Then
                iPepsProductVersionMinorIs = GetIntFromString(sv(1))
            End If
        End If
        ' When the text gives no positive major number (no digits, or zero), the numeric parts of
        ' the version resource are used instead.
        If iPepsProductVersionMajorIs <= 0 Then
            iPepsProductVersionMajorIs = fvi.ProductMajorPart
            iPepsProductVersionMinorIs = fvi.ProductMinorPart
        End If
        ' The limit compared against the major number is 11 for majors up to 2020 and 2026 above
        ' it, and at the limit only minor 0 passes. Examples: 2026.0 passes, 2026.1 and 2027.0
        ' fail, 2021.5 passes; 11.0 passes, 11.3 fails, 15.2 fails because 15 exceeds 11, and 10.4
        ' passes.
        If iPepsProductVersionMajorIs > 2020 Then
            iPepsProductVersionMinorAllowed = iPepsProductVersionMajorAllowed
        End If
        If iPepsProductVersionMajorIs = iPepsProductVersionMinorAllowed And iPepsProductVersionMinorIs > iPepsProductVersionPrivAllowed Then
            Return False
        End If
        If iPepsProductVersionMajorIs > iPepsProductVersionMinorAllowed Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Keeps only the ASCII digits 0 to 9 and reads them as one number, so "12a3" gives 123 and
    ''' "1e5" gives 15. No digits gives 0, and a value too large for Integer overflows in CInt and
    ''' is caught as 0.
    ''' </summary>
    Private Shared Function GetIntFromString(ByVal value As String) As Integer
        Try
            Dim sb As New StringBuilder
            For Each c As Char In value
                If 48 <= Asc(c) And Asc(c) <= 57 Then
                    sb.Append(c)
                End If
            Next
            Return CInt(Val(sb.ToString))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Replaces $(PIP(x)), $(PDP(x)) and $(PPD(x)) with a row's purged InstallPath,
    ''' ApplicationDataPath and PublicDir. Here x is C for the last-installed row, L for the latest
    ''' row, or a Version value from the table. Matching is case-insensitive and replaces every
    ''' occurrence; placeholders naming no row stay in the string.
    ''' </summary>
    Public Shared Function PathReplacePlaceholder(ByVal strPath As String) As String
        ' A string with none of the three openings returns unchanged without touching DtPeps, so
        ' plain paths never trigger the registry scan.
        If strPath.IndexOf("$(PIP(", StringComparison.CurrentCultureIgnoreCase) = -1 And strPath.IndexOf("$(PDP(", StringComparison.CurrentCultureIgnoreCase) = -1 And strPath.IndexOf("$(PPD(", StringComparison.CurrentCultureIgnoreCase) = -1 Then
            Return strPath
        End If
        ' Both IDs are looked up once; an empty ID means no such row, and the Length checks then
        ' skip that placeholder form.
        Dim latestInstalledVersion As String = GetIdLastInstalledVersion()
        Dim latestVersion As String = GetIdLatestVersion()
        For Each dr As DataRow In DtPeps.Rows
            Dim sID As String = CStr(clsGlobal.NZ(dr("ID"), ""))
            Dim sVersion As String = CStr(clsGlobal.NZ(dr("Version"), ""))
            Dim sInstallPath As String = EvteVik.PathPurge(CStr(clsGlobal.NZ(dr("InstallPath"), "")))
            Dim sApplicationDataPath As String = EvteVik.PathPurge(CStr(clsGlobal.NZ(dr("ApplicationDataPath"), "")))
            Dim sPublicDir As String = EvteVik.PathPurge(CStr(clsGlobal.NZ(dr("PublicDir"), "")))
            If latestInstalledVersion.Length > 0 AndAlso latestInstalledVersion = sID Then
                If strPath.IndexOf("$(PIP(C))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PIP(C))", sInstallPath, 1, -1, CompareMethod.Text)
                End If
                If strPath.IndexOf("$(PDP(C))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PDP(C))", sApplicationDataPath, 1, -1, CompareMethod.Text)
                End If
                If strPath.IndexOf("$(PPD(C))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PPD(C))", sPublicDir, 1, -1, CompareMethod.Text)
                End If
            End If
            If latestVersion.Length > 0 AndAlso latestVersion = sID Then
                If strPath.IndexOf("$(PIP(L))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PIP(L))", sInstallPath, 1, -1, CompareMethod.Text)
                End If
                If strPath.IndexOf("$(PDP(L))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PDP(L))", sApplicationDataPath, 1, -1, CompareMethod.Text)
                End If
                If strPath.IndexOf("$(PPD(L))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PPD(L))", sPublicDir, 1, -1, CompareMethod.Text)
                End If
            End If
            ' Rows are visited in insertion order, x86 rows before x64. When one version exists in
            ' both views, the x86 row's folders fill its version placeholder and the x64 row finds
            ' nothing left. Example: with a row whose Version is 2024, "$(PDP(2024))\Data" becomes
            ' that row's purged ApplicationDataPath followed by \Data.
            If strPath.IndexOf("(" & sVersion & "))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                If strPath.IndexOf("$(PIP(" & sVersion & "))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PIP(" & sVersion & "))", sInstallPath, 1, -1, CompareMethod.Text)
                End If
                If strPath.IndexOf("$(PDP(" & sVersion & "))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PDP(" & sVersion & "))", sApplicationDataPath, 1, -1, CompareMethod.Text)
                End If
                If strPath.IndexOf("$(PPD(" & sVersion & "))", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strPath = Replace(strPath, "$(PPD(" & sVersion & "))", sPublicDir, 1, -1, CompareMethod.Text)
                End If
            End If
        Next
        Return strPath
    End Function

    ''' <summary>
    ''' Backing table; Nothing means not yet loaded, and the getter then rebuilds it from the
    ''' registry.
    ''' </summary>
    Private Shared _DtPeps As DataTable = Nothing
    ''' <summary>
    ''' On first read, creates the schema with ID as primary key and fills it from the 32-bit view,
    ''' then the 64-bit view. Assigning a table replaces the cache for every caller, and assigning
    ''' Nothing makes the next read scan the registry again.
    ''' </summary>
    Public Shared Property DtPeps() As DataTable
        Get
            If _DtPeps Is Nothing Then
                _DtPeps = New DataTable
                With _DtPeps
                    .Columns.Add("ID", GetType(System.String))
                    .Columns.Add("Version", GetType(System.String))
                    .Columns.Add("ApplicationDataPath", GetType(System.String))
                    .Columns.Add("ApplicationName", GetType(System.String))
                    .Columns.Add("Country", GetType(System.String))
                    .Columns.Add("IniFile", GetType(System.String))
                    .Columns.Add("InstallPath", GetType(System.String))
                    .Columns.Add("LastInstalledVersion", GetType(System.String))
                    .Columns.Add("Name", GetType(System.String))
                    .Columns.Add("Password", GetType(System.String))
                    .Columns.Add("ProgramGroup", GetType(System.String))
                    .Columns.Add("PublicDir", GetType(System.String))
                    .Columns.Add("WibuServerName", GetType(System.String))
                    .Columns.Add("IsX64", GetType(System.Boolean))
                    .Columns.Add("IsLastInstalledVersion", GetType(System.Boolean))
                    .Columns.Add("Exe", GetType(System.String))
                    .Columns.Add("ExeVersion", GetType(System.String))
                    ' IDs carry an _X86 or _X64 suffix, so the same version key found in both
                    ' views gives two distinct rows rather than a key clash.
                    .PrimaryKey = New DataColumn() {.Columns("ID")}
                End With
                Dim bool As Boolean = False
                FillDtPepsFromRegistry(bool)
                bool = True
                FillDtPepsFromRegistry(bool)
            End If
            Return _DtPeps
        End Get
        Set(ByVal Value As DataTable)
            _DtPeps = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads one registry view into _DtPeps, which must already exist with its columns; the ByRef
    ''' flag only selects the view and ID suffix and is not changed.
    ''' </summary>
    Private Shared Sub FillDtPepsFromRegistry(ByRef bolIsX64 As Boolean)
        Dim strLastInstalledVersionValue As String = ""
        Dim strSuffix As String = "_X86"
        Dim view As RegistryView = RegistryView.Registry32
        If bolIsX64 Then
            strSuffix = "_X64"
            view = RegistryView.Registry64
        End If
        Dim localMachineKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
        If Not localMachineKey Is Nothing Then
            Dim key As RegistryKey = localMachineKey.OpenSubKey(pRegSecKeyCadCamClassic, False)
            If Not key Is Nothing Then
                ' A missing value reads as an empty string, and then no row is marked last
                ' installed.
                strLastInstalledVersionValue = CStr(key.GetValue("LastInstalledVersion", ""))
                Dim strVersionKeys() As String = key.GetSubKeyNames()
                For Each strVersionKey In strVersionKeys
                    Dim childKey As RegistryKey = key.OpenSubKey(strVersionKey, False)
                    If Not childKey Is Nothing Then
                        Dim values As New List(Of String)
                        values.AddRange(childKey.GetValueNames())
                        ' Only version subkeys with an InstallPath value, in any letter case,
                        ' become candidate rows.
                        If values.Contains("InstallPath", StringComparer.OrdinalIgnoreCase) Then
                            Dim dr As DataRow = _DtPeps.NewRow()
                            ' Copies each registry value whose name matches a column, ignoring
                            ' case; values named like the computed columns are overwritten below.
                            For Each value In values
                                If dr.Table.Columns.Contains(value) Then
                                    dr(value) = childKey.GetValue(value, DBNull.Value)
                                End If
                            Next
                            If Not IsDBNull(dr("InstallPath")) Then
                                Dim sFile As String = Path.Combine(EvteVik.PathPurge(dr("InstallPath").ToString.Trim), "system\solidcuta.exe")
                                ' A row is added only when the executable exists under
                                ' InstallPath, so registry entries without that file produce no
                                ' row.
                                If System.IO.File.Exists(sFile) Then
                                    dr("ID") = strVersionKey & strSuffix
                                    dr("Version") = strVersionKey
                                    dr("IsX64") = bolIsX64

                                    ' Case-insensitive comparison of the subkey name with the
                                    ' LastInstalledVersion value.
                                    If strLastInstalledVersionValue.ToUpper = strVersionKey.ToUpper Then
                                        dr("IsLastInstalledVersion") = True
                                    Else
                                        dr("IsLastInstalledVersion") = False
                                    End If
                                    dr("Exe") = sFile

                                    Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(sFile)
                                    ' Zero-padded to fixed widths so that text order follows
                                    ' numeric order. For example, 2025.1.3.120 becomes
                                    ' "2025.01.03.00120" and sorts above "2025.01.02.09999" in the
                                    ' ExeVersion DESC sorts.
                                    dr("ExeVersion") = String.Format("{0:0000}.{1:00}.{2:00}.{3:00000}",
                                        fvi.FileMajorPart, fvi.FileMinorPart, fvi.FileBuildPart, fvi.FilePrivatePart)

                                    _DtPeps.Rows.Add(dr)

                                End If
                            End If
                        End If
                        childKey.Close()
                    End If
                Next
                key.Close()
            End If
            localMachineKey.Close()
            ' Marks the added rows as unchanged, so the loaded table carries no pending additions.
            _DtPeps.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Returns the ID of the row with the highest ExeVersion, leaving out versions whose name ends
    ''' in p; an empty string means no such row. The loop returns on its first row.
    ''' </summary>
    Public Shared Function GetIdLatestVersion() As String
        Dim aryDr As DataRow() = DtPeps.Select("NOT(Version like '*p')", "ExeVersion DESC")
        For Each dr As DataRow In aryDr
            Return CStr(dr("ID"))
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Same as GetIdLatestVersion, limited to rows from the 64-bit view.
    ''' </summary>
    Public Shared Function GetIdLatestVersionX64() As String
        Dim aryDr As DataRow() = DtPeps.Select("NOT(Version like '*p') AND IsX64=True", "ExeVersion DESC")
        For Each dr As DataRow In aryDr
            Return CStr(dr("ID"))
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Same as GetIdLatestVersion, limited to rows from the 32-bit view.
    ''' </summary>
    Public Shared Function GetIdLatestVersionX86() As String
        Dim aryDr As DataRow() = DtPeps.Select("NOT(Version like '*p') AND IsX64=False", "ExeVersion DESC")
        For Each dr As DataRow In aryDr
            Return CStr(dr("ID"))
        Next
        Return ""
    End Function

    ''' <summary>
    ''' ID of the flagged last-installed version; if both views flag one, the higher ExeVersion
    ''' wins. Empty when none is flagged.
    ''' </summary>
    Public Shared Function GetIdLastInstalledVersion() As String
        Dim aryDr As DataRow() = DtPeps.Select("NOT(Version like '*p') AND IsLastInstalledVersion=True", "ExeVersion DESC")
        For Each dr As DataRow In aryDr
            Return CStr(dr("ID"))
        Next
        Return ""
    End Function

    Public Shared Function GetIdLastInstalledVersionX64() As String
        Dim aryDr As DataRow() = DtPeps.Select("NOT(Version like '*p') AND IsX64=True AND IsLastInstalledVersion=True", "ExeVersion DESC")
        For Each dr As DataRow In aryDr
            Return CStr(dr("ID"))
        Next
        Return ""
    End Function

    Public Shared Function GetIdLastInstalledVersionX86() As String
        Dim aryDr As DataRow() = DtPeps.Select("NOT(Version like '*p') AND IsX64=False AND IsLastInstalledVersion=True", "ExeVersion DESC")
        For Each dr As DataRow In aryDr
            Return CStr(dr("ID"))
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Reads the default value of the LocalServer32 key for a fixed CLSID in the chosen
    ''' classes-root view, then removes every double quote and trims. A quoted path with arguments
    ''' keeps the arguments, so "\"C:\App\a.exe\" /x" gives "C:\App\a.exe /x". Returns an empty
    ''' string when the key is missing; the ByRef flag is only read.
    ''' </summary>
    Public Shared Function GetPepsExeFromRegistry(ByRef bolIsX64 As Boolean) As String
        Dim PepsExe As String = String.Empty

        Dim g As New Guid("EA326F2C-ADE6-4C11-95BE-12CAC331BC4D")
        ' The B format wraps the GUID in braces, the form CLSID key names use.
        Dim strSecCLSIDLorvotroCtlx64 As String = String.Format("CLSID\{0:B}\LocalServer32", g)

        Dim view As RegistryView = RegistryView.Registry32
        If bolIsX64 Then
            view = RegistryView.Registry64
        End If

        Dim classesRootKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, view)
        If Not classesRootKey Is Nothing Then
            Dim key As RegistryKey = classesRootKey.OpenSubKey(strSecCLSIDLorvotroCtlx64, False)
            If Not key Is Nothing Then
                PepsExe = CStr(key.GetValue("", ""))
                key.Close()
            End If
            classesRootKey.Close()
        End If
        Return PepsExe.Replace("""", "").Trim
    End Function
End Class
