Imports System.ComponentModel
Imports System.Drawing.Design
Imports GalbeVex
Imports SettingsIface
Imports MelneNorSettings
Imports MelneNorSerializable

Partial Public Class clsPGAllUsersSettings
    Inherits LocalizedObject
    Implements SettingsIface.ISettings

    ''' <summary>
    ''' The property grid writes edits through these setters. An edit that ends on the stored value,
    ''' such as retyping the same text, does not mark the settings as changed.
    ''' </summary>
    <DisplayName("SapFilter")>
    <Description("SapFilter")>
    <Category("SAP")>
    <LocalizedDisplayMode("533")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SapFilter() As String
        Get
            Return _SapFilter
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal. Setting "" on a never-assigned
            ' string leaves the flag untouched, and the same holds for every string setter here.
            If _SapFilter <> value Then
                _SapFilter = value
                ' Raised only after the new value is stored, so HasChanges never reports a change
                ' the field does not hold.
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like every property in this class, this one is shown and editable in the grid. Its display
    ''' name and description are the literal property name, and the Category value files it under
    ''' SAP with SapFilter, SapArgs and SapDbs.
    ''' </summary>
    <DisplayName("SapPrgCall")>
    <Description("SapPrgCall")>
    <Category("SAP")>
    <LocalizedDisplayMode("534")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SapPrgCall() As String
        Get
            Return _SapPrgCall
        End Get
        Set(value As String)
            ' The <> test follows the Option Compare setting in effect for this file. That setting
            ' decides whether a case-only edit, such as abc to ABC, counts as a change and raises
            ' the flag.
            If _SapPrgCall <> value Then
                _SapPrgCall = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("SapPrgArgs")>
    <Description("SapPrgArgs")>
    <Category("SAP")>
    <LocalizedDisplayMode("535")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SapPrgArgs() As String
        Get
            Return _SapPrgArgs
        End Get
        Set(value As String)
            ' Worked case: with "-x" stored, setting "-x" does nothing. Setting "-y" stores it and
            ' raises the flag. Setting "-x" again stores it, but the flag stays raised, so
            ' HasChanges still reports a change even though the text is back where it started.
            If _SapPrgArgs <> value Then
                _SapPrgArgs = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Editor attribute makes the grid open LocalizedStrArrayEditor for this property instead
    ''' of plain text entry. Whatever that editor produces reaches the setter below as one String.
    ''' </summary>
    <DisplayName("SapDbs")>
    <Description("SapDbs")>
    <Category("SAP")>
    <LocalizedDisplayMode("536")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property SapDbs() As String
        Get
            Return _SapDbs
        End Get
        Set(value As String)
            ' The setter compares the whole String as handed over by the editor. A result equal to
            ' the stored text therefore leaves the flag alone, just as a typed edit would.
            If _SapDbs <> value Then
                _SapDbs = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' LocalizedBoolYesNoConverter is the TypeConverter the grid uses to turn this Boolean into
    ''' display text and back. Only the resulting True or False ever reaches the setter.
    ''' </summary>
    <DisplayName("MachineXmlWithDcKey")>
    <Description("MachineXmlWithDcKey")>
    <Category("Machine")>
    <LocalizedDisplayMode("540")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property MachineXmlWithDcKey() As Boolean
        Get
            Return _MachineXmlWithDcKey
        End Get
        Set(value As Boolean)
            ' A Boolean has just two states, so any value that gets past this test is the negation
            ' of the stored one. For example, stored False and set True raises the flag.
            If _MachineXmlWithDcKey <> value Then
                _MachineXmlWithDcKey = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("CodeMeterFirmCodePriorityCam")>
    <Description("CodeMeterFirmCodePriorityCam")>
    <Category("CodeMeter")>
    <LocalizedDisplayMode("550")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property CodeMeterFirmCodePriorityCam() As String
        Get
            Return _CodeMeterFirmCodePriorityCam
        End Get
        Set(value As String)
            If _CodeMeterFirmCodePriorityCam <> value Then
                _CodeMeterFirmCodePriorityCam = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("CodeMeterFirmCodePriorityNst")>
    <Description("CodeMeterFirmCodePriorityNst")>
    <Category("CodeMeter")>
    <LocalizedDisplayMode("551")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
    Public Property CodeMeterFirmCodePriorityNst() As String
        Get
            Return _CodeMeterFirmCodePriorityNst
        End Get
        Set(value As String)
            If _CodeMeterFirmCodePriorityNst <> value Then
                _CodeMeterFirmCodePriorityNst = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The LocalizedFolderNameEditor attribute gives the grid a folder picker for this path,
    ''' alongside typing it directly.
    ''' </summary>
    <DisplayName("UpdateDir")>
    <Description("UpdateDir")>
    <Category("Update")>
    <LocalizedDisplayMode("560")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
    Public Property UpdateDir() As String
        Get
            Return _UpdateDir
        End Get
        Set(value As String)
            ' The path is stored exactly as given. Nothing in this setter checks that the folder
            ' exists or that the text is a valid path.
            If _UpdateDir <> value Then
                _UpdateDir = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("LayoutSave")>
    <Description("LayoutSave")>
    <Category("Layout")>
    <LocalizedDisplayMode("560")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property LayoutSave() As Boolean
        Get
            Return _LayoutSave
        End Get
        Set(value As Boolean)
            If _LayoutSave <> value Then
                _LayoutSave = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' With no Editor or TypeConverter attribute, the grid edits this String as plain text.
    ''' </summary>
    <DisplayName("ImportFileDirValuesField")>
    <Description("ImportFileDirValuesField")>
    <Category("ImportFile")>
    <LocalizedDisplayMode("570")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ImportFileDirValuesField() As String
        Get
            Return _ImportFileDirValuesField
        End Get
        Set(value As String)
            If _ImportFileDirValuesField <> value Then
                _ImportFileDirValuesField = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' LocalizedMinMax limits the grid editor to 0 through 2147483647 (Integer.MaxValue) in steps
    ''' of 1. The setter itself accepts any Integer, so a direct assignment can store a value
    ''' outside that range, such as -1.
    ''' </summary>
    <DisplayName("TaskTimeoutDataLoad")>
    <Description("TaskTimeoutDataLoad")>
    <Category("Task")>
    <LocalizedDisplayMode("601")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
    <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
    <LocalizedMinMax(0, 2147483647, 1)>
    Public Property TaskTimeoutDataLoad() As Integer
        Get
            Return _TaskTimeoutDataLoad
        End Get
        Set(value As Integer)
            ' Worked case: with 0 stored, a grid edit to 0, the lowest value the editor allows,
            ' leaves the flag alone. An edit to 1 stores 1 and raises it.
            If _TaskTimeoutDataLoad <> value Then
                _TaskTimeoutDataLoad = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same 0 to Integer.MaxValue grid range as the other task timeouts; the setter stores any
    ''' Integer.
    ''' </summary>
    <DisplayName("TaskTimeoutDropDown")>
    <Description("TaskTimeoutDropDown")>
    <Category("Task")>
    <LocalizedDisplayMode("602")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
    <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
    <LocalizedMinMax(0, 2147483647, 1)>
    Public Property TaskTimeoutDropDown() As Integer
        Get
            Return _TaskTimeoutDropDown
        End Get
        Set(value As Integer)
            If _TaskTimeoutDropDown <> value Then
                _TaskTimeoutDropDown = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The converter and editor are the same pair as on the other task timeouts, so all of them
    ''' share the numeric up-down editing in the grid. The LocalizedMinMax triple gives the minimum,
    ''' maximum and step.
    ''' </summary>
    <DisplayName("TaskTimeoutCamFiles")>
    <Description("TaskTimeoutCamFiles")>
    <Category("Task")>
    <LocalizedDisplayMode("603")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
    <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
    <LocalizedMinMax(0, 2147483647, 1)>
    Public Property TaskTimeoutCamFiles() As Integer
        Get
            Return _TaskTimeoutCamFiles
        End Get
        Set(value As Integer)
            If _TaskTimeoutCamFiles <> value Then
                _TaskTimeoutCamFiles = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("TaskTimeoutDvrr")>
    <Description("TaskTimeoutDvrr")>
    <Category("Task")>
    <LocalizedDisplayMode("604")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
    <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
    <LocalizedMinMax(0, 2147483647, 1)>
    Public Property TaskTimeoutDvrr() As Integer
        Get
            Return _TaskTimeoutDvrr
        End Get
        Set(value As Integer)
            ' Worked case: with 30 stored, setting 30 changes nothing. Setting 45 stores 45 and
            ' raises the flag, which stays raised even if 30 is set again later.
            If _TaskTimeoutDvrr <> value Then
                _TaskTimeoutDvrr = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("TaskTimeoutTask")>
    <Description("TaskTimeoutTask")>
    <Category("Task")>
    <LocalizedDisplayMode("605")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
    <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
    <LocalizedMinMax(0, 2147483647, 1)>
    Public Property TaskTimeoutTask() As Integer
        Get
            Return _TaskTimeoutTask
        End Get
        Set(value As Integer)
            If _TaskTimeoutTask <> value Then
                _TaskTimeoutTask = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property sits in the Layout category with LayoutSave, so the grid groups the two
    ''' together even though they are declared far apart.
    ''' </summary>
    <DisplayName("UTbsMngRibbonVisible")>
    <Description("UTbsMngRibbonVisible")>
    <Category("Layout")>
    <LocalizedDisplayMode("606")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property UTbsMngRibbonVisible() As Boolean
        Get
            Return _UTbsMngRibbonVisible
        End Get
        Set(value As Boolean)
            If _UTbsMngRibbonVisible <> value Then
                _UTbsMngRibbonVisible = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' LocalizedEnumConverter is the TypeConverter the grid uses to list and parse this enum's
    ''' members. The setter itself receives an enumKeyDownReturnFilterMode value and does not check
    ''' it against the declared members.
    ''' </summary>
    <DisplayName("KeyDownReturnFilterMode")>
    <Description("KeyDownReturnFilterMode")>
    <Category("KeyDownEnter")>
    <LocalizedDisplayMode("701")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property KeyDownReturnFilterMode() As clsPGAllUsersSettings.enumKeyDownReturnFilterMode
        Get
            Return _KeyDownReturnFilterMode
        End Get
        Set(value As clsPGAllUsersSettings.enumKeyDownReturnFilterMode)
            ' Enum values compare by their underlying number.
            If _KeyDownReturnFilterMode <> value Then
                _KeyDownReturnFilterMode = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("KeyDownReturnMode")>
    <Description("KeyDownReturnMode")>
    <Category("KeyDownEnter")>
    <LocalizedDisplayMode("701")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property KeyDownReturnMode() As clsPGAllUsersSettings.enumKeyDownReturnMode
        Get
            Return _KeyDownReturnMode
        End Get
        Set(value As clsPGAllUsersSettings.enumKeyDownReturnMode)
            ' Worked case: two different members with distinct underlying numbers raise the flag.
            ' Assigning the member already stored does not.
            If _KeyDownReturnMode <> value Then
                _KeyDownReturnMode = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' True once any setter has stored a value different from the one it replaced, and it stays
    ''' True from then on.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        ' The method reads the shared flag directly, so it reflects only writes that went through
        ' the property setters. Code inside the class that assigns a backing field directly does
        ' not raise the flag and is not reported here.
        Return _SettingsChanged
    End Function

End Class
