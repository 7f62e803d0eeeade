' Exposes a block of editable settings of clsPGAllUsersSettings to a PropertyGrid-style editor.
' The Category attribute groups them into Nesting, DB, Dnc, ZipFile, DlgData, Optimization and
' FileSearch, and each carries a LocalizedDisplayModeAttribute key for its display text. Every
' getter returns a private backing field of this partial class. Every setter compares the incoming
' value with that field and, only when they differ, stores it and raises the shared
' _SettingsChanged flag. No setter here validates or clamps its value, and none clears
' _SettingsChanged, so reading, resetting and persisting that flag belong to other members of the
' class. The properties may be set in any order, because none reads another.
Option Strict On
Option Explicit On


Partial Public Class clsPGAllUsersSettings
  Inherits GalbeVex.LocalizedObject
  Implements SettingsIface.ISettings

  ''' <summary>
  ''' DisplayName and Description both hold the property's own name, and
  ''' LocalizedDisplayModeAttribute holds the key 172. ReadOnly(False) and Browsable(True) keep the
  ''' property listed and editable in the grid. LocalizedEnumConverter presents the enum values
  ''' there. The same attribute layout repeats on the properties below, with only the key, category
  ''' and editor changing.
  ''' </summary>
  <System.ComponentModel.DisplayName("NstOffsetMode")> _
  <System.ComponentModel.Description("NstOffsetMode")> _
  <System.ComponentModel.Category("Nesting")> _
  <GalbeVex.LocalizedDisplayModeAttribute("172")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property NstOffsetMode() As enumNstOffsetMode
    Get
      ' The backing field is numeric rather than enum-typed, so Option Strict On requires this
      ' explicit CType back to enumNstOffsetMode. A stored number that matches no enum member
      ' still comes back, cast to the enum, without an error.
      Return CType(Me._NstOffsetMode, enumNstOffsetMode)
    End Get
    Set(ByVal value As enumNstOffsetMode)
      ' The field is compared with CInt(value) so that the test stays in the field's numeric type.
      ' For example, a member whose underlying value is 2 is stored as 2, and assigning that same
      ' member again leaves _SettingsChanged untouched.
      If Me._NstOffsetMode <> CInt(value) Then
        Me._NstOffsetMode = CInt(value)
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' MultilineStringEditor lets the user type line breaks in the grid's drop-down. The setter
  ''' stores the text with those breaks exactly as entered, without trimming.
  ''' </summary>
  <System.ComponentModel.DisplayName("NstPrgNestComment")> _
  <System.ComponentModel.Description("NstPrgNestComment")> _
  <System.ComponentModel.Category("Nesting")> _
  <GalbeVex.LocalizedDisplayModeAttribute("173")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Editor(GetType(System.ComponentModel.Design.MultilineStringEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property NstPrgNestComment() As String
    Get
      Return (Me._NstPrgNestComment)
    End Get
    Set(ByVal value As String)
      ' VB's string <> treats Nothing and "" as equal. Assigning Nothing while the field holds ""
      ' is therefore no change: the field keeps "" and the flag keeps its old state. The reverse
      ' case, a field of Nothing given "", behaves the same way.
      If Me._NstPrgNestComment <> value Then
        Me._NstPrgNestComment = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The property is a single String, even though it is edited with LocalizedStrArrayEditor. The
  ''' setter stores and compares whatever text the editor hands back as one whole value, so changing
  ''' any entry changes the text and sets the flag.
  ''' </summary>
  <System.ComponentModel.DisplayName("NstPrtComparison")> _
  <System.ComponentModel.Description("NstPrtComparison")> _
  <System.ComponentModel.Category("Nesting")> _
  <GalbeVex.LocalizedDisplayModeAttribute("174")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property NstPrtComparison() As String
    Get
      Return (Me._NstPrtComparison)
    End Get
    Set(ByVal value As String)
      If Me._NstPrtComparison <> value Then
        Me._NstPrtComparison = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' There is no Editor or TypeConverter attribute here, so the grid edits this value in its
  ''' default one-line text box.
  ''' </summary>
  <System.ComponentModel.DisplayName("NstCfgPrgClipboardCopy")> _
  <System.ComponentModel.Description("NstCfgPrgClipboardCopy")> _
  <System.ComponentModel.Category("Nesting")> _
  <GalbeVex.LocalizedDisplayModeAttribute("175")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property NstCfgPrgClipboardCopy() As String
    Get
      Return (Me._NstCfgPrgClipboardCopy)
    End Get
    Set(ByVal value As String)
      If Me._NstCfgPrgClipboardCopy <> value Then
        Me._NstCfgPrgClipboardCopy = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The DisplayName "DbCompact" differs from the property name DbCompactMode. The grid shows
  ''' "DbCompact", while code and reflection must use DbCompactMode.
  ''' </summary>
  <System.ComponentModel.DisplayName("DbCompact")> _
  <System.ComponentModel.Description("DbCompact")> _
  <System.ComponentModel.Category("DB")> _
  <GalbeVex.LocalizedDisplayModeAttribute("153")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property DbCompactMode() As enumDbCompactMode
    Get
      ' Unlike NstOffsetMode, the backing field already has the enum type, so the getter returns
      ' it with no conversion.
      Return Me._DbCompactMode
    End Get
    Set(ByVal value As enumDbCompactMode)
      If Me._DbCompactMode <> value Then
        Me._DbCompactMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This follows the same pattern as DbCompactMode, with display key 154 and its own
  ''' enumDbSaveMode field.
  ''' </summary>
  <System.ComponentModel.DisplayName("DbSaveMode")> _
  <System.ComponentModel.Description("DbSaveMode")> _
  <System.ComponentModel.Category("DB")> _
  <GalbeVex.LocalizedDisplayModeAttribute("154")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property DbSaveMode() As enumDbSaveMode
    Get
      Return Me._DbSaveMode
    End Get
    Set(ByVal value As enumDbSaveMode)
      If Me._DbSaveMode <> value Then
        Me._DbSaveMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' DbSaveFileMode has its own enum and field and is independent of DbSaveMode, so changing one
  ''' never marks the other as changed.
  ''' </summary>
  <System.ComponentModel.DisplayName("DbSaveFileMode")> _
  <System.ComponentModel.Description("DbSaveFileMode")> _
  <System.ComponentModel.Category("DB")> _
  <GalbeVex.LocalizedDisplayModeAttribute("180")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property DbSaveFileMode() As enumDbSaveFileMode
    Get
      Return Me._DbSaveFileMode
    End Get
    Set(ByVal value As enumDbSaveFileMode)
      If Me._DbSaveFileMode <> value Then
        Me._DbSaveFileMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' LocalizedMinMax passes 0, 23 and 1 to the numeric up-down converter and editor named above.
  ''' The setter itself does not check the range: code that assigns 30 directly stores 30 and sets
  ''' _SettingsChanged.
  ''' </summary>
  <System.ComponentModel.DisplayName("DbSaveInterval")> _
  <System.ComponentModel.Description("DbSaveInterval")> _
  <System.ComponentModel.Category("DB")> _
  <GalbeVex.LocalizedDisplayModeAttribute("155")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedNumericUpDownTypeConverter))> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <GalbeVex.LocalizedMinMax(0, 23, 1)> _
  Public Property DbSaveInterval() As Integer
    Get
      Return Me._DbSaveInterval
    End Get
    Set(ByVal value As Integer)
      ' Integer equality decides the change, so re-entering the current number in the up-down
      ' editor leaves the flag alone.
      If Me._DbSaveInterval <> value Then
        Me._DbSaveInterval = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' This uses the same up-down editor as DbSaveInterval, but its first LocalizedMinMax argument is
  ''' -1 where DbSaveInterval has 0. When either range is edited, the two attributes should be
  ''' compared.
  ''' </summary>
  <System.ComponentModel.DisplayName("DbSaveCount")> _
  <System.ComponentModel.Description("DbSaveCount")> _
  <System.ComponentModel.Category("DB")> _
  <GalbeVex.LocalizedDisplayModeAttribute("156")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedNumericUpDownTypeConverter))> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <GalbeVex.LocalizedMinMax(-1, 23, 1)> _
  Public Property DbSaveCount() As Integer
    Get
      Return Me._DbSaveCount
    End Get
    Set(ByVal value As Integer)
      If Me._DbSaveCount <> value Then
        Me._DbSaveCount = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The Boolean is shown through LocalizedBoolYesNoConverter. The setter still receives plain True
  ''' or False, and a repeat of the stored value does nothing.
  ''' </summary>
  <System.ComponentModel.DisplayName("DncMode")> _
  <System.ComponentModel.Description("DncMode")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("157")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property DncMode() As Boolean
    Get
      Return Me._DncMode
    End Get
    Set(ByVal value As Boolean)
      If Me._DncMode <> value Then
        Me._DncMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' The property name NcCommsWinStyle differs from both the DisplayName "DncWinStyle" and the
  ''' backing field _DncWinStyle. The grid shows "DncWinStyle", but code must refer to
  ''' NcCommsWinStyle. The type is System.Diagnostics.ProcessWindowStyle, whose members are Normal,
  ''' Hidden, Minimized and Maximized.
  ''' </summary>
  <System.ComponentModel.DisplayName("DncWinStyle")> _
  <System.ComponentModel.Description("DncWinStyle")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("158")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property NcCommsWinStyle() As System.Diagnostics.ProcessWindowStyle
    Get
      Return Me._DncWinStyle
    End Get
    Set(ByVal value As System.Diagnostics.ProcessWindowStyle)
      If Me._DncWinStyle <> value Then
        Me._DncWinStyle = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The filter "EXE Files (*.exe)|*.exe" follows the description|pattern format of the standard
  ''' file dialogs, so the picker lists .exe files. The setter stores the chosen path text unchanged
  ''' and does not check that the file exists.
  ''' </summary>
  <System.ComponentModel.DisplayName("DncTextEditor")> _
  <System.ComponentModel.Description("DncTextEditor")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("159")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <GalbeVex.LocalizedFileNameEditor("EXE Files (*.exe)|*.exe", 0, True)> _
  Public Property DncTextEditor() As String
    Get
      Return Me._DncTextEditor
    End Get
    Set(ByVal value As String)
      If Me._DncTextEditor <> value Then
        Me._DncTextEditor = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The argument text is stored verbatim, with no quoting, splitting or trimming in this setter.
  ''' </summary>
  <System.ComponentModel.DisplayName("DncTextEditorArgs")> _
  <System.ComponentModel.Description("DncTextEditorArgs")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("160")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property DncTextEditorArgs() As String
    Get
      Return Me._DncTextEditorArgs
    End Get
    Set(ByVal value As String)
      If Me._DncTextEditorArgs <> value Then
        Me._DncTextEditorArgs = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' This window style has its own field, separate from NcCommsWinStyle and
  ''' DncCompareEditorWinStyle, although all three use the same enum. Changing one never changes the
  ''' others.
  ''' </summary>
  <System.ComponentModel.DisplayName("DncTextEditorWinStyle")> _
  <System.ComponentModel.Description("DncTextEditorWinStyle")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("161")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property DncTextEditorWinStyle() As System.Diagnostics.ProcessWindowStyle
    Get
      Return Me._DncTextEditorWinStyle
    End Get
    Set(ByVal value As System.Diagnostics.ProcessWindowStyle)
      If Me._DncTextEditorWinStyle <> value Then
        Me._DncTextEditorWinStyle = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This has the same .exe file picker as DncTextEditor, but it is stored in its own field, so the
  ''' two paths can differ freely.
  ''' </summary>
  <System.ComponentModel.DisplayName("DncCompareEditor")> _
  <System.ComponentModel.Description("DncCompareEditor")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("162")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <GalbeVex.LocalizedFileNameEditor("EXE Files (*.exe)|*.exe", 0, True)> _
  Public Property DncCompareEditor() As String
    Get
      Return Me._DncCompareEditor
    End Get
    Set(ByVal value As String)
      If Me._DncCompareEditor <> value Then
        Me._DncCompareEditor = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' Like DncTextEditorArgs, this is a plain text value stored as typed, with no parsing here.
  ''' </summary>
  <System.ComponentModel.DisplayName("DncCompareEditorArgs")> _
  <System.ComponentModel.Description("DncCompareEditorArgs")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("163")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property DncCompareEditorArgs() As String
    Get
      Return Me._DncCompareEditorArgs
    End Get
    Set(ByVal value As String)
      If Me._DncCompareEditorArgs <> value Then
        Me._DncCompareEditorArgs = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The DisplayName "CompareEditorWinStyle" drops the "Dnc" prefix that the property and its field
  ''' carry. Searching the grid text by the property name will therefore not find it.
  ''' </summary>
  <System.ComponentModel.DisplayName("CompareEditorWinStyle")> _
  <System.ComponentModel.Description("CompareEditorWinStyle")> _
  <System.ComponentModel.Category("Dnc")> _
  <GalbeVex.LocalizedDisplayModeAttribute("164")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property DncCompareEditorWinStyle() As System.Diagnostics.ProcessWindowStyle
    Get
      Return Me._DncCompareEditorWinStyle
    End Get
    Set(ByVal value As System.Diagnostics.ProcessWindowStyle)
      If Me._DncCompareEditorWinStyle <> value Then
        Me._DncCompareEditorWinStyle = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Although it is edited with LocalizedStrArrayEditor, the value is one String. Equality of the
  ''' whole text decides whether _SettingsChanged is set.
  ''' </summary>
  <System.ComponentModel.DisplayName("ZipFileEntryExts")> _
  <System.ComponentModel.Description("ZipFileEntryExts")> _
  <System.ComponentModel.Category("ZipFile")> _
  <GalbeVex.LocalizedDisplayModeAttribute("166")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property ZipFileEntryExts() As String
    Get
      Return (Me._ZipFileEntryExts)
    End Get
    Set(ByVal value As String)
      If Me._ZipFileEntryExts <> value Then
        Me._ZipFileEntryExts = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This is a plain text value. The setter adds no path handling, so a trailing separator or a
  ''' Nothing value is stored as given, and Nothing still counts as equal to "".
  ''' </summary>
  <System.ComponentModel.DisplayName("ZipVersionSubDir")> _
  <System.ComponentModel.Description("ZipVersionSubDir")> _
  <System.ComponentModel.Category("ZipFile")> _
  <GalbeVex.LocalizedDisplayModeAttribute("167")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property ZipVersionSubDir() As String
    Get
      Return Me._ZipVersionSubDir
    End Get
    Set(ByVal value As String)
      If Me._ZipVersionSubDir <> value Then
        Me._ZipVersionSubDir = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property


  ''' <summary>
  ''' DlgData_FilterMode and DlgData_FilterMode_Add share the enumDlgData_FilterMode type but keep
  ''' separate fields. Setting one leaves the other unchanged.
  ''' </summary>
  <System.ComponentModel.DisplayName("DlgData_FilterMode")> _
  <System.ComponentModel.Description("DlgData_FilterMode")> _
  <System.ComponentModel.Category("DlgData")> _
  <GalbeVex.LocalizedDisplayModeAttribute("185")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property DlgData_FilterMode() As enumDlgData_FilterMode
    Get
      Return Me._DlgData_FilterMode
    End Get
    Set(ByVal value As enumDlgData_FilterMode)
      If Me._DlgData_FilterMode <> value Then
        Me._DlgData_FilterMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This is the _Add counterpart, with display key 186 and its own backing field
  ''' _DlgData_FilterMode_Add.
  ''' </summary>
  <System.ComponentModel.DisplayName("DlgData_FilterMode_Add")> _
  <System.ComponentModel.Description("DlgData_FilterMode_Add")> _
  <System.ComponentModel.Category("DlgData")> _
  <GalbeVex.LocalizedDisplayModeAttribute("186")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property DlgData_FilterMode_Add() As enumDlgData_FilterMode
    Get
      Return Me._DlgData_FilterMode_Add
    End Get
    Set(ByVal value As enumDlgData_FilterMode)
      If Me._DlgData_FilterMode_Add <> value Then
        Me._DlgData_FilterMode_Add = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' DlgData_Filter and DlgData_Filter_Add, with keys 168 and 187, pair with the two filter modes
  ''' above. Each keeps its own string field, edited through LocalizedStrArrayEditor.
  ''' </summary>
  <System.ComponentModel.DisplayName("DlgData_Filter")> _
  <System.ComponentModel.Description("DlgData_Filter")> _
  <System.ComponentModel.Category("DlgData")> _
  <GalbeVex.LocalizedDisplayModeAttribute("168")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property DlgData_Filter() As String
    Get
      Return (Me._DlgData_Filter)
    End Get
    Set(ByVal value As String)
      If Me._DlgData_Filter <> value Then
        Me._DlgData_Filter = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' A difference in the text, compared as a single string, is what marks this setting as changed.
  ''' </summary>
  <System.ComponentModel.DisplayName("DlgData_Filter_Add")> _
  <System.ComponentModel.Description("DlgData_Filter_Add")> _
  <System.ComponentModel.Category("DlgData")> _
  <GalbeVex.LocalizedDisplayModeAttribute("187")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property DlgData_Filter_Add() As String
    Get
      Return (Me._DlgData_Filter_Add)
    End Get
    Set(ByVal value As String)
      If Me._DlgData_Filter_Add <> value Then
        Me._DlgData_Filter_Add = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This is a Yes/No Boolean with its own field, independent of DlgData_AcceptFilename.
  ''' </summary>
  <System.ComponentModel.DisplayName("DlgData_SubDirReplace")> _
  <System.ComponentModel.Description("DlgData_SubDirReplace")> _
  <System.ComponentModel.Category("DlgData")> _
  <GalbeVex.LocalizedDisplayModeAttribute("177")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property DlgData_SubDirReplace() As Boolean
    Get
      Return (Me._DlgData_SubDirReplace)
    End Get
    Set(ByVal value As Boolean)
      If Me._DlgData_SubDirReplace <> value Then
        Me._DlgData_SubDirReplace = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This follows the same Boolean pattern as DlgData_SubDirReplace, with display key 178.
  ''' </summary>
  <System.ComponentModel.DisplayName("DlgData_AcceptFilename")> _
  <System.ComponentModel.Description("DlgData_AcceptFilename")> _
  <System.ComponentModel.Category("DlgData")> _
  <GalbeVex.LocalizedDisplayModeAttribute("178")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property DlgData_AcceptFilename() As Boolean
    Get
      Return (Me._DlgData_AcceptFilename)
    End Get
    Set(ByVal value As Boolean)
      If Me._DlgData_AcceptFilename <> value Then
        Me._DlgData_AcceptFilename = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' PreFilterMode holds an enumPreFilter value and starts the Optimization category, whose display
  ''' keys run from 201 to 206.
  ''' </summary>
  <System.ComponentModel.DisplayName("PreFilterMode")> _
  <System.ComponentModel.Description("PreFilterMode")> _
  <System.ComponentModel.Category("Optimization")> _
  <GalbeVex.LocalizedDisplayModeAttribute("201")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property PreFilterMode() As enumPreFilter
    Get
      Return Me._PreFilterMode
    End Get
    Set(ByVal value As enumPreFilter)
      If Me._PreFilterMode <> value Then
        Me._PreFilterMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This integer and the two below have no TypeConverter or Editor attribute, so the grid converts
  ''' typed text with the default Int32 converter. Text that is not an integer is rejected before
  ''' the setter runs. Any integer, including a negative one, is stored unchecked.
  ''' </summary>
  <System.ComponentModel.DisplayName("PreFilterXDaysAgo")> _
  <System.ComponentModel.Description("PreFilterXDaysAgo")> _
  <System.ComponentModel.Category("Optimization")> _
  <GalbeVex.LocalizedDisplayModeAttribute("202")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property PreFilterXDaysAgo() As Integer
    Get
      Return (Me._PreFilterXDaysAgo)
    End Get
    Set(ByVal value As Integer)
      If Me._PreFilterXDaysAgo <> value Then
        Me._PreFilterXDaysAgo = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' PreFilterLastX keeps its own field, and a change to it never touches PreFilterXDaysAgo or
  ''' PreFilterFirtsX.
  ''' </summary>
  <System.ComponentModel.DisplayName("PreFilterLastX")> _
  <System.ComponentModel.Description("PreFilterLastX")> _
  <System.ComponentModel.Category("Optimization")> _
  <GalbeVex.LocalizedDisplayModeAttribute("203")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property PreFilterLastX() As Integer
    Get
      Return (Me._PreFilterLastX)
    End Get
    Set(ByVal value As Integer)
      If Me._PreFilterLastX <> value Then
        Me._PreFilterLastX = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' PreFilterFirtsX is used as spelled. Its DisplayName repeats the same spelling, so that is also
  ''' the text the grid shows.
  ''' </summary>
  <System.ComponentModel.DisplayName("PreFilterFirtsX")> _
  <System.ComponentModel.Description("PreFilterFirtsX")> _
  <System.ComponentModel.Category("Optimization")> _
  <GalbeVex.LocalizedDisplayModeAttribute("204")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property PreFilterFirtsX() As Integer
    Get
      Return (Me._PreFilterFirtsX)
    End Get
    Set(ByVal value As Integer)
      If Me._PreFilterFirtsX <> value Then
        Me._PreFilterFirtsX = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' SqlOrderBy is a Yes/No Boolean, and the flag is raised only when it actually flips.
  ''' </summary>
  <System.ComponentModel.DisplayName("SqlOrderBy")> _
  <System.ComponentModel.Description("SqlOrderBy")> _
  <System.ComponentModel.Category("Optimization")> _
  <GalbeVex.LocalizedDisplayModeAttribute("205")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property SqlOrderBy() As Boolean
    Get
      Return (Me._SqlOrderBy)
    End Get
    Set(ByVal value As Boolean)
      If Me._SqlOrderBy <> value Then
        Me._SqlOrderBy = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' SqlSelectVisibleColumns follows the same Boolean pattern as SqlOrderBy, with display key 206.
  ''' </summary>
  <System.ComponentModel.DisplayName("SqlSelectVisibleColumns")> _
  <System.ComponentModel.Description("SqlSelectVisibleColumns")> _
  <System.ComponentModel.Category("Optimization")> _
  <GalbeVex.LocalizedDisplayModeAttribute("206")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property SqlSelectVisibleColumns() As Boolean
    Get
      Return (Me._SqlSelectVisibleColumns)
    End Get
    Set(ByVal value As Boolean)
      If Me._SqlSelectVisibleColumns <> value Then
        Me._SqlSelectVisibleColumns = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property
  ' ------------------------- filesearch -----------------------------------------------
  <System.ComponentModel.DisplayName("FileSearchDepth")> _
  <System.ComponentModel.Description("FileSearchDepth")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("301")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property FileSearchDepth() As Integer
    Get
      ' FileSearchDepth has no range attribute, unlike the DB numbers, so zero, negative and large
      ' values are all stored as given.
      Return (Me._FileSearchDepth)
    End Get
    Set(ByVal value As Integer)
      If Me._FileSearchDepth <> value Then
        Me._FileSearchDepth = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("FileSearchMode")> _
  <System.ComponentModel.Description("FileSearchMode")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("302")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
  Public Property FileSearchMode() As EvteVik.enumFileSearchMode
    Get
      ' The enum is qualified with EvteVik, and the field holds that exact type, so no conversion
      ' happens on return.
      Return Me._FileSearchMode
    End Get
    Set(ByVal value As EvteVik.enumFileSearchMode)
      If Me._FileSearchMode <> value Then
        Me._FileSearchMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("FileSearchThumbsBbShow")> _
  <System.ComponentModel.Description("FileSearchThumbsBbShow")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("303")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property FileSearchThumbsBbShow() As Boolean
    Get
      ' FileSearchThumbsBbShow is a Yes/No Boolean. A repeated assignment of the current value
      ' does not set _SettingsChanged.
      Return (Me._FileSearchThumbsBbShow)
    End Get
    Set(ByVal value As Boolean)
      If Me._FileSearchThumbsBbShow <> value Then
        Me._FileSearchThumbsBbShow = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("FileSearchErrorShow")> _
  <System.ComponentModel.Description("FileSearchErrorShow")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("304")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property FileSearchErrorShow() As Boolean
    Get
      ' FileSearchErrorShow follows the same Boolean pattern, with display key 304.
      Return (Me._FileSearchErrorShow)
    End Get
    Set(ByVal value As Boolean)
      If Me._FileSearchErrorShow <> value Then
        Me._FileSearchErrorShow = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("FileSearchBackColorFilesExist")> _
  <System.ComponentModel.Description("FileSearchBackColorFilesExist")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("305")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property FileSearchBackColorFilesExist() As System.Drawing.Color
    Get
      ' There is no Editor attribute here, so the grid falls back to the default editor registered
      ' for System.Drawing.Color.
      Return (Me._FileSearchBackColorFilesExist)
    End Get
    Set(ByVal value As System.Drawing.Color)
      ' Color's <> compares more than ARGB, because a named color and an unnamed one differ. For
      ' example, changing Color.Red to Color.FromArgb(255, 255, 0, 0) counts as a change and sets
      ' _SettingsChanged, even though both give the same pixel.
      If Me._FileSearchBackColorFilesExist <> value Then
        Me._FileSearchBackColorFilesExist = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("FileSearchBackColorNoFilesExist")> _
  <System.ComponentModel.Description("FileSearchBackColorNoFilesExist")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("306")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property FileSearchBackColorNoFilesExist() As System.Drawing.Color
    Get
      Return (Me._FileSearchBackColorNoFilesExist)
    End Get
    Set(ByVal value As System.Drawing.Color)
      ' The same Color comparison rule applies here: storing an equal-ARGB color under a different
      ' name still raises the flag.
      If Me._FileSearchBackColorNoFilesExist <> value Then
        Me._FileSearchBackColorNoFilesExist = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' LocalizedMinMax passes 0, Int32.MaxValue and 1 to the up-down converter and editor. The setter
  ''' does no rounding or range check, so assigning 5000 stores exactly 5000.
  ''' </summary>
  <System.ComponentModel.DisplayName("FileSystemWatcherInternalBufferSize")> _
  <System.ComponentModel.Description("FileSystemWatcherInternalBufferSize")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("307")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedNumericUpDownTypeConverter))> _
  <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  <GalbeVex.LocalizedMinMax(0, Int32.MaxValue, 1)> _
  Public Property FileSystemWatcherInternalBufferSize() As Integer
    Get
      Return Me._FileSystemWatcherInternalBufferSize
    End Get
    Set(ByVal value As Integer)
      If Me._FileSystemWatcherInternalBufferSize <> value Then
        Me._FileSystemWatcherInternalBufferSize = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

  <System.ComponentModel.DisplayName("FilenamePrefix")> _
  <System.ComponentModel.Description("FilenamePrefix")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("308")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  Public Property FilenamePrefix() As String
    Get
      Return (Me._FilenamePrefix)
    End Get
    Set(ByVal value As String)
      ' This is a plain string. Under VB string comparison, Nothing and "" count as the same
      ' prefix, so switching between them never sets _SettingsChanged.
      If Me._FilenamePrefix <> value Then
        Me._FilenamePrefix = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property


  ''' <summary>
  ''' This Boolean closes the FileSearch group, with display key 309. Like every setter here, it
  ''' raises _SettingsChanged only on a real change and never lowers it.
  ''' </summary>
  <System.ComponentModel.DisplayName("FileSearchDoubleClickShellExecuteMode")> _
  <System.ComponentModel.Description("FileSearchDoubleClickShellExecuteMode")> _
  <System.ComponentModel.Category("FileSearch")> _
  <GalbeVex.LocalizedDisplayModeAttribute("309")> _
  <System.ComponentModel.ReadOnly(False)> _
  <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
  Public Property FileSearchDoubleClickShellExecuteMode() As Boolean
    Get
      Return Me._FileSearchDoubleClickShellExecuteMode
    End Get
    Set(ByVal value As Boolean)
      If Me._FileSearchDoubleClickShellExecuteMode <> value Then
        Me._FileSearchDoubleClickShellExecuteMode = value
        Me._SettingsChanged = True
      End If
    End Set
  End Property

End Class
