' Holds the launch settings for five CAD programs and exposes them as localized, categorized
' properties for a property grid, backed by a key/value settings store. Each group has a ProgId,
' and some groups also have an executable, arguments, a working folder, integer values, a close
' flag and a semicolon-separated extension list. The constructor keeps the store and calls
' LoadSettings, which copies every key into a private field and clears the change flag. Setters
' raise that flag only when a value really differs, and SaveSettings writes every field back,
' calls the store's Save and clears the flag. The shared SettingsDefault adds missing keys to a
' store, covering the same 31 keys that LoadSettings reads.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports GalbeVex
Imports MelneNorSettings


''' <summary>
''' Because the class is serializable, a binary formatter copies every field except the store,
''' including the pending-change flag.
''' </summary>
<DefaultProperty("MySetting")>
<Serializable()>
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable

    ''' <summary>
    ''' Set by any setter that stores a new value and cleared only after a full LoadSettings or
    ''' SaveSettings succeeds, so HasChanges reports edits made since the last load or save.
    ''' </summary>
    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' Excluded from serialization, so a deserialized copy holds Nothing here until it is assigned
    ''' again. Until then AllUsersSettingsPath, LoadSettings and SaveSettings have no store to work
    ''' with.
    ''' </summary>
    <NonSerialized>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' The store must be set before LoadSettings runs, because LoadSettings reads every value from
    ''' it. If the load fails, the constructor still returns: the message box appears and the fields
    ''' that were not read keep their initial values.
    ''' </summary>
    Public Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub

    ''' <summary>
    ''' Reads the store's Path on every call instead of caching it, so the grid always shows the
    ''' store's current path. The property has no setter, so it is not written by SaveSettings.
    ''' </summary>
    <DisplayName("AllUsersSettingsPath")>
    <Description("AllUsersSettingsPath")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property

