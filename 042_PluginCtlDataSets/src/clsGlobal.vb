' Shared process-wide state and helpers: the settings stores, lazily built resource managers, and
' a cached layout-column dataset with a count of columns that force letter casing. It also
' provides Explorer and shell-open helpers, plus a table of enumCamDataType values with localized
' descriptions. DsLayCols and CharacterCasingCount work as a pair: the count is recomputed
' whenever the dataset is loaded or assigned, and GetStrCharacterCasing checks the count before
' touching the dataset. The shell helpers turn errors into a message box plus a 0 or False result.
Imports MelneNorResources
Imports EvteVik
Public Class clsGlobal
    Public Shared Size16 As Drawing.Size = New Drawing.Size(16, 16)
    Public Shared AppSettings As MelneNorSettings.MelneNorSettings
    Public Shared UserSettings As MelneNorSettings.MelneNorSettings
    Public Shared CamSettings As MelneNorSettings.MelneNorSettings
    Public Shared LayoutSave As Boolean = True
    Public Shared LayoutSettings As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' Ressourcemanager
    ''' </summary>
    Public Shared _Rm As MelneNorResourceManager = Nothing
    ''' <summary>
    ''' Built on first access from the application's assembly name plus ".Resources" and reused
    ''' afterwards; AssemblyResourceManager does the same with the name EvteVik supplies.
    ''' </summary>
    Public Shared ReadOnly Property AppResourceManager As MelneNorResourceManager
        Get
            If _Rm Is Nothing Then
                _Rm = New MelneNorResourceManager(My.Application.Info.AssemblyName & ".Resources", EvteVik.EvteVik.ResDir(), False)
            End If
            Return _Rm
        End Get
    End Property
    Private Shared _RmI As MelneNorResourceManager = Nothing
    Public Shared ReadOnly Property AssemblyResourceManager As MelneNorResourceManager
        Get
            If _RmI Is Nothing Then
                _RmI = New MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
            End If
            Return _RmI
        End Get
    End Property
    Public Shared Country As String = "049"
    Public Shared Depth As Integer = -1
    Public Shared FileSearchMode As enumFileSearchMode = enumFileSearchMode.None
    Public Shared MachineXmlWithDcKey As Boolean = False
    Public Shared TaskTimeoutDataLoad As Integer = 0
    ''' <summary>
    ''' Returns the Explorer process id, or 0 when the path is neither an existing file nor folder,
    ''' when no process comes back, or on error. For a file the arguments become
    ''' /n,/e,/select,"path", opening a new window with the file selected. For a folder /select is
    ''' dropped and the folder itself opens. The quotes keep paths with spaces intact.
    ''' </summary>
    Public Shared Function ShellExplorer(ByVal Path As String) As Integer
        Try
            Dim Arguments As String = Nothing
            If IO.File.Exists(Path) Then
                Arguments = String.Format("/n,/e,/select,""{0}""", Path)
            ElseIf IO.Directory.Exists(Path) Then
                Arguments = String.Format("/n,/e,""{0}""", Path)
            Else
                Return 0
            End If
            Dim h As Process = Process.Start(New ProcessStartInfo() With {
                    .FileName = "explorer.exe",
                    .Arguments = Arguments,
                    .UseShellExecute = False
                    })
            If h IsNot Nothing Then
                Return h.Id
            Else
                Return 0
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' UseShellExecute opens the file with its associated program. The result is True whenever
    ''' Start does not throw.
    ''' </summary>
    Public Shared Function ShellExecute(ByVal FileName As String) As Boolean
        Try

            Dim hProcess As System.Diagnostics.Process = System.Diagnostics.Process.Start(New ProcessStartInfo() With {
                    .FileName = FileName,
                    .UseShellExecute = True
                    })
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The getter loads and localizes the dataset on first use. Assigning Nothing zeroes the count
    ''' and makes the next read load a fresh dataset.
    ''' </summary>
    Public Shared Property DsLayCols() As JalleLia.DsLayCols
        Get
            If IsNothing(_dsLayCols) = True Then
                _dsLayCols = New JalleLia.DsLayCols
                _dsLayCols.DataLoadLocalize()
                ' Counts LayCol rows whose CharacterCasing is non-zero (Upper or Lower); with
                ' casings 0, 1 and 2 the result is 2.
                _intCharacterCasingCount = CInt(_dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0"))
            End If
            Return _dsLayCols
        End Get
        Set(value As JalleLia.DsLayCols)
            _dsLayCols = value
            If IsNothing(_dsLayCols) = True Then
                _intCharacterCasingCount = 0
            Else
                _intCharacterCasingCount = CInt(_dsLayCols.Tables("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0"))
            End If

        End Set
    End Property
    Private Shared _dsLayCols As JalleLia.DsLayCols = Nothing
    Private Shared _intCharacterCasingCount As Integer
    ''' <summary>
    ''' Reads the cached count without loading the dataset. Until DsLayCols is first read or
    ''' assigned it is 0, and GetStrCharacterCasing returns values unchanged.
    ''' </summary>
    Public Shared ReadOnly Property CharacterCasingCount As Integer
        Get
            Return _intCharacterCasingCount
        End Get
    End Property
    ''' <summary>
    ''' Finds row k by the LayCol primary key and applies its casing to v; an unknown key or Normal
    ''' casing returns v as is. Example: casing 1 (Upper) turns "ab" into "AB".
    ''' </summary>
    Public Shared Function GetStrCharacterCasing(ByVal k As String, ByVal v As String) As String
        If CharacterCasingCount > 0 Then
            Dim r As DataRow = DsLayCols.Tables("LayCol").Rows.Find(k)
            If IsNothing(r) = False Then
                Dim CharacterCasing As System.Windows.Forms.CharacterCasing = CType(CInt(r("CharacterCasing")), System.Windows.Forms.CharacterCasing)
                If CharacterCasing = System.Windows.Forms.CharacterCasing.Lower Then
                    v = v.ToLower
                ElseIf CharacterCasing = System.Windows.Forms.CharacterCasing.Upper Then
                    v = v.ToUpper
                End If
            End If
        End If
        Return v
    End Function
    ''' <summary>
    ''' Column names derive from strKey: "Typ" gives columns Typ and Typ_Desc, with Typ as primary
    ''' key.
    ''' </summary>
    Public Shared Function GetDtCamDataType(ByVal strKey As String) As DataTable
        Dim dt As New DataTable("DataType")
        dt.Columns.Add(strKey, GetType(Integer))
        dt.Columns.Add(strKey & "_Desc", GetType(String))
        dt.PrimaryKey = New DataColumn() {dt.Columns(strKey)}

        For Each camDataType As Integer In [Enum].GetValues(GetType(JalleLia.enumCamDataType))
            If camDataType <> -1 Then
                Dim strDataType As String = [Enum].GetName(GetType(Global.JalleLia.enumCamDataType), camDataType)
                ' The resource key is "enumCamDataType_" plus the member name, with the plain name
                ' passed as the fallback text.
                strDataType = AppResourceManager.GetString("enumCamDataType_" & strDataType, strDataType)
                dt.Rows.Add(camDataType, strDataType)
            End If
        Next


        Return dt
    End Function
End Class
