' Holds the UltraGrid appearance settings and the MultiProgramCall, WinApi, FrmNcData and SAP
' options as read-write properties of a settings object that a PropertyGrid displays and edits.
' Each property wraps its own private backing field: the grid reads through the getter and writes
' back through the setter. Every setter compares the incoming value with the stored one and only
' on a difference stores it and sets the shared _SettingsChanged flag, so that flag records
' whether anything was edited. Attributes give the grid its category grouping, display key, editor
' and converter, and the setters add no range or format checks of their own.
Imports System.ComponentModel

Imports GalbeVex

Partial Public Class clsPGAllUsersSettings
  Inherits LocalizedObject
  Implements SettingsIface.ISettings

  ' Settings-Properties müssen ReadWrite sein,
  ' nur so können sie im PropertyGrid vom Benutzer geändert und in die Variablen geschrieben werden


#Region "Settings UltraGrid"
#Region "Settings UltraGrid Farben"
#Region "FilterRow"
  ''' <summary>
  ''' Every property below uses this attribute pattern: Category groups the entry in the
  ''' PropertyGrid, ReadOnly(False) with Browsable(True) keeps it shown and editable, and each
  ''' property gets its own LocalizedDisplayMode string argument.
  ''' </summary>
  <DisplayName("UgFilterRowAppearanceBackColor"), Description("UgFilterRowAppearanceBackColor"), Category("UltraGrid"),
   LocalizedDisplayMode("401"), [ReadOnly](False), Browsable(True)>
  Public Property UgFilterRowAppearanceBackColor As Color
    Get
      Return _UgFilterRowAppearancebackColor
    End Get
    Set(value As Color)
      ' System.Drawing.Color equality compares the ARGB value and also whether the color is a
      ' named or known color, so Color.Red and Color.FromArgb(255, 255, 0, 0) count as different
      ' here and switching between them sets the flag even though both draw the same.
      If _UgFilterRowAppearancebackColor <> value Then
        _UgFilterRowAppearancebackColor = value
        ' Setters in this file only ever set the flag to True and nothing in this file clears it,
        ' so a single real edit leaves the object marked as changed.
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("UgFilterRowAppearanceForeColor"), Description("UgFilterRowAppearanceForeColor"), Category("UltraGrid"),
   LocalizedDisplayMode("402"), [ReadOnly](False), Browsable(True)>
  Public Property UgFilterRowAppearanceForeColor As Color
    Get
      Return _UgFilterRowAppearanceForeColor
    End Get
    Set(value As Color)
      ' An unchanged assignment, such as the grid writing back the value it just read, skips both
      ' the store and the flag.
      If _UgFilterRowAppearanceForeColor <> value Then
        _UgFilterRowAppearanceForeColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This filter-row pair is stored separately from the plain back and fore colors above, and each
  ''' of the four can be changed and flagged on its own.
  ''' </summary>
  <DisplayName("UgFilterRowAppearanceActiveBackColor"), Description("UgFilterRowAppearanceActiveBackColor"), Category("UltraGrid"),
   LocalizedDisplayMode("403"), [ReadOnly](False), Browsable(True)>
  Public Property UgFilterRowAppearanceActiveBackColor As Color
    Get
      Return _UgFilterRowAppearanceActiveBackColor
    End Get
    Set(value As Color)
      If _UgFilterRowAppearanceActiveBackColor <> value Then
        _UgFilterRowAppearanceActiveBackColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("UgFilterRowAppearanceActiveForeColor"), Description("UgFilterRowAppearanceActiveForeColor"), Category("UltraGrid"),
   LocalizedDisplayMode("404"), [ReadOnly](False), Browsable(True)>
  Public Property UgFilterRowAppearanceActiveForeColor As Color
    Get
      Return _UgFilterRowAppearanceActiveForeColor
    End Get
    Set(value As Color)
      If _UgFilterRowAppearanceActiveForeColor <> value Then
        _UgFilterRowAppearanceActiveForeColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "RowAlternate"
  ''' <summary>
  ''' The alternate-row pair follows the same compare, store and flag sequence, and editing only the
  ''' back color leaves the fore color untouched.
  ''' </summary>
  <DisplayName("UgRowAlternateAppearanceBackColor"), Description("UgRowAlternateAppearanceBackColor"), Category("UltraGrid"),
   LocalizedDisplayMode("405"), [ReadOnly](False), Browsable(True)>
  Public Property UgRowAlternateAppearanceBackColor As Color
    Get
      Return _UgRowAlternateAppearanceBackColor
    End Get
    Set(value As Color)
      If _UgRowAlternateAppearanceBackColor <> value Then
        _UgRowAlternateAppearanceBackColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("UgRowAlternateAppearanceForeColor"), Description("UgRowAlternateAppearanceForeColor"), Category("UltraGrid"),
   LocalizedDisplayMode("406"), [ReadOnly](False), Browsable(True)>
  Public Property UgRowAlternateAppearanceForeColor As Color
    Get
      Return _UgRowAlternateAppearanceForeColor
    End Get
    Set(value As Color)
      If _UgRowAlternateAppearanceForeColor <> value Then
        _UgRowAlternateAppearanceForeColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "SelectionOverlay"
  ''' <summary>
  ''' The overlay is a single Color with no fore/back pair, so one setter covers the whole selection
  ''' overlay setting.
  ''' </summary>
  <DisplayName("UgSelectionOverlayColor"), Description("UgSelectionOverlayColor"), Category("UltraGrid"),
   LocalizedDisplayMode("407"), [ReadOnly](False), Browsable(True)>
  Public Property UgSelectionOverlayColor As Color
    Get
      Return _UgSelectionOverlayColor
    End Get
    Set(value As Color)
      If _UgSelectionOverlayColor <> value Then
        _UgSelectionOverlayColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "RowActive"
  ''' <summary>
  ''' The active-row pair is kept apart from the active-row filter pair below, and each property has
  ''' its own backing field and its own change check.
  ''' </summary>
  <DisplayName("UgActiveRowAppearanceBackColor"), Description("UgActiveRowAppearanceBackColor"), Category("UltraGrid"),
   LocalizedDisplayMode("409"), [ReadOnly](False), Browsable(True)>
  Public Property UgActiveRowAppearanceBackColor As Color
    Get
      Return _UgActiveRowAppearanceBackColor
    End Get
    Set(value As Color)
      If _UgActiveRowAppearanceBackColor <> value Then
        _UgActiveRowAppearanceBackColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("UgActiveRowAppearanceForeColor"), Description("UgActiveRowAppearanceForeColor"), Category("UltraGrid"),
   LocalizedDisplayMode("410"), [ReadOnly](False), Browsable(True)>
  Public Property UgActiveRowAppearanceForeColor As Color
    Get
      Return _UgActiveRowAppearanceForeColor
    End Get
    Set(value As Color)
      If _UgActiveRowAppearanceForeColor <> value Then
        _UgActiveRowAppearanceForeColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "RowActiveFilter"
  ''' <summary>
  ''' The filter variant of the active-row colors has its own fields, so changing
  ''' UgActiveRowAppearanceBackColor does not alter this value and the reverse holds too.
  ''' </summary>
  <DisplayName("UgActiveRowAppearanceFilterBackColor"), Description("UgActiveRowAppearanceFilterBackColor"), Category("UltraGrid"),
   LocalizedDisplayMode("413"), [ReadOnly](False), Browsable(True)>
  Public Property UgActiveRowAppearanceFilterBackColor As Color
    Get
      Return _UgActiveRowAppearanceFilterBackColor
    End Get
    Set(value As Color)
      If _UgActiveRowAppearanceFilterBackColor <> value Then
        _UgActiveRowAppearanceFilterBackColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("UgActiveRowAppearanceFilterForeColor"), Description("UgActiveRowAppearanceFilterForeColor"), Category("UltraGrid"),
   LocalizedDisplayMode("414"), [ReadOnly](False), Browsable(True)>
  Public Property UgActiveRowAppearanceFilterForeColor As Color
    Get
      Return _UgActiveRowAppearanceFilterForeColor
    End Get
    Set(value As Color)
      If _UgActiveRowAppearanceFilterForeColor <> value Then
        _UgActiveRowAppearanceFilterForeColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "RowDataError"
  ''' <summary>
  ''' The data-error region pairs a row-selector back color with a cell fore color, so the two
  ''' properties target different grid elements even though they share a region.
  ''' </summary>
  <DisplayName("UgDataErrorRowSelectorAppearanceBackColor"), Description("UgDataErrorRowSelectorAppearanceBackColor"), Category("UltraGrid"),
   LocalizedDisplayMode("415"), [ReadOnly](False), Browsable(True)>
  Public Property UgDataErrorRowSelectorAppearanceBackColor As Color
    Get
      Return _UgDataErrorRowSelectorAppearanceBackColor
    End Get
    Set(value As Color)
      If _UgDataErrorRowSelectorAppearanceBackColor <> value Then
        _UgDataErrorRowSelectorAppearanceBackColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("UgDataErrorCellAppearanceForeColor"), Description("UgDataErrorCellAppearanceForeColor"), Category("UltraGrid"),
   LocalizedDisplayMode("416"), [ReadOnly](False), Browsable(True)>
  Public Property UgDataErrorCellAppearanceForeColor As Color
    Get
      Return _UgDataErrorCellAppearanceForeColor
    End Get
    Set(value As Color)
      If _UgDataErrorCellAppearanceForeColor <> value Then
        _UgDataErrorCellAppearanceForeColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#End Region

#Region "SettingsUltraGridSchriftarten"
  ''' <summary>
  ''' The numeric up-down converter and editor with LocalizedMinMax(0, 30, 1) shape how the grid
  ''' edits this value, but the setter stores any Integer, so assigning 45 from code is kept and
  ''' sets the flag just like an in-range value.
  ''' </summary>
  <DisplayName("UgAppearancFontDataSizeInPoints"), Description("UgAppearancFontDataSizeInPoints"), Category("UltraGrid"),
   LocalizedDisplayMode("417"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedNumericUpDownTypeConverter)),
   Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor)),
   LocalizedMinMax(0, 30, 1)>
  Public Property UgAppearancFontDataSizeInPoints() As Integer
    Get
      Return _UgAppearancFontDataSizeInPoints
    End Get
    Set(Value As Integer)
      ' Example: with the field at 9, setting 9 changes nothing, while setting 10 stores 10 and
      ' marks the settings as changed.
      If _UgAppearancFontDataSizeInPoints <> Value Then
        _UgAppearancFontDataSizeInPoints = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "SettingsUltraGridSonstiges"
  ''' <summary>
  ''' LocalizedBoolYesNoConverter replaces the default Boolean conversion for this entry in the
  ''' grid, while the stored value stays a plain Boolean.
  ''' </summary>
  <DisplayName("UgCaptionVisible"), Description("UgCaptionVisible"), Category("UltraGrid"),
   LocalizedDisplayMode("418"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property UgCaptionVisible As Boolean
    Get
      Return _UgCaptionVisible
    End Get
    Set(value As Boolean)
      If _UgCaptionVisible <> value Then
        _UgCaptionVisible = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' No TypeConverter is given, so the grid uses the standard enum handling for
  ''' Infragistics.Win.HAlign, and the inequality check compares the enum values directly.
  ''' </summary>
  <DisplayName("UgCaptionAppearanceTextHAlign"), Description("UgCaptionAppearanceTextHAlign"), Category("UltraGrid"),
   LocalizedDisplayMode("419"), [ReadOnly](False), Browsable(True)>
  Public Property UgCaptionAppearanceTextHAlign As Infragistics.Win.HAlign
    Get
      Return _UgCaptionAppearanceTextHAlign
    End Get
    Set(value As Infragistics.Win.HAlign)
      If _UgCaptionAppearanceTextHAlign <> value Then
        _UgCaptionAppearanceTextHAlign = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The caption font size uses the same 0 to 30 step 1 attribute bounds as the data font size
  ''' above, and again the setter itself does not enforce them.
  ''' </summary>
  <DisplayName("UgCaptionAppearanceFontDataSizeInPoints"), Description("UgCaptionAppearanceFontDataSizeInPoints"), Category("UltraGrid"),
   LocalizedDisplayMode("420"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedNumericUpDownTypeConverter)),
   Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor)),
   LocalizedMinMax(0, 30, 1)>
  Public Property UgCaptionAppearanceFontDataSizeInPoints As Integer
    Get
      Return _UgCaptionAppearanceFontDataSizeInPoints
    End Get
    Set(value As Integer)
      If _UgCaptionAppearanceFontDataSizeInPoints <> value Then
        _UgCaptionAppearanceFontDataSizeInPoints = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' DefaultableBoolean has three states, Default, True and False, so moving from Default to False
  ''' counts as a change and sets the flag even where both end up rendering the same.
  ''' </summary>
  <DisplayName("UgCaptionAppearanceFontDataBold "), Description("UgCaptionAppearanceFontDataBold "), Category("UltraGrid"),
   LocalizedDisplayMode("421"), [ReadOnly](False), Browsable(True)>
  Public Property UgCaptionAppearanceFontDataBold As Infragistics.Win.DefaultableBoolean
    Get
      Return _UgCaptionAppearanceFontDataBold
    End Get
    Set(value As Infragistics.Win.DefaultableBoolean)
      If _UgCaptionAppearanceFontDataBold <> value Then
        _UgCaptionAppearanceFontDataBold = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The caption fore and back colors have separate fields, and each raises the flag independently
  ''' when it changes.
  ''' </summary>
  <DisplayName("UgCaptionAppearanceForeColor"), Description("UgCaptionAppearanceForeColor"), Category("UltraGrid"),
   LocalizedDisplayMode("422"), [ReadOnly](False), Browsable(True)>
  Public Property UgCaptionAppearanceForeColor As Color
    Get
      Return _UgCaptionAppearanceForeColor
    End Get
    Set(value As Color)
      If _UgCaptionAppearanceForeColor <> value Then
        _UgCaptionAppearanceForeColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("UgCaptionAppearanceBackColor"), Description("UgCaptionAppearanceBackColor"), Category("UltraGrid"),
   LocalizedDisplayMode("423"), [ReadOnly](False), Browsable(True)>
  Public Property UgCaptionAppearanceBackColor As Color
    Get
      Return _UgCaptionAppearanceBackColor
    End Get
    Set(value As Color)
      If _UgCaptionAppearanceBackColor <> value Then
        _UgCaptionAppearanceBackColor = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Although the name ends in Appearance, the property holds only a Color, so only a color is
  ''' stored and compared here.
  ''' </summary>
  <DisplayName("UgTemplateAddRowCellAppearance"), Description("UgTemplateAddRowCellAppearance"), Category("UltraGrid"),
   LocalizedDisplayMode("424"), [ReadOnly](False), Browsable(True)>
  Public Property UgTemplateAddRowCellAppearance As Color
    Get
      Return _UgTemplateAddRowCellAppearance
    End Get
    Set(value As Color)
      If _UgTemplateAddRowCellAppearance <> value Then
        _UgTemplateAddRowCellAppearance = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This setting is typed Boolean and shown through the yes/no converter, so only two states are
  ''' stored.
  ''' </summary>
  <DisplayName("UgToolTipMode"), Description("UgToolTipMode"), Category("UltraGrid"),
   LocalizedDisplayMode("425"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property UgToolTipMode As Boolean
    Get
      Return _UgToolTipMode
    End Get
    Set(value As Boolean)
      If _UgToolTipMode <> value Then
        _UgToolTipMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The upper bound 2147483647 equals Integer.MaxValue, so the attribute limits only the lower end
  ''' at 0, and code can still assign a negative value through the setter.
  ''' </summary>
  <DisplayName("UgToolTipInitialDelay"), Description("UgToolTipInitialDelay"), Category("UltraGrid"),
   LocalizedDisplayMode("426"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedNumericUpDownTypeConverter)),
   Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor)),
   LocalizedMinMax(0, 2147483647, 1)>
  Public Property UgToolTipInitialDelay As Integer
    Get
      Return _UgToolTipInitialDelay
    End Get
    Set(value As Integer)
      If _UgToolTipInitialDelay <> value Then
        _UgToolTipInitialDelay = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This uses the same bounds and the same unchecked setter as UgToolTipInitialDelay, and the two
  ''' values are stored and flagged independently.
  ''' </summary>
  <DisplayName("UgToolTipAutoPopDelay"), Description("UgToolTipAutoPopDelay"), Category("UltraGrid"),
   LocalizedDisplayMode("427"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedNumericUpDownTypeConverter)),
   Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor)),
   LocalizedMinMax(0, 2147483647, 1)>
  Public Property UgToolTipAutoPopDelay As Integer
    Get
      Return _UgToolTipAutoPopDelay
    End Get
    Set(value As Integer)
      If _UgToolTipAutoPopDelay <> value Then
        _UgToolTipAutoPopDelay = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region
