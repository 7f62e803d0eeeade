' Holds one group of shared program settings as editable properties, reads them from a
' MelneNorSettings store and writes them back to it. The intended order is SettingsDefault on the
' store, which adds any missing keys, then the constructor, which reads every key through
' LoadSettings. After that, property edits change only the private fields until SaveSettings
' copies them back and persists the store. Two pieces of state tie the members together: the
' _MelneNorSettings reference used by loading, saving and AllUsersSettingsPath, and the
' _SettingsChanged flag that every setter raises and that HasChanges reports. The attributes on
' each property only control how a property grid groups, labels and edits it.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Xml.Serialization
Imports GalbeVex

''' <summary>
''' Each editable property pairs a private backing field with a setter that assigns and flags a
''' change only when the new value differs. A caller can therefore write an unchanged value back
''' without making HasChanges report true.
''' </summary>
<Serializable(), DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements SettingsIface.ISettings
  Implements IDisposable

  ''' <summary>
  ''' Dirty flag shared by all setters. It is cleared only at the end of a LoadSettings or
  ''' SaveSettings that ran without an exception, so after a failed save it stays True and
  ''' HasChanges still reports the unsaved edits.
  ''' </summary>
  Private _SettingsChanged As Boolean = False

  ''' <summary>
  ''' Excluded from serialization, so only an instance built through the constructor holds a store.
  ''' LoadSettings, SaveSettings and AllUsersSettingsPath all read through this reference.
  ''' </summary>
  <NonSerialized()> _
  Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

  ''' <summary>
  ''' The reference must be assigned before LoadSettings, because loading reads every key from it.
  ''' The store should already hold each key LoadSettings asks for, which SettingsDefault ensures by
  ''' adding absent ones.
  ''' </summary>
  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    LoadSettings()
  End Sub

  <System.ComponentModel.DisplayName("AllUsersSettingsPath"), Description("AllUsersSettingsPath"), Category("General"), LocalizedDisplayModeAttribute("101"), [ReadOnly](False), Browsable(True)> _
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      ' Passes the store's Path through on each read. The value is not cached in a field and is
      ' not part of LoadSettings or SaveSettings.
      Return _MelneNorSettings.Path
    End Get
  End Property

  <System.ComponentModel.DisplayName("hmPathReg"), Description("hmPathReg"), Category("HyperMill"), LocalizedDisplayModeAttribute("200"), [ReadOnly](False), Browsable(True)> _
  Public ReadOnly Property hmPathReg() As String
    Get
      ' Computed by clsReg on every read rather than stored. Like AllUsersSettingsPath, it is
      ' never loaded, saved or flagged as a change.
      Return clsReg.GetHyperCadS()
    End Get
  End Property

  Private _hmPath As String
  ''' <summary>
  ''' The file name editor lets the user pick the value through a dialog filtered to .exe files. The
  ''' value is still a plain string that the setter accepts without checking that the file exists.
  ''' </summary>
  <System.ComponentModel.DisplayName("hmPath"), Description("hmPath"), Category("HyperMill"), LocalizedDisplayModeAttribute("201"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor)), LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)> _
  Public Property hmPath() As String
    Get
      Return _hmPath
    End Get
    Set(ByVal value As String)
      ' VB string comparison with <> treats Nothing and "" as equal. For example, if the field is
      ' Nothing and the grid writes "", the test is False and no change is flagged. The other
      ' string setters follow the same rule.
      If _hmPath <> value Then
        _hmPath = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Private _hmTemplatePath As String
  <System.ComponentModel.DisplayName("hmTemplatePath"), Description("hmTemplatePath"), Category("HyperMill"), LocalizedDisplayModeAttribute("202"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))> _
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

  ''' <summary>
  ''' The XmlEnum names make XML serialization write each member as its number, so hmSpYes is
  ''' written as "1" rather than as the member name. The other enums in this class use the same
  ''' scheme.
  ''' </summary>
  Public Enum enumShowProtocol
    <XmlEnum(Name:="0"), Description("No")> hmSpNo = 0
    <XmlEnum(Name:="1"), Description("Yes")> hmSpYes = 1
  End Enum

  ''' <summary>
  ''' Unlike the other enum-backed properties, this value is kept as an Integer and converted at the
  ''' property boundary. LoadSettings reads it as Integer and SaveSettings writes the Integer, so
  ''' the store holds a number. For example, a stored 1 reads back as hmSpYes. A stored 7 would also
  ''' pass through CType, as an enum value with no named member.
  ''' </summary>
  Private _hmShowProtocol As Integer
  <System.ComponentModel.DisplayName("hmShowProtocol"), Description("hmShowProtocol"), Category("HyperMill"), LocalizedDisplayModeAttribute("203"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedEnumConverter))> _
  Public Property hmShowProtocol() As enumShowProtocol
    Get
      Return CType(_hmShowProtocol, enumShowProtocol)
    End Get
    Set(ByVal value As enumShowProtocol)
      ' The comparison is made on the integer form so that it matches the type of the backing
      ' field.
      If _hmShowProtocol <> CType(value, Integer) Then
        _hmShowProtocol = CType(value, Integer)
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Edited with a string-array editor but held as one string. Its default from SettingsDefault is
  ''' a semicolon-separated pattern list, and nothing here splits or validates it.
  ''' </summary>
  Private _hmImportExtension As String
  <System.ComponentModel.DisplayName("hmImportExtension"), Description("hmImportExtension"), Category("HyperMill"), LocalizedDisplayModeAttribute("204"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))> _
  Public Property hmImportExtension() As String
    Get
      Return _hmImportExtension
    End Get
    Set(ByVal value As String)
      If _hmImportExtension <> value Then
        _hmImportExtension = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  Public Enum enumSolidSetProperties
    <XmlEnum(Name:="0"), Description("No")> hmSspNo = 0
    <XmlEnum(Name:="1"), Description("Yes")> hmSspYes = 1
  End Enum

  ''' <summary>
  ''' Stored as the enum type itself, so SaveSettings writes the enum value into the store rather
  ''' than a plain Integer.
  ''' </summary>
  Private _hmSolidSetProperties As enumSolidSetProperties
  <System.ComponentModel.DisplayName("hmSolidSetProperties"), Description("hmSolidSetProperties"), Category("HyperMill"), LocalizedDisplayModeAttribute("205"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedEnumConverter))> _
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
  ''' The members run from -1 to 5. SettingsDefault seeds hmMsgModeDefault (-1), so a fresh store
  ''' starts with the member that sits outside the 0 to 5 run.
  ''' </summary>
  Public Enum enumHmMessageMode
    <XmlEnum(Name:="-1"), Description("msgModeDefault")> hmMsgModeDefault = -1
    <XmlEnum(Name:="0"), Description("msgModeNone")> hmMsgModeNone = 0
    <XmlEnum(Name:="1"), Description("msgModeSevereError")> hmMsgModeSevereError = 1
    <XmlEnum(Name:="2"), Description("msgModeError")> hmMsgModeError = 2
    <XmlEnum(Name:="3"), Description("msgModeSevereWarning")> hmMsgModeSevereWarning = 3
    <XmlEnum(Name:="4"), Description("msgModeWarning")> hmMsgModeWarning = 4
    <XmlEnum(Name:="5"), Description("msgModeInfo")> hmMsgModeInfo = 5
  End Enum

  Private _hmMessageMode As enumHmMessageMode
  <System.ComponentModel.DisplayName("hmMessageMode"), Description("hmMessageMode"), Category("HyperMill"), LocalizedDisplayModeAttribute("206"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedEnumConverter))> _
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

  ''' <summary>
  ''' Any Integer is accepted, with no range check. SettingsDefault seeds 100 for a store that lacks
  ''' the key.
  ''' </summary>
  Private _hmWt As Integer
  <System.ComponentModel.DisplayName("hmWt"), Description("hmWt"), Category("HyperMill"), LocalizedDisplayModeAttribute("207"), [ReadOnly](False), Browsable(True)> _
  Public Property hmWt() As Integer
    Get
      Return _hmWt
    End Get
    Set(ByVal value As Integer)
      If _hmWt <> value Then
        _hmWt = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Uses the folder editor for selection, but the setter stores whatever string it receives,
  ''' including an empty one, which is also the default from SettingsDefault.
  ''' </summary>
  Private _hmAppGlobalWorkingSpace As String
  <System.ComponentModel.DisplayName("hmAppGlobalWorkingSpace"), Description("hmAppGlobalWorkingSpace"), Category("HyperMillApplication"), LocalizedDisplayModeAttribute("301"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))> _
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

  Private _hmAppProjectsPath As String
  <System.ComponentModel.DisplayName("hmAppProjectsPath"), Description("hmAppProjectsPath"), Category("HyperMillApplication"), LocalizedDisplayModeAttribute("302"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))> _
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

  Private _hmAppPOFPath As String
  <System.ComponentModel.DisplayName("hmAppPOFPath"), Description("hmAppPOFPath"), Category("HyperMillApplication"), LocalizedDisplayModeAttribute("303"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))> _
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

  Private _hmAppNCPath As String
  <System.ComponentModel.DisplayName("hmAppNCPath"), Description("hmAppNCPath"), Category("HyperMillApplication"), LocalizedDisplayModeAttribute("304"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))> _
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

  ''' <summary>
  ''' Like the other folder properties, it defaults to an empty string and is stored without any
  ''' path checks.
  ''' </summary>
  Private _hmDocProjectDir As String
  <System.ComponentModel.DisplayName("hmDocProjectDir"), Description("hmDocProjectDir"), Category("HyperMillDocument"), LocalizedDisplayModeAttribute("401"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))> _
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

  Public Enum enumUseProjects
    <XmlEnum(Name:="0"), Description("UseProjects = 0")> hmUp0 = 0
    <XmlEnum(Name:="1"), Description("UseProjects = 1")> hmUp1 = 1
  End Enum

  ''' <summary>
  ''' SettingsDefault seeds the integer 1, and LoadSettings converts it with CType. A fresh store
  ''' therefore yields hmUp1.
  ''' </summary>
  Private _hmDocUseProjects As enumUseProjects
  <System.ComponentModel.DisplayName("hmDocUseProjects"), Description("hmDocUseProjects"), Category("HyperMillDocument"), LocalizedDisplayModeAttribute("402"), [ReadOnly](False), Browsable(True), TypeConverter(GetType(LocalizedEnumConverter))> _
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

  ''' <summary>
  ''' Declared as String even though SettingsDefault seeds the Integer 1. LoadSettings turns that
  ''' into "1" through CStr, and the next SaveSettings writes the string "1" back, which changes the
  ''' stored type.
  ''' </summary>
  Private _hmJoblistJLState As String
  <System.ComponentModel.DisplayName("hmJoblistJLState"), Description("hmJoblistJLState"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("501"), [ReadOnly](False), Browsable(True)> _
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

  ''' <summary>
  ''' The ten comment properties default to text templates containing $(...) placeholders. The
  ''' templates are stored and returned verbatim, and nothing in this class expands them.
  ''' </summary>
  Private _hmJoblistJLComment1 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment1"), Description("hmJoblistJLComment1"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("502"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment2 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment2"), Description("hmJoblistJLComment2"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("503"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment3 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment3"), Description("hmJoblistJLComment3"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("504"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment4 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment4"), Description("hmJoblistJLComment4"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("505"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment5 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment5"), Description("hmJoblistJLComment5"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("506"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment6 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment6"), Description("hmJoblistJLComment6"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("507"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment7 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment7"), Description("hmJoblistJLComment7"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("508"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment8 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment8"), Description("hmJoblistJLComment8"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("509"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment9 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment9"), Description("hmJoblistJLComment9"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("510"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistJLComment10 As String
  <System.ComponentModel.DisplayName("hmJoblistJLComment10"), Description("hmJoblistJLComment10"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("511"), [ReadOnly](False), Browsable(True)> _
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

  ''' <summary>
  ''' The mounting and offset properties are strings whose defaults are seeded as the Integer 0.
  ''' They load as "0" and are saved back as strings.
  ''' </summary>
  Private _hmJoblistMountingPoint As String
  <System.ComponentModel.DisplayName("hmJoblistMountingPoint"), Description("hmJoblistMountingPoint"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("512"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistTailStockOffset As String
  <System.ComponentModel.DisplayName("hmJoblistTailStockOffset"), Description("hmJoblistTailStockOffset"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("513"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistManuellSetPartOffset As String
  <System.ComponentModel.DisplayName("hmJoblistManuellSetPartOffset"), Description("hmJoblistManuellSetPartOffset"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("514"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistManuellSetPartOffset1 As String
  <System.ComponentModel.DisplayName("hmJoblistManuellSetPartOffset1"), Description("hmJoblistManuellSetPartOffset1"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("515"), [ReadOnly](False), Browsable(True)> _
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

  Private _hmJoblistMountingRotation As String
  <System.ComponentModel.DisplayName("hmJoblistMountingRotation"), Description("hmJoblistMountingRotation"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("516"), [ReadOnly](False), Browsable(True)> _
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

  ''' <summary>
  ''' Seeded as the string "1", unlike hmJoblistJLState, which is seeded as the Integer 1. Both end
  ''' up as "1" after LoadSettings.
  ''' </summary>
  Private _hmJoblistNcDirGiven As String
  <System.ComponentModel.DisplayName("hmJoblistNcDirGiven"), Description("hmJoblistNcDirGiven"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("519"), [ReadOnly](False), Browsable(True)> _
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
  Private _hmJoblistUseDocuSettings As String
  <System.ComponentModel.DisplayName("hmJoblistUseDocuSettings"), Description("hmJoblistUseDocuSettings"), Category("HyperMillJobList"), LocalizedDisplayModeAttribute("520"), [ReadOnly](False), Browsable(True)> _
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

  ''' <summary>
  ''' The field initializer gives "" here, but the constructor's LoadSettings replaces it with the
  ''' stored value right away. The initializer only matters before loading has run.
  ''' </summary>
  Private _hmExts As String = ""
  <System.ComponentModel.DisplayName("hmExts"), Description("hmExts"), Category("Convert"), LocalizedDisplayModeAttribute("501"), [ReadOnly](False), Browsable(True), Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))> _
  Public Property hmExts() As String
    Get
      Return _hmExts
    End Get
    Set(ByVal value As String)
      If _hmExts <> value Then
        _hmExts = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Reports True once any setter has stored a different value since the last successful load or
  ''' save. A value set back to its original still leaves the flag True.
  ''' </summary>
  Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
    Return _SettingsChanged
  End Function

  ''' <summary>
  ''' Copies each stored key straight into the backing fields, bypassing the setters, so loading
  ''' never raises the change flag. Strings go through CStr, while numbers and enums go through
  ''' CType. If a conversion fails, for example a non-numeric text under hmWt, fields before that
  ''' key already hold new values, later fields keep their old ones, and the flag is left unchanged.
  ''' </summary>
  Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
    Try
      With _MelneNorSettings
        _hmPath = CStr(.Item("hmPath"))
        _hmTemplatePath = CStr(.Item("hmTemplatePath"))
        ' Read as Integer to match the Integer field, not the enum type the property exposes.
        _hmShowProtocol = CType(.Item("hmShowProtocol"), Integer)
        _hmImportExtension = CStr(.Item("hmImportExtension"))
        _hmSolidSetProperties = CType(.Item("hmSolidSetProperties"), enumSolidSetProperties)
        _hmMessageMode = CType(.Item("hmMessageMode"), enumHmMessageMode)
        _hmWt = CType(.Item("hmWt"), Integer)
        _hmAppGlobalWorkingSpace = CStr(.Item("hmAppGlobalWorkingSpace"))
        _hmAppProjectsPath = CStr(.Item("hmAppProjectsPath"))
        _hmAppPOFPath = CStr(.Item("hmAppPOFPath"))
        _hmAppNCPath = CStr(.Item("hmAppNCPath"))
        _hmDocProjectDir = CStr(.Item("hmDocProjectDir"))
        _hmDocUseProjects = CType(.Item("hmDocUseProjects"), enumUseProjects)
        _hmJoblistJLState = CStr(.Item("hmJoblistJLState"))
        _hmJoblistJLComment1 = CStr(.Item("hmJoblistJLComment1"))
        _hmJoblistJLComment2 = CStr(.Item("hmJoblistJLComment2"))
        _hmJoblistJLComment3 = CStr(.Item("hmJoblistJLComment3"))
        _hmJoblistJLComment4 = CStr(.Item("hmJoblistJLComment4"))
        _hmJoblistJLComment5 = CStr(.Item("hmJoblistJLComment5"))
        _hmJoblistJLComment6 = CStr(.Item("hmJoblistJLComment6"))
        _hmJoblistJLComment7 = CStr(.Item("hmJoblistJLComment7"))
        _hmJoblistJLComment8 = CStr(.Item("hmJoblistJLComment8"))
        _hmJoblistJLComment9 = CStr(.Item("hmJoblistJLComment9"))
        _hmJoblistJLComment10 = CStr(.Item("hmJoblistJLComment10"))
        _hmJoblistMountingPoint = CStr(.Item("hmJoblistMountingPoint"))
        _hmJoblistTailStockOffset = CStr(.Item("hmJoblistTailStockOffset"))
        _hmJoblistManuellSetPartOffset = CStr(.Item("hmJoblistManuellSetPartOffset"))
        _hmJoblistManuellSetPartOffset1 = CStr(.Item("hmJoblistManuellSetPartOffset1"))
        _hmJoblistMountingRotation = CStr(.Item("hmJoblistMountingRotation"))
        _hmJoblistNcDirGiven = CStr(.Item("hmJoblistNcDirGiven"))
        _hmJoblistUseDocuSettings = CStr(.Item("hmJoblistUseDocuSettings"))
        _hmExts = CStr(.Item("hmExts"))
      End With
      ' Cleared only after every key has been read, because the loaded values become the new
      ' baseline that HasChanges compares against.
      _SettingsChanged = False
    Catch ex As System.Exception
      ' The exception is shown and then rethrown, so the constructor and other callers of
      ' LoadSettings learn that loading failed.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Writes every backing field into the store and then persists it with Save. A failure is shown
  ''' in a message box and not rethrown, unlike in LoadSettings, so callers cannot detect it except
  ''' through HasChanges staying True.
  ''' </summary>
  Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
    Try
      With _MelneNorSettings
        .Item("hmPath") = _hmPath
        .Item("hmTemplatePath") = _hmTemplatePath
        ' Writes the Integer field, while the lines for the other enums write enum values. Both
        ' forms load back through CType.
        .Item("hmShowProtocol") = _hmShowProtocol
        .Item("hmImportExtension") = _hmImportExtension
        .Item("hmSolidSetProperties") = _hmSolidSetProperties
        .Item("hmMessageMode") = _hmMessageMode
        .Item("hmWt") = _hmWt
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
        ' Goes through the property getter instead of the field, which yields the same value
        ' because the getter returns _hmExts unchanged.
        .Item("hmExts") = hmExts
        ' Save runs only after all items are assigned, so the store is persisted once with the
        ' complete set. If an item assignment throws, Save is skipped.
        .Save()
      End With
      ' Reached only if Save returned normally, so the flag is not cleared on a failed write.
      _SettingsChanged = False
    Catch ex As System.Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "IDisposable Support"
  ''' <summary>
  ''' Set by Dispose(Boolean) and checked only there. Properties, LoadSettings and SaveSettings keep
  ''' working after disposal.
  ''' </summary>
  Private disposedValue As Boolean ' To detect redundant calls.

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If
    End If
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean).
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Follows the standard dispose pattern. The class declares no Finalize override, so
    ' SuppressFinalize only keeps that pattern in place.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region

#Region "Shared "
  ''' <summary>
  ''' Adds a default for each key that is missing and never overwrites a key that is present, so it
  ''' is safe to call on an already populated store. It does not call Save, so the defaults reach
  ''' storage only when the store is saved later. ByRef is not needed for this, because only the
  ''' object's contents change.
  ''' </summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    Try
      With objSt
        ' One variable is reused for every key so that each ContainsKey test and its following
        ' assignment use the same name.
        Dim vntName As String = ""

        vntName = "hmPath"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = ""
        End If

        vntName = "hmTemplatePath"
        If (.ContainsKey(vntName) = False) Then
          ' The $(...) placeholder is stored as literal text, and this class never expands it.
          .Item(vntName) = "$(ComDocsAppPath)\PluginExeHyperCadS\Templates"
        End If

        vntName = "hmShowProtocol"
        If (.ContainsKey(vntName) = False) Then
          ' Seeded as an Integer to match how LoadSettings reads this key with CType to Integer.
          .Item(vntName) = 0
        End If

        vntName = "hmImportExtension"
        If (.ContainsKey(vntName) = False) Then
          ' Seeded as a semicolon-separated list of wildcard patterns, a different format from the
          ' plain extension list under hmExts.
          .Item(vntName) = "*.stp;*step"
        End If

        vntName = "hmSolidSetProperties"
        If (.ContainsKey(vntName) = False) Then
          ' Seeded as a plain Integer even though the property is an enum. LoadSettings converts 1
          ' to hmSspYes.
          .Item(vntName) = 1
        End If

        vntName = "hmMessageMode"
        If (.ContainsKey(vntName) = False) Then
          ' Seeded as the enum member itself, -1, rather than as a number. LoadSettings accepts
          ' either form through CType.
          .Item(vntName) = enumHmMessageMode.hmMsgModeDefault
        End If

        vntName = "hmWt"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = 100
        End If

        vntName = "hmAppGlobalWorkingSpace"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = ""
        End If

        vntName = "hmAppProjectsPath"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = ""
        End If

        vntName = "hmAppPOFPath"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = ""
        End If

        vntName = "hmAppNCPath"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = ""
        End If

        vntName = "hmDocProjectDir"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = ""
        End If

        vntName = "hmDocUseProjects"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = 1
        End If

        vntName = "hmJoblistJLState"
        If (.ContainsKey(vntName) = False) Then
          ' The Integer 1 here becomes "1" when LoadSettings applies CStr to the string property.
          .Item(vntName) = 1
        End If

        vntName = "hmJoblistJLComment1"
        If (.ContainsKey(vntName) = False) Then
          ' The default comment lines are label-plus-placeholder templates, for example text
          ' followed by $(DocumentName). They are copied into the store unchanged.
          .Item(vntName) = "Dateiname = $(DocumentName)"
        End If

        vntName = "hmJoblistJLComment2"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Bezeichnung = $(Name)"
        End If

        vntName = "hmJoblistJLComment3"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Zeichnungsnummer = $(Drawingnumber)"
        End If

        vntName = "hmJoblistJLComment4"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Teilenummer = $(Partnumber)"
        End If

        vntName = "hmJoblistJLComment5"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Auftragsnummer = $(Ordernumber)"
        End If

        vntName = "hmJoblistJLComment6"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Adresse = $(Adresstext)"
        End If

        vntName = "hmJoblistJLComment7"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Projektname = $(Projectname)"
        End If

        vntName = "hmJoblistJLComment8"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Bearbeiter = $(Programmer)"
        End If

        vntName = "hmJoblistJLComment9"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "Zeichnungsdatum = $(DrawingDate)"
        End If

        vntName = "hmJoblistJLComment10"
        If (.ContainsKey(vntName) = False) Then
          ' Unlike the first nine comment defaults, this one is a lone placeholder with no label
          ' text before it.
          .Item(vntName) = "$(DataComment)"
        End If

        vntName = "hmJoblistMountingPoint"
        If (.ContainsKey(vntName) = False) Then
          ' Each mounting and offset default is the Integer 0, which reads back as "0" through
          ' CStr.
          .Item(vntName) = 0
        End If

        vntName = "hmJoblistTailStockOffset"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = 0
        End If

        vntName = "hmJoblistManuellSetPartOffset"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = 0
        End If

        vntName = "hmJoblistManuellSetPartOffset1"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = 0
        End If

        vntName = "hmJoblistMountingRotation"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = 0
        End If

        vntName = "hmJoblistNcDirGiven"
        If (.ContainsKey(vntName) = False) Then
          ' Seeded as the string "1", which needs no conversion when loaded.
          .Item(vntName) = "1"
        End If

        vntName = "hmJoblistUseDocuSettings"
        If (.ContainsKey(vntName) = False) Then
          .Item(vntName) = "1"
        End If

        vntName = "hmExts"
        If (.ContainsKey(vntName) = False) Then
          ' A semicolon-separated list of bare extensions with no dots or wildcards. The property
          ' exposing it edits the whole list as one string.
          .Item(vntName) = "hmc;e3;e2;gkd;model;exp;dlv;catpart;cadproduct;dxf;dwg;igs;iges;ipt;iam;x_t;x_b;prt;asm;xpr;xas;sldprt;sldasm;stp;step;stl;stla;stlb"
        End If

      End With
    Catch ex As System.Exception
      ' Only the message is shown, not the full exception, and nothing is rethrown. A failure
      ' partway through leaves earlier keys added and later ones absent, and LoadSettings will
      ' then meet those missing keys.
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

End Class
