' Wraps a MelneNorSettings store as an object that a property grid can edit. The constructor keeps
' the store and calls LoadSettings, which copies each key into a private field and clears the
' shared change flag. Each property setter writes its field and raises the flag only when the
' value really differs, and HasChanges reports that flag. SaveSettings writes every field back
' under the same keys, calls the store's Save, and clears the flag only when nothing threw. The
' shared SettingsDefault adds any missing keys with starting values, so if it runs on a store
' before construction, LoadSettings finds a value for every key it reads.
Imports GalbeVex
Imports MelneNorSettings
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' Settings object shown in a property grid. Each value lives in a private field and is copied to
''' and from the MelneNorSettings store under a key that is the same as the property name. If a key is
''' renamed, update LoadSettings, SaveSettings and SettingsDefault together.
''' </summary>
<Serializable(), DefaultPropertyAttribute("MySetting")> _
 Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements SettingsIface.ISettings, IDisposable

    ''' <summary>
    ''' The values are kept as numbers. XmlEnumAttribute makes XmlSerializer write each member as
    ''' the digit text shown instead of its name, so hmSpYes appears as "1". The backing field for
    ''' this enum is an Integer, not the enum type.
    ''' </summary>
    Public Enum enumShowProtocol As Integer
        <XmlEnumAttribute("0"), Description("No")> hmSpNo = 0
        <XmlEnumAttribute("1"), Description("Yes")> hmSpYes = 1
    End Enum

    ''' <summary>
    ''' Only the first two members have explicit values. The rest count up from hmMsgModeNone = 0,
    ''' so hmMsgModeSevereError is 1 and hmMsgModeInfo is 5, which matches each XmlEnum text.
    ''' Inserting a member in the middle would shift every later number, so numbers already in the
    ''' store would map to different members.
    ''' </summary>
    Public Enum enumHmMessageMode As Integer
        <XmlEnumAttribute("-1"), Description("msgModeDefault")> hmMsgModeDefault = -1
        <XmlEnumAttribute("0"), Description("msgModeNone")> hmMsgModeNone = 0
        <XmlEnumAttribute("1"), Description("msgModeSevereError")> hmMsgModeSevereError
        <XmlEnumAttribute("2"), Description("msgModeError")> hmMsgModeError
        <XmlEnumAttribute("3"), Description("msgModeSevereWarning")> hmMsgModeSevereWarning
        <XmlEnumAttribute("4"), Description("msgModeWarning")> hmMsgModeWarning
        <XmlEnumAttribute("5"), Description("msgModeInfo")> hmMsgModeInfo
    End Enum

    ''' <summary>
    ''' hmSspYes takes the implicit value 1, the same number SettingsDefault stores for this key, so
    ''' a fresh store loads as hmSspYes.
    ''' </summary>
    Public Enum enumSolidSetProperties As Integer
        <XmlEnumAttribute("0"), Description("No")> hmSspNo = 0
        <XmlEnumAttribute("1"), Description("Yes")> hmSspYes
    End Enum

    ''' <summary>
    ''' hmUp1 is implicitly 1. SettingsDefault stores 1 for hmDocUseProjects, so a fresh store loads
    ''' as hmUp1.
    ''' </summary>
    Public Enum enumUseProjects As Integer
        <XmlEnumAttribute("0"), Description("UseProjects = 0")> hmUp0 = 0
        <XmlEnumAttribute("1"), Description("UseProjects = 1")> hmUp1
    End Enum

    ''' <summary>
    ''' Dirty flag shared by every setter, HasChanges, LoadSettings and SaveSettings. Setters only
    ''' ever set it to True. Only a LoadSettings or SaveSettings call that completes without an
    ''' exception clears it.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' NonSerialized keeps the store out of binary serialization, so a copy restored that way holds
    ''' Nothing here. On such a copy LoadSettings would throw at its first Item access and rethrow,
    ''' and SaveSettings would only show a message box.
    ''' </summary>
    <NonSerialized()> _
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    Private _hmPath As String
    Private _hmTemplatePath As String
    ''' <summary>
    ''' Held as Integer although the property exposes enumShowProtocol. The getter converts with
    ''' CType, so a stored number outside the enum, such as 2, comes back as an enum value that has
    ''' no named member.
    ''' </summary>
    Private _hmShowProtocol As Integer
    Private _hmImportExtension As String
    Private _hmSolidSetProperties As enumSolidSetProperties
    Private _hmMessageMode As enumHmMessageMode

    Private _hmAppGlobalWorkingSpace As String
    Private _hmAppProjectsPath As String
    Private _hmAppPOFPath As String
    Private _hmAppNCPath As String

    Private _hmDocProjectDir As String
    Private _hmDocUseProjects As enumUseProjects

    ''' <summary>
    ''' The job-list values are kept as strings even where SettingsDefault stores numbers. For
    ''' example, the integer 1 for hmJoblistJLState arrives here as its text form "1".
    ''' </summary>
    Private _hmJoblistJLState As String
    Private _hmJoblistJLComment1 As String
    Private _hmJoblistJLComment2 As String
    Private _hmJoblistJLComment3 As String
    Private _hmJoblistJLComment4 As String
    Private _hmJoblistJLComment5 As String
    Private _hmJoblistJLComment6 As String
    Private _hmJoblistJLComment7 As String
    Private _hmJoblistJLComment8 As String
    Private _hmJoblistJLComment9 As String
    Private _hmJoblistJLComment10 As String
    Private _hmJoblistMountingPoint As String
    Private _hmJoblistTailStockOffset As String
    Private _hmJoblistManuellSetPartOffset As String
    Private _hmJoblistManuellSetPartOffset1 As String
    Private _hmJoblistMountingRotation As String
    Private _hmJoblistNcDirGiven As String
    Private _hmJoblistUseDocuSettings As String

    ''' <summary>
    ''' The store is kept by reference and read at once. If it is Nothing, LoadSettings shows the
    ''' error in a message box and then rethrows it, so construction fails.
    ''' </summary>
    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        ' LoadSettings ends by clearing the change flag, so a freshly built object reports
        ' HasChanges = False.
        LoadSettings()
    End Sub

    ''' <summary>
    ''' Not part of LoadSettings or SaveSettings: the getter reads the store's Path on every call.
    ''' The property has no setter, so the grid shows it read-only even though the ReadOnly
    ''' attribute says False.
    ''' </summary>
    <CategoryAttribute("General"), DisplayNameAttribute("AllUsersSettingsPath"), DescriptionAttribute("AllUsersSettingsPath"), [ReadOnly](False), Browsable(True), LocalizedDisplayModeAttribute("101")> _
    Public ReadOnly Property AllUsersSettingsPath() As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property
#Region "HyperMill"
    ''' <summary>
    ''' Computed on each read from clsReg and never saved. No store key exists for it, unlike hmPath
    ''' below, which the user edits and which is copied to and from the store.
    ''' </summary>
    <CategoryAttribute("HyperMill"), DisplayNameAttribute("hmPathReg"), DescriptionAttribute("hmPathReg"), [ReadOnly](False), Browsable(True), LocalizedDisplayModeAttribute("200")> _
    Public ReadOnly Property hmPathReg() As String
        Get
            Return clsReg.GetThinkDesignPath
        End Get
    End Property

    ''' <summary>
    ''' The editor attribute opens a file picker. Its filter string uses the standard
    ''' description|pattern pair, so only .exe files are offered.
    ''' </summary>
    <CategoryAttribute("HyperMill"), DisplayNameAttribute("hmPath"), DescriptionAttribute("hmPath"), Browsable(True), [ReadOnly](False), LocalizedDisplayModeAttribute("201"), EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor)), LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 1, True)> _
    Public Property hmPath() As String
        Get
            Return _hmPath
        End Get
        Set(ByVal value As String)
            ' Every setter in this class follows the same pattern: the flag is raised only on a
            ' real change. VB's <> on strings treats Nothing and "" as equal, so assigning "" to a
            ' field loaded as Nothing marks no change. Setting "C:\b" over "C:\a" raises the flag,
            ' and setting "C:\a" back does not lower it again.
            If _hmPath <> value Then
                _hmPath = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMill"), DisplayNameAttribute("hmTemplatePath"), DescriptionAttribute("hmTemplatePath"), Browsable(True), [ReadOnly](False), LocalizedDisplayModeAttribute("202"), EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property hmTemplatePath() As String
        Get
            Return _hmTemplatePath
        End Get
        Set(ByVal value As String)
            If _hmTemplatePath <> value Then
                _hmTemplatePath = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMill"), DisplayNameAttribute("hmShowProtocol"), [ReadOnly](False), LocalizedDisplayModeAttribute("203"), Browsable(True), DescriptionAttribute("hmShowProtocol"), TypeConverterAttribute(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property hmShowProtocol() As enumShowProtocol
        Get
            ' CType maps the stored Integer to the enum: 0 gives hmSpNo and 1 gives hmSpYes.
            Return CType(_hmShowProtocol, enumShowProtocol)
        End Get
        Set(ByVal value As enumShowProtocol)
            ' The Integer field is compared with the enum value numerically, and the assignment
            ' stores the enum back as its Integer value.
            If _hmShowProtocol <> value Then
                _hmShowProtocol = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value is a single string. The SettingsDefault value holds several file patterns joined
    ''' by semicolons in that one string.
    ''' </summary>
    <CategoryAttribute("HyperMill"), DisplayNameAttribute("hmImportExtension"), DescriptionAttribute("hmImportExtension"), Browsable(True), LocalizedDisplayModeAttribute("204"), EditorAttribute(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <[ReadOnly](False)> _
    Public Property hmImportExtension() As String
        Get
            Return _hmImportExtension
        End Get
        Set(ByVal value As String)
            ' The edited text is stored as given; no pattern or format check happens in this
            ' setter.
            If _hmImportExtension <> value Then
                _hmImportExtension = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMill"), DisplayNameAttribute("hmSolidSetProperties"), [ReadOnly](False), LocalizedDisplayModeAttribute("205"), Browsable(True), DescriptionAttribute("hmSolidSetProperties"), TypeConverterAttribute(GetType(GalbeVex.LocalizedEnumConverter))> _
   Public Property hmSolidSetProperties() As enumSolidSetProperties
        Get
            Return _hmSolidSetProperties
        End Get
        Set(ByVal value As enumSolidSetProperties)
            If _hmSolidSetProperties <> value Then
                _hmSolidSetProperties = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' hmMsgModeDefault (-1) is a valid value here and is the one SettingsDefault stores for a new
    ''' store.
    ''' </summary>
    <CategoryAttribute("HyperMill"), DisplayNameAttribute("hmMessageMode"), DescriptionAttribute("hmMessageMode"), [ReadOnly](False), LocalizedDisplayModeAttribute("206"), Browsable(True), TypeConverterAttribute(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property hmMessageMode() As enumHmMessageMode
        Get
            Return _hmMessageMode
        End Get
        Set(ByVal value As enumHmMessageMode)
            If _hmMessageMode <> value Then
                _hmMessageMode = value
                _SettingsChanged = True
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' These four application path settings use a folder picker, and SettingsDefault starts each of
    ''' them as an empty string.
    ''' </summary>
    <CategoryAttribute("HyperMillApplication"), DisplayNameAttribute("hmAppGlobalWorkingSpace"), DescriptionAttribute("hmAppGlobalWorkingSpace"), [ReadOnly](False), LocalizedDisplayModeAttribute("301"), Browsable(True), EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property hmAppGlobalWorkingSpace() As String
        Get
            Return _hmAppGlobalWorkingSpace
        End Get
        Set(ByVal value As String)
            If _hmAppGlobalWorkingSpace <> value Then
                _hmAppGlobalWorkingSpace = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillApplication"), DisplayNameAttribute("hmAppProjectsPath"), DescriptionAttribute("hmAppProjectsPath"), [ReadOnly](False), LocalizedDisplayModeAttribute("302"), Browsable(True), EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
   Public Property hmAppProjectsPath() As String
        Get
            Return _hmAppProjectsPath
        End Get
        Set(ByVal value As String)
            If _hmAppProjectsPath <> value Then
                _hmAppProjectsPath = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillApplication"), DisplayNameAttribute("hmAppPOFPath"), DescriptionAttribute("hmAppPOFPath"), [ReadOnly](False), LocalizedDisplayModeAttribute("303"), Browsable(True), EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
   Public Property hmAppPOFPath() As String
        Get
            Return _hmAppPOFPath
        End Get
        Set(ByVal value As String)
            If _hmAppPOFPath <> value Then
                _hmAppPOFPath = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillApplication"), DisplayNameAttribute("hmAppNCPath"), DescriptionAttribute("hmAppNCPath"), [ReadOnly](False), LocalizedDisplayModeAttribute("304"), Browsable(True), EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
   Public Property hmAppNCPath() As String
        Get
            Return _hmAppNCPath
        End Get
        Set(ByVal value As String)
            If _hmAppNCPath <> value Then
                _hmAppNCPath = value
                _SettingsChanged = True
            End If
        End Set
    End Property

#Region "HyperMill Document"
    ''' <summary>
    ''' The document settings start as an empty project folder and, through the stored 1, as
    ''' enumUseProjects.hmUp1.
    ''' </summary>
    <CategoryAttribute("HyperMillDocument"), DisplayNameAttribute("hmDocProjectDir"), DescriptionAttribute("hmDocProjectDir"), [ReadOnly](False), LocalizedDisplayModeAttribute("401"), Browsable(True), EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property hmDocProjectDir() As String
        Get
            Return _hmDocProjectDir
        End Get
        Set(ByVal value As String)
            If _hmDocProjectDir <> value Then
                _hmDocProjectDir = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillDocument"), DisplayNameAttribute("hmDocUseProjects"), DescriptionAttribute("hmDocUseProjects"), [ReadOnly](False), LocalizedDisplayModeAttribute("402"), Browsable(True), TypeConverterAttribute(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property hmDocUseProjects() As enumUseProjects
        Get
            Return _hmDocUseProjects
        End Get
        Set(ByVal value As enumUseProjects)
            If _hmDocUseProjects <> value Then
                _hmDocUseProjects = value
                _SettingsChanged = True
            End If
        End Set
    End Property
#End Region

#Region "HyperMill JobList"
    ''' <summary>
    ''' No editor or type converter is attached to the job-list settings, so the grid edits each one
    ''' as plain text, including those whose defaults are numbers.
    ''' </summary>
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLState"), DescriptionAttribute("hmJoblistJLState"), [ReadOnly](False), LocalizedDisplayModeAttribute("501"), Browsable(True)> _
    Public Property hmJoblistJLState() As String
        Get
            Return _hmJoblistJLState
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLState <> value Then
                _hmJoblistJLState = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment1"), DescriptionAttribute("hmJoblistJLComment1"), [ReadOnly](False), LocalizedDisplayModeAttribute("502"), Browsable(True)> _
    Public Property hmJoblistJLComment1() As String
        Get
            Return _hmJoblistJLComment1
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment1 <> value Then
                _hmJoblistJLComment1 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment2"), DescriptionAttribute("hmJoblistJLComment2"), [ReadOnly](False), LocalizedDisplayModeAttribute("503"), Browsable(True)> _
    Public Property hmJoblistJLComment2() As String
        Get
            Return _hmJoblistJLComment2
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment2 <> value Then
                _hmJoblistJLComment2 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment3"), DescriptionAttribute("hmJoblistJLComment3"), [ReadOnly](False), LocalizedDisplayModeAttribute("504"), Browsable(True)> _
    Public Property hmJoblistJLComment3() As String
        Get
            Return _hmJoblistJLComment3
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment3 <> value Then
                _hmJoblistJLComment3 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment4"), DescriptionAttribute("hmJoblistJLComment4"), [ReadOnly](False), LocalizedDisplayModeAttribute("505"), Browsable(True)> _
    Public Property hmJoblistJLComment4() As String
        Get
            Return _hmJoblistJLComment4
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment4 <> value Then
                _hmJoblistJLComment4 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment5"), DescriptionAttribute("hmJoblistJLComment5"), [ReadOnly](False), LocalizedDisplayModeAttribute("506"), Browsable(True)> _
    Public Property hmJoblistJLComment5() As String
        Get
            Return _hmJoblistJLComment5
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment5 <> value Then
                _hmJoblistJLComment5 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment6"), DescriptionAttribute("hmJoblistJLComment6"), [ReadOnly](False), LocalizedDisplayModeAttribute("507"), Browsable(True)> _
    Public Property hmJoblistJLComment6() As String
        Get
            Return _hmJoblistJLComment6
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment6 <> value Then
                _hmJoblistJLComment6 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment7"), DescriptionAttribute("hmJoblistJLComment7"), [ReadOnly](False), LocalizedDisplayModeAttribute("508"), Browsable(True)> _
   Public Property hmJoblistJLComment7() As String
        Get
            Return _hmJoblistJLComment7
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment7 <> value Then
                _hmJoblistJLComment7 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment8"), DescriptionAttribute("hmJoblistJLComment8"), [ReadOnly](False), LocalizedDisplayModeAttribute("509"), Browsable(True)> _
   Public Property hmJoblistJLComment8() As String
        Get
            Return _hmJoblistJLComment8
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment8 <> value Then
                _hmJoblistJLComment8 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment9"), DescriptionAttribute("hmJoblistJLComment9"), [ReadOnly](False), LocalizedDisplayModeAttribute("510"), Browsable(True)> _
   Public Property hmJoblistJLComment9() As String
        Get
            Return _hmJoblistJLComment9
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment9 <> value Then
                _hmJoblistJLComment9 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistJLComment10"), DescriptionAttribute("hmJoblistJLComment10"), [ReadOnly](False), LocalizedDisplayModeAttribute("511"), Browsable(True)> _
   Public Property hmJoblistJLComment10() As String
        Get
            Return _hmJoblistJLComment10
        End Get
        Set(ByVal value As String)
            If _hmJoblistJLComment10 <> value Then
                _hmJoblistJLComment10 = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistMountingPoint"), DescriptionAttribute("hmJoblistMountingPoint"), [ReadOnly](False), LocalizedDisplayModeAttribute("512"), Browsable(True)> _
   Public Property hmJoblistMountingPoint() As String
        Get
            Return _hmJoblistMountingPoint
        End Get
        Set(ByVal value As String)
            If _hmJoblistMountingPoint <> value Then
                _hmJoblistMountingPoint = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistTailStockOffset"), DescriptionAttribute("hmJoblistTailStockOffset"), [ReadOnly](False), LocalizedDisplayModeAttribute("513"), Browsable(True)> _
   Public Property hmJoblistTailStockOffset() As String
        Get
            Return _hmJoblistTailStockOffset
        End Get
        Set(ByVal value As String)
            If _hmJoblistTailStockOffset <> value Then
                _hmJoblistTailStockOffset = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistManuellSetPartOffset"), DescriptionAttribute("hmJoblistManuellSetPartOffset"), [ReadOnly](False), LocalizedDisplayModeAttribute("514"), Browsable(True)> _
   Public Property hmJoblistManuellSetPartOffset() As String
        Get
            Return _hmJoblistManuellSetPartOffset
        End Get
        Set(ByVal value As String)
            If _hmJoblistManuellSetPartOffset <> value Then
                _hmJoblistManuellSetPartOffset = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistManuellSetPartOffset1"), DescriptionAttribute("hmJoblistManuellSetPartOffset1"), [ReadOnly](False), LocalizedDisplayModeAttribute("515"), Browsable(True)> _
   Public Property hmJoblistManuellSetPartOffset1() As String
        Get
            Return _hmJoblistManuellSetPartOffset1
        End Get
        Set(ByVal value As String)
            If _hmJoblistManuellSetPartOffset1 <> value Then
                _hmJoblistManuellSetPartOffset1 = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistMountingRotation"), DescriptionAttribute("hmJoblistMountingRotation"), [ReadOnly](False), LocalizedDisplayModeAttribute("516"), Browsable(True)> _
  Public Property hmJoblistMountingRotation() As String
        Get
            Return _hmJoblistMountingRotation
        End Get
        Set(ByVal value As String)
            If _hmJoblistMountingRotation <> value Then
                _hmJoblistMountingRotation = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistNcDirGiven"), DescriptionAttribute("hmJoblistNcDirGiven"), [ReadOnly](False), LocalizedDisplayModeAttribute("519"), Browsable(True)> _
   Public Property hmJoblistNcDirGiven() As String
        Get
            Return _hmJoblistNcDirGiven
        End Get
        Set(ByVal value As String)
            If _hmJoblistNcDirGiven <> value Then
                _hmJoblistNcDirGiven = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <CategoryAttribute("HyperMillJobList"), DisplayNameAttribute("hmJoblistUseDocuSettings"), DescriptionAttribute("hmJoblistUseDocuSettings"), [ReadOnly](False), LocalizedDisplayModeAttribute("520"), Browsable(True)> _
   Public Property hmJoblistUseDocuSettings() As String
        Get
            Return _hmJoblistUseDocuSettings
        End Get
        Set(ByVal value As String)
            If _hmJoblistUseDocuSettings <> value Then
                _hmJoblistUseDocuSettings = value
                _SettingsChanged = True
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Reports only the flag and does not compare against the store. A value changed and then set
    ''' back to its original still counts as a change.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges

        Return _SettingsChanged

    End Function

    ''' <summary>
    ''' Reads the keys in a fixed order, one per field. If any read or conversion throws partway,
    ''' the earlier fields already hold the new values, the later ones keep their old values, and
    ''' the flag is not cleared before the exception leaves through the Catch.
    ''' </summary>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings

        Try
            ' If the store field is Nothing, the first .Item access throws and lands in the Catch
            ' below.
            With _MelneNorSettings
                _hmPath = .Item("hmPath")
                _hmTemplatePath = .Item("hmTemplatePath")
                ' Item's result is converted implicitly to each field's type. For the Integer and
                ' enum fields, a number outside the named members is kept as it is, with no range
                ' check.
                _hmShowProtocol = .Item("hmShowProtocol")
                _hmImportExtension = .Item("hmImportExtension")
                _hmSolidSetProperties = .Item("hmSolidSetProperties")
                _hmMessageMode = .Item("hmMessageMode")

                _hmAppGlobalWorkingSpace = .Item("hmAppGlobalWorkingSpace")
                _hmAppProjectsPath = .Item("hmAppProjectsPath")
                _hmAppPOFPath = .Item("hmAppPOFPath")
                _hmAppNCPath = .Item("hmAppNCPath")

                _hmDocProjectDir = .Item("hmDocProjectDir")
                _hmDocUseProjects = .Item("hmDocUseProjects")

                ' String fields take the text form of whatever is stored, so the integer 1 that
                ' SettingsDefault writes for this key becomes "1".
                _hmJoblistJLState = .Item("hmJoblistJLState")
                _hmJoblistJLComment1 = .Item("hmJoblistJLComment1")
                _hmJoblistJLComment2 = .Item("hmJoblistJLComment2")
                _hmJoblistJLComment3 = .Item("hmJoblistJLComment3")
                _hmJoblistJLComment4 = .Item("hmJoblistJLComment4")
                _hmJoblistJLComment5 = .Item("hmJoblistJLComment5")
                _hmJoblistJLComment6 = .Item("hmJoblistJLComment6")
                _hmJoblistJLComment7 = .Item("hmJoblistJLComment7")
                _hmJoblistJLComment8 = .Item("hmJoblistJLComment8")
                _hmJoblistJLComment9 = .Item("hmJoblistJLComment9")
                _hmJoblistJLComment10 = .Item("hmJoblistJLComment10")
                _hmJoblistMountingPoint = .Item("hmJoblistMountingPoint")
                _hmJoblistTailStockOffset = .Item("hmJoblistTailStockOffset")
                _hmJoblistManuellSetPartOffset = .Item("hmJoblistManuellSetPartOffset")
                _hmJoblistManuellSetPartOffset1 = .Item("hmJoblistManuellSetPartOffset1")
                _hmJoblistMountingRotation = .Item("hmJoblistMountingRotation")
                _hmJoblistNcDirGiven = .Item("hmJoblistNcDirGiven")
                _hmJoblistUseDocuSettings = .Item("hmJoblistUseDocuSettings")
            End With

            ' Placed after the last read so that the flag is cleared only when every field was
            ' loaded.
            _SettingsChanged = False
        Catch ex As Exception
            ' The exception is shown and then rethrown, so the caller can tell that loading
            ' failed.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            ' A bare Throw passes on the original exception with its stack trace instead of
            ' starting a new one.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Copies each field into the store under the same keys LoadSettings reads, then calls Save
    ''' once for the whole batch. Enum fields are handed over as enum values and _hmShowProtocol as
    ''' its Integer.
    ''' </summary>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings

        Try
            With _MelneNorSettings
                .Item("hmPath") = _hmPath
                .Item("hmTemplatePath") = _hmTemplatePath
                .Item("hmShowProtocol") = _hmShowProtocol
                .Item("hmImportExtension") = _hmImportExtension
                .Item("hmSolidSetProperties") = _hmSolidSetProperties
                .Item("hmMessageMode") = _hmMessageMode

                .Item("hmAppGlobalWorkingSpace") = _hmAppGlobalWorkingSpace
                .Item("hmAppProjectsPath") = _hmAppProjectsPath
                .Item("hmAppPOFPath") = _hmAppPOFPath
                .Item("hmAppNCPath") = _hmAppNCPath

                .Item("hmDocProjectDir") = _hmDocProjectDir
                .Item("hmDocUseProjects") = _hmDocUseProjects

                .Item("hmJoblistJLState") = _hmJoblistJLState
                .Item("hmJoblistJLComment1") = _hmJoblistJLComment1
                .Item("hmJoblistJLComment2") = _hmJoblistJLComment2
                .Item("hmJoblistJLComment3") = _hmJoblistJLComment3
                .Item("hmJoblistJLComment4") = _hmJoblistJLComment4
                .Item("hmJoblistJLComment5") = _hmJoblistJLComment5
                .Item("hmJoblistJLComment6") = _hmJoblistJLComment6
                .Item("hmJoblistJLComment7") = _hmJoblistJLComment7
                .Item("hmJoblistJLComment8") = _hmJoblistJLComment8
                .Item("hmJoblistJLComment9") = _hmJoblistJLComment9
                .Item("hmJoblistJLComment10") = _hmJoblistJLComment10
                .Item("hmJoblistMountingPoint") = _hmJoblistMountingPoint
                .Item("hmJoblistTailStockOffset") = _hmJoblistTailStockOffset
                .Item("hmJoblistManuellSetPartOffset") = _hmJoblistManuellSetPartOffset
                .Item("hmJoblistManuellSetPartOffset1") = _hmJoblistManuellSetPartOffset1
                .Item("hmJoblistMountingRotation") = _hmJoblistMountingRotation
                .Item("hmJoblistNcDirGiven") = _hmJoblistNcDirGiven
                .Item("hmJoblistUseDocuSettings") = _hmJoblistUseDocuSettings

                ' Reached only after every Item assignment succeeded. If an assignment throws, the
                ' keys set before it already hold new values in the store object and Save is not
                ' called.
                .Save()
            End With

            ' Cleared only after Save returns, so a failed save leaves HasChanges True and the
            ' same values can be saved again later.
            _SettingsChanged = False
        Catch ex As Exception
            ' Unlike loading, a failed save is only reported to the user. The caller gets no
            ' exception.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Works on a store passed in, not on an instance. Each key is written only when ContainsKey
    ''' reports it missing, so values already in the store, including edited ones, are never
    ''' overwritten. The method does not call Save itself. objSt is ByRef but never reassigned, so
    ''' callers see only the Item changes.
    ''' </summary>
    Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)

        ' On an exception the message is shown and swallowed. Keys after the failing one are not
        ' added, and the caller gets no sign that anything went wrong.
        Try
            ' One variable is reused for each key, so ContainsKey and Item always receive the same
            ' key text within each block.
            Dim strIniSection As String = ""

            strIniSection = "hmPath"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = ""
            End If
            strIniSection = "hmTemplatePath"
            If Not objSt.ContainsKey(strIniSection) Then
                ' The $(ComDocsAppPath) text is stored literally; nothing in this class expands
                ' it.
                objSt.Item(strIniSection) = "$(ComDocsAppPath)\PluginExeHyperMill\Templates"
            End If
            strIniSection = "hmShowProtocol"
            If Not objSt.ContainsKey(strIniSection) Then
                ' 0 loads as enumShowProtocol.hmSpNo through the Integer backing field.
                objSt.Item(strIniSection) = 0
            End If
            strIniSection = "hmImportExtension"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "*.stp;*step"
            End If
            strIniSection = "hmSolidSetProperties"
            If Not objSt.ContainsKey(strIniSection) Then
                ' 1 loads as enumSolidSetProperties.hmSspYes.
                objSt.Item(strIniSection) = 1
            End If
            strIniSection = "hmMessageMode"
            If Not objSt.ContainsKey(strIniSection) Then
                ' Stored as the enum member with numeric value -1, which LoadSettings reads back
                ' as hmMsgModeDefault.
                objSt.Item(strIniSection) = enumHmMessageMode.hmMsgModeDefault
            End If

            strIniSection = "hmAppGlobalWorkingSpace"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = ""
            End If
            strIniSection = "hmAppProjectsPath"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = ""
            End If
            strIniSection = "hmAppPOFPath"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = ""
            End If
            strIniSection = "hmAppNCPath"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = ""
            End If

            strIniSection = "hmDocProjectDir"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = ""
            End If
            strIniSection = "hmDocUseProjects"
            If Not objSt.ContainsKey(strIniSection) Then
                ' 1 loads as enumUseProjects.hmUp1.
                objSt.Item(strIniSection) = 1
            End If

            strIniSection = "hmJoblistJLState"
            If Not objSt.ContainsKey(strIniSection) Then
                ' An integer default for a key whose field is a String, so it loads as the text
                ' "1".
                objSt.Item(strIniSection) = 1
            End If
            strIniSection = "hmJoblistJLComment1"
            If Not objSt.ContainsKey(strIniSection) Then
                ' The ten comment defaults, hmJoblistJLComment1 to hmJoblistJLComment10, are text
                ' templates with $(...) placeholders and are stored literally. Any placeholder
                ' replacement happens outside this class.
                objSt.Item(strIniSection) = "Dateiname = $(FileName)"
            End If
            strIniSection = "hmJoblistJLComment2"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Bezeichnung = $(Name)"
            End If
            strIniSection = "hmJoblistJLComment3"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Zeichnungsnummer = $(Drawingnumber)"
            End If
            strIniSection = "hmJoblistJLComment4"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Teilenummer = $(Partnumber)"
            End If
            strIniSection = "hmJoblistJLComment5"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Auftragsnummer = $(Ordernumber)"
            End If
            strIniSection = "hmJoblistJLComment6"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Adresse = $(Adresstext)"
            End If
            strIniSection = "hmJoblistJLComment7"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Projektname = $(Projectname)"
            End If
            strIniSection = "hmJoblistJLComment8"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Bearbeiter = $(Programmer)"
            End If
            strIniSection = "hmJoblistJLComment9"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "Zeichnungsdatum = $(DrawingDate)"
            End If
            strIniSection = "hmJoblistJLComment10"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "$(DataComment)"
            End If

            strIniSection = "hmJoblistMountingPoint"
            If Not objSt.ContainsKey(strIniSection) Then
                ' Numeric 0 defaults for this key and the next four String-backed keys. Each of
                ' them loads as the text "0".
                objSt.Item(strIniSection) = 0
            End If
            strIniSection = "hmJoblistTailStockOffset"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = 0
            End If
            strIniSection = "hmJoblistManuellSetPartOffset"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = 0
            End If
            strIniSection = "hmJoblistManuellSetPartOffset1"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = 0
            End If
            strIniSection = "hmJoblistMountingRotation"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = 0
            End If
            strIniSection = "hmJoblistNcDirGiven"
            If Not objSt.ContainsKey(strIniSection) Then
                ' Unlike the numeric defaults above, these last two keys are stored directly as
                ' the string "1".
                objSt.Item(strIniSection) = "1"
            End If
            strIniSection = "hmJoblistUseDocuSettings"
            If Not objSt.ContainsKey(strIniSection) Then
                objSt.Item(strIniSection) = "1"
            End If


        Catch ex As Exception
            ' Only ex.Message is shown here, while LoadSettings and SaveSettings show the full
            ' ex.ToString with its stack trace. The exception is not rethrown.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class
