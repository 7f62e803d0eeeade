// Stand-in for Infragistics.Win.UltraWinGrid (not served by any registry), written from the project's calls:
// the grid's enums with the values the project names.
using System;

namespace Infragistics.Win.UltraWinGrid
{
    public enum ColumnStyle { Default = 0, Edit, EditButton, CheckBox, TriStateCheckBox, DropDown, DropDownList, DropDownValidate, Button, DropDownCalendar, Date, DateTime, Time, Percent, Integer, Double, Currency, Color, Font, Image, URL, FormattedText }
    public enum AllowAddNew { Default = 0, Yes, No, TemplateOnBottom, TemplateOnTop, TemplateOnTopWithTabRepeat, FixedAddRowOnTop, FixedAddRowOnBottom }
    public enum Activation { AllowEdit = 0, ActivateOnly = 1, NoEdit = 2, Disabled = 3 }
    [Flags] public enum AllowMultiCellOperation { Default = 0, None = 1, Copy = 2, CopyWithHeaders = 4, Cut = 8, Delete = 16, Paste = 32, Undo = 64, Redo = 128, All = 0xFE }
    /// <summary>
    /// Only the actions the stub names exist, and their numbers follow this order, so the numbers
    /// differ from the library's enum, which has many more actions.
    /// </summary>
    public enum UltraGridAction
    {
        ActivateCell, AutoSizeEdit, CommitRow, DeactivateCell, DeleteRows, EnterEditMode, ExitEditMode, FirstCellInBand, FirstRowInBand,
        FirstRowInGrid, LastCellInRow, NextRowByTab, PasteCells, PrevCell, PrevCellByTab, PrevRow, NextRow, NextCell, NextCellByTab, UndoCell, UndoRow, Copy, Cut, Undo, Redo
    }
    public enum FilterComparisionOperator { Equals = 0, NotEquals, LessThan, LessThanOrEqualTo, GreaterThan, GreaterThanOrEqualTo, Like, NotLike, Match, DoesNotMatch, Custom, StartsWith, DoesNotStartWith, EndsWith, DoesNotEndWith, Contains, DoesNotContain }
    public enum ViewStyleBand { Standard = 0, Vertical = 1, Horizontal = 2, OutlookGroupBy = 3, Card = 4 }
    public enum ViewStyle { Default = 0, SingleBand = 1, MultiBand = 2, Standard = 3 }
    public enum HeaderClickAction { Default = 0, Select, SortSingle, SortMulti, ExternalSortSingle, ExternalSortMulti }
    public enum FilterOperatorDefaultValue { Default = 0, None, Equals, NotEquals, LessThan, LessThanOrEqualTo, GreaterThan, GreaterThanOrEqualTo, Like, StartsWith, EndsWith, Contains }
    public enum FilterOperandStyle { Default = 0, None = 1, Edit = 2, DropDownList = 3, Combo = 4, UseColumnEditor = 5, DropDownLists = 6, Highlight = 7, FilterUIProvider = 8, FilterCellAndColumnText = 9, ComboBoxPlusCustomOption = 10, FilterUITypeDefault = 11, AddInFilterUIProvider = 12, DoubleDropDown = 13, DropDownListAndEdit = 14 }
    public enum AllowColMoving { Default = 0, NotAllowed, WithinBand, WithinGroup }
    public enum AllowColSizing { Default = 0, None, Free, Synchronized }
    public enum AllowColSwapping { Default = 0, NotAllowed, WithinBand, WithinGroup }
    public enum UpdateMode { OnRowChangeOrLostFocus = 0, OnRowChange, OnCellChangeOrLostFocus, OnCellChange, OnUpdate }
    public enum FilterEvaluationTrigger { Default = 0, OnCellValueChange, OnEnterKeyOrLeaveCell, OnEnterKeyOrLeaveRow, OnLeaveCell, OnEnterKey }
    public enum RowUpdateCancelAction { CancelUpdate = 0, RetainDataAndActivation }
    public enum RowSelectorHeaderStyle { Default = 0, None, SeparateElement, ExtendFirstColumn, ColumnChooserButton }
    [Flags] public enum FilterOperatorDropDownItems
    {
        None = 0, Equals = 1, NotEquals = 2, LessThan = 4, LessThanOrEqualTo = 8, GreaterThan = 16, GreaterThanOrEqualTo = 32, Like = 64, NotLike = 128,
        Match = 256, DoesNotMatch = 512, StartsWith = 1024, DoesNotStartWith = 2048, EndsWith = 4096, DoesNotEndWith = 8192, Contains = 16384, DoesNotContain = 32768, All = 65535
    }
    public enum SelectType { Default = 0, None, Single, Extended, SingleAutoDrag, ExtendedAutoDrag }
    public enum FilterUIType { Default = 0, HeaderIcons, FilterRow }
    public enum LoadStyle { PreloadRows = 0, LoadOnDemand }
    public enum RowLayoutStyle { None = 0, ColumnLayout, GroupLayout }
    public enum UseScrollWindow { None = 0, VerticalOnly, HorizontalOnly, Both }
    public enum SortIndicator { Default = 0, None, Ascending, Descending, Disabled }
    public enum RowFilterAction { Default = 0, AppearancesOnly, DisableFilteredOutRows, HideFilteredOutRows, SuggestedValues }
    public enum FilterClearButtonLocation { Default = 0, Hidden, Row, Cell, RowAndCell, RowAndColumn }
    public enum FilterOperatorLocation { Default = 0, WithOperand, AboveOperand, Hidden }
    public enum AutoFitStyle { None = 0, ResizeAllColumns, ExtendLastColumn }
    [Flags] public enum UltraGridState { Row = 0x1, Cell = 0x2, InEdit = 0x4, InEditMode = 0x4, EnteringLastColumn = 0x8, RowDirty = 0x10, CellDirty = 0x20, AddRow = 0x40 }
    public enum CellClickAction { Default = 0, Edit, RowSelect, CellSelect, EditAndSelectText }
    public enum ScrollBounds { ScrollToLastItem = 0, ScrollToFill }
    public enum ScrollStyle { Deferred = 0, Immediate }
    public enum RefreshRow { RefreshDisplay = 0, FireInitializeRow, ReloadData }
    /// <summary>
    /// Only these thirteen events exist, numbered in this order, whereas the library's enum lists
    /// many more grid events, so the numbers do not match it.
    /// </summary>
    public enum GridEventIds
    {
        AfterCellActivate, AfterCellUpdate, AfterRowFilterChanged, BeforeCellUpdate, BeforeClearAllFilterButtonClicked, BeforeExitEditMode,
        InitializeRow, InitializeLayout, AfterRowActivate, AfterSelectChange, BeforeRowsDeleted, AfterRowsDeleted, CellChange
    }
    public enum FilterLogicalOperator { And = 0, Or }
    public enum RowSizing { Default = 0, Fixed, Free, Sychronized, AutoFixed, AutoFree }
    public enum SupportDataErrorInfo { Default = 0, None, RowsOnly, CellsOnly, RowsAndCells, CellsAndRows = RowsAndCells }
    public enum RowLayoutLabelStyle { Separate = 0, WithCellData }
    [Flags] public enum AutoResizeColumnWidthOptions { IncludeCells = 1, IncludeHeader = 2, IncludeSummaryRows = 4, All = 7 }
    public enum RowSelectorNumberStyle { Default = 0, None, RowIndex, ListIndex, VisibleIndex }
    public enum ExcludeFromColumnChooser { Default = 0, True, False }
    public enum RowLayoutSizing { Default = 0, None, Horizontal, Vertical, Both }
    public enum RowScrollAction { LineUp = 0, LineDown, PageUp, PageDown, Top, Bottom }
    public enum PerformAutoSizeType { None = 0, VisibleRows, AllRowsInBand }
    public enum Nullable { Automatic = 0, Null, EmptyString, Nothing, Disallow }
    public enum ShowExpansionIndicator { Default = 0, Always, Never, CheckOnExpand, CheckOnDisplay }
    public enum FixedHeaderIndicator { Default = 0, None, Button, InSwapDropDown, VisibleOnMouseOver }
    public enum SiblingRow { First = 0, Last, Next, Previous }
    public enum ChildRow { First = 0, Last }
    public enum VisibleRelation { First = 0, Last, Next, Previous }
    public enum BandOrigin { PreRowArea = 0, RowSelector, RowCellArea, VisibleRegion }
    public enum TipStyle { Default = 0, Show, Hide }
    public enum ColumnSizingArea { Default = 0, HeadersOnly, CellsOnly, EntireColumn, AllRowColumnBorders }
    public enum HeaderCheckBoxVisibility { Default = 0, Never, Always, WhenUsingCheckEditor }
    public enum GroupByBoxStyle { Full = 0, Compact }
    public enum GridRowType { DataRow = 0, GroupByRow }
    public enum FixedRowIndicator { Default = 0, None, Button }
    public enum LabelPosition { Default = 0, None, Top, Bottom, Left, Right, LabelOnly, TopOfCell = Top, BottomOfCell = Bottom, LeftOfCell = Left, RightOfCell = Right }
}

namespace Infragistics.Win.Layout
{
    [Flags] public enum GridBagLayoutAllowSpanSizing { None = 0, AllowAll = 1, Both = 1, Free = 1, Horizontal = 2, Width = 2, AllowSpanSizeIntoOtherSpans = 4, AllowSpanSizing = 8, Cell = 16 }
    [Flags] public enum GridBagLayoutAllowMoving { None = 0, AllowAll = 1, Free = 1, WithinBand = 2, WithinGroup = 4, AllowRowMoving = 8, AllowMoveWithinRowsAndBetweenRows = 16, NotAllowed = 0, AllowMoveCellsWithinSpan = 32, AllowMoveWithinGroup = 64, AllowSpanChange = 128 }
}