#Region "Inventor"

    ''' <summary>
    ''' Inventor group: ProgId, executable, arguments, working folder, an integer, a close flag and
    ''' an extension list. LoadSettings and SaveSettings use the same key names as the property
    ''' names.
    ''' </summary>
    Private _IvProgId As String

    <DisplayName("IvProgId")>
    <Description("IvProgId")>
    <Category("Inventor")>
    <LocalizedDisplayModeAttribute("301")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property IvProgId As String
        Get
            Return _IvProgId
        End Get

        Set(value As String)
            ' VB string "=" treats Nothing and "" as equal. If the field is Nothing and the grid
            ' assigns "", the setter exits, the field stays Nothing and no change is flagged.
            ' Assigning the same text again is also ignored, so HasChanges stays False.
            If _IvProgId = value Then Exit Property
            _IvProgId = value
            _SettingsChanged = True
        End Set
    End Property

    Private _IvPrg As String

    <DisplayName("IvPrg")>
    <Description("IvPrg")>
    <Category("Inventor")>
    <LocalizedDisplayModeAttribute("302")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
    Public Property IvPrg As String
        Get
            Return _IvPrg
        End Get

        Set(value As String)
            If _IvPrg = value Then Exit Property
            _IvPrg = value
            _SettingsChanged = True
        End Set
    End Property

    Private _IvArgs As String

    <DisplayName("IvArgs")>
    <Description("IvArgs")>
    <Category("Inventor")>
    <LocalizedDisplayModeAttribute("303")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property IvArgs As String
        Get
            Return _IvArgs
        End Get

        Set(value As String)
            If _IvArgs = value Then Exit Property
            _IvArgs = value
            _SettingsChanged = True
        End Set
    End Property

    Private _IvWrd As String

    <DisplayName("IvWrd")>
    <Description("IvWrd")>
    <Category("Inventor")>
    <LocalizedDisplayModeAttribute("304")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
    Public Property IvWrd As String
        Get
            Return _IvWrd
        End Get

        Set(value As String)
            If _IvWrd = value Then Exit Property
            _IvWrd = value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted, including zero and negative values. No range check is made here or
    ''' in LoadSettings. A stored 300 reads back as 300, and a value of -5 typed into the grid is
    ''' kept as -5.
    ''' </summary>
    Private _IvWt As Integer

    <DisplayName("IvWt")>
    <Description("IvWt")>
    <Category("Inventor")>
    <LocalizedDisplayModeAttribute("305")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property IvWt As Integer
        Get
            Return _IvWt
        End Get

        Set(value As Integer)
            ' Integer equality decides whether the flag is set. Retyping 300 over 300 leaves the
            ' settings unchanged.
            If _IvWt = value Then Exit Property
            _IvWt = value
            _SettingsChanged = True
        End Set
    End Property

    Private _IvClose As Boolean

    <DisplayName("IvClose")>
    <Description("IvClose")>
    <Category("Inventor")>
    <LocalizedDisplayModeAttribute("306")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property IvClose As Boolean
        Get
            Return _IvClose
        End Get

        Set(value As Boolean)
            ' The grid shows this Boolean through LocalizedBoolYesNoConverter, but the field and
            ' the store hold a plain Boolean, so SaveSettings writes True or False.
            If _IvClose = value Then Exit Property
            _IvClose = value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' The initial "" lasts only until the constructor's LoadSettings assigns the stored text. The
    ''' text is one string of entries separated by semicolons, such as the default
    ''' "x_t;igs;...;pdf", and it is edited through LocalizedStrArrayEditor.
    ''' </summary>
    Private _IvExts As String = ""

    <DisplayName("IvExts")>
    <Description("IvExts")>
    <Category("Inventor")>
    <LocalizedDisplayModeAttribute("307")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property IvExts As String
        Get
            Return _IvExts
        End Get

        Set(value As String)
            If _IvExts = value Then Exit Property
            _IvExts = value
            _SettingsChanged = True
        End Set
    End Property

#End Region

#Region "SolidWorks"

    ''' <summary>
    ''' SolidWorks group, with the same seven members and setter behaviour as the Inventor group.
    ''' Its keys carry the Sw prefix.
    ''' </summary>
    Private _SwProgId As String

    <DisplayName("SwProgId")>
    <Description("SwProgId")>
    <Category("SolidWorks")>
    <LocalizedDisplayModeAttribute("401")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SwProgId As String
        Get
            Return _SwProgId
        End Get

        Set(value As String)
            If _SwProgId = value Then Exit Property
            _SwProgId = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SwPrg As String

    <DisplayName("SwPrg")>
    <Description("SwPrg")>
    <Category("SolidWorks")>
    <LocalizedDisplayModeAttribute("402")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
    Public Property SwPrg As String
        Get
            Return _SwPrg
        End Get

        Set(value As String)
            If _SwPrg = value Then Exit Property
            _SwPrg = value
            _SettingsChanged = True
        End Set
    End Property


    Private _SwArgs As String

    <DisplayName("SwArgs")>
    <Description("SwArgs")>
    <Category("SolidWorks")>
    <LocalizedDisplayModeAttribute("403")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SwArgs As String
        Get
            Return _SwArgs
        End Get

        Set(value As String)
            If _SwArgs = value Then Exit Property
            _SwArgs = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SwWrd As String

    <DisplayName("SwWrd")>
    <Description("SwWrd")>
    <Category("SolidWorks")>
    <LocalizedDisplayModeAttribute("404")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
    Public Property SwWrd As String
        Get
            Return _SwWrd
        End Get

        Set(value As String)
            If _SwWrd = value Then Exit Property
            _SwWrd = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SwWt As Integer

    <DisplayName("SwWt")>
    <Description("SwWt")>
    <Category("SolidWorks")>
    <LocalizedDisplayModeAttribute("405")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SwWt As Integer
        Get
            Return _SwWt
        End Get

        Set(value As Integer)
            If _SwWt = value Then Exit Property
            _SwWt = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SwClose As Boolean

    <DisplayName("SwClose")>
    <Description("SwClose")>
    <Category("SolidWorks")>
    <LocalizedDisplayModeAttribute("406")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property SwClose As Boolean
        Get
            Return _SwClose
        End Get

        Set(value As Boolean)
            If _SwClose = value Then Exit Property
            _SwClose = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SwExts As String = ""

    <DisplayName("SwExts")>
    <Description("SwExts")>
    <Category("SolidWorks")>
    <LocalizedDisplayModeAttribute("407")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property SwExts As String
        Get
            Return _SwExts
        End Get

        Set(value As String)
            ' The whole semicolon-separated string is compared. Reordering the entries, for
            ' example "igs;x_t" instead of "x_t;igs", counts as a change even though the set of
            ' entries is the same.
            If _SwExts = value Then Exit Property
            _SwExts = value
            _SettingsChanged = True
        End Set
    End Property

#End Region


#Region "SolidCAMCAD"

    ''' <summary>
    ''' SolidCAMCAD group: it has no arguments or working-folder entries, but adds SdTo.
    ''' LoadSettings, SaveSettings and SettingsDefault all handle exactly these six keys.
    ''' </summary>
    Private _SdProgId As String

    <DisplayName("SdProgId")>
    <Description("SdProgId")>
    <Category("SolidCAMCAD")>
    <LocalizedDisplayModeAttribute("501")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SdProgId As String
        Get
            Return _SdProgId
        End Get

        Set(value As String)
            If _SdProgId = value Then Exit Property
            _SdProgId = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SdPrg As String

    <DisplayName("SdPrg")>
    <Description("SdPrg")>
    <Category("SolidCAMCAD")>
    <LocalizedDisplayModeAttribute("502")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
    Public Property SdPrg As String
        Get
            Return _SdPrg
        End Get

        Set(value As String)
            If _SdPrg = value Then Exit Property
            _SdPrg = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SdWt As Integer

    <DisplayName("SdWt")>
    <Description("SdWt")>
    <Category("SolidCAMCAD")>
    <LocalizedDisplayModeAttribute("503")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SdWt As Integer
        Get
            Return _SdWt
        End Get

        Set(value As Integer)
            If _SdWt = value Then Exit Property
            _SdWt = value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Second integer of this group. It is read with CInt and written back as an Integer, just like
    ''' SdWt. Its default in SettingsDefault is 50000 instead of 300.
    ''' </summary>
    Private _SdTo As Integer

    <DisplayName("SdTo")>
    <Description("SdTo")>
    <Category("SolidCAMCAD")>
    <LocalizedDisplayModeAttribute("504")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SdTo As Integer
        Get
            Return _SdTo
        End Get

        Set(value As Integer)
            If _SdTo = value Then Exit Property
            _SdTo = value
            _SettingsChanged = True
        End Set
    End Property


    ''' <summary>
    ''' The display-mode value here is 506, while the other members of this group number 501 to 504
    ''' and 507.
    ''' </summary>
    Private _SdClose As Boolean

    <DisplayName("SdClose")>
    <Description("SdClose")>
    <Category("SolidCAMCAD")>
    <LocalizedDisplayModeAttribute("506")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property SdClose As Boolean
        Get
            Return _SdClose
        End Get

        Set(value As Boolean)
            If _SdClose = value Then Exit Property
            _SdClose = value
            _SettingsChanged = True
        End Set
    End Property

    Private _SdExts As String = ""

    <DisplayName("SdExts")>
    <Description("SdExts")>
    <Category("SolidCAMCAD")>
    <LocalizedDisplayModeAttribute("507")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property SdExts As String
        Get
            Return _SdExts
        End Get

        Set(value As String)
            If _SdExts = value Then Exit Property
            _SdExts = value
            _SettingsChanged = True
        End Set
    End Property

#End Region

#Region "ThinkDesign"

    ''' <summary>
    ''' ThinkDesign group holds only ProgId, an integer, a close flag and extensions. No executable,
    ''' arguments or working-folder key exists for it anywhere in the class.
    ''' </summary>
    Private _TdProgId As String

    <DisplayName("TdProgId")>
    <Description("TdProgId")>
    <Category("ThinkDesign")>
    <LocalizedDisplayModeAttribute("601")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property TdProgId As String
        Get
            Return _TdProgId
        End Get

        Set(value As String)
            If _TdProgId = value Then Exit Property
            _TdProgId = value
            _SettingsChanged = True
        End Set
    End Property

    Private _TdWt As Integer

    <DisplayName("TdWt")>
    <Description("TdWt")>
    <Category("ThinkDesign")>
    <LocalizedDisplayModeAttribute("603")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property TdWt As Integer
        Get
            Return _TdWt
        End Get

        Set(value As Integer)
            If _TdWt = value Then Exit Property
            _TdWt = value
            _SettingsChanged = True
        End Set
    End Property

    Private _TdClose As Boolean

    <DisplayName("TdClose")>
    <Description("TdClose")>
    <Category("ThinkDesign")>
    <LocalizedDisplayModeAttribute("606")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property TdClose As Boolean
        Get
            Return _TdClose
        End Get

        Set(value As Boolean)
            If _TdClose = value Then Exit Property
            _TdClose = value
            _SettingsChanged = True
        End Set
    End Property

    Private _TdExts As String = ""

    <DisplayName("TdExts")>
    <Description("TdExts")>
    <Category("ThinkDesign")>
    <LocalizedDisplayModeAttribute("607")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property TdExts As String
        Get
            Return _TdExts
        End Get

        Set(value As String)
            If _TdExts = value Then Exit Property
            _TdExts = value
            _SettingsChanged = True
        End Set
    End Property

#End Region

#Region "DCAM"

    ''' <summary>
    ''' DCAM group, with the same seven members as the Inventor group and the Dcam key prefix.
    ''' </summary>
    Private _DcamProgId As String

    <DisplayName("DcamProgId")>
    <Description("DcamProgId")>
    <Category("DCAM")>
    <LocalizedDisplayModeAttribute("701")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property DcamProgId As String
        Get
            Return _DcamProgId
        End Get

        Set(value As String)
            If _DcamProgId = value Then Exit Property
            _DcamProgId = value
            _SettingsChanged = True
        End Set
    End Property

    Private _DcamPrg As String

    <DisplayName("DcamPrg")>
    <Description("DcamPrg")>
    <Category("DCAM")>
    <LocalizedDisplayModeAttribute("702")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)>
    Public Property DcamPrg As String
        Get
            Return _DcamPrg
        End Get

        Set(value As String)
            If _DcamPrg = value Then Exit Property
            _DcamPrg = value
            _SettingsChanged = True
        End Set
    End Property


    Private _DcamArgs As String

    <DisplayName("DcamArgs")>
    <Description("DcamArgs")>
    <Category("DCAM")>
    <LocalizedDisplayModeAttribute("703")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property DcamArgs As String
        Get
            Return _DcamArgs
        End Get

        Set(value As String)
            If _DcamArgs = value Then Exit Property
            _DcamArgs = value
            _SettingsChanged = True
        End Set
    End Property

    Private _DcamWrd As String

    <DisplayName("DcamWrd")>
    <Description("DcamWrd")>
    <Category("DCAM")>
    <LocalizedDisplayModeAttribute("704")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
    Public Property DcamWrd As String
        Get
            Return _DcamWrd
        End Get

        Set(value As String)
            If _DcamWrd = value Then Exit Property
            _DcamWrd = value
            _SettingsChanged = True
        End Set
    End Property

    Private _DcamWt As Integer

    <DisplayName("DcamWt")>
    <Description("DcamWt")>
    <Category("DCAM")>
    <LocalizedDisplayModeAttribute("705")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property DcamWt As Integer
        Get
            Return _DcamWt
        End Get

        Set(value As Integer)
            If _DcamWt = value Then Exit Property
            _DcamWt = value
            _SettingsChanged = True
        End Set
    End Property

    Private _DcamClose As Boolean

    <DisplayName("DcamClose")>
    <Description("DcamClose")>
    <Category("DCAM")>
    <LocalizedDisplayModeAttribute("706")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property DcamClose As Boolean
        Get
            Return _DcamClose
        End Get

        Set(value As Boolean)
            If _DcamClose = value Then Exit Property
            _DcamClose = value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' As with the other extension lists, the default in SettingsDefault is used only when the key
    ''' is missing from the store. This field itself starts as "".
    ''' </summary>
    Private _DcamExts As String = ""

    <DisplayName("DcamExts")>
    <Description("DcamExts")>
    <Category("DCAM")>
    <LocalizedDisplayModeAttribute("707")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property DcamExts As String
        Get
            Return _DcamExts
        End Get

        Set(value As String)
            If _DcamExts = value Then Exit Property
            _DcamExts = value
            _SettingsChanged = True
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Only the flag is reported. A value changed and then set back to its original still counts as
    ''' a change, because setters never clear the flag.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return _SettingsChanged
    End Function

    ''' <summary>
    ''' Reading assigns the private fields directly, so loading does not raise the change flag
    ''' through the setters. The groups are read in a fixed order: Inventor, SolidWorks,
    ''' SolidCAMCAD, ThinkDesign and DCAM.
    ''' </summary>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            With _MelneNorSettings
                _IvProgId = CStr(.Value("IvProgId"))
                _IvPrg = CStr(.Value("IvPrg"))
                _IvArgs = CStr(.Value("IvArgs"))
                _IvWrd = CStr(.Value("IvWrd"))
                ' CInt rounds or converts the stored object. For example, "300" or 300 gives 300
                ' and 12.5 gives 12. A non-numeric string raises an exception, which jumps to the
                ' Catch and skips every key after it.
                _IvWt = CInt(.Value("IvWt"))
                ' CBool accepts True/False values or numbers, so 0 becomes False and any other
                ' number becomes True. Text that is neither raises an exception and ends the load
                ' at this key.
                _IvClose = CBool(.Value("IvClose"))
                _IvExts = CStr(.Value("IvExts"))

                _SwProgId = CStr(.Value("SwProgId"))
                _SwPrg = CStr(.Value("SwPrg"))
                _SwArgs = CStr(.Value("SwArgs"))
                _SwWrd = CStr(.Value("SwWrd"))
                _SwWt = CInt(.Value("SwWt"))
                _SwClose = CBool(.Value("SwClose"))
                _SwExts = CStr(.Value("SwExts"))

                _SdProgId = CStr(.Value("SdProgId"))
                _SdPrg = CStr(.Value("SdPrg"))
                _SdWt = CInt(.Value("SdWt"))
                _SdTo = CInt(.Value("SdTo"))
                _SdClose = CBool(.Value("SdClose"))
                _SdExts = CStr(.Value("SdExts"))

                _TdProgId = CStr(.Value("TdProgId"))
                _TdWt = CInt(.Value("TdWt"))
                _TdClose = CBool(.Value("TdClose"))
                _TdExts = CStr(.Value("TdExts"))

                _DcamProgId = CStr(.Value("DcamProgId"))
                _DcamPrg = CStr(.Value("DcamPrg"))
                _DcamArgs = CStr(.Value("DcamArgs"))
                _DcamWrd = CStr(.Value("DcamWrd"))
                _DcamWt = CInt(.Value("DcamWt"))
                _DcamClose = CBool(.Value("DcamClose"))
                _DcamExts = CStr(.Value("DcamExts"))
            End With
            ' Reached only when every key converted. This discards any flag raised by earlier
            ' edits, because the fields now match the store.
            _SettingsChanged = False

        Catch ex As Exception
            ' Failures are reported but not rethrown. Fields read before the failing key hold
            ' stored values, later fields keep their previous values, and the change flag keeps
            ' its previous value.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes all 31 fields back, whether or not they changed. Integers and Booleans go in as typed
    ''' values, not as text.
    ''' </summary>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            With _MelneNorSettings
                .Value("IvProgId") = _IvProgId
                .Value("IvPrg") = _IvPrg
                .Value("IvArgs") = _IvArgs
                .Value("IvWrd") = _IvWrd
                .Value("IvWt") = _IvWt
                .Value("IvClose") = _IvClose
                .Value("IvExts") = _IvExts

                .Value("SwProgId") = _SwProgId
                .Value("SwPrg") = _SwPrg
                .Value("SwArgs") = _SwArgs
                .Value("SwWrd") = _SwWrd
                .Value("SwWt") = _SwWt
                .Value("SwClose") = _SwClose
                .Value("SwExts") = _SwExts

                .Value("SdProgId") = _SdProgId
                .Value("SdPrg") = _SdPrg
                .Value("SdWt") = _SdWt
                .Value("SdTo") = _SdTo
                .Value("SdClose") = _SdClose
                .Value("SdExts") = _SdExts

                .Value("TdProgId") = _TdProgId
                .Value("TdWt") = _TdWt
                .Value("TdClose") = _TdClose
                .Value("TdExts") = _TdExts

                .Value("DcamProgId") = _DcamProgId
                .Value("DcamPrg") = _DcamPrg
                .Value("DcamArgs") = _DcamArgs
                .Value("DcamWrd") = _DcamWrd
                .Value("DcamWt") = _DcamWt
                .Value("DcamClose") = _DcamClose
                .Value("DcamExts") = _DcamExts

                ' Save runs once, after all values are assigned. An exception in any assignment
                ' skips it, so nothing from this call is persisted through Save.
                .Save()
            End With
            ' Cleared only after Save returns. If Save throws, HasChanges keeps reporting pending
            ' edits, and the caller can retry SaveSettings.
            _SettingsChanged = False

        Catch ex As Exception
            ' The exception is shown with its full ToString text and then swallowed. Callers learn
            ' of the failure only from the message box and from HasChanges still being True.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    'IDisposable
    Private disposedValue As Boolean

    ''' <summary>
    ''' No resources are released. The flag is set on every call, and the store reference is neither
    ''' cleared nor saved, so disposing does not write unsaved edits.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Fills in defaults only for keys that ContainsKey reports missing, and never overwrites an
    ''' existing entry. For example, a stored IvWt of 60 stays 60, while a store without SdTo
    ''' receives 50000. Call it on a store before constructing the class if LoadSettings should find
    ''' every key.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)

        Try

            ' One variable is reused for every key, so the key in the ContainsKey test and the key
            ' that is assigned always match within each pair of lines.
            Dim strKey As String = ""
            strKey = "IvProgId"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "Inventor.Application"
            strKey = "IvPrg"
            ' The path is stored literally with its $(...) token, and nothing in this class
            ' replaces the token. The Sw, Sd and Dcam program and folder defaults follow the same
            ' pattern with their own tokens.
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "$(IvPath)\Inventor.exe"
            strKey = "IvArgs"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = ""
            strKey = "IvWrd"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "$(IvPath)"
            strKey = "IvWt"
            ' Integer defaults are stored as Integers, so the later CInt in LoadSettings reads 300
            ' back unchanged.
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = 300
            strKey = "IvClose"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = False
            strKey = "IvExts"
            ' Eleven semicolon-separated entries. The SolidWorks default below has thirteen, and
            ' the ThinkDesign default adds formats such as dwg, iges and vda.
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "x_t;igs;step;stp;sat;stl;dxf;jpg;ipt;iam;pdf"

            strKey = "SwProgId"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "SldWorks.Application"
            strKey = "SwPrg"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "$(SwPath)\SldWorks.exe"
            strKey = "SwArgs"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = ""
            strKey = "SwWrd"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "$(SwPath)"
            strKey = "SwWt"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = 300
            strKey = "SwClose"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = False
            strKey = "SwExts"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "x_t;igs;step;stp;sat;stl;dxf;jpg;sldprt;sldasm;pdf;3DPdf;dxfViews"

            strKey = "SdProgId"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "SolidCAMCAD2012.Application"
            strKey = "SdPrg"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "$(SdPath)\SolidCAME.exe"
            strKey = "SdWt"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = 300
            strKey = "SdTo"
            ' The only group with a second integer key. Its default, 50000, differs from the 300
            ' used for every other integer key.
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = 50000
            strKey = "SdClose"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = False
            strKey = "SdExts"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "x_t;igs;step;stp;sat;stl;dxf;jpg;sldprt;sldasm"

            strKey = "TdProgId"
            ' ThinkDesign gets only four defaults, matching the four keys LoadSettings reads for
            ' it.
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "Td_appl.Application"
            strKey = "TdWt"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = 300
            strKey = "TdClose"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = False
            strKey = "TdExts"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "dxf;dwg;igs;iges;stp;step;vda;stl"

            strKey = "DcamProgId"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "EDMCAD_8.5.Application"
            strKey = "DcamPrg"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "$(DcamPath)\edmcad.exe"
            strKey = "DcamArgs"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = ""
            strKey = "DcamWrd"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "$(DcamPath)"
            strKey = "DcamWt"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = 300
            strKey = "DcamClose"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = False
            strKey = "DcamExts"
            If Not objSt.ContainsKey(strKey) Then objSt(strKey) = "x_t;igs;step;stp;sat;stl;dxf;jpg;sldprt;sldasm"

        Catch ex As Exception
            ' Only the message is shown and the exception is swallowed. Keys after the failing one
            ' are left missing, and a later LoadSettings then reads them from a store that lacks
            ' them.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class
