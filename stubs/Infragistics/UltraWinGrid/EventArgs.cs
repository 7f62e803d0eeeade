// Stand-in for Infragistics.Win.UltraWinGrid (not served by any registry), written from the project's calls:
// the event-args types of the grid.
using System;
using System.ComponentModel;
using System.Data;

namespace Infragistics.Win.UltraWinGrid
{
    public class CellEventArgs : EventArgs { public CellEventArgs(UltraGridCell cell) { Cell = cell; } public UltraGridCell Cell { get; } }
    public class CancelableCellEventArgs : CancelEventArgs { public CancelableCellEventArgs(UltraGridCell cell) { Cell = cell; } public UltraGridCell Cell { get; } }
    public class RowEventArgs : EventArgs { public RowEventArgs(UltraGridRow row) { Row = row; } public UltraGridRow Row { get; } }
    public class CancelableRowEventArgs : CancelEventArgs { public CancelableRowEventArgs(UltraGridRow row) { Row = row; } public UltraGridRow Row { get; } }
    public class InitializeRowEventArgs : EventArgs
    {
        public InitializeRowEventArgs(UltraGridRow row, bool reInitialize) { Row = row; ReInitialize = reInitialize; }
        public UltraGridRow Row { get; }
        public bool ReInitialize { get; }
    }
    public class InitializeLayoutEventArgs : EventArgs { public InitializeLayoutEventArgs(UltraGridLayout layout) { Layout = layout; } public UltraGridLayout Layout { get; } }
    public class InitializeGroupByRowEventArgs : EventArgs { public InitializeGroupByRowEventArgs(UltraGridGroupByRow row) { Row = row; } public UltraGridGroupByRow Row { get; } }
    public class AfterSelectChangeEventArgs : EventArgs { public AfterSelectChangeEventArgs(Type type) { Type = type; } public Type Type { get; } }
    public class BeforeRowsDeletedEventArgs : CancelEventArgs
    {
        public BeforeRowsDeletedEventArgs(UltraGridRow[] rows, bool displayPromptMsg) { Rows = rows; DisplayPromptMsg = displayPromptMsg; }
        public UltraGridRow[] Rows { get; }
        public bool DisplayPromptMsg { get; set; }
    }
    public class DoubleClickRowEventArgs : EventArgs
    {
        public DoubleClickRowEventArgs(UltraGridRow row, RowArea rowArea) { Row = row; RowArea = rowArea; }
        public UltraGridRow Row { get; }
        public RowArea RowArea { get; }
    }
    public enum RowArea { Cell = 0, RowSelectorArea, PreRowArea, Other, DataArea }
    public class DoubleClickCellEventArgs : EventArgs { public DoubleClickCellEventArgs(UltraGridCell cell) { Cell = cell; } public UltraGridCell Cell { get; } }
    public class DataErrorInfo
    {
        public DataErrorInfo(Exception exception, object invalidValue, UltraGridRow row, UltraGridCell cell, string errorText)
        { Exception = exception; InvalidValue = invalidValue; Row = row; Cell = cell; ErrorText = errorText; }
        public Exception Exception { get; }
        public object InvalidValue { get; }
        public UltraGridRow Row { get; }
        public UltraGridCell Cell { get; }
        public string ErrorText { get; set; }
        /// <summary>Errors of the row's data source row (DataRow.HasErrors / GetColumnError).</summary>
        public bool HasErrors { get { DataRowView v = Row?.ListObject as DataRowView; return v != null && v.Row.HasErrors; } }
        public string GetColumnError(string column) { DataRowView v = Row?.ListObject as DataRowView; return v != null ? v.Row.GetColumnError(column) : ""; }
    }
    public class ErrorEventArgs : CancelEventArgs
    {
        public ErrorEventArgs(DataErrorInfo info, string errorText) { DataErrorInfo = info; ErrorText = errorText; }
        public DataErrorInfo DataErrorInfo { get; }
        public string ErrorText { get; set; }
    }
    public class CellDataErrorEventArgs : EventArgs
    {
        public CellDataErrorEventArgs(bool forceExit) { ForceExit = forceExit; RaiseErrorEvent = true; RestoreOriginalValue = true; }
        public bool ForceExit { get; }
        public bool RaiseErrorEvent { get; set; }
        public bool RestoreOriginalValue { get; set; }
        public bool StayInEditMode { get; set; }
    }
    public class BandEventArgs : EventArgs { public BandEventArgs(UltraGridBand band) { Band = band; } public UltraGridBand Band { get; } }
    public class BeforeExitEditModeEventArgs : CancelEventArgs
    {
        public BeforeExitEditModeEventArgs(bool forceExit, bool cancellingEditOperation) { ForceExit = forceExit; CancellingEditOperation = cancellingEditOperation; }
        public bool ForceExit { get; }
        public bool CancellingEditOperation { get; }
    }
    public class BeforeRowFilterChangedEventArgs : CancelEventArgs
    {
        public BeforeRowFilterChangedEventArgs(ColumnFilter newColumnFilter) { NewColumnFilter = newColumnFilter; }
        public ColumnFilter NewColumnFilter { get; }
    }
    public class AfterRowFilterChangedEventArgs : EventArgs
    {
        public AfterRowFilterChangedEventArgs(UltraGridColumn column, ColumnFilter newColumnFilter)
        {
            Column = column; NewColumnFilter = newColumnFilter;
            // Rows is always the grid's top-level row collection here, even for a column of a
            // child band, and is null without a column; the library passes the rows that the
            // filter applies to.
            Rows = column?.Band.Layout.Grid?.Rows;
        }
        public UltraGridColumn Column { get; }
        public RowsCollection Rows { get; }
        public ColumnFilter NewColumnFilter { get; }
    }
    public class ClearAllFilterButtonClickedEventArgs : CancelEventArgs
    {
        public ClearAllFilterButtonClickedEventArgs(RowsCollection rows) { Rows = rows; }
        public RowsCollection Rows { get; }
    }
    public class BeforeRowFilterDropDownPopulateEventArgs : EventArgs
    {
        public BeforeRowFilterDropDownPopulateEventArgs(UltraGridColumn column, ValueList valueList) { Column = column; ValueList = valueList; }
        public UltraGridColumn Column { get; }
        public ValueList ValueList { get; }
        public bool Handled { get; set; }
    }
    public class BeforeUltraGridPerformActionEventArgs : CancelEventArgs
    {
        public BeforeUltraGridPerformActionEventArgs(UltraGridAction action) { UltraGridAction = action; }
        public UltraGridAction UltraGridAction { get; }
    }
    public class BeforeDisplayDataErrorTooltipEventArgs : CancelEventArgs
    {
        public BeforeDisplayDataErrorTooltipEventArgs(UltraGridRow row, UltraGridColumn column) { Row = row; Column = column; }
        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }
    }
    public class AfterColPosChangedEventArgs : EventArgs
    {
        public AfterColPosChangedEventArgs(PosChanged posChanged, ColumnHeader[] columnHeaders) { PosChanged = posChanged; ColumnHeaders = columnHeaders; }
        public PosChanged PosChanged { get; }
        public ColumnHeader[] ColumnHeaders { get; }
    }
    public enum PosChanged { Moved = 0, Swapped, Sized, HiddenStateChanged }
    public class RowScrollRegionEventArgs : EventArgs { public RowScrollRegionEventArgs(RowScrollRegion region) { RowScrollRegion = region; } public RowScrollRegion RowScrollRegion { get; } }
    public class ColScrollRegionEventArgs : EventArgs { public ColScrollRegionEventArgs(ColScrollRegion region) { ColScrollRegion = region; } public ColScrollRegion ColScrollRegion { get; } }
    public class AfterRowLayoutItemResizedEventArgs : EventArgs
    {
        public AfterRowLayoutItemResizedEventArgs(object rowLayoutItem) { RowLayoutItem = rowLayoutItem; }
        public object RowLayoutItem { get; }
    }
}
