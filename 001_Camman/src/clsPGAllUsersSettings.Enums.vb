' Declares the enumerations nested in clsPGAllUsersSettings, which its settings use to hold
' choices as numbers. Each member carries two attributes: XmlEnum fixes the text XmlSerializer
' writes and reads for that member, and Description holds a human-readable label. Every XmlEnum
' string here is the member's own numeric value written as text, so stored XML holds numbers.
' Renaming a member therefore leaves existing files readable, while changing a member's XmlEnum
' text would not.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports GalbeVex
Imports SettingsIface

Partial Public Class clsPGAllUsersSettings
    Inherits LocalizedObject
    Implements ISettings

    ''' <summary>
    ''' The only enum here without a 0 member, so a field of this type left at its default holds 0,
    ''' which matches none of the named values; xmldb's 3 is numerically xml (1) Or db (2).
    ''' </summary>
    Public Enum enumDbSaveFileMode
        <XmlEnum("1"), Description("XML")> xml = 1
        <XmlEnum("2"), Description("MDB or ACCDB")> db = 2
        <XmlEnum("3"), Description("XML and (MDB or ACCDB)")> xmldb = 3
    End Enum

    Public Enum enumDbSaveMode
        <XmlEnum("0"), Description("not save")> NotSave = 0
        <XmlEnum("1"), Description("save")> Save = 1
        <XmlEnum("2"), Description("ask before save")> AskBeforeSave = 2
    End Enum

    Public Enum enumDlgData_FilterMode
        <XmlEnum("0"), Description("Normal")> Normal = 0
        <XmlEnum("1"), Description("Filter")> Filter = 1
        <XmlEnum("2"), Description("FilterRow")> FilterRow = 2
    End Enum

    Public Enum enumFilterRowWildcard
        <XmlEnum("0"), Description("0 - Off")> frwOff = 0
        <XmlEnum("1"), Description("1 - Both Sides")> frwBoth = 1
        <XmlEnum("2"), Description("1 - At the End")> frwEnd = 2
    End Enum

    ''' <summary>
    ''' Apart from the shared 0 for standard behaviour, this enum uses 11 to 13 while
    ''' enumKeyDownReturnMode uses 21 to 23, so a stored non-zero number belongs to only one of the
    ''' two sets.
    ''' </summary>
    Public Enum enumKeyDownReturnFilterMode
        <XmlEnum("0"), Description("[Return] = Zeilenumbruch")> ReturnStandard = 0
        <XmlEnum("11"), Description("[Return] = ignorieren, Zeilenumbruch [Shift]+[Return]")> ReturnIgnor = 11
        <XmlEnum("12"), Description("[Return] = [Tab], Zeilenumbruch [Shift]+[Return]")> ReturnTab = 12
        <XmlEnum("13"), Description("[Return] = [NextRow], Zeilenumbruch [Shift]+[Return]")> ReturnNextRow = 13
    End Enum

    ''' <summary>
    ''' Differs from the filter variant in its last member: 23 selects saving, where the filter
    ''' enum's 13 selects moving to the next row.
    ''' </summary>
    Public Enum enumKeyDownReturnMode
        <XmlEnum("0"), Description("[Return] = Zeilenumbruch")> ReturnStandard = 0
        <XmlEnum("21"), Description("[Return] = ignorieren, Zeilenumbruch [Shift]+[Return]")> ReturnIgnor = 21
        <XmlEnum("22"), Description("[Return] = [Tab], Zeilenumbruch [Shift]+[Return]")> ReturnTab = 22
        <XmlEnum("23"), Description("[Return] = speichern, Zeilenumbruch [Shift]+[Return]")> ReturnSave = 23
    End Enum

    Public Enum enumLoginMode
        <XmlEnum("0"), Description("System")> System = 0
        <XmlEnum("1"), Description("Config")> Config = 1
        <XmlEnum("2"), Description("Dialog")> Dialog = 2
    End Enum

    Public Enum enumNumberDecimalSeparator
        <XmlEnum("0"), Description("Default")> ndsDefault = 0
        <XmlEnum("1"), Description(".")> ndsDot = 1
        <XmlEnum("2"), Description(",")> ndsComma = 2
    End Enum

    Public Enum enumNstMode
        <XmlEnum("0"), Description("0 - Off")> NstOff = 0
        <XmlEnum("1"), Description("1 - On")> NstOn = 1
    End Enum

    Public Enum enumNstOffsetMode
        <XmlEnum("0"), Description("Offset")> Offset = 0
        <XmlEnum("1"), Description("Calculate")> Calculate = 1
    End Enum

    Public Enum enumNstPepsShellMode
        <XmlEnum("0"), Description("Kbf")> Kbf = 0
        <XmlEnum("1"), Description("WinApi")> WinApi = 1
    End Enum

    ''' <summary>
    ''' Holds a third state beside true and false: 2 stands for NULL, so a value of this type cannot
    ''' become a Boolean without deciding what 2 maps to.
    ''' </summary>
    Public Enum enumOptiCamTriStateBoolean
        <XmlEnum("0"), Description("FALSE")> BooleanFalse = 0
        <XmlEnum("1"), Description("TRUE")> BooleanTrue = 1
        <XmlEnum("2"), Description("NULL")> BooleanNull = 2
    End Enum

    Public Enum enumPepsCamCadMode
        <XmlEnum("0"), Description("Import CAD file of the same name")> CamCadStd = 0
        <XmlEnum("1"), Description("Dialog controlled CAD file import with report and version control")> CamCadLog = 1
        <XmlEnum("2"), Description("Import CAD file from the same directory, with more CAD files with dialog")> CamCadDlg = 2
        <XmlEnum("3"), Description("Import CAD file from all JOB directories, with more CAD files with dialog")> CamCadDlgAll = 3
    End Enum

    Public Enum enumPepsMode
        <XmlEnum("0"), Description("MultiMode")> MultiMode = 0
        <XmlEnum("1"), Description("SingleMode")> SingleMode = 1
        <XmlEnum("2"), Description("EnvMode")> EnvMode = 2
    End Enum

    Public Enum enumPreFilter
        <XmlEnum("0"), Description("Off")> Off = 0
        <XmlEnum("1"), Description("XDaysAgo")> XDaysAgo = 1
        <XmlEnum("2"), Description("LastX")> LastX = 2
        <XmlEnum("3"), Description("FirtsX")> FirtsX = 3
    End Enum

    ''' <summary>
    ''' clsPGData reads its primary-key mode as INcDataPk.enumPrimaryKeyMode, a separate type, so
    ''' this enum is not what that class loads.
    ''' </summary>
    Public Enum enumPrimaryKeyMode
        <XmlEnum("0"), Description("Increment Default")> Standard = 0
        <XmlEnum("1"), Description("Increment Maximum String")> MaxStr = 1
        <XmlEnum("2"), Description("Increment Maximum Numeric")> MaxNum = 2
        <XmlEnum("3"), Description("Date_Time")> DateTime = 3
        <XmlEnum("4"), Description("DateShortTime")> DateShortTime = 4
    End Enum

End Class
