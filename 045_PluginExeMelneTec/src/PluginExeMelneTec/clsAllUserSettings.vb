' Holds the plugin's editable settings as one object for a property grid and moves them to and
' from a MelneNorSettings store that the caller owns and passes in. The constructor keeps that
' reference and calls LoadSettings at once. LoadSettings writes the backing fields directly,
' without going through the setters, and then clears the change flag. Grid edits go through the
' setters, which raise the flag only for a differing value, and HasChanges reports it.
' SaveSettings writes the persisted fields back, calls Save on the store and clears the flag
' again, and errors on either path are caught and shown in a message box rather than passed up.
Imports System.ComponentModel
Imports GalbeVex
Imports MelneNorSettings
Imports MelneNor
Imports SettingsIface
Imports EvteVik
Imports BrariTro

Namespace PluginExeMelneTec
''' <summary>
''' Settings object shown in a property grid and kept in a MelneNorSettings store passed in by the
''' caller. Each editable property keeps a private backing field, and its setter raises
''' _SettingsChanged only when the value really differs. LoadSettings and SaveSettings move every
''' field to and from the store under a key equal to the property name.
''' </summary>
<Serializable()>
<DefaultPropertyAttribute("MySetting")>
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements ISettings
    Implements IDisposable


    Public Enum enumAddressMode As Integer
        <Description("Interal")> Internal = 0
        <Description("External")> External = 1
    End Enum

    ''' <summary>
    ''' An uninitialised _OALType field is 0, so GAL is the value an instance holds until
    ''' LoadSettings assigns a stored one.
    ''' </summary>
    Public Enum enumOALType As Integer
        <Description("GAL")> GAL = 0
        <Description("PAB")> PAB = 1
    End Enum

    ''' <summary>
    ''' The enum is not marked Flags, yet Print Or Close gives 1 Or 2 = 3, the value of PrintClose,
    ''' so a bitwise combination of those two members reads back as PrintClose.
    ''' </summary>
    Public Enum enumExcelMode As Integer
        <Description("Open")> Open = 0
        <Description("Print")> Print = 1
        <Description("Close")> Close = 2
        <Description("PrintClose")> PrintClose = 3
    End Enum

    ' Flag: Has SettingsChanged activated?
    ' -----------------------------------------
    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' Hidden from the grid. It exposes the same flag that HasChanges returns, and its setter
    ''' assigns without comparing, so a caller can mark or clear pending changes without calling
    ''' LoadSettings or SaveSettings.
    ''' </summary>
    <Browsable(False)>
    Public Property SettingsChanged() As Boolean
        Get
            Return _SettingsChanged
        End Get
        Set(ByVal value As Boolean)
            _SettingsChanged = value
        End Set
    End Property

    ''' <summary>
    ''' The store is not part of a serialized copy. On a deserialized instance _MelneNorSettings is
    ''' Nothing, so AllUsersSettingsPath, LoadSettings and SaveSettings cannot reach a store.
    ''' </summary>
    <NonSerializedAttribute()>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    Private _Password As String = "<password>"

    ''' <summary>
    ''' The store must not be Nothing. LoadSettings dereferences it on its first read, and with
    ''' Nothing the resulting NullReferenceException is caught there and shown in a message box. The
    ''' constructor then still returns an instance whose fields keep their type defaults.
    ''' </summary>
    Public Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub

    ''' <summary>
    ''' There is no setter, so the grid cannot edit this property despite [ReadOnly](False). Each
    ''' get asks the store for its Path again instead of caching it.
    ''' </summary>
    <Category("General")>
    <DisplayName("AllUsersSettingsPath")>
    <Description("AllUsersSettingsPath")>
    <LocalizedDisplayMode("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            Return Me._MelneNorSettings.Path
        End Get
    End Property

    ''' <summary>
    ''' Edited with a folder picker. This setter and the other flagging setters below raise
    ''' _SettingsChanged only when the new value differs from the backing field, so assigning the
    ''' same value again leaves HasChanges unchanged.
    ''' </summary>
    <Category("DirTpl")>
    <DisplayName("DirTpl")>
    <Description("DirTpl")>
    <LocalizedDisplayMode("201")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DirTpl As String
        Get
            Return _DirTpl
        End Get
        Set(value As String)
            ' The VB string <> operator treats Nothing and "" as equal, so setting "" on a field
            ' that is still Nothing does not raise the flag. LoadSettings writes the field itself,
            ' so a load never passes through this check.
            If _DirTpl <> value Then
                _DirTpl = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _DirTpl As String

    ''' <summary>
    ''' The first editor argument is a standard file-dialog filter of the form
    ''' "description|pattern", so the picker offers only *.xml files. Typed text is still accepted
    ''' unchecked.
    ''' </summary>
    <Category("FileTpl")>
    <DisplayName("FileTpl")>
    <Description("FileTpl")>
    <LocalizedDisplayMode("202")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("XML Files (*.xml)|*.xml", 0, True)>
    Public Property FileTpl As String
        Get
            Return _FileTpl
        End Get
        Set(value As String)
            If _FileTpl <> value Then
                _FileTpl = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _FileTpl As String

    ''' <summary>
    ''' Same XML picker and the same flagging setter as FileTpl. It is persisted under the key
    ''' "FileUid".
    ''' </summary>
    <Category("FileUid")>
    <DisplayName("FileUid")>
    <Description("FileUid")>
    <LocalizedDisplayMode("203")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("XML Files (*.xml)|*.xml", 0, True)>
    Public Property FileUid As String
        Get
            Return _FileUid
        End Get
        Set(value As String)
            If _FileUid <> value Then
                _FileUid = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _FileUid As String

    ''' <summary>
    ''' Same XML picker and flagging setter as FileTpl. It is persisted under the key "FileStatus".
    ''' </summary>
    <Category("FileStatus")>
    <DisplayName("FileStatus")>
    <Description("FileStatus")>
    <LocalizedDisplayMode("204")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("XML Files (*.xml)|*.xml", 0, True)>
    Public Property FileStatus As String
        Get
            Return _FileStatus
        End Get
        Set(value As String)
            If _FileStatus <> value Then
                _FileStatus = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _FileStatus As String

    ''' <summary>
    ''' Shown through LocalizedEnumConverter, so the grid offers the enumOALType members for
    ''' selection. The &lt;&gt; test in the setter compares their underlying Integer values.
    ''' </summary>
    <Category("OALType")>
    <DisplayName("OALType")>
    <Description("OALType")>
    <LocalizedDisplayMode("205")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property OALType As enumOALType
        Get
            Return _OALType
        End Get
        Set(value As enumOALType)
            If _OALType <> value Then
                _OALType = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _OALType As enumOALType

#Region "Working Data"

    ''' <summary>
    ''' Working data kept out of the grid. This setter updates the field but never raises
    ''' _SettingsChanged, so changing DcXml alone does not make HasChanges True.
    ''' </summary>
    <Category("General")>
    <DisplayName("DcXml")>
    <Description("DcXml")>
    <LocalizedDisplayMode("100")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property DcXml As String
        Get
            Return _DcXml
        End Get
        Set(value As String)
            If _DcXml <> value Then
                _DcXml = value
            End If
        End Set
    End Property
    Private _DcXml As String

    ''' <summary>
    ''' Also hidden and never flagged on change. LoadSettings does not read this field and
    ''' SaveSettings does not write it, so the value lives only as long as this instance and starts
    ''' as Size(0, 0).
    ''' </summary>
    <Category("General")>
    <DisplayName("DcFrmSize")>
    <Description("DcFrmSize")>
    <LocalizedDisplayMode("101")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property DcFrmSize As Drawing.Size
        Get
            Return _DcFrmSize
        End Get
        Set(value As Drawing.Size)
            If _DcFrmSize <> value Then
                _DcFrmSize = value
            End If
        End Set
    End Property
    Private _DcFrmSize As Drawing.Size

#End Region

#Region "CnnDataSource"

    ''' <summary>
    ''' Typed Object for the LocalizedDcKeyEditor but backed by a String field. An assigned value is
    ''' converted to String when stored, so the getter hands back a String whatever type was set. A
    ''' value with no String conversion throws InvalidCastException from the setter.
    ''' </summary>
    <Category("CnnDataSource")>
    <DisplayName("DcCnn")>
    <Description("DcCnn")>
    <LocalizedDisplayMode("102")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedDcKeyEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DcCnn As Object
        Get
            Return _DcCnn
        End Get
        Set(value As Object)
            ' With both sides typed Object and String, this comparison is resolved at run time
            ' from the actual type of value.
            If _DcCnn <> value Then
                _DcCnn = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _DcCnn As String

    ''' <summary>
    ''' The CAQ connection as 039's TNT dialog (shared with this program) passes it: the CAQ records are in this
    ''' program's database, so the source is DcCnn and the other parts stay empty.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property CaqDataSource As Object
        Get
            ' Reads through the DcCnn getter, so it reflects the latest edit without a field of
            ' its own.
            Return DcCnn
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property CaqInitialCatalog As String
    <Browsable(False)>
    Public ReadOnly Property CaqUserId As String
    <Browsable(False)>
    Public ReadOnly Property CaqPassword As String

    ''' <summary>
    ''' Same pattern as DcCnn: an Object surface over String storage with the same key editor,
    ''' persisted under the key "DcCnnExtern".
    ''' </summary>
    <Category("CnnDataSource")>
    <DisplayName("DcCnnExtern")>
    <Description("DcCnnExtern")>
    <LocalizedDisplayMode("103")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedDcKeyEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DcCnnExtern As Object
        Get
            Return _DcCnnExtern
        End Get
        Set(value As Object)
            If _DcCnnExtern <> value Then
                _DcCnnExtern = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _DcCnnExtern As String

#End Region

    ''' <summary>
    ''' XML picker and flagging setter like FileTpl. It is persisted under the key "FileEdt".
    ''' </summary>
    <Category("FileEdt")>
    <DisplayName("FileEdt")>
    <Description("FileEdt")>
    <LocalizedDisplayMode("301")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("XML Files (*.xml)|*.xml", 0, True)>
    Public Property FileEdt As String
        Get
            Return _FileEdt
        End Get
        Set(value As String)
            If _FileEdt <> value Then
                _FileEdt = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _FileEdt As String

    ''' <summary>
    ''' No Editor attribute is attached, so the grid edits this as plain inline text and accepts any
    ''' string.
    ''' </summary>
    <Category("ColumnInternal")>
    <DisplayName("ColumnInternal")>
    <Description("ColumnInternal")>
    <LocalizedDisplayMode("310")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ColumnInternal As String
        Get
            Return _ColumnInternal
        End Get
        Set(value As String)
            If _ColumnInternal <> value Then
                _ColumnInternal = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _ColumnInternal As String

    ''' <summary>
    ''' Inline text like ColumnInternal. In both LoadSettings and SaveSettings its key is handled
    ''' just before "ColumnInternal".
    ''' </summary>
    <Category("ColumnExternal")>
    <DisplayName("ColumnExternal")>
    <Description("ColumnExternal")>
    <LocalizedDisplayMode("311")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ColumnExternal As String
        Get
            Return _ColumnExternal
        End Get
        Set(value As String)
            If _ColumnExternal <> value Then
                _ColumnExternal = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _ColumnExternal As String

    ''' <summary>
    ''' PropertyGrid groups properties by their Category string. CamEmail01 and CamEmail03 therefore
    ''' share the "CamEmail" group, while CamEmail02 appears under its own category.
    ''' </summary>
    <Category("CamEmail")>
    <DisplayName("CamEmail01")>
    <Description("CamEmail01")>
    <LocalizedDisplayMode("312")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CamEmail01 As String
        Get
            Return _CamEmail01
        End Get
        Set(value As String)
            If _CamEmail01 <> value Then
                _CamEmail01 = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CamEmail01 As String

    <Category("CamEmail02")>
    <DisplayName("CamEmail02")>
    <Description("CamEmail02")>
    <LocalizedDisplayMode("321")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CamEmail02 As String
        Get
            Return _CamEmail02
        End Get
        Set(value As String)
            If _CamEmail02 <> value Then
                _CamEmail02 = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CamEmail02 As String

    <Category("CamEmail")>
    <DisplayName("CamEmail03")>
    <Description("CamEmail03")>
    <LocalizedDisplayMode("322")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CamEmail03 As String
        Get
            Return _CamEmail03
        End Get
        Set(value As String)
            If _CamEmail03 <> value Then
                _CamEmail03 = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CamEmail03 As String

    ''' <summary>
    ''' Plain text with no folder picker, so any string is stored as typed, including an empty or
    ''' relative one.
    ''' </summary>
    <Category("CaqSubDir")>
    <DisplayName("CaqSubDir")>
    <Description("CaqSubDir")>
    <LocalizedDisplayMode("323")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CaqSubDir As String
        Get
            Return _CaqSubDir
        End Get
        Set(value As String)
            If _CaqSubDir <> value Then
                _CaqSubDir = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqSubDir As String

    ''' <summary>
    ''' Free text with the usual flagging setter. Nothing in this class checks its content.
    ''' </summary>
    <Category("CaqFilter")>
    <DisplayName("CaqFilter")>
    <Description("CaqFilter")>
    <LocalizedDisplayMode("401")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CaqFilter As String
        Get
            Return _CaqFilter
        End Get
        Set(value As String)
            If _CaqFilter <> value Then
                _CaqFilter = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqFilter As String

    ''' <summary>
    ''' Held as a String, not a number, so leading zeros or non-digits typed in the grid are kept
    ''' exactly as entered.
    ''' </summary>
    <Category("CaqFileNo")>
    <DisplayName("CaqFileNo")>
    <Description("CaqFileNo")>
    <LocalizedDisplayMode("402")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CaqFileNo As String
        Get
            Return _CaqFileNo
        End Get
        Set(value As String)
            If _CaqFileNo <> value Then
                _CaqFileNo = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqFileNo As String

    <Category("CaqFilename")>
    <DisplayName("CaqFilename")>
    <Description("CaqFilename")>
    <LocalizedDisplayMode("403")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CaqFilename As String
        Get
            Return _CaqFilename
        End Get
        Set(value As String)
            If _CaqFilename <> value Then
                _CaqFilename = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqFilename As String

    ''' <summary>
    ''' Being an Integer, the grid's converter rejects non-numeric input before this setter runs.
    ''' The value is 0 until LoadSettings reads one, and this class imposes no range on it.
    ''' </summary>
    <Category("CaqFilenameTotalWidth")>
    <DisplayName("CaqFilenameTotalWidth")>
    <Description("CaqFilenameTotalWidth")>
    <LocalizedDisplayMode("404")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CaqFilenameTotalWidth As Integer
        Get
            Return _CaqFilenameTotalWidth
        End Get
        Set(value As Integer)
            If _CaqFilenameTotalWidth <> value Then
                _CaqFilenameTotalWidth = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqFilenameTotalWidth As Integer

    ''' <summary>
    ''' Its value is converted to Integer on load, and a stored value that cannot convert makes
    ''' LoadSettings stop at that key.
    ''' </summary>
    <Category("CaqDirSubJob")>
    <DisplayName("CaqDirSubJob")>
    <Description("CaqDirSubJob")>
    <LocalizedDisplayMode("405")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CaqDirSubJob As String
        Get
            Return _CaqDirSubJob
        End Get
        Set(value As String)
            ' Unlike the other String setters, this one compares with String.Equals. Assigning
            ' Nothing is compared like any other value. Equals is also
            ' ordinal, so "" and Nothing count as different.
            If String.Equals(value, _CaqDirSubJob) = False Then
                _CaqDirSubJob = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqDirSubJob As String

    ''' <summary>
    ''' Plain text like CaqDirSubJob, with no folder picker attached.
    ''' </summary>
    <Category("CaqDirSubNc")>
    <DisplayName("CaqDirSubNc")>
    <Description("CaqDirSubNc")>
    <LocalizedDisplayMode("406")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property CaqDirSubNc As String
        Get
            Return _CaqDirSubNc
        End Get
        Set(value As String)
            ' Same Equals comparison as CaqDirSubJob.
            If String.Equals(value, _CaqDirSubNc) = False Then
                _CaqDirSubNc = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqDirSubNc As String

    ''' <summary>
    ''' Same file-picker setup as FileTpl, but the filter offers *.html files.
    ''' </summary>
    <Category("CaqHtmlTpl")>
    <DisplayName("CaqHtmlTpl")>
    <Description("CaqHtmlTpl")>
    <LocalizedDisplayMode("407")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("HTML Files (*.html)|*.html", 0, True)>
    Public Property CaqHtmlTpl As String
        Get
            Return _CaqHtmlTpl
        End Get
        Set(value As String)
            If _CaqHtmlTpl <> value Then
                _CaqHtmlTpl = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _CaqHtmlTpl As String

    ''' <summary>
    ''' Edited with a folder picker like DirTpl. It is persisted under the key "SmtpDirTpl".
    ''' </summary>
    <Category("SmtpDirTpl")>
    <DisplayName("SmtpDirTpl")>
    <Description("SmtpDirTpl")>
    <LocalizedDisplayMode("501")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property SmtpDirTpl As String
        Get
            Return _SmtpDirTpl
        End Get
        Set(value As String)
            If _SmtpDirTpl <> value Then
                _SmtpDirTpl = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpDirTpl As String

    ''' <summary>
    ''' Free text with the usual flagging setter, with no format check in this class.
    ''' </summary>
    <Category("SmtpEmailFrom")>
    <DisplayName("SmtpEmailFrom")>
    <Description("SmtpEmailFrom")>
    <LocalizedDisplayMode("502")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpEmailFrom As String
        Get
            Return _SmtpEmailFrom
        End Get
        Set(value As String)
            If _SmtpEmailFrom <> value Then
                _SmtpEmailFrom = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpEmailFrom As String

    ''' <summary>
    ''' Free text like SmtpEmailFrom, stored and persisted as a single string.
    ''' </summary>
    <Category("SmtpEmailTo")>
    <DisplayName("SmtpEmailTo")>
    <Description("SmtpEmailTo")>
    <LocalizedDisplayMode("503")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpEmailTo As String
        Get
            Return _SmtpEmailTo
        End Get
        Set(value As String)
            If _SmtpEmailTo <> value Then
                _SmtpEmailTo = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpEmailTo As String

    ''' <summary>
    ''' Any Integer is accepted. The setter only compares it with the current value, and no set of
    ''' allowed values is enforced here.
    ''' </summary>
    <Category("SmtpSendMode")>
    <DisplayName("SmtpSendMode")>
    <Description("SmtpSendMode")>
    <LocalizedDisplayMode("504")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpSendMode As Integer
        Get
            Return _SmtpSendMode
        End Get
        Set(value As Integer)
            If _SmtpSendMode <> value Then
                _SmtpSendMode = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpSendMode As Integer

    ''' <summary>
    ''' This property and the four *CamFld properties after it are free-text strings with the same
    ''' flagging setter. Nothing in this class validates their content.
    ''' </summary>
    <Category("SmtpOrderFromCamFld")>
    <DisplayName("SmtpOrderFromCamFld")>
    <Description("SmtpOrderFromCamFld")>
    <LocalizedDisplayMode("505")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpOrderFromCamFld As String
        Get
            Return _SmtpOrderFromCamFld
        End Get
        Set(value As String)
            If _SmtpOrderFromCamFld <> value Then
                _SmtpOrderFromCamFld = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpOrderFromCamFld As String

    ''' <summary>
    ''' Same free-text pattern as SmtpOrderFromCamFld, persisted under the key
    ''' "SmtpOrdernumberFromCamFld".
    ''' </summary>
    <Category("SmtpOrdernumberFromCamFld")>
    <DisplayName("SmtpOrdernumberFromCamFld")>
    <Description("SmtpOrdernumberFromCamFld")>
    <LocalizedDisplayMode("506")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpOrdernumberFromCamFld As String
        Get
            Return _SmtpOrdernumberFromCamFld
        End Get
        Set(value As String)
            If _SmtpOrdernumberFromCamFld <> value Then
                _SmtpOrdernumberFromCamFld = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpOrdernumberFromCamFld As String

    ''' <summary>
    ''' Same free-text pattern, persisted under the key "SmtpEmailsFromCamFld".
    ''' </summary>
    <Category("SmtpEmailsFromCamFld")>
    <DisplayName("SmtpEmailsFromCamFld")>
    <Description("SmtpEmailsFromCamFld")>
    <LocalizedDisplayMode("507")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpEmailsFromCamFld As String
        Get
            Return _SmtpEmailsFromCamFld
        End Get
        Set(value As String)
            If _SmtpEmailsFromCamFld <> value Then
                _SmtpEmailsFromCamFld = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpEmailsFromCamFld As String

    ''' <summary>
    ''' Same free-text pattern, persisted under the key "SmtpStatusToCamFld".
    ''' </summary>
    <Category("SmtpStatusToCamFld")>
    <DisplayName("SmtpStatusToCamFld")>
    <Description("SmtpStatusToCamFld")>
    <LocalizedDisplayMode("508")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpStatusToCamFld As String
        Get
            Return _SmtpStatusToCamFld
        End Get
        Set(value As String)
            If _SmtpStatusToCamFld <> value Then
                _SmtpStatusToCamFld = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpStatusToCamFld As String

    ''' <summary>
    ''' Same free-text pattern, persisted under the key "SmtpMemoToCamFld".
    ''' </summary>
    <Category("SmtpMemoToCamFld")>
    <DisplayName("SmtpMemoToCamFld")>
    <Description("SmtpMemoToCamFld")>
    <LocalizedDisplayMode("509")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SmtpMemoToCamFld As String
        Get
            Return _SmtpMemoToCamFld
        End Get
        Set(value As String)
            If _SmtpMemoToCamFld <> value Then
                _SmtpMemoToCamFld = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _SmtpMemoToCamFld As String

    ''' <summary>
    ''' Plain text with no folder picker, so any string is stored as typed.
    ''' </summary>
    <Category("OrdSubDir")>
    <DisplayName("OrdSubDir")>
    <Description("OrdSubDir")>
    <LocalizedDisplayMode("605")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property OrdSubDir As String
        Get
            Return _OrdSubDir
        End Get
        Set(value As String)
            If _OrdSubDir <> value Then
                _OrdSubDir = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _OrdSubDir As String

    ''' <summary>
    ''' TntDir, TntFilePdf and TntKdNr share the "Tnt" category, so the grid lists them together.
    ''' Only TntDir has a folder picker.
    ''' </summary>
    <Category("Tnt")>
    <DisplayName("TntDir")>
    <Description("TntDir")>
    <LocalizedDisplayMode("701")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property TntDir As String
        Get
            Return _TntDir
        End Get
        Set(value As String)
            If _TntDir <> value Then
                _TntDir = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _TntDir As String

    ''' <summary>
    ''' Plain text in the "Tnt" group with the usual flagging setter.
    ''' </summary>
    <Category("Tnt")>
    <DisplayName("TntFilePdf")>
    <Description("TntFilePdf")>
    <LocalizedDisplayMode("702")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property TntFilePdf As String
        Get
            Return _TntFilePdf
        End Get
        Set(value As String)
            If _TntFilePdf <> value Then
                _TntFilePdf = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _TntFilePdf As String

    ''' <summary>
    ''' Held as a String, so the value is stored exactly as typed, with no numeric parsing.
    ''' </summary>
    <Category("Tnt")>
    <DisplayName("TntKdNr")>
    <Description("TntKdNr")>
    <LocalizedDisplayMode("703")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property TntKdNr As String
        Get
            Return _TntKdNr
        End Get
        Set(value As String)
            If _TntKdNr <> value Then
                _TntKdNr = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _TntKdNr As String

    ''' <summary>
    ''' ScanDir, ScanSearchPattern and ScanDlgMode share the "Scan" category. Only ScanDir has a
    ''' folder picker.
    ''' </summary>
    <Category("Scan")>
    <DisplayName("ScanDir")>
    <Description("ScanDir")>
    <LocalizedDisplayMode("801")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ScanDir As String
        Get
            Return _ScanDir
        End Get
        Set(value As String)
            If _ScanDir <> value Then
                _ScanDir = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _ScanDir As String

    ''' <summary>
    ''' Free text stored unchanged. This class does not check whether it is a valid search pattern.
    ''' </summary>
    <Category("Scan")>
    <DisplayName("ScanSearchPattern")>
    <Description("ScanSearchPattern")>
    <LocalizedDisplayMode("802")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ScanSearchPattern As String
        Get
            Return _ScanSearchPattern
        End Get
        Set(value As String)
            If _ScanSearchPattern <> value Then
                _ScanSearchPattern = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _ScanSearchPattern As String

    ''' <summary>
    ''' Like SmtpSendMode, any Integer is accepted, and the value defaults to 0 before a load.
    ''' </summary>
    <Category("Scan")>
    <DisplayName("ScanDlgMode")>
    <Description("ScanDlgMode")>
    <LocalizedDisplayMode("803")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ScanDlgMode As Integer
        Get
            Return _ScanDlgMode
        End Get
        Set(value As Integer)
            If _ScanDlgMode <> value Then
                _ScanDlgMode = value
                Me._SettingsChanged = True
            End If
        End Set
    End Property
    Private _ScanDlgMode As Integer

    ''' <summary>
    ''' Reports only edits made through the flagging setters or through SettingsChanged since the
    ''' last successful LoadSettings or SaveSettings. Changes to DcXml or DcFrmSize never make it
    ''' True.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        Return _SettingsChanged
    End Function

    ''' <summary>
    ''' Reads each key named after its property and assigns the result straight to the backing
    ''' field, so no setter runs during the load. Each assignment relies on implicit conversion from
    ''' the store's value to the field type, and a failed conversion throws into the Catch.
    ''' </summary>
    Public Sub LoadSettings() Implements ISettings.LoadSettings

        Try

            ' With a Nothing store this first read throws, so no field is changed and the flag is
            ' left as it was.
            Me._DirTpl = _MelneNorSettings("DirTpl", Nothing)
            Me._FileTpl = _MelneNorSettings("FileTpl", Nothing)
            Me._FileUid = _MelneNorSettings("FileUid", Nothing)
            Me._FileStatus = _MelneNorSettings("FileStatus", Nothing)
            ' The stored value is converted to enumOALType. A number other than 0 or 1 still
            ' converts, because an enum does not restrict the Integer values it can hold.
            Me._OALType = _MelneNorSettings("OALType", Nothing)

            ' DcXml is not read from the store even though SaveSettings writes that key. Each load
            ' takes the current value from EvteVik.
            Me._DcXml = EvteVik.EvteVik.DcXml()
            ' The value is converted to String on assignment to the String field, which is what
            ' the DcCnn getter later returns as Object.
            Me._DcCnn = _MelneNorSettings("DcCnn", Nothing)
            Me._DcCnnExtern = _MelneNorSettings("DcCnnExtern", Nothing)

            Me._FileEdt = _MelneNorSettings("FileEdt", Nothing)
            Me._ColumnExternal = _MelneNorSettings("ColumnExternal", Nothing)
            Me._ColumnInternal = _MelneNorSettings("ColumnInternal", Nothing)

            Me._CamEmail01 = _MelneNorSettings("CamEmail01", Nothing)
            Me._CamEmail02 = _MelneNorSettings("CamEmail02", Nothing)
            Me._CamEmail03 = _MelneNorSettings("CamEmail03", Nothing)

            Me._CaqSubDir = _MelneNorSettings("CaqSubDir", Nothing)
            Me._CaqFilter = _MelneNorSettings("CaqFilter", Nothing)
            Me._CaqFileNo = _MelneNorSettings("CaqFileNo", Nothing)
            Me._CaqFilename = _MelneNorSettings("CaqFilename", Nothing)
            ' The value is converted to Integer. If that conversion fails, this read throws, and
            ' every field after this line keeps its previous value.
            Me._CaqFilenameTotalWidth = _MelneNorSettings("CaqFilenameTotalWidth", Nothing)
            Me._CaqDirSubJob = _MelneNorSettings("CaqDirSubJob", Nothing)
            Me._CaqDirSubNc = _MelneNorSettings("CaqDirSubNc", Nothing)
            Me._CaqHtmlTpl = _MelneNorSettings("CaqHtmlTpl", Nothing)

            Me._SmtpDirTpl = _MelneNorSettings("SmtpDirTpl", Nothing)
            Me._SmtpEmailFrom = _MelneNorSettings("SmtpEmailFrom", Nothing)
            Me._SmtpEmailTo = _MelneNorSettings("SmtpEmailTo", Nothing)
            Me._SmtpSendMode = _MelneNorSettings("SmtpSendMode", Nothing)
            Me._SmtpOrderFromCamFld = _MelneNorSettings("SmtpOrderFromCamFld", Nothing)
            Me._SmtpOrdernumberFromCamFld = _MelneNorSettings("SmtpOrdernumberFromCamFld", Nothing)
            Me._SmtpEmailsFromCamFld = _MelneNorSettings("SmtpEmailsFromCamFld", Nothing)
            Me._SmtpStatusToCamFld = _MelneNorSettings("SmtpStatusToCamFld", Nothing)
            Me._SmtpMemoToCamFld = _MelneNorSettings("SmtpMemoToCamFld", Nothing)

            Me._OrdSubDir = _MelneNorSettings("OrdSubDir", Nothing)

            Me._TntDir = _MelneNorSettings("TntDir", Nothing)
            Me._TntFilePdf = _MelneNorSettings("TntFilePdf", Nothing)
            Me._TntKdNr = _MelneNorSettings("TntKdNr", Nothing)

            Me._ScanDir = _MelneNorSettings("ScanDir", Nothing)
            Me._ScanSearchPattern = _MelneNorSettings("ScanSearchPattern", Nothing)
            Me._ScanDlgMode = _MelneNorSettings("ScanDlgMode", Nothing)

            ' Reached only after every read succeeded. When a read throws, the flag keeps whatever
            ' it had, while the fields read before the failure already hold their new values.
            _SettingsChanged = False

        Catch ex As System.Exception

            ' Shows the full exception text and swallows it. Because the method returns nothing,
            ' the caller cannot tell that loading stopped partway.
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the same keys LoadSettings reads, plus DcXml, each through the store's indexer in the
    ''' same order, and then makes a single Save call.
    ''' </summary>
    Public Sub SaveSettings() Implements ISettings.SaveSettings

        Try

            _MelneNorSettings("DirTpl", Nothing) = Me._DirTpl
            _MelneNorSettings("FileTpl", Nothing) = Me._FileTpl
            _MelneNorSettings("FileUid", Nothing) = Me._FileUid
            _MelneNorSettings("FileStatus", Nothing) = Me._FileStatus
            _MelneNorSettings("OALType", Nothing) = Me._OALType

            ' Writes the value last taken from EvteVik during a load or assigned through the DcXml
            ' setter.
            _MelneNorSettings("DcXml", Nothing) = Me._DcXml
            ' _DcCnn is already a String, so the store receives a String whatever type was first
            ' assigned to DcCnn.
            _MelneNorSettings("DcCnn", Nothing) = Me._DcCnn
            _MelneNorSettings("DcCnnExtern", Nothing) = Me._DcCnnExtern

            _MelneNorSettings("FileEdt", Nothing) = Me._FileEdt
            _MelneNorSettings("ColumnExternal", Nothing) = Me._ColumnExternal
            _MelneNorSettings("ColumnInternal", Nothing) = Me._ColumnInternal

            _MelneNorSettings("CamEmail01", Nothing) = Me._CamEmail01
            _MelneNorSettings("CamEmail02", Nothing) = Me._CamEmail02
            _MelneNorSettings("CamEmail03", Nothing) = Me._CamEmail03

            _MelneNorSettings("CaqSubDir", Nothing) = Me._CaqSubDir
            _MelneNorSettings("CaqFilter", Nothing) = Me._CaqFilter
            _MelneNorSettings("CaqFileNo", Nothing) = Me._CaqFileNo
            _MelneNorSettings("CaqFilename", Nothing) = Me._CaqFilename
            _MelneNorSettings("CaqFilenameTotalWidth", Nothing) = Me._CaqFilenameTotalWidth
            _MelneNorSettings("CaqDirSubJob", Nothing) = Me._CaqDirSubJob
            _MelneNorSettings("CaqDirSubNc", Nothing) = Me._CaqDirSubNc
            _MelneNorSettings("CaqHtmlTpl", Nothing) = Me._CaqHtmlTpl

            _MelneNorSettings("SmtpDirTpl", Nothing) = Me._SmtpDirTpl
            _MelneNorSettings("SmtpEmailFrom", Nothing) = Me._SmtpEmailFrom
            _MelneNorSettings("SmtpEmailTo", Nothing) = Me._SmtpEmailTo
            ' Written as the Integer field, so the value type matches what the Integer conversion
            ' in LoadSettings expects.
            _MelneNorSettings("SmtpSendMode", Nothing) = Me._SmtpSendMode
            _MelneNorSettings("SmtpOrderFromCamFld", Nothing) = Me._SmtpOrderFromCamFld
            _MelneNorSettings("SmtpOrdernumberFromCamFld", Nothing) = Me._SmtpOrdernumberFromCamFld
            _MelneNorSettings("SmtpEmailsFromCamFld", Nothing) = Me._SmtpEmailsFromCamFld
            _MelneNorSettings("SmtpStatusToCamFld", Nothing) = Me._SmtpStatusToCamFld
            _MelneNorSettings("SmtpMemoToCamFld", Nothing) = Me._SmtpMemoToCamFld

            _MelneNorSettings("OrdSubDir", Nothing) = Me._OrdSubDir

            _MelneNorSettings("TntDir", Nothing) = Me._TntDir
            _MelneNorSettings("TntFilePdf", Nothing) = Me._TntFilePdf
            _MelneNorSettings("TntKdNr", Nothing) = Me._TntKdNr

            _MelneNorSettings("ScanDir", Nothing) = Me._ScanDir
            _MelneNorSettings("ScanSearchPattern", Nothing) = Me._ScanSearchPattern
            _MelneNorSettings("ScanDlgMode", Nothing) = Me._ScanDlgMode

            ' Called once, after every indexer write. If any write above throws, execution jumps
            ' to the Catch and Save is never called.
            _MelneNorSettings.Save()

            ' Cleared only after Save returns, so a failed save leaves HasChanges returning
            ' whatever it returned before the call.
            _SettingsChanged = False

        Catch ex As System.Exception

            ' Like LoadSettings, the exception is shown and then swallowed instead of being passed
            ' to the caller.
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try

    End Sub

#Region "IDisposable Support"

    ''' <summary>
    ''' Set on the first Dispose call so that a later call skips the body.
    ''' </summary>
    Private disposedValue As Boolean
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' No resource is released in either branch. In particular, the store supplied to the
        ' constructor is not disposed here, because it belongs to the caller.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Public entry point of the dispose pattern. It passes True to mark an explicit call and then
    ''' tells the garbage collector that no finalizer run is needed for this instance.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


End Class
End Namespace
