' Holds file-handling and primary-key settings for editing in a property grid, plus two helpers
' that create objects and plugins by name. clsPGData takes two settings stores in its constructor
' and fills itself through LoadSettings: file copy, subdirectory, rename and structure choices
' come from _StU, and primary-key rules come from _StA. Editable setters flag _SettingsChanged
' only on a real change, and SaveSettings writes back only the _StU values, leaving the
' primary-key values read-only here. clsObjectFinder builds instances from the entry assembly by
' type name, and clsPluginM loads a plugin type from an assembly file path.
Imports System.ComponentModel
Imports JalleLia
Imports GalbeVex

<Serializable()>
<DefaultProperty("MySetting")>
Public Class clsPGData
    Inherits LocalizedObject
    Implements INcDataPk

    ''' <summary>
    ''' Set by property setters and cleared after a LoadSettings or SaveSettings that completes, so
    ''' it marks edits not yet written to _StU.
    ''' </summary>
    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' Store for the primary-key rules: LoadSettings only reads from it and SaveSettings never
    ''' writes to it. Like _StU, it is marked NonSerialized, so serializing this object leaves both
    ''' stores out.
    ''' </summary>
    <NonSerialized()> Private _StA As MelneNorSettings.MelneNorSettings
    <NonSerialized()> Private _StU As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' Both stores must be set before LoadSettings runs. A Nothing store makes LoadSettings fail
    ''' inside its Try, which shows a message box instead of throwing out of the constructor.
    ''' </summary>
    Sub New(objStA As MelneNorSettings.MelneNorSettings, objStU As MelneNorSettings.MelneNorSettings)
        _StA = objStA
        _StU = objStU
        LoadSettings()
    End Sub

#Region "Property FileCopy"
    Private _FileCopyJob As Boolean
    <DisplayName("FileCopyJob")>
    <Description("FileCopyJob")>
    <Category("FileCopy")>
    <LocalizedDisplayMode("C;201")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property FileCopyJob As Boolean
        Get
            Return _FileCopyJob
        End Get
        Set(value As Boolean)
            ' Comparing first means that assigning the value the field already holds does not mark
            ' the settings as changed.
            If _FileCopyJob <> value Then
                _FileCopyJob = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    Private _FileCopyNc As Boolean
    <DisplayName("FileCopyNc")>
    <Description("FileCopyNc")>
    <Category("FileCopy")>
    <LocalizedDisplayMode("C;202")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property FileCopyNc As Boolean
        Get
            Return _FileCopyNc
        End Get
        Set(value As Boolean)
            If _FileCopyNc <> value Then
                _FileCopyNc = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    Private _DirSubCreateModeJob As Boolean
    <DisplayName("DirSubCreateModeJob")>
    <Description("DirSubCreateModeJob")>
    <Category("DirSubCreateMode")>
    <LocalizedDisplayMode("A;C;203")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property DirSubCreateModeJob As Boolean
        Get
            Return _DirSubCreateModeJob
        End Get
        Set(value As Boolean)
            If _DirSubCreateModeJob <> value Then
                _DirSubCreateModeJob = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    Private _DirSubCreateModeNc As Boolean
    <DisplayName("DirSubCreateModeNc")>
    <Description("DirSubCreateModeNc")>
    <Category("DirSubCreateMode")>
    <LocalizedDisplayMode("A;C;204")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property DirSubCreateModeNc As Boolean
        Get
            Return _DirSubCreateModeNc
        End Get
        Set(value As Boolean)
            If _DirSubCreateModeNc <> value Then
                _DirSubCreateModeNc = value
                _SettingsChanged = True
            End If
        End Set
    End Property
#End Region

#Region "Property FileRename"
    Private _FileRenameMode As JalleLia.enumCamFileRenameMode
    <DisplayName("FileRenameMode")>
    <Description("FileRenameMode")>
    <Category("FileRename")>
    <LocalizedDisplayMode("C;205")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property FileRenameMode As JalleLia.enumCamFileRenameMode
        Get
            Return _FileRenameMode
        End Get
        Set(value As JalleLia.enumCamFileRenameMode)
            If _FileRenameMode <> value Then
                _FileRenameMode = value
                _SettingsChanged = True
            End If
        End Set
    End Property
#End Region

#Region "Property DatStructur"
    Private _DatStructurMode As JalleLia.enumCamDatStructurMode
    <DisplayName("DatStructurMode")>
    <Description("DatStructurMode")>
    <Category("DatStructur")>
    <LocalizedDisplayMode("C;205")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property DatStructurMode As JalleLia.enumCamDatStructurMode
        Get
            Return _DatStructurMode
        End Get
        Set(value As JalleLia.enumCamDatStructurMode)
            If _DatStructurMode <> value Then
                _DatStructurMode = value
                _SettingsChanged = True
            End If
        End Set
    End Property
#End Region

#Region "Property SelFiles"
    ''' <summary>
    ''' LoadSettings and SaveSettings neither read nor write this list, so it lives only in this
    ''' object. The setter marks a change even when the same list is assigned again, while adding to
    ''' or removing from the list does not.
    ''' </summary>
    Private _SelFiles As New List(Of String)
    <DisplayName("SelFiles")>
    <Description("SelFiles")>
    <Category("Files")>
    <LocalizedDisplayMode("A;212")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SelFiles As List(Of String)
        Get
            Return _SelFiles
        End Get
        Set(value As List(Of String))
            _SelFiles = value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("SelFilesCount")>
    <Description("SelFilesCount")>
    <Category("Files")>
    <LocalizedDisplayMode("A;213")>
    <[ReadOnly](True)>
    <Browsable(True)>
    Public ReadOnly Property SelFilesCount As Integer
        Get
            ' Reads the live list count, so it follows every Add or Remove; it throws if SelFiles
            ' has been set to Nothing.
            Return _SelFiles.Count
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid by Browsable(False) and excluded from serialization. Its setter does
    ''' not touch _SettingsChanged, so replacing it never counts as a settings change.
    ''' </summary>
    <NonSerialized()> Private _CamFiles As JalleLia.CamFiles
    <DisplayName("CamFiles")>
    <Description("CamFiles")>
    <Category("Files")>
    <LocalizedDisplayMode("A;214")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property CamFiles As JalleLia.CamFiles
        Get
            Return _CamFiles
        End Get
        Set(value As JalleLia.CamFiles)
            _CamFiles = value
        End Set
    End Property
