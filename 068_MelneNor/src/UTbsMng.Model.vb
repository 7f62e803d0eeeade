Imports Infragistics.Win.UltraWinToolbars

'** will store the Tools from an UltraToolbar
Public Class cUTP
    Public UKey As String
    Public UIsFirstInGroup As Infragistics.Win.DefaultableBoolean

    Public Sub New(vKey As String, Optional vIsFirstInGroup As Infragistics.Win.DefaultableBoolean = Infragistics.Win.DefaultableBoolean.Default)
        UKey = vKey
        UIsFirstInGroup = vIsFirstInGroup
    End Sub

End Class

'** will store the Tools which shall be added to the UltraToolbarsManager
Public Class cUT
    Public UToolType As enumToolType
    Public UDisplayStyle As Infragistics.Win.UltraWinToolbars.ToolDisplayStyle
    Public UShortcut As Shortcut
    ''' <summary>
    ''' Init only ever sets this to True, so reusing a dictionary across calls carries earlier
    ''' results over.
    ''' </summary>
    Public UExist As Boolean
    Public UTools As List(Of cUTP)

    ''' <summary>
    ''' buhide is the initial UExist flag and pli the popup's tool list (callers name them so).
    ''' </summary>
    Public Sub New(Optional vToolType As enumToolType = enumToolType.ButtonTool,
                   Optional vDisplayStyle As Infragistics.Win.UltraWinToolbars.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.DefaultForToolType,
                   Optional vShortcut As Shortcut = Shortcut.None,
                   Optional buhide As Boolean = False,
                   Optional pli As List(Of cUTP) = Nothing)
        UToolType = vToolType
        UDisplayStyle = vDisplayStyle
        UShortcut = vShortcut
        UExist = buhide
        UTools = pli
    End Sub

    ''' <summary>A popup menu tool with its tool list ID.</summary>
    Public Sub New(vToolType As enumToolType,
                   vDisplayStyle As Infragistics.Win.UltraWinToolbars.ToolDisplayStyle,
                   ID As List(Of cUTP))
        Me.New(vToolType, vDisplayStyle, Shortcut.None, False, ID)
    End Sub
End Class

'** will store UltraToolbars which shall be added to the UltraToolbarsManager
Public Class cUB
    Public UDockedPosition As Infragistics.Win.UltraWinToolbars.DockedPosition
    Public UDockedColumn As Integer
    Public UDockedRow As Integer
    Public UExist As Boolean
    Public UIsMainMenuBar As Boolean
    Public UTools As List(Of cUTP)

    Public Sub New(Optional vDockedPosition As Infragistics.Win.UltraWinToolbars.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top,
                   Optional vDockedColumn As Integer = 0,
                   Optional vDockedRow As Integer = 0,
                   Optional vExist As Boolean = False,
                   Optional vIsMainMenuBar As Boolean = False,
                   Optional ID As List(Of cUTP) = Nothing)
        UDockedPosition = vDockedPosition
        UDockedColumn = vDockedColumn
        UDockedRow = vDockedRow
        UExist = vExist
        UIsMainMenuBar = vIsMainMenuBar
        UTools = ID
    End Sub

End Class

'** will store a ribbon tab and its groups, keyed by group key
Public Class cURT
    Public UExist As Boolean
    Public URTGs As Dictionary(Of String, cURTG)
    ''' <summary>
    ''' -1 leaves the tab's default merge order. RibbonMergeOrder sets it for known tab names.
    ''' </summary>
    Public MergerOrder As Integer = -1

    Public Sub New(Optional vExist As Boolean = False, Optional vRTGs As Dictionary(Of String, cURTG) = Nothing)
        UExist = vExist
        URTGs = vRTGs
    End Sub
End Class

'** will store a ribbon group and its tools
Public Class cURTG
    Public UExist As Boolean
    Public UTools As List(Of cUTP)
    Public MergerOrder As Integer = -1

    Public Sub New(Optional vExist As Boolean = False, Optional vTools As List(Of cUTP) = Nothing)
        UExist = vExist
        UTools = vTools
    End Sub
End Class

''' <summary>
''' The kinds of tool Init creates. The names after the seven kinds are the other names that
''' callers give the same kinds.
''' </summary>
Public Enum enumToolType As Integer
    ButtonTool = 1
    StateButtonTool = 2
    PopupMenuTool = 3
    MdiWindowListTool = 4
    TextBoxTool = 5
    ComboBoxTool = 6
    ListTool = 7

    ToolBase = ButtonTool
    ToolBase_ = ButtonTool
    Button = ButtonTool
    btn = ButtonTool
    tButton = ButtonTool
    eTButton = ButtonTool
    UtButtonTool = ButtonTool
    ToolTypeButton = ButtonTool
    cUTCommand = ButtonTool
    ctUTB_Cmd = ButtonTool
    tt_Base = ButtonTool
    Standard = ButtonTool
    Std = ButtonTool
    Tool = ButtonTool
    ToolTool = ButtonTool
    ToolCommon = ButtonTool
    Action = ButtonTool
    link = ButtonTool
    Custom = ButtonTool
    UltraToolbarsManager = ButtonTool

    StateButtonTool_ = StateButtonTool
    StateButton = StateButtonTool
    State = StateButtonTool
    Check = StateButtonTool
    ToolState = StateButtonTool
    ToolEdit = StateButtonTool
    SharedProToolState = StateButtonTool
    StandardBoolean = StateButtonTool
    UtStateButtonTool = StateButtonTool
    ToolTypeStateButton = StateButtonTool

    PopupMenuTool_ = PopupMenuTool
    PopupMenu = PopupMenuTool
    PopupMenue = PopupMenuTool
    Popup = PopupMenuTool
    ePopupMenu = PopupMenuTool
    UtPopupMenuTool = PopupMenuTool
    UltraPopupMenu = PopupMenuTool
    ToolPopup = PopupMenuTool
    tPopUp = StateButtonTool
    tMenuPopup = PopupMenuTool
    MenuPopup = PopupMenuTool
    MenuPropertySet = PopupMenuTool
    MenuTool = PopupMenuTool
    Menu = PopupMenuTool
    mnu = PopupMenuTool
    tt_Menu = PopupMenuTool
    ctUTB_Menu = PopupMenuTool
End Enum