#End Region

#Region "Settings MultiProgramCall"
  ''' <summary>
  ''' Typed Long with no converter or editor, so the grid edits it with the default Int64 handling
  ''' across the whole Long range.
  ''' </summary>
  <DisplayName("MultiProgramCallStart"), Description("MultiProgramCallStart"), Category("MultiProgramCall"),
   LocalizedDisplayMode("501"), [ReadOnly](False), Browsable(True)>
  Public Property MultiProgramCallStart As Long
    Get
      Return _MultiProgramCallStart
    End Get

    Set(value As Long)
      If _MultiProgramCallStart <> value Then
        _MultiProgramCallStart = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Plain String with no editor, so the grid presents it as free text.
  ''' </summary>
  <DisplayName("MultiProgramCallFormat"), Description("MultiProgramCallFormat"), Category("MultiProgramCall"),
   LocalizedDisplayMode("502"), [ReadOnly](False), Browsable(True)>
  Public Property MultiProgramCallFormat As String
    Get
      Return _MultiProgramCallFormat
    End Get
    Set(value As String)
      ' The Visual Basic <> operator on strings treats Nothing and "" as equal, so assigning ""
      ' while the field holds Nothing, or the reverse, neither stores the value nor sets the flag,
      ' and the field keeps its old form.
      If _MultiProgramCallFormat <> value Then
        _MultiProgramCallFormat = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("MultiProgramCallField"), Description("MultiProgramCallField"), Category("MultiProgramCall"),
   LocalizedDisplayMode("503"), [ReadOnly](False), Browsable(True)>
  Public Property MultiProgramCallField As String
    Get
      Return _MultiProgramCallField
    End Get
    Set(value As String)
      ' The same Nothing/"" equivalence applies here: clearing a field that is already Nothing
      ' leaves _SettingsChanged untouched.
      If _MultiProgramCallField <> value Then
        _MultiProgramCallField = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("MultiProgramCallValuesField"), Description("MultiProgramCallValuesField"), Category("MultiProgramCall"),
   LocalizedDisplayMode("504"), [ReadOnly](False), Browsable(True)>
  Public Property MultiProgramCallValuesField As String
    Get
      Return _MultiProgramCallValuesField
    End Get
    Set(value As String)
      ' The comparison is ordinal, so a change that only alters letter case still counts as a
      ' difference and gets stored.
      If _MultiProgramCallValuesField <> value Then
        _MultiProgramCallValuesField = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The ReadOnly(False) attribute concerns this grid entry itself, and the Boolean value it holds
  ''' does not make this or any other property read-only in the grid.
  ''' </summary>
  <DisplayName("MultiProgramCallReadOnly"), Description("MultiProgramCallReadOnly"), Category("MultiProgramCall"),
   LocalizedDisplayMode("505"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property MultiProgramCallReadOnly As Boolean
    Get
      Return _MultiProgramCallReadOnly
    End Get
    Set(value As Boolean)
      If _MultiProgramCallReadOnly <> value Then
        _MultiProgramCallReadOnly = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This Boolean uses the same yes/no converter and flag handling as MultiProgramCallReadOnly.
  ''' </summary>
  <DisplayName("MultiProgramCallValuesFieldOnTreeView"), Description("MultiProgramCallValuesFieldOnTreeView"), Category("MultiProgramCall"),
   LocalizedDisplayMode("506"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property MultiProgramCallValuesFieldOnTreeView As Boolean
    Get
      Return _MultiProgramCallValuesFieldOnTreeView
    End Get
    Set(value As Boolean)
      If _MultiProgramCallValuesFieldOnTreeView <> value Then
        _MultiProgramCallValuesFieldOnTreeView = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' LocalizedStrArrayEditor edits the value, but it is stored and compared as one String, so any
  ''' textual difference, including reordered entries, counts as a change.
  ''' </summary>
  <DisplayName("MultiProgramCallValuesFieldExts"), Description("MultiProgramCallValuesFieldExts"), Category("MultiProgramCall"),
   LocalizedDisplayMode("507"), [ReadOnly](False), Browsable(True),
   Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property MultiProgramCallValuesFieldExts As String
    Get
      Return _MultiProgramCallValuesFieldExts
    End Get
    Set(value As String)
      If _MultiProgramCallValuesFieldExts <> value Then
        _MultiProgramCallValuesFieldExts = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region


#Region "Settings WinApi"
  ''' <summary>
  ''' No range attribute or numeric editor is attached, so the grid accepts any Int32 the default
  ''' converter parses, including 0 and negative numbers.
  ''' </summary>
  <DisplayName("WinApiPostMessageSleep"), Description("WinApiPostMessageSleep"), Category("WinApi"),
   LocalizedDisplayMode("510"), [ReadOnly](False), Browsable(True)>
  Public Property WinApiPostMessageSleep As Integer
    Get
      Return _WinApiPostMessageSleep
    End Get
    Set(value As Integer)
      If _WinApiPostMessageSleep <> value Then
        _WinApiPostMessageSleep = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This follows the same Boolean and yes/no converter pattern, with the change flag raised only
  ''' when the value actually flips.
  ''' </summary>
  <DisplayName("WinApiPostMessageDoEvents"), Description("WinApiPostMessageDoEvents"), Category("WinApi"),
   LocalizedDisplayMode("511"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property WinApiPostMessageDoEvents As Boolean
    Get
      Return _WinApiPostMessageDoEvents
    End Get
    Set(value As Boolean)
      If _WinApiPostMessageDoEvents <> value Then
        _WinApiPostMessageDoEvents = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "Settings FrmNcData"
  ''' <summary>
  ''' LocalizedEnumConverter handles how the enumFilterRowWildcard values are shown and parsed in
  ''' the grid, and the setter compares enum values directly.
  ''' </summary>
  <DisplayName("FrmNcDataFilterRowWildcardMode"), Description("FrmNcDataFilterRowWildcardMode"), Category("FrmNcData"),
   LocalizedDisplayMode("521"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property FrmNcDataFilterRowWildcardMode As enumFilterRowWildcard
    Get
      Return _FrmNcDataFilterRowWildcardMode
    End Get
    Set(value As enumFilterRowWildcard)
      If _FrmNcDataFilterRowWildcardMode <> value Then
        _FrmNcDataFilterRowWildcardMode = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Like MultiProgramCallValuesFieldExts, it is edited through LocalizedStrArrayEditor but stored
  ''' as a single String, and it gets the Nothing/"" equivalence in the comparison.
  ''' </summary>
  <DisplayName("FrmNcDataFilterSpecialCharFields"), Description("FrmNcDataFilterSpecialCharFields"), Category("FrmNcData"),
   LocalizedDisplayMode("522"), [ReadOnly](False), Browsable(True),
   Editor(GetType(LocalizedStrArrayEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property FrmNcDataFilterSpecialCharFields As String
    Get
      Return _FrmNcDataFilterSpecialCharFields
    End Get
    Set(value As String)
      If _FrmNcDataFilterSpecialCharFields <> value Then
        _FrmNcDataFilterSpecialCharFields = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The LocalizedMinMax(0, 1000, 1) bounds shape the up-down editor, but the setter keeps whatever
  ''' Integer it receives, so 0 and values above 1000 from code pass through unchanged.
  ''' </summary>
  <DisplayName("FrmNcDataFilterSpecialCharMaxResultCount"), Description("FrmNcDataFilterSpecialCharMaxResultCount"), Category("FrmNcData"),
   LocalizedDisplayMode("523"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedNumericUpDownTypeConverter)),
   Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(System.Drawing.Design.UITypeEditor)),
   LocalizedMinMax(0, 1000, 1)>
  Public Property FrmNcDataFilterSpecialCharMaxResultCount As Integer
    Get
      Return _FrmNcDataFilterSpecialCharMaxResultCount
    End Get
    Set(value As Integer)
      If _FrmNcDataFilterSpecialCharMaxResultCount <> value Then
        _FrmNcDataFilterSpecialCharMaxResultCount = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This Boolean follows the same yes/no pattern, and the flag is set only when the stored value
  ''' flips.
  ''' </summary>
  <DisplayName("FrmNcDataFilterRowDlg"), Description("FrmNcDataFilterRowDlg"), Category("FrmNcData"),
   LocalizedDisplayMode("524"), [ReadOnly](False), Browsable(True),
   TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property FrmNcDataFilterRowDlg As Boolean
    Get
      Return _FrmNcDataFilterRowDlg
    End Get
    Set(value As Boolean)
      If _FrmNcDataFilterRowDlg <> value Then
        _FrmNcDataFilterRowDlg = value
        _SettingsChanged = True
      End If
    End Set
  End Property
#End Region

#Region "Settings SAP"
  ''' <summary>
  ''' The empty parentheses after the name do not change anything in Visual Basic, so this is an
  ''' ordinary Integer property with no bounds attribute.
  ''' </summary>
  <DisplayName("SapTimerInterval"), Description("SapTimerInterval"), Category("SAP"),
   LocalizedDisplayMode("531"), [ReadOnly](False), Browsable(True)>
  Public Property SapTimerInterval() As Integer
    Get
      Return _SapTimerInterval
    End Get
    Set(value As Integer)
      If _SapTimerInterval <> value Then
        _SapTimerInterval = value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Typed Integer rather than Boolean, so the grid offers numeric text entry here, and any Integer
  ''' that differs from the stored one is kept and flagged.
  ''' </summary>
  <DisplayName("SapCsvEn"), Description("SapCsvEn"), Category("SAP"),
   LocalizedDisplayMode("532"), [ReadOnly](False), Browsable(True)>
  Public Property SapCsvEn() As Integer
    Get
      Return _SapCsvEn
    End Get
    Set(value As Integer)
      If _SapCsvEn <> value Then
        _SapCsvEn = value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

End Class