#End Region

#Region "INcDataPk"

    ''' <summary>
    ''' The INcDataPk values have no setters; their only source is LoadSettings reading from _StA.
    ''' </summary>
    Private _PrimaryKeySynchron As Boolean
    Public ReadOnly Property PrimaryKeySynchron As Boolean Implements INcDataPk.PrimaryKeySynchron
        Get
            Return _PrimaryKeySynchron
        End Get
    End Property

    Private _PrimaryKeyMode As INcDataPk.enumPrimaryKeyMode
    Public ReadOnly Property PrimaryKeyMode As INcDataPk.enumPrimaryKeyMode Implements INcDataPk.PrimaryKeyMode
        Get
            Return _PrimaryKeyMode
        End Get
    End Property

    Private _PrimaryKeyMaxLength As Integer
    Public ReadOnly Property PrimaryKeyMaxLength As Integer Implements INcDataPk.PrimaryKeyMaxLength
        Get
            Return _PrimaryKeyMaxLength
        End Get
    End Property

    Private _PrimaryKeyNumLength As Integer
    Public ReadOnly Property PrimaryKeyNumLength As Integer Implements INcDataPk.PrimaryKeyNumLength
        Get
            Return _PrimaryKeyNumLength
        End Get
    End Property

    Private _PrimaryKeyNumStep As Integer
    Public ReadOnly Property PrimaryKeyNumStep As Integer Implements INcDataPk.PrimaryKeyNumStep
        Get
            Return _PrimaryKeyNumStep
        End Get
    End Property

    Private _PrimaryKeyCharacterCasing As CharacterCasing
    Public ReadOnly Property PrimaryKeyCharacterCasing As CharacterCasing Implements INcDataPk.PrimaryKeyCharacterCasing
        Get
            Return _PrimaryKeyCharacterCasing
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Copies stored values straight into the backing fields, bypassing the setters so that loading
    ''' alone raises no change flag. The defaults passed for the _StU keys are True for FileCopyJob,
    ''' False for the other three flags, 3 for FileRenameMode and 0 for DatStructurMode.
    ''' </summary>
    Public Sub LoadSettings()
        Try
            With _StU
                _FileCopyJob = CBool(.Item("FileCopyJob", True))
                _FileCopyNc = CBool(.Item("FileCopyNc", False))
                _DirSubCreateModeJob = CBool(.Item("DirSubCreateModeJob", False))
                _DirSubCreateModeNc = CBool(.Item("DirSubCreateModeNc", False))
                ' CInt turns the enum default into a number, which is converted back to the
                ' field's enum type on assignment. If the store returns the default 3,
                ' _FileRenameMode becomes the member numbered 3.
                _FileRenameMode = CInt(.Item("FileRenameMode", CType(3, enumCamFileRenameMode)))
                _DatStructurMode = CInt(.Item("DatStructurMode", CType(0, enumCamDatStructurMode)))
            End With
            With _StA
                ' The _StA keys pass Nothing as their default. If the store hands that back, CBool
                ' gives False and CInt gives 0, so unset primary-key rules read as off and zero.
                _PrimaryKeySynchron = CBool(.Item("PrimaryKeySynchron", Nothing))
                _PrimaryKeyMode = CInt(.Item("PrimaryKeyMode", Nothing))
                _PrimaryKeyMaxLength = CInt(.Item("PrimaryKeyMaxLength", Nothing))
                _PrimaryKeyNumLength = CInt(.Item("PrimaryKeyNumLength", Nothing))
                _PrimaryKeyNumStep = CInt(.Item("PrimaryKeyNumStep", Nothing))
                ' Stored as a number and converted to the WinForms CharacterCasing enum, where 0
                ' is Normal, 1 Upper and 2 Lower.
                _PrimaryKeyCharacterCasing = CInt(.Item("PrimaryKeyCharacterCasing", Nothing))
            End With
            ' Reached only when every read succeeded. After an exception, the fields read so far
            ' keep their new values and the flag keeps its old state.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the six _StU values, passing Nothing as the second Item argument; the
    ''' primary-key fields and SelFiles are not saved. The flag is cleared only after all six writes
    ''' succeed.
    ''' </summary>
    Public Sub SaveSettings()
        Try
            With _StU
                .Item("FileCopyJob", Nothing) = _FileCopyJob
                .Item("FileCopyNc", Nothing) = _FileCopyNc
                .Item("DirSubCreateModeJob", Nothing) = _DirSubCreateModeJob
                .Item("DirSubCreateModeNc", Nothing) = _DirSubCreateModeNc
                .Item("FileRenameMode", Nothing) = _FileRenameMode
                .Item("DatStructurMode", Nothing) = _DatStructurMode
            End With
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class

Public Class clsObjectFinder
    Public Shared Function CreateObjectInstance(objectName As String) As Object
        Try
            ' A name without a dot is prefixed with the entry assembly's name. With an entry
            ' assembly named MyApp, frmMain becomes MyApp.frmMain, while a dotted name is used as
            ' given.
            If objectName.LastIndexOf(".", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                objectName = System.Reflection.Assembly.GetEntryAssembly.GetName.Name & "." & objectName
            End If
            ' Assembly.CreateInstance returns Nothing when the type is not found. Any exception,
            ' such as from a Nothing name or a type without a public parameterless constructor, is
            ' caught and also yields Nothing.
            Return System.Reflection.Assembly.GetEntryAssembly.CreateInstance(objectName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function CreateForm(formName As String) As System.Windows.Forms.Form
        ' A Nothing result passes through as Nothing, but an object that is not a Form makes CType
        ' throw InvalidCastException.
        Return CType(CreateObjectInstance(formName), System.Windows.Forms.Form)
    End Function
End Class

Public Class clsPluginM
    Public Shared Function IsPluginM(asmFile As String) As Boolean
        ' Searches for PluginM case-insensitively anywhere in the string, so a folder name
        ' containing it also counts; Nothing returns False.
        If asmFile Is Nothing OrElse asmFile.IndexOf("PluginM", StringComparison.CurrentCultureIgnoreCase) = -1 Then
            Return False
        End If
        Return True
    End Function
    Public Shared Function GetPluginM(asmFile As String) As PluginMIface.IPlugin
        asmFile = GetPluginMPath(asmFile)
        Dim Name As String = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetFileName(asmFile))
        ' The type to create is the file name without its extension plus .Plugin; for
        ' Tools\AbcPluginM.dll that is AbcPluginM.Plugin.
        Dim strObj = String.Format("{0}.Plugin", Name)

        ' There is no Try here: a missing file, a missing type or an object that does not
        ' implement IPlugin throws to the caller.
        Return CType(System.Activator.CreateInstanceFrom(asmFile, strObj).Unwrap(), PluginMIface.IPlugin)
    End Function
    Public Shared Function GetPluginMPath(asmFile As String) As String
        asmFile = EvteVik.EvteVik.PathReplacePlaceholder(asmFile)
        ' Only a backslash counts as a directory separator, so a bare file name, or a path using
        ' only forward slashes, is joined to the application directory.
        If asmFile.IndexOf("\") = -1 Then
            asmFile = System.IO.Path.Combine(EvteVik.EvteVik.AppDir(), asmFile)
        End If
        Return asmFile
    End Function
End Class
