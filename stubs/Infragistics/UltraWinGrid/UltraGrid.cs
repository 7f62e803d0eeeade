// Stand-in for Infragistics.Win.UltraWinGrid (not served by any registry), written from the project's calls:
// UltraGrid and UltraDropDown. The grid wraps a DataGridView (not derived: the member names clash), binds the
// data source through the form's BindingContext, shows band 0 (a MultiBand grid the child rows of its active row
// below, see ChildBand.cs) and raises the grid's events at the matching moments.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public abstract partial class UltraGridBase : Control, ISupportInitialize
    {
        internal readonly DataGridView Dgv;
        private UltraGridLayout _layout;
        private object _dataSource;
        private string _dataMember = "";
        private CurrencyManager _cm;
        private IBindingList _boundList;
        private readonly Dictionary<object, UltraGridRow> _rowCache = new Dictionary<object, UltraGridRow>();
        private readonly HashSet<UltraGridRow> _dirtyRows = new HashSet<UltraGridRow>();
        private readonly Dictionary<UltraGridRow, Dictionary<UltraGridColumn, object>> _originalValues = new Dictionary<UltraGridRow, Dictionary<UltraGridColumn, object>>();
        private UltraGridRow _childActiveRow;
        private UltraGridRow _lastActiveRow;
        private UltraGridUIElement _uiElement;
        private int _updateLevel;
        private bool _initializing;
        internal bool _building;
        internal bool SortSelectedRows;

        protected UltraGridBase()
        {
            Dgv = new MonoDataGridView
            {
                Grid = this,
                Dock = DockStyle.Fill,
                AutoGenerateColumns = false,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = false,
                BackgroundColor = SystemColors.Window,
                SelectionMode = DataGridViewSelectionMode.RowHeaderSelect,
            };
            _layout = new UltraGridLayout(this);
            EventManager = new GridEventManager();
            Selected = new Selected(this);
            ActiveRowScrollRegion = new RowScrollRegion(this);
            ActiveColScrollRegion = new ColScrollRegion(this);
            Layouts = new LayoutsCollection();
            if (ShowsData) Controls.Add(Dgv);
            Size = new Size(200, 150);
            Dgv.RowsAdded += (s, e) => InvalidateRows();
            Dgv.RowsRemoved += (s, e) => InvalidateRows();
            Dgv.Sorted += (s, e) => InvalidateRows();
            Dgv.DataBindingComplete += (s, e) => InvalidateRows();
            Dgv.RowPrePaint += (s, e) => ShowDataErrors(e.RowIndex);
        }

        // The row the data source refused stays active with its values (Escape cancels it); the
        // Error event or a message tells the user why.
        private void RowCommitFailed(DataException ex)
        {
            int pos = _cm != null ? _cm.Position : -1;
            if (pos >= 0 && pos < Dgv.Rows.Count && Dgv.CurrentCell != null && Dgv.CurrentCell.RowIndex != pos) MoveTo(pos, Dgv.CurrentCell.ColumnIndex);
            RaiseDataError(ex, ActiveRow, null);
        }

        // SupportDataErrorInfo: a DataRow's errors (RowError, column errors) show on its row selector and cells.
        private void ShowDataErrors(int index)
        {
            SupportDataErrorInfo show = Band0 != null ? Band0.Resolve(o => o.SupportDataErrorInfo, SupportDataErrorInfo.None) : SupportDataErrorInfo.None;
            DataRow dr = show != SupportDataErrorInfo.None && index >= 0 && index < Dgv.Rows.Count ? (Dgv.Rows[index].DataBoundItem as DataRowView)?.Row : null;
            if (dr == null) return;
            DataGridViewRow r = Dgv.Rows[index];
            if (show != SupportDataErrorInfo.CellsOnly && r.ErrorText != dr.RowError) r.ErrorText = dr.RowError;
            if (show == SupportDataErrorInfo.RowsOnly) return;
            foreach (DataGridViewCell c in r.Cells)
            {
                string text = dr.Table.Columns.Contains(c.OwningColumn.DataPropertyName) ? dr.GetColumnError(c.OwningColumn.DataPropertyName) : "";
                if (c.ErrorText != text) c.ErrorText = text;
            }
        }

        internal virtual bool BeforeEditEnds() { return true; }
        internal virtual void HookSelection(DataGridView g) { }

        // BeforeRowDeactivate before another row becomes active (a click, a key): its handler sees the row's changes committed, as the
        // row change commits them; cancelled, the row stays active with them
        private bool RowMayDeactivate()
        {
            _cm?.EndCurrentEdit();
            CancelEventArgs e = new CancelEventArgs();
            Raise(BeforeRowDeactivate, e, null);
            return !e.Cancel;
        }

        // Cancels the active row's changes (a new row goes); the cell goes to the row above instead of staying on the add row.
        private void CancelActiveRow()
        {
            ((MonoDataGridView)Dgv).CancelRow();
            DataGridViewRow r = Dgv.CurrentRow;
            if (r != null && r.IsNewRow && r.Index > 0) MoveTo(r.Index - 1, Dgv.CurrentCell.ColumnIndex);
        }

        /// <summary>What Mono's DataGridView lacks: it calls AddNew a second time while it adds a bound
        /// row from its new-row line (that second AddNew ends the first row with its key still empty),
        /// so the row is added once here and RowAdded stands for UserAddedRow; and its image cells
        /// convert DBNull instead of showing no image.</summary>
        internal sealed class MonoDataGridView : DataGridView
        {
            private bool _byUser;
            internal bool _adding;
            internal event DataGridViewRowEventHandler RowAdded;

            private CurrencyManager Manager { get { return DataSource == null ? null : BindingContext?[DataSource, DataMember] as CurrencyManager; } }

            // A row that has left its list (a DataRow deleted) moves the cell on before the grid drops the row: Mono's EditOnEnter
            // opened the next cell there with the list's item one further (none: empty), and a reset wrote that into the row.
            protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
            {
                CurrencyManager cm = Manager;
                if (cm != null && cm.Count < Rows.Count - (AllowUserToAddRows ? 1 : 0)) e.Cancel = true;
                else base.OnCellBeginEdit(e);
            }

            protected override void OnUserAddedRow(DataGridViewRowEventArgs e)
            {
                CurrencyManager cm = Manager;
                if (cm == null) { base.OnUserAddedRow(e); return; }
                if (_adding || !_byUser) return;
                _adding = true;
                // (AddNew commits the row before: one its data source refuses keeps the add row too). The cell goes onto the new
                // row by Mono's answer to the position, also when an Up/Down key holds that back (see ProcessUpDownKey)
                try { AllowUserToAddRows = false; cm.AddNew(); if (CurrentCell != null && CurrentCell.RowIndex != cm.Position) ListPositionChanged?.Invoke(this, new object[] { cm, EventArgs.Empty }); }
                finally { AllowUserToAddRows = true; _adding = false; }
                RowAdded?.Invoke(this, e);
                _added = (cm.Current as DataRowView)?.Row;
                _addedValues = _added?.ItemArray;
            }

            // Mono adds the row as soon as the add row is entered: as the real grid's add row, a row left as it came
            // (its values after AddNew and AfterRowInsert, also when the code has ended its edit) is not kept
            // (see SetCurrentCellAddressCore, UpdateData, RaiseCellButton)
            private DataRow _added;
            private object[] _addedValues;
            internal bool NewRowAsAdded { get { return CurrentRow?.DataBoundItem is DataRowView v && v.Row == _added && (v.IsNew || _added.RowState == DataRowState.Added) && string.Join("\n", _addedValues) == string.Join("\n", _added.ItemArray); } }

            // Cancels the current row's changes; a new row as it came goes (Mono's grid moves to its add row meanwhile, which adds no row then)
            internal void CancelRow()
            {
                bool drop = NewRowAsAdded, adding = _adding;
                _adding = true;
                try { CancelEdit(); Manager?.CancelCurrentEdit(); if (drop && _added.RowState == DataRowState.Added) _added.Delete(); }
                finally { _adding = adding; }
            }

            // Mono's DataView announces a new row again when it is committed, and the grid adds a second, empty row for it: that row goes
            private static readonly System.Reflection.MethodInfo RemoveRowAt = typeof(DataGridViewRowCollection).GetMethod("RemoveAtInternal", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            private IBindingList _list;
            protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
            {
                base.OnDataBindingComplete(e);
                IBindingList list = Manager?.List as IBindingList;
                if (list == _list) return;
                if (_list != null) _list.ListChanged -= DropSurplusRows;
                _list = list;
                if (_list != null) _list.ListChanged += DropSurplusRows;
            }
            private void DropSurplusRows(object sender, ListChangedEventArgs e)
            {
                if (e.ListChangedType != ListChangedType.ItemAdded || RemoveRowAt == null) return;
                for (int i = Rows.Count - 1; i >= _list.Count; i--) if (!Rows[i].IsNewRow) RemoveRowAt.Invoke(Rows, new object[] { i });
            }

            // Mono's grid moves no column by its header: a header dragged onto another takes its place (and sorts nothing)
            private int _dragColumn = -1;
            private bool _dragged;
            internal bool _clicking;
            public MonoDataGridView()
            {
                MouseDown += (s, e) =>
                {
                    HitTestInfo h = HitTest(e.X, e.Y);
                    Rectangle r = h.Type == DataGridViewHitTestType.ColumnHeader ? GetCellDisplayRectangle(h.ColumnIndex, -1, false) : Rectangle.Empty;
                    _dragColumn = e.Button == MouseButtons.Left && AllowUserToOrderColumns && e.X > r.Left + 5 && e.X < r.Right - 5 ? h.ColumnIndex : -1;
                };
            }
            protected override void OnMouseMove(MouseEventArgs e)
            {
                base.OnMouseMove(e);
                if (_dragColumn >= 0 && e.Button == MouseButtons.Left && HitTest(e.X, e.Y).ColumnIndex != _dragColumn) _dragged = true;
            }
            protected override void OnMouseUp(MouseEventArgs e)
            {
                HitTestInfo h = HitTest(e.X, e.Y);
                if (_dragged && h.Type == DataGridViewHitTestType.ColumnHeader && h.ColumnIndex >= 0 && h.ColumnIndex != _dragColumn)
                {
                    List<DataGridViewColumn> order = new List<DataGridViewColumn>();
                    foreach (DataGridViewColumn c in Columns) order.Add(c);
                    order.Sort((a, b) => a.DisplayIndex.CompareTo(b.DisplayIndex));
                    int to = order.IndexOf(Columns[h.ColumnIndex]);
                    order.Remove(Columns[_dragColumn]);
                    order.Insert(to, Columns[_dragColumn]);
                    ShowInOrder(order);
                    // the layout keeps the new order (saved with it)
                    foreach (DataGridViewColumn c in Columns) (c.Tag as UltraGridColumn)?.Header.SetVisiblePosition(c.DisplayIndex, true);
                }
                _dragColumn = -1;
                _clicking = true;
                try { base.OnMouseUp(e); } finally { _clicking = false; }
                _dragged = false;
                // The click leaves the keyboard with the grid (see OnMouseDown): a container that makes the grid control itself
                // its active control on the click (030's and 041's MouseUp) ends the cell's edit, whose focused editing control
                // goes and leaves no window with the focus, or focuses that control, which hands no key on.
                if (e.Button == MouseButtons.Left && !ContainsFocus && CanFocus && (Parent.Focused || !Application.OpenForms.Cast<Form>().Any(f => f.ContainsFocus))) Focus();
            }
            protected override void OnColumnHeaderMouseClick(DataGridViewCellMouseEventArgs e) { if (!_dragged) base.OnColumnHeaderMouseClick(e); }

            // Mono renumbers all columns whenever one gets a display index: each column in turn goes to the end
            internal void ShowInOrder(List<DataGridViewColumn> order)
            {
                for (int i = 0; i < order.Count; i++) order[i].DisplayIndex = Columns.Count + i;
                Invalidate();
            }

            // Mono rebinds when the handle is made and may open the first cell's edit on its add row
            // before the bound rows are read in; the edit then stands on the first row with an empty
            // text, which leaving the cell would write into it. It gets the row's own value.
            protected override void OnHandleCreated(EventArgs e)
            {
                base.OnHandleCreated(e);
                if (IsCurrentCellInEditMode && !CurrentCell.OwningRow.IsNewRow && EditingControl != null && EditingControl.Text != CurrentCell.FormattedValue as string)
                    EditingControl.Text = CurrentCell.FormattedValue as string;
            }

            // Mono keeps its first shown row when the grid grows to show all rows (its scroll bar goes), so the rows above stay out of
            // view (past the rows where a move to the last row scrolled with no whole row shown): its OnResize scrolls to the bar's value, 0 then.
            // A value past the rows (that move's) keeps it past the rows too where the grid grows less (no row shown): the value then lies in the
            // first row from which the last rows fit whole
            protected override void OnResize(EventArgs e)
            {
                int rows = Rows.GetRowsHeight(DataGridViewElementStates.Visible), over = rows + (ColumnHeadersVisible ? ColumnHeadersHeight : 0) - ClientSize.Height + (HorizontalScrollBar.Visible ? HorizontalScrollBar.Height : 0);
                if (over <= 0) VerticalScrollBar.Value = 0;
                else if (VerticalScrollBar.Value >= rows) VerticalScrollBar.Value = Math.Min(VerticalScrollBar.Value, over + RowTemplate.Height - 1);
                base.OnResize(e);
            }

            protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
            {
                if (e.Value is DBNull && Columns[e.ColumnIndex] is DataGridViewImageColumn) { e.Value = null; e.FormattingApplied = true; }
                base.OnCellFormatting(e);
            }

            // Only a click or a key of the user adds a row; the list's own changes (rows read in) move
            // the current cell too.
            // A left click gives the grid the keyboard, as on Windows: Mono moves the focus only within forms that hold it
            // (none does after a focused window has gone, such as a closed progress or message box).
            // A row that its data source refuses (a unique or not-null constraint) goes to the grid's data error route.
            protected override void OnMouseDown(MouseEventArgs e) { if (e.Button == MouseButtons.Left && !ContainsFocus && CanFocus) Focus(); HitTestInfo h = HitTest(e.X, e.Y); if (!EditMayEnd(h.ColumnIndex, h.RowIndex)) return; _byUser = true; try { base.OnMouseDown(e); } catch (DataException ex) when (Grid != null) { Grid.RowCommitFailed(ex); } finally { _byUser = false; } }
            protected override bool ProcessDataGridViewKey(KeyEventArgs e)
            {
                bool editing = IsCurrentCellInEditMode;
                _byUser = true;
                try
                {
                    // Escape out of the cells cancels the row's changes (a row its data source refused, a new row)
                    if (e.KeyCode == Keys.Escape && !editing && Grid?.ActiveRow != null && Grid.IsRowDirty(Grid.ActiveRow)) { Grid.CancelRowUpdate(Grid.ActiveRow); return true; }
                    if (editing && (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab) && Grid?.BeforeEditEnds() == false) return true;
                    return ProcessUpDownKey(e);
                }
                catch (DataException ex) when (Grid != null) { Grid.RowCommitFailed(ex); return true; }
                // the grid keeps the focus when a key ends the cell edit (Mono hands it to the next control)
                finally { _byUser = false; if (editing && !IsCurrentCellInEditMode && !ContainsFocus && CanFocus) Focus(); }
            }

            // Mono answers the data source's position that its own Up/Down move sets as another move: that selects the new row alone
            // (Shift kept no rows) and, where no whole row is shown, scrolls down from row -1 (an ArgumentOutOfRangeException that closed
            // the program's windows). The key's move goes alone (unscrolled there), and Shift+Up/Down from a selected row selects the
            // rows from the one the keys started on.
            private static readonly System.Reflection.MethodInfo ListPositionChanged = typeof(DataGridView).GetMethod("OnListPositionChanged", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            private int _shiftFrom, _shiftAt = -1;
            private bool ProcessUpDownKey(KeyEventArgs e)
            {
                CurrencyManager cm = (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) && ListPositionChanged != null ? Manager : null;
                if (cm == null) return base.ProcessDataGridViewKey(e);
                bool rows = e.Shift && MultiSelect && CurrentRow?.Selected == true;
                int from = CurrentRow?.Index ?? -1;
                EventHandler answer = (EventHandler)Delegate.CreateDelegate(typeof(EventHandler), this, ListPositionChanged);
                cm.PositionChanged -= answer;
                try { return base.ProcessDataGridViewKey(e); }
                catch (ArgumentOutOfRangeException) when (DisplayedRowCount(false) == 0) { return true; }
                finally
                {
                    cm.PositionChanged += answer;
                    if (rows && CurrentRow != null && CurrentRow.Index != from)
                    {
                        if (_shiftAt != from) _shiftFrom = from;
                        _shiftAt = CurrentRow.Index;
                        ClearSelection();
                        for (int i = Math.Min(_shiftFrom, _shiftAt); i <= Math.Max(_shiftFrom, _shiftAt); i++) Rows[i].Selected = true;
                    }
                }
            }
            internal UltraGridBase Grid;

            // BeforeExitEditMode comes before the grid reads the cell's edited text (see BeforeEditEnds)
            private bool EditMayEnd(int columnIndex, int rowIndex)
            {
                return _moving > 0 || !IsCurrentCellInEditMode || (rowIndex == CurrentCell.RowIndex && columnIndex == CurrentCell.ColumnIndex) || Grid?.BeforeEditEnds() != false;
            }

            // The row added when the user entered the add row goes when the cell leaves it as it came (for a row
            // above, or none when the list is bound anew); below it there is only the add row again, so it stays.
            protected override bool SetCurrentCellAddressCore(int columnIndex, int rowIndex, bool setAnchorCellAddress, bool validateCurrentCell, bool throughMouseClick)
            {
                // Mono answers the position that a move sets with that move again, scrolled, which where no whole row is shown scrolls down
                // from row -1 (an ArgumentOutOfRangeException amid the move, see ProcessUpDownKey): that answer moves nothing there (see MoveTo)
                if (_moving > 0 && DisplayedRowCount(false) == 0) return false;
                int from = CurrentCell?.RowIndex ?? -1;
                if (!EditMayEnd(columnIndex, rowIndex)) return false;
                bool typed = IsCurrentCellDirty || (IsCurrentCellInEditMode && EditingControl != null && EditingControl.Text != Convert.ToString(CurrentCell.FormattedValue));
                if (!_adding && _moving == 0 && from >= 0 && rowIndex != from && !typed && NewRowAsAdded)
                {
                    if (rowIndex > from) return false;
                    CancelRow();
                    from = -1;
                }
                // Mono's grid raises no RowValidating/RowValidated: a row left for another gets them here, once its cell edit
                // has ended (a grid that updates on UpdateData only commits nothing then). A row whose data is gone (deleted
                // from its list) is not left: its open cell is dropped, Mono's grid wrote it into no row ("Data Error" box)
                bool gone = DataSource != null && from >= 0 && Rows[from].DataBoundItem == null;
                if (gone && IsCurrentCellInEditMode) CancelEdit();
                bool leave = _moving == 0 && from >= 0 && rowIndex >= 0 && rowIndex != from && Grid?.UpdateMode != UpdateMode.OnUpdate && !gone;
                DataGridViewCellCancelEventArgs rv = new DataGridViewCellCancelEventArgs(CurrentCell?.ColumnIndex ?? -1, from);
                if (leave && IsCurrentCellInEditMode && !EndEdit()) return false;
                if (leave) OnRowValidating(rv);
                if (rv.Cancel) return false;
                // a row kept keeps the keyboard too (Mono gives it to no window when the handler's box closes)
                if (leave && Grid?.RowMayDeactivate() == false) { if (!ContainsFocus && CanFocus) Focus(); return false; }
                bool moved;
                _moving++;
                try { moved = base.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick); }
                finally { _moving--; }
                if (moved && leave) OnRowValidated(new DataGridViewCellEventArgs(rv.ColumnIndex, from));
                return moved;
            }
            private int _moving;
        }

        /// <summary>UltraGrid shows its rows; a drop-down only lends its list to cells.</summary>
        internal virtual bool ShowsData { get { return true; } }

        // ------------------------------------------------------------------ public surface
        public UltraGridLayout DisplayLayout { get { return _layout; } }
        public LayoutsCollection Layouts { get; }
        public GridEventManager EventManager { get; }
        public Selected Selected { get; }
        public RowScrollRegion ActiveRowScrollRegion { get; }
        public ColScrollRegion ActiveColScrollRegion { get; }
        public UpdateMode UpdateMode { get; set; }
        public RowUpdateCancelAction RowUpdateCancelAction { get; set; }
        public IUIElementDrawFilter DrawFilter { get; set; }
        public bool IsInEditMode { get { return Dgv.IsCurrentCellInEditMode; } }
        internal Control EditingControl { get { return Dgv.EditingControl; } }

        public object DataSource
        {
            get { return _dataSource; }
            // A data member that the new source lacks (a table name when a table itself comes) is dropped.
            set { SetDataBinding(value, value == null || ListBindingHelper.GetListItemProperties(value).Find(_dataMember.Split('.')[0], true) != null ? _dataMember : ""); }
        }
        public string DataMember
        {
            get { return _dataMember; }
            set { SetDataBinding(_dataSource, value); }
        }

        public void SetDataBinding(object dataSource, string dataMember) { SetDataBinding(dataSource, dataMember, false); }
        public void SetDataBinding(object dataSource, string dataMember, bool hideNewColumns) { SetDataBinding(dataSource, dataMember, hideNewColumns, false); }
        /// <summary>
        /// hideNewColumns and hideNewBands are ignored here, so every column and band of the source
        /// is shown. In Infragistics they hide the columns and bands that the layout did not hold
        /// before the binding.
        /// </summary>
        public void SetDataBinding(object dataSource, string dataMember, bool hideNewColumns, bool hideNewBands)
        {
            _dataSource = dataSource;
            _dataMember = dataMember ?? "";
            Bind();
        }

        public void ResetDisplayLayout() { _layout = new UltraGridLayout(this); Bind(); }
        public void ResetLayouts() { Layouts.Clear(); }

        public RowsCollection Rows { get { return new RowsCollection(this, Band0, TopRows); } }

        public UltraGridRow ActiveRow
        {
            get
            {
                if (_childActiveRow != null) return _childActiveRow;
                DataGridViewRow r = Dgv.CurrentRow;
                // a bound row whose record is gone (the list deleted it, the grid is removing the row) is no longer active
                return r != null && !r.IsNewRow && !(r.DataBoundItem == null && Dgv.DataSource != null) ? Wrap(r) : null;
            }
            set { if (value == null) { _childActiveRow = null; Dgv.CurrentCell = null; } else ActivateRow(value); }
        }

        public UltraGridCell ActiveCell
        {
            get
            {
                DataGridViewCell c = Dgv.CurrentCell;
                if (c == null || _childActiveRow != null) return null;
                UltraGridRow row = ActiveRow;
                UltraGridColumn col = ColumnOfDgvIndex(c.ColumnIndex);
                return row != null && col != null ? row.Cells[col] : null;
            }
            set { if (value == null) Dgv.CurrentCell = null; else ActivateCell(value); }
        }

        public UltraGridState CurrentState
        {
            get
            {
                // Only these seven flags are ever set here. States such as the first or last row
                // of the grid or band stay off, which Infragistics also reports.
                UltraGridState s = 0;
                if (Dgv.CurrentRow != null) s |= UltraGridState.Row;
                if (Dgv.CurrentCell != null) s |= UltraGridState.Cell;
                if (Dgv.IsCurrentCellInEditMode) s |= UltraGridState.InEdit;
                if (Dgv.IsCurrentCellDirty) s |= UltraGridState.CellDirty;
                if (Dgv.IsCurrentRowDirty) s |= UltraGridState.RowDirty;
                if (Dgv.CurrentRow != null && Dgv.CurrentRow.IsNewRow) s |= UltraGridState.AddRow;
                if (Dgv.CurrentCell != null && LastVisibleDgvColumn() == Dgv.CurrentCell.ColumnIndex) s |= UltraGridState.EnteringLastColumn;
                return s;
            }
        }

        public override string Text { get { return base.Text; } set { base.Text = value; } }
        public override Font Font { get { return base.Font; } set { base.Font = value; Dgv.Font = value; } }
        public override Color BackColor { get { return base.BackColor; } set { base.BackColor = value; Dgv.BackgroundColor = value; } }
        public override bool AllowDrop { get { return base.AllowDrop; } set { base.AllowDrop = value; Dgv.AllowDrop = value; } }

        /// <summary>
        /// Here BeginUpdate only suspends the control's layout, so the inner DataGridView keeps
        /// painting and EndUpdate just invalidates it. In Infragistics, BeginUpdate stops the
        /// grid's painting until the matching EndUpdate.
        /// </summary>
        public void BeginUpdate() { if (_updateLevel++ == 0) SuspendLayout(); }
        public void EndUpdate() { EndUpdate(true); }
        public void EndUpdate(bool invalidate) { if (_updateLevel > 0 && --_updateLevel == 0) { ResumeLayout(); if (invalidate) Dgv.Invalidate(); } }
        /// <summary>The rows stop following the data source while another thread fills it: the DataGridView (and the child
        /// band's view) lets go of its list (it must take no list change off its own thread) until ResumeRowSynchronization reads it in again.</summary>
        public void SuspendRowSynchronization()
        {
            if (_rowSyncSuspended++ > 0 || Dgv.DataSource == null) return;
            UnhookList();
            _building = true;
            try { Dgv.DataSource = null; if (_childDgv != null) { _childDgv.DataSource = null; _childParent = null; } } finally { _building = false; }
        }
        public void ResumeRowSynchronization()
        {
            if (_rowSyncSuspended > 0 && --_rowSyncSuspended == 0 && Dgv.DataSource == null && ShowsData && _dataSource != null) Bind();
        }
        private int _rowSyncSuspended;

        /// <summary>Commits the cell being edited and the row's pending changes to the data source;
        /// a changed row raises BeforeRowUpdate and AfterRowUpdate.</summary>
        public void UpdateData()
        {
            EndChildEdit();
            if (Dgv.IsCurrentCellInEditMode && BeforeEditEnds()) Dgv.EndEdit();
            // a row added by entering the add row and left as it came is not committed (a save, a lost focus): it goes
            if (!_committing && ((MonoDataGridView)Dgv).NewRowAsAdded) { CancelActiveRow(); return; }
            UltraGridRow row = _committing ? null : ActiveRow;
            bool changed = row != null && IsRowDirty(row);
            _committing = true;
            try
            {
                if (changed)
                {
                    CancelableRowEventArgs be = new CancelableRowEventArgs(row);
                    Raise(BeforeRowUpdate, be, null);
                    if (be.Cancel) return;
                }
                _cm?.EndCurrentEdit();
            }
            catch (Exception ex) { RaiseDataError(ex, ActiveRow, ActiveCell); return; }
            finally { _committing = false; }
            if (!changed) return;
            _dirtyRows.Remove(row);
            RowCommitted(row);
            Raise(AfterRowUpdate, new RowEventArgs(row), null);
        }
        private bool _committing;

        // the grid's own record of rows changed through the DataGridView
        internal virtual void RowCommitted(UltraGridRow row) { }

        public void Refresh(RefreshRow action) { RefreshRows(action); }
        public override void Refresh() { base.Refresh(); Dgv.Refresh(); }

        public bool PerformAction(UltraGridAction action) { return PerformAction(action, false, false); }
        public bool PerformAction(UltraGridAction action, bool shift, bool control)
        {
            BeforeUltraGridPerformActionEventArgs be = new BeforeUltraGridPerformActionEventArgs(action);
            Raise(BeforePerformAction, be, null);
            if (be.Cancel) return false;
            try
            {
                switch (action)
                {
                    case UltraGridAction.ExitEditMode:
                        if (!Dgv.IsCurrentCellInEditMode) return true;
                        return BeforeEditEnds() && Dgv.EndEdit();
                    case UltraGridAction.EnterEditMode:
                        return Dgv.CurrentCell != null && Dgv.BeginEdit(true);
                    case UltraGridAction.CommitRow:
                        UpdateData();
                        return true;
                    // DeactivateCell here only ends the cell's edit and leaves the cell current.
                    // In Infragistics the grid has no active cell afterwards.
                    case UltraGridAction.DeactivateCell:
                        Dgv.EndEdit();
                        return true;
                    // ActivateCell activates nothing here: it only tells whether a cell is
                    // current. Infragistics activates the cell.
                    case UltraGridAction.ActivateCell:
                        return Dgv.CurrentCell != null;
                    case UltraGridAction.DeleteRows:
                        return DeleteRows(SelectedRowsList().ToArray(), true);
                    case UltraGridAction.FirstRowInBand:
                    case UltraGridAction.FirstRowInGrid:
                        return MoveTo(FirstVisibleDgvRow(), CurrentColumnOrFirst());
                    case UltraGridAction.FirstCellInBand:
                        return MoveTo(FirstVisibleDgvRow(), FirstVisibleDgvColumn());
                    case UltraGridAction.LastCellInRow:
                        return Dgv.CurrentRow != null && MoveTo(Dgv.CurrentRow.Index, LastVisibleDgvColumn());
                    case UltraGridAction.NextRow:
                    case UltraGridAction.NextRowByTab:
                        return Dgv.CurrentRow != null && MoveTo(NextVisibleDgvRow(Dgv.CurrentRow.Index, 1), action == UltraGridAction.NextRowByTab ? FirstVisibleDgvColumn() : CurrentColumnOrFirst());
                    case UltraGridAction.PrevRow:
                        return Dgv.CurrentRow != null && MoveTo(NextVisibleDgvRow(Dgv.CurrentRow.Index, -1), CurrentColumnOrFirst());
                    case UltraGridAction.PrevCell:
                    case UltraGridAction.PrevCellByTab:
                        return Dgv.CurrentCell != null && MoveTo(Dgv.CurrentCell.RowIndex, NextVisibleDgvColumn(Dgv.CurrentCell.ColumnIndex, -1));
                    case UltraGridAction.NextCell:
                    case UltraGridAction.NextCellByTab:
                        return Dgv.CurrentCell != null && MoveTo(Dgv.CurrentCell.RowIndex, NextVisibleDgvColumn(Dgv.CurrentCell.ColumnIndex, 1));
                    case UltraGridAction.UndoCell:
                        Dgv.CancelEdit();
                        return true;
                    case UltraGridAction.UndoRow:
                        Dgv.CancelEdit();
                        _cm?.CancelCurrentEdit();
                        return true;
                    case UltraGridAction.Copy:
                        if (Dgv.GetCellCount(DataGridViewElementStates.Selected) > 0) Clipboard.SetDataObject(Dgv.GetClipboardContent());
                        return true;
                    // Any other action does nothing here and gives false, after
                    // BeforePerformAction has been raised. Infragistics carries out its whole set
                    // of actions, such as moving to the cell above or below or toggling a check
                    // box.
                    default:
                        return false;
                }
            }
            catch (Exception ex)
            {
                RaiseDataError(ex, ActiveRow, ActiveCell);
                return false;
            }
        }

        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; ApplyLayout(); }

        // ------------------------------------------------------------------ events
        public event EventHandler<InitializeLayoutEventArgs> InitializeLayout;
        public event EventHandler<InitializeRowEventArgs> InitializeRow;
        public event EventHandler AfterRowActivate;
        public event EventHandler<CancelEventArgs> BeforeRowDeactivate;
        public event EventHandler<CancelableRowEventArgs> BeforeRowActivate;
        public event EventHandler AfterCellActivate;
        public event EventHandler<CancelableCellEventArgs> BeforeCellActivate;
        public event EventHandler<CellEventArgs> AfterCellUpdate;
        public event EventHandler<CancelableCellEventArgs> BeforeCellUpdate;
        public event EventHandler<CellEventArgs> CellChange;
        public event EventHandler<CellEventArgs> AfterCellCancelUpdate;
        public event EventHandler<AfterSelectChangeEventArgs> AfterSelectChange;
        public event EventHandler<BeforeRowsDeletedEventArgs> BeforeRowsDeleted;
        public event EventHandler AfterRowsDeleted;
        public event EventHandler<CancelableRowEventArgs> BeforeRowUpdate;
        public event EventHandler<RowEventArgs> AfterRowUpdate;
        public event EventHandler<RowEventArgs> AfterRowCancelUpdate;
        public event EventHandler<RowEventArgs> AfterRowInsert;
        public event EventHandler<RowEventArgs> AfterRowResize;
        public event EventHandler<DoubleClickRowEventArgs> DoubleClickRow;
        public event EventHandler<DoubleClickCellEventArgs> DoubleClickCell;
        public event EventHandler<CellEventArgs> ClickCell;
        public event EventHandler<CellEventArgs> ClickCellButton;
        public event EventHandler<ErrorEventArgs> Error;
        public event EventHandler<CellDataErrorEventArgs> CellDataError;
        public event EventHandler<CancelEventArgs> BeforeEnterEditMode;
        public event EventHandler AfterEnterEditMode;
        public event EventHandler<BeforeExitEditModeEventArgs> BeforeExitEditMode;
        public event EventHandler AfterExitEditMode;
        public event EventHandler<CancelableCellEventArgs> BeforeCellListDropDown;
        public event EventHandler<CellEventArgs> AfterCellListCloseUp;
        public event EventHandler<BandEventArgs> BeforeSortChange;
        public event EventHandler<BandEventArgs> AfterSortChange;
        public event EventHandler<AfterColPosChangedEventArgs> AfterColPosChanged;
        public event EventHandler<BeforeRowFilterChangedEventArgs> BeforeRowFilterChanged;
        public event EventHandler<AfterRowFilterChangedEventArgs> AfterRowFilterChanged;
        public event EventHandler<ClearAllFilterButtonClickedEventArgs> BeforeClearAllFilterButtonClicked;
        public event EventHandler<ClearAllFilterButtonClickedEventArgs> AfterClearAllFilterButtonClicked;
        public event EventHandler<BeforeRowFilterDropDownPopulateEventArgs> BeforeRowFilterDropDownPopulate;
        public event EventHandler<BeforeUltraGridPerformActionEventArgs> BeforePerformAction;
        public event EventHandler<BeforeDisplayDataErrorTooltipEventArgs> BeforeDisplayDataErrorTooltip;
        public event EventHandler<InitializeGroupByRowEventArgs> InitializeGroupByRow;
        public event EventHandler<CancelEventArgs> SelectionDrag;
        public event EventHandler<UIElementEventArgs> MouseEnterElement;
        public event EventHandler<UIElementEventArgs> MouseLeaveElement;
        public event EventHandler<RowScrollRegionEventArgs> AfterRowRegionSize;
        public event EventHandler<ColScrollRegionEventArgs> AfterColRegionSize;
        public event EventHandler<AfterRowLayoutItemResizedEventArgs> AfterRowLayoutItemResized;

        private void Raise<T>(EventHandler<T> handler, T e, GridEventIds? id) where T : EventArgs
        {
            if (handler != null && EventManager.CanFire(id)) handler(this, e);
        }
        private void Raise(EventHandler handler, GridEventIds? id)
        {
            if (handler != null && EventManager.CanFire(id)) handler(this, EventArgs.Empty);
        }

        // ------------------------------------------------------------------ binding and bands
        internal UltraGridBand Band0 { get { return _layout.Bands.Count > 0 ? _layout.Bands[0] : null; } }

        private void Bind()
        {
            _building = true;
            // Binding opens no cell edit: Mono's grid writes an open edit into the rows of the next binding.
            var editMode = Dgv.EditMode;
            try
            {
                UnhookList();
                InvalidateRows();
                _rowCache.Clear(); _dirtyRows.Clear(); _originalValues.Clear();
                _childActiveRow = null;
                Dgv.CancelEdit();
                Dgv.EditMode = DataGridViewEditMode.EditProgrammatically;
                // Mono's grid keeps the add row of an unbound list as an empty row of the next (ApplyLayout sets it again).
                Dgv.AllowUserToAddRows = false;
                Dgv.DataSource = null;
                Dgv.Columns.Clear();
                BuildBands();
                Raise(InitializeLayout, new InitializeLayoutEventArgs(_layout), GridEventIds.InitializeLayout);
                if (ShowsData && _dataSource != null)
                {
                    if (BindingContext == null && Dgv.BindingContext == null) Dgv.BindingContext = new BindingContext();
                    foreach (UltraGridColumn c in Band0.Columns) SyncColumn(c, true);
                    Dgv.DataSource = _dataSource;
                    Dgv.DataMember = _dataMember;
                    HookList();
                }
            }
            finally { _building = false; Dgv.EditMode = editMode; }
            ApplyLayout();
            AfterListReset();
            OnBound();
        }

        // the row activation that binding brings is raised once, for the bound list's row
        internal virtual void OnBound() { }

        private void BuildBands()
        {
            List<UltraGridBand> old = new List<UltraGridBand>(_layout.Bands.List);
            _layout.Bands.List.Clear();
            if (_dataSource == null)
            {
                _layout.Bands.List.AddRange(old.FindAll(b => !b.IsBound));
                if (_layout.Bands.Count == 0) _layout.Bands.List.Add(new UltraGridBand(_layout, ""));
                return;
            }
            object list = ListBindingHelper.GetList(_dataSource, _dataMember);
            string key = BandKeyOf(list);
            AddBand(old, null, key, list as ITypedList, new PropertyDescriptor[0], list);
        }

        private static string BandKeyOf(object list)
        {
            if (list is DataView dv && dv.Table != null) return dv.Table.TableName;
            if (list is DataTable dt) return dt.TableName;
            if (list is BindingSource bs) return BandKeyOf(ListBindingHelper.GetList(bs.DataSource, bs.DataMember));
            return list?.GetType().Name ?? "";
        }

        private void AddBand(List<UltraGridBand> old, UltraGridBand parent, string key, ITypedList typed, PropertyDescriptor[] accessors, object list)
        {
            UltraGridBand band = old.Find(b => string.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase) && !_layout.Bands.List.Contains(b));
            // band 0 as set up before the grid was bound becomes the bound band 0
            if (band == null && parent == null) band = old.Find(b => !b.IsBound && b.Key == "");
            if (band == null) band = new UltraGridBand(_layout, key);
            band.Key = key;
            band.IsBound = true;
            band.ParentBand = parent;
            band.RelationDescriptor = accessors.Length > 0 ? accessors[accessors.Length - 1] : null;
            _layout.Bands.List.Add(band);

            PropertyDescriptorCollection props = typed != null ? typed.GetItemProperties(accessors.Length > 0 ? accessors : null)
                                                              : ListBindingHelper.GetListItemProperties(list);
            DataTable table = TableOf(list, accessors);
            List<UltraGridColumn> oldCols = new List<UltraGridColumn>(band.Columns.List);
            band.Columns.List.Clear();
            List<PropertyDescriptor> relations = new List<PropertyDescriptor>();
            foreach (PropertyDescriptor pd in props)
            {
                if (typeof(IList).IsAssignableFrom(pd.PropertyType) && !pd.PropertyType.IsArray) { relations.Add(pd); continue; }
                UltraGridColumn c = oldCols.Find(x => string.Equals(x.Key, pd.Name, StringComparison.OrdinalIgnoreCase));
                if (c == null) c = new UltraGridColumn(band, pd.Name, pd.PropertyType, true);
                Type t = pd.PropertyType;
                c.DataType = System.Nullable.GetUnderlyingType(t) ?? t;
                c.IsBound = true;
                c.Descriptor = pd;
                DataColumn dc = table != null && table.Columns.Contains(pd.Name) ? table.Columns[pd.Name] : null;
                c.DataCaption = dc != null ? dc.Caption : pd.DisplayName;
                if (dc != null && dc.MaxLength > 0 && c.MaxLength == 0) c.MaxLength = dc.MaxLength;
                band.Columns.List.Add(c);
            }
            foreach (UltraGridColumn c in oldCols) if (!c.IsBound && !band.Columns.List.Contains(c)) band.Columns.List.Add(c);
            if (typed == null) return;
            foreach (PropertyDescriptor rel in relations)
            {
                PropertyDescriptor[] acc = new PropertyDescriptor[accessors.Length + 1];
                accessors.CopyTo(acc, 0);
                acc[accessors.Length] = rel;
                // Relations more than eight levels deep get no band here, a fixed limit.
                // Infragistics takes that depth from the layout's MaxBandDepth.
                if (acc.Length > 8) continue;
                AddBand(old, band, rel.Name, typed, acc, list);
            }
        }

        private static DataTable TableOf(object list, PropertyDescriptor[] accessors)
        {
            DataTable t = list is DataView dv ? dv.Table : list as DataTable;
            if (list is BindingSource bs) t = TableOf(ListBindingHelper.GetList(bs.DataSource, bs.DataMember), new PropertyDescriptor[0]);
            foreach (PropertyDescriptor pd in accessors)
            {
                if (t == null) return null;
                DataRelation r = t.ChildRelations.Contains(pd.Name) ? t.ChildRelations[pd.Name] : null;
                t = r?.ChildTable;
            }
            return t;
        }

        private void HookList()
        {
            try { _cm = (Dgv.BindingContext ?? BindingContext)?[_dataSource, _dataMember] as CurrencyManager; } catch (Exception) { _cm = null; }
            // Mono's manager begins an edit of the row it makes current when its list resets from empty (a fill while the rows were
            // let go): no position change ends it, and the cells typed into that row stayed pending in it. That empty edit is ended.
            if (_cm != null && _cm.Position >= 0 && _cm.Current is DataRowView v && v.IsEdit && !v.Row.HasVersion(DataRowVersion.Proposed)) _cm.EndCurrentEdit();
            _boundList = _cm?.List as IBindingList;
            if (_boundList != null) _boundList.ListChanged += OnListChanged;
            _boundTable = TableOf(_boundList, new PropertyDescriptor[0]);
            if (_boundTable != null) { _boundTable.TableClearing += OnTableClearing; _boundTable.RowChanging += OnRowCommitting; }
        }
        private void UnhookList()
        {
            if (_boundList != null) _boundList.ListChanged -= OnListChanged;
            if (_boundTable != null) { _boundTable.TableClearing -= OnTableClearing; _boundTable.RowChanging -= OnRowCommitting; }
            _boundList = null; _boundTable = null; _cm = null;
        }
        private DataTable _boundTable;

        // the rows go away: the cell being edited leaves edit mode without writing into them, and the
        // DataGridView's add row stays off until the list has its rows again (Mono's grid adds no bound
        // row while only its add row is left)
        private void OnTableClearing(object sender, DataTableClearEventArgs e)
        {
            if (Dgv.IsCurrentCellInEditMode) { Dgv.CancelEdit(); Dgv.EndEdit(); }
            _addRowOff = Dgv.AllowUserToAddRows;
            Dgv.AllowUserToAddRows = false;
        }
        private bool _addRowOff;

        // Mono's DataView resets its list when the table accepts its changes (rows saved), and its
        // DataGridView makes new rows without their selection: the selected rows are selected again.
        private void OnRowCommitting(object sender, DataRowChangeEventArgs e)
        {
            if (e.Action == DataRowAction.Commit && _selectedBeforeReset == null) _selectedBeforeReset = SelectedRowsList().ConvertAll(r => RowKey(r.ListObject));
        }
        private List<object> _selectedBeforeReset;

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            InvalidateRows();
            List<object> selected = _selectedBeforeReset;
            _selectedBeforeReset = null;
            if (selected != null && selected.Count > 0 && e.ListChangedType == ListChangedType.Reset)
                foreach (UltraGridRow r in TopRows()) if (selected.Contains(RowKey(r.ListObject))) SetRowSelected(r, true);
            if (_building) return;
            switch (e.ListChangedType)
            {
                case ListChangedType.Reset:
                case ListChangedType.ItemAdded:
                case ListChangedType.ItemDeleted:
                case ListChangedType.ItemMoved:
                    if (IsHandleCreated && InvokeRequired == false) BeginInvoke((MethodInvoker)AfterListChange);
                    else AfterListChange();
                    break;
            }
        }

        private void AfterListChange()
        {
            if (IsDisposed) return;
            foreach (UltraGridRow r in TopRows()) if (!_initialized.Contains(r)) FireInitializeRow(r, false);
            if (_addRowOff && _cm != null && _cm.Count > 0) { _addRowOff = false; ApplyLayout(); }
            ApplyFilters();
        }

        private readonly HashSet<UltraGridRow> _initialized = new HashSet<UltraGridRow>();

        private void AfterListReset()
        {
            _initialized.Clear();
            foreach (UltraGridRow r in TopRows()) { FireInitializeRow(r, false); ApplyRowAppearance(r); }
            ApplySort(Band0);
            ApplyFilters();
        }

        private void FireInitializeRow(UltraGridRow row, bool reInit)
        {
            _initialized.Add(row);
            Raise(InitializeRow, new InitializeRowEventArgs(row, reInit), GridEventIds.InitializeRow);
        }

        // ------------------------------------------------------------------ rows
        private static object RowKey(object listObject) { return listObject is DataRowView v ? (object)v.Row : listObject; }

        internal UltraGridRow Wrap(DataGridViewRow r)
        {
            object item = r.Index >= 0 ? r.DataBoundItem : null;
            object key = item != null ? RowKey(item) : r;
            UltraGridRow row;
            if (!_rowCache.TryGetValue(key, out row)) { row = new UltraGridRow(this, Band0, item, null); _rowCache[key] = row; }
            row.DgvRow = r;
            row.ListObject = item;
            return row;
        }

        private List<UltraGridRow> _topRows;
        private void InvalidateRows() { _topRows = null; }

        internal List<UltraGridRow> TopRows()
        {
            List<UltraGridRow> rows = new List<UltraGridRow>();
            if (Band0 == null) return rows;
            if (ShowsData && Dgv.DataSource != null)
            {
                if (_topRows != null && _topRows.Count == Dgv.Rows.Count - (Dgv.AllowUserToAddRows ? 1 : 0)) return _topRows;
                for (int i = 0; i < Dgv.Rows.Count; i++)
                {
                    DataGridViewRow r = Dgv.Rows[i];
                    if (!r.IsNewRow) rows.Add(Wrap(r));
                }
                _topRows = rows;
                return rows;
            }
            IList list = _dataSource == null ? null : ListBindingHelper.GetList(_dataSource, _dataMember) as IList;
            if (list == null) return rows;
            foreach (object item in list) rows.Add(RowOfItem(Band0, item, null));
            return rows;
        }

        private UltraGridRow RowOfItem(UltraGridBand band, object item, UltraGridRow parent)
        {
            object key = RowKey(item);
            UltraGridRow row;
            if (!_rowCache.TryGetValue(key, out row) || row.Band != band) { row = new UltraGridRow(this, band, item, parent); _rowCache[key] = row; }
            row.ListObject = item;
            return row;
        }

        internal List<UltraGridRow> ChildRowsOf(UltraGridRow parent, UltraGridBand band)
        {
            List<UltraGridRow> rows = new List<UltraGridRow>();
            if (band.RelationDescriptor == null || parent.ListObject == null) return rows;
            IList children = band.RelationDescriptor.GetValue(parent.ListObject) as IList;
            if (children == null) return rows;
            foreach (object item in children) rows.Add(RowOfItem(band, item, parent));
            return rows;
        }

        internal UltraGridRow RowOfDgvIndex(int index)
        {
            if (index < 0 || index >= Dgv.Rows.Count) return null;
            DataGridViewRow r = Dgv.Rows[index];
            return r.IsNewRow ? null : Wrap(r);
        }

        internal UltraGridColumn ColumnOfDgvIndex(int index)
        {
            if (index < 0 || index >= Dgv.Columns.Count || Band0 == null) return null;
            return Dgv.Columns[index].Tag as UltraGridColumn;
        }

        internal DataGridViewColumn DgvColumnOf(UltraGridColumn column)
        {
            if (!ShowsData || column.Band != Band0) return null;
            foreach (DataGridViewColumn c in Dgv.Columns) if (ReferenceEquals(c.Tag, column)) return c;
            return null;
        }

        internal int ListIndexOf(UltraGridRow row)
        {
            if (row.ListObject == null) return -1;
            if (row.ParentRow == null)
            {
                IList l = _cm?.List ?? ListBindingHelper.GetList(_dataSource, _dataMember) as IList;
                if (l != null)
                {
                    if (row.DgvRow != null && row.DgvRow.Index >= 0 && row.DgvRow.Index < l.Count && ReferenceEquals(l[row.DgvRow.Index], row.ListObject)) return row.DgvRow.Index;
                    for (int i = 0; i < l.Count; i++) if (Equals(RowKey(l[i]), RowKey(row.ListObject))) return i;
                }
                return -1;
            }
            return IndexOf(row);
        }

        internal int IndexOf(UltraGridRow row)
        {
            RowsCollection rows = row.ParentCollection;
            return rows == null ? -1 : rows.IndexOf(row);
        }

        internal int VisibleIndexOf(UltraGridRow row)
        {
            RowsCollection rows = row.ParentCollection;
            if (rows == null) return -1;
            int i = 0;
            foreach (UltraGridRow r in rows.List)
            {
                if (r.IsFilteredOut || r.Hidden) continue;
                if (ReferenceEquals(r, row)) return i;
                i++;
            }
            return -1;
        }

        internal virtual bool IsRowDirty(UltraGridRow row)
        {
            if (_dirtyRows.Contains(row)) return true;
            return row.ListObject is DataRowView v && (v.IsEdit || v.IsNew);
        }

        internal bool ActivateRow(UltraGridRow row)
        {
            if (row.DgvRow == null || row.Band != Band0)
            {
                UltraGridRow old = ActiveRow;
                _childActiveRow = row;
                if (!ReferenceEquals(old, row)) Raise(AfterRowActivate, GridEventIds.AfterRowActivate);
                return true;
            }
            _childActiveRow = null;
            int col = Dgv.CurrentCell != null ? Dgv.CurrentCell.ColumnIndex : FirstVisibleDgvColumn();
            return MoveTo(row.DgvRow.Index, col);
        }

        internal bool ActivateCell(UltraGridCell cell)
        {
            if (cell.Row.DgvRow == null) { _childActiveRow = cell.Row; return true; }
            DataGridViewColumn c = DgvColumnOf(cell.Column);
            return c != null && MoveTo(cell.Row.DgvRow.Index, c.Index);
        }

        private bool MoveTo(int rowIndex, int colIndex)
        {
            if (rowIndex < 0 || rowIndex >= Dgv.Rows.Count || colIndex < 0 || colIndex >= Dgv.Columns.Count) return false;
            if (!Dgv.Rows[rowIndex].Visible || !Dgv.Columns[colIndex].Visible) return false;
            try { Dgv.CurrentCell = Dgv.Rows[rowIndex].Cells[colIndex]; }
            catch (InvalidOperationException) { return false; }
            // where no whole row is shown the move's own scroll fails so too (see SetCurrentCellAddressCore), after the cell has moved
            catch (ArgumentOutOfRangeException) when (Dgv.DisplayedRowCount(false) == 0) { }
            return Dgv.CurrentCell != null && Dgv.CurrentCell.RowIndex == rowIndex;
        }

        private int FirstVisibleDgvRow() { return NextVisibleDgvRow(-1, 1); }
        private int NextVisibleDgvRow(int from, int step)
        {
            for (int i = from + step; i >= 0 && i < Dgv.Rows.Count; i += step) if (Dgv.Rows[i].Visible && !Dgv.Rows[i].IsNewRow) return i;
            return -1;
        }
        private int FirstVisibleDgvColumn() { DataGridViewColumn c = Dgv.Columns.GetFirstColumn(DataGridViewElementStates.Visible); return c?.Index ?? -1; }
        private int LastVisibleDgvColumn() { DataGridViewColumn c = Dgv.Columns.GetLastColumn(DataGridViewElementStates.Visible, DataGridViewElementStates.None); return c?.Index ?? -1; }
        private int CurrentColumnOrFirst() { return Dgv.CurrentCell != null ? Dgv.CurrentCell.ColumnIndex : FirstVisibleDgvColumn(); }
        private int NextVisibleDgvColumn(int from, int step)
        {
            DataGridViewColumn c = step > 0 ? Dgv.Columns.GetNextColumn(Dgv.Columns[from], DataGridViewElementStates.Visible, DataGridViewElementStates.None)
                                            : Dgv.Columns.GetPreviousColumn(Dgv.Columns[from], DataGridViewElementStates.Visible, DataGridViewElementStates.None);
            return c?.Index ?? -1;
        }

        internal void SetRowHidden(UltraGridRow row, bool hidden)
        {
            if (row.DgvRow == null || row.DgvRow.Index < 0) return;
            SetDgvRowVisible(row.DgvRow, !hidden);
        }

        private void SetDgvRowVisible(DataGridViewRow r, bool visible)
        {
            if (r.Visible == visible) return;
            if (!visible && Dgv.CurrentRow != null && Dgv.CurrentRow.Index == r.Index)
            {
                try { Dgv.CurrentCell = null; } catch (InvalidOperationException) { }
            }
            bool suspended = false;
            try
            {
                if (!visible && _cm != null && _cm.Position == r.Index) { _cm.SuspendBinding(); suspended = true; }
                r.Visible = visible;
            }
            catch (InvalidOperationException) { }
            finally { if (suspended) _cm.ResumeBinding(); }
        }

        internal bool IsRowSelected(UltraGridRow row) { return row.DgvRow != null && row.DgvRow.Index >= 0 && row.DgvRow.Selected; }
        internal void SetRowSelected(UltraGridRow row, bool selected)
        {
            if (row.DgvRow != null && row.DgvRow.Index >= 0) row.DgvRow.Selected = selected;
        }
        internal void ClearSelectedRows() { Unselect(Dgv); Unselect(_childDgv); }
        private static void Unselect(DataGridView g) { if (g != null) foreach (DataGridViewRow r in g.SelectedRows) r.Selected = false; }
        internal List<UltraGridRow> SelectedRowsList()
        {
            List<UltraGridRow> rows = new List<UltraGridRow>();
            foreach (DataGridViewRow r in Dgv.SelectedRows) if (!r.IsNewRow) rows.Add(Wrap(r));
            rows.Sort((a, b) => a.DgvRow.Index.CompareTo(b.DgvRow.Index));
            for (int i = 0; _childDgv != null && _childDgv.Visible && i < _childDgv.Rows.Count; i++) if (_childDgv.Rows[i].Selected && ChildRowOfDgvIndex(i) is UltraGridRow c) rows.Add(c);
            return rows;
        }
        internal bool IsCellSelected(UltraGridCell cell)
        {
            DataGridViewColumn c = DgvColumnOf(cell.Column);
            return c != null && cell.Row.DgvRow != null && cell.Row.DgvRow.Index >= 0 && cell.Row.DgvRow.Cells[c.Index].Selected;
        }
        internal void SetCellSelected(UltraGridCell cell, bool selected)
        {
            DataGridViewColumn c = DgvColumnOf(cell.Column);
            if (c != null && cell.Row.DgvRow != null && cell.Row.DgvRow.Index >= 0) cell.Row.DgvRow.Cells[c.Index].Selected = selected;
        }
        internal List<UltraGridCell> SelectedCellsList()
        {
            List<UltraGridCell> cells = new List<UltraGridCell>();
            if (Dgv.SelectionMode == DataGridViewSelectionMode.FullRowSelect) return cells;
            foreach (DataGridViewCell c in Dgv.SelectedCells)
            {
                UltraGridRow r = RowOfDgvIndex(c.RowIndex);
                UltraGridColumn col = ColumnOfDgvIndex(c.ColumnIndex);
                if (r != null && col != null) cells.Add(r.Cells[col]);
            }
            return cells;
        }

        /// <summary>Deletes rows after BeforeRowsDeleted (and the prompt, unless switched off) agrees.</summary>
        internal bool DeleteRows(UltraGridRow[] rows, bool displayPrompt)
        {
            if (rows == null || rows.Length == 0) return false;
            BeforeRowsDeletedEventArgs e = new BeforeRowsDeletedEventArgs(rows, displayPrompt);
            Raise(BeforeRowsDeleted, e, GridEventIds.BeforeRowsDeleted);
            if (e.Cancel) return false;
            if (e.DisplayPromptMsg)
            {
                string msg = string.Format(CultureInfo.CurrentCulture, "You have selected {0} row(s) for deletion. Choose Yes to delete the row(s) or No to exit.", rows.Length);
                if (MessageBox.Show(FindForm(), msg, "Delete Rows", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) return false;
            }
            // Mono's grid clears the selection when the current row goes (it moves the current cell on with the selection): as the
            // real grid, the other selected rows stay selected
            List<UltraGridRow> kept = SelectedRowsList().FindAll(r => Array.IndexOf(rows, r) < 0);
            try
            {
                if (Dgv.IsCurrentCellInEditMode) Dgv.CancelEdit();
                _deletingRows = true;
                foreach (UltraGridRow r in rows)
                {
                    _dirtyRows.Remove(r);
                    if (r.ListObject is DataRowView v) v.Delete();
                    else if (r.ParentRow == null && _cm != null && r.ListIndex >= 0) _cm.RemoveAt(r.ListIndex);
                    else if (r.ListObject is DataRow dr) dr.Delete();
                }
            }
            catch (Exception ex) { RaiseDataError(ex, null, null); return false; }
            finally { _deletingRows = false; }
            foreach (UltraGridRow r in kept) SetRowSelected(r, true);
            Raise(AfterRowsDeleted, GridEventIds.AfterRowsDeleted);
            return true;
        }

        // no cell edit opens while rows go (Mono's grid opens the next row's cell and writes its text into another row)
        internal bool _deletingRows;

        internal bool CommitRow(UltraGridRow row)
        {
            try
            {
                if (ReferenceEquals(row, ActiveRow)) UpdateData();
                else if (row.ListObject is IEditableObject eo) eo.EndEdit();
                return true;
            }
            catch (Exception ex) { RaiseDataError(ex, row, null); return false; }
        }

        internal void CancelRowUpdate(UltraGridRow row)
        {
            if (ReferenceEquals(row, ActiveRow)) CancelActiveRow();
            else if (row.ListObject is IEditableObject eo) eo.CancelEdit();
            _dirtyRows.Remove(row);
            Raise(AfterRowCancelUpdate, new RowEventArgs(row), null);
        }

        internal void CancelCellUpdate(UltraGridCell cell)
        {
            if (cell.IsInEditMode) Dgv.CancelEdit();
            Raise(AfterCellCancelUpdate, new CellEventArgs(cell), null);
        }

        internal void RefreshRowInternal(UltraGridRow row, RefreshRow action)
        {
            if (action == RefreshRow.FireInitializeRow || action == RefreshRow.ReloadData) FireInitializeRow(row, true);
            ApplyRowAppearance(row);
            if (row.DgvRow != null && row.DgvRow.Index >= 0) Dgv.InvalidateRow(row.DgvRow.Index);
        }

        internal void RefreshRows(RefreshRow action)
        {
            if (action == RefreshRow.ReloadData) { _cm?.Refresh(); }
            if (action != RefreshRow.RefreshDisplay) foreach (UltraGridRow r in TopRows()) FireInitializeRow(r, true);
            ApplyFilters();
            Dgv.Invalidate();
        }

        internal UltraGridRow AddNewRow(UltraGridBand band)
        {
            // Only band 0 takes a new row here, and any other band gives null. Infragistics also
            // adds rows to a child band, under the active row of its parent band.
            if (band != Band0 || _cm == null) return null;
            UpdateData();
            _cm.AddNew();
            int pos = _cm.Position;
            if (pos < 0 || pos >= Dgv.Rows.Count) return null;
            UltraGridRow row = Wrap(Dgv.Rows[pos]);
            MoveTo(pos, FirstVisibleDgvColumn());
            FireInitializeRow(row, false);
            Raise(AfterRowInsert, new RowEventArgs(row), null);
            return row;
        }

        // ------------------------------------------------------------------ cells
        internal object GetCellValue(UltraGridRow row, UltraGridColumn column)
        {
            if (row is UltraGridFilterRow)
            {
                ColumnFilter f = column.Band.ColumnFilters[column];
                return f.FilterConditions.Count > 0 ? f.FilterConditions[0].CompareValue : DBNull.Value;
            }
            if (!column.IsBound)
            {
                DataGridViewColumn dc = row.DgvRow != null && row.DgvRow.Index >= 0 ? DgvColumnOf(column) : null;
                if (dc != null) return row.DgvRow.Cells[dc.Index].Value;
            }
            if (!column.IsBound) { object u; return row.UnboundValues.TryGetValue(column, out u) ? u : null; }
            if (column.Descriptor == null || row.ListObject == null) return DBNull.Value;
            try { return column.Descriptor.GetValue(row.ListObject) ?? DBNull.Value; } catch (Exception) { return DBNull.Value; }
        }

        internal void SetCellValue(UltraGridRow row, UltraGridColumn column, object value, bool fireEvents)
        {
            if (row is UltraGridFilterRow)
            {
                ColumnFilter f = column.Band.ColumnFilters[column];
                f.FilterConditions.List.Clear();
                if (value != null && value != DBNull.Value && Convert.ToString(value) != "")
                    f.FilterConditions.Add(OperatorOf(column), value);
                else ApplyFilters();
                return;
            }
            RememberOriginal(row, column);
            DataGridViewColumn dc = row.DgvRow != null && row.DgvRow.Index >= 0 ? DgvColumnOf(column) : null;
            if (dc != null && ReferenceEquals(Dgv.CurrentCell, row.DgvRow.Cells[dc.Index]) && Dgv.IsCurrentCellInEditMode) Dgv.CancelEdit();
            if (!column.IsBound && dc != null) { row.DgvRow.Cells[dc.Index].Value = value; return; }
            if (!column.IsBound) { row.UnboundValues[column] = value; }
            else if (column.Descriptor != null && row.ListObject != null)
            {
                column.Descriptor.SetValue(row.ListObject, value ?? DBNull.Value);
                if (row.ListObject is IEditableObject eo && !ReferenceEquals(row, ActiveRow)) eo.EndEdit();
                if (dc != null) Dgv.InvalidateCell(dc.Index, row.DgvRow.Index);
            }
            _dirtyRows.Add(row);
            if (fireEvents) Raise(AfterCellUpdate, new CellEventArgs(row.Cells[column]), GridEventIds.AfterCellUpdate);
        }

        private static FilterComparisionOperator OperatorOf(UltraGridColumn column)
        {
            FilterOperatorDefaultValue d = column.FilterOperatorDefaultValue != FilterOperatorDefaultValue.Default ? column.FilterOperatorDefaultValue
                : column.Band.Resolve(o => o.FilterOperatorDefaultValue, FilterOperatorDefaultValue.StartsWith);
            switch (d)
            {
                case FilterOperatorDefaultValue.Equals: return FilterComparisionOperator.Equals;
                case FilterOperatorDefaultValue.NotEquals: return FilterComparisionOperator.NotEquals;
                case FilterOperatorDefaultValue.LessThan: return FilterComparisionOperator.LessThan;
                case FilterOperatorDefaultValue.LessThanOrEqualTo: return FilterComparisionOperator.LessThanOrEqualTo;
                case FilterOperatorDefaultValue.GreaterThan: return FilterComparisionOperator.GreaterThan;
                case FilterOperatorDefaultValue.GreaterThanOrEqualTo: return FilterComparisionOperator.GreaterThanOrEqualTo;
                case FilterOperatorDefaultValue.Like: return FilterComparisionOperator.Like;
                case FilterOperatorDefaultValue.EndsWith: return FilterComparisionOperator.EndsWith;
                case FilterOperatorDefaultValue.Contains: return FilterComparisionOperator.Contains;
                default: return FilterComparisionOperator.StartsWith;
            }
        }

        private void RememberOriginal(UltraGridRow row, UltraGridColumn column)
        {
            Dictionary<UltraGridColumn, object> d;
            if (!_originalValues.TryGetValue(row, out d)) _originalValues[row] = d = new Dictionary<UltraGridColumn, object>();
            if (!d.ContainsKey(column)) d[column] = GetCellValue(row, column);
        }

        internal object GetOriginalValue(UltraGridRow row, UltraGridColumn column)
        {
            Dictionary<UltraGridColumn, object> d;
            object v;
            if (_originalValues.TryGetValue(row, out d) && d.TryGetValue(column, out v)) return v;
            if (row.ListObject is DataRowView drv && column.IsBound && drv.Row.Table.Columns.Contains(column.Key) && drv.Row.HasVersion(DataRowVersion.Original))
                return drv.Row[column.Key, DataRowVersion.Original];
            return GetCellValue(row, column);
        }

        internal string GetCellText(UltraGridCell cell)
        {
            if (cell.IsInEditMode && EditingControl != null) return EditingControl.Text;
            object v = cell.Value;
            if (v == null || v == DBNull.Value) return "";
            IValueList vl = cell.ValueListResolved;
            if (vl != null) { int i = -1; string t = vl.GetText(v, ref i); if (t != null) return t; }
            string fmt = cell.Column.Format;
            if (!string.IsNullOrEmpty(fmt) && v is IFormattable f) return f.ToString(fmt, CultureInfo.CurrentCulture);
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        // ------------------------------------------------------------------ filters and sorting
        internal bool IsFilteredOut(UltraGridRow row)
        {
            if (!row.IsDataRow) return false;
            foreach (ColumnFilter f in row.Band.ColumnFilters.Active) if (!f.Passes(row)) return true;
            return false;
        }

        internal void ApplyFilters()
        {
            if (!ShowsData || Band0 == null || Dgv.DataSource == null) return;
            bool hide = Band0.Resolve(o => o.RowFilterAction, RowFilterAction.HideFilteredOutRows) != RowFilterAction.AppearancesOnly;
            foreach (UltraGridRow r in TopRows())
                if (r.DgvRow != null && r.DgvRow.Index >= 0) SetDgvRowVisible(r.DgvRow, !(hide && IsFilteredOut(r)));
        }

        internal void ApplySort(UltraGridBand band)
        {
            if (band == null || band != Band0 || !ShowsData || Dgv.DataSource == null || _building) return;
            List<string> parts = new List<string>();
            foreach (UltraGridColumn c in band.SortedColumns.List)
                if (c.IsBound && c.SortIndicator != SortIndicator.None) parts.Add("[" + c.Key + "]" + (c.SortIndicator == SortIndicator.Descending ? " DESC" : " ASC"));
            Raise(BeforeSortChange, new BandEventArgs(band), null);
            // The sort is written into the bound DataView's Sort (or the BindingSource's), and
            // only for band 0, so the data source's own order changes. Infragistics sorts its own
            // rows in each band and leaves the source's order as it is.
            if (_cm?.List is DataView dv) { string s = string.Join(", ", parts); if (dv.Sort != s && (parts.Count > 0 || dv.Sort != "")) dv.Sort = s; }
            else if (_cm?.List is BindingSource bs && bs.SupportsSorting) bs.Sort = string.Join(", ", parts);
            foreach (DataGridViewColumn dc in Dgv.Columns)
            {
                UltraGridColumn c = dc.Tag as UltraGridColumn;
                if (c == null || dc.SortMode == DataGridViewColumnSortMode.NotSortable) continue;
                dc.HeaderCell.SortGlyphDirection = c.SortIndicator == SortIndicator.Ascending ? SortOrder.Ascending : c.SortIndicator == SortIndicator.Descending ? SortOrder.Descending : SortOrder.None;
            }
            Raise(AfterSortChange, new BandEventArgs(band), null);
        }

        // ------------------------------------------------------------------ layout → DataGridView
        internal void ApplyLayout()
        {
            if (_initializing || !ShowsData) return;
            UltraGridOverride o = _layout.Override;
            UltraGridBand b0 = Band0;
            Func<Func<UltraGridOverride, DefaultableBoolean>, bool, bool> flag = (get, def) =>
            {
                DefaultableBoolean v = b0 != null ? b0.Resolve(get, DefaultableBoolean.Default) : get(o);
                return v == DefaultableBoolean.Default ? def : v == DefaultableBoolean.True;
            };
            Dgv.RowHeadersVisible = flag(x => x.RowSelectors, true);
            bool allowAdd = b0 != null ? b0.AllowAddNewResolved : o.AllowAddNew != AllowAddNew.No && o.AllowAddNew != AllowAddNew.Default;
            // (not while the grid adds the add row's row: its add row is off then)
            if (!((MonoDataGridView)Dgv)._adding) Dgv.AllowUserToAddRows = allowAdd && _cm != null && _cm.List is IBindingList bl && bl.AllowNew;
            Dgv.ReadOnly = false;
            Dgv.ColumnHeadersVisible = b0 == null || b0.ColHeadersVisible;
            Dgv.AllowUserToOrderColumns = b0 == null || b0.Resolve(x => x.AllowColMoving, AllowColMoving.Default) != AllowColMoving.NotAllowed;
            SelectType st = b0 != null ? b0.Resolve(x => x.SelectTypeRow, SelectType.Extended) : SelectType.Extended;
            // SelectType.None behaves like Single here: one row can still be selected through its
            // row selector. In Infragistics, None allows no row to be selected.
            Dgv.MultiSelect = st == SelectType.Extended || st == SelectType.ExtendedAutoDrag || st == SelectType.Default;
            CellClickAction cca = b0 != null ? b0.Resolve(x => x.CellClickAction, CellClickAction.Edit) : CellClickAction.Edit;
            Dgv.SelectionMode = cca == CellClickAction.RowSelect ? DataGridViewSelectionMode.FullRowSelect : DataGridViewSelectionMode.RowHeaderSelect;
            Dgv.EditMode = cca == CellClickAction.RowSelect || cca == CellClickAction.CellSelect ? DataGridViewEditMode.EditOnKeystrokeOrF2 : DataGridViewEditMode.EditOnEnter;
            if (o.DefaultRowHeight > 0) Dgv.RowTemplate.Height = o.DefaultRowHeight;
            ApplyStyle(Dgv.RowsDefaultCellStyle, o.RowAppearanceIfSet, o.CellAppearanceIfSet);
            ApplyStyle(Dgv.AlternatingRowsDefaultCellStyle, o.RowAlternateAppearanceIfSet, null);
            if (o.HeaderAppearanceIfSet != null && !o.HeaderAppearanceIfSet.IsEmpty)
            {
                Dgv.EnableHeadersVisualStyles = false;
                ApplyStyle(Dgv.ColumnHeadersDefaultCellStyle, o.HeaderAppearanceIfSet, null);
            }
            if (o.ActiveRowAppearanceIfSet != null && !o.ActiveRowAppearanceIfSet.BackColor.IsEmpty)
                Dgv.DefaultCellStyle.SelectionBackColor = o.ActiveRowAppearanceIfSet.BackColor;
            if (o.ActiveRowAppearanceIfSet != null && !o.ActiveRowAppearanceIfSet.ForeColor.IsEmpty)
                Dgv.DefaultCellStyle.SelectionForeColor = o.ActiveRowAppearanceIfSet.ForeColor;
            switch (_layout.AutoFitStyle)
            {
                case AutoFitStyle.ResizeAllColumns: Dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill; break;
                default: Dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None; break;
            }
            if (b0 != null) foreach (UltraGridColumn c in b0.Columns) SyncColumn(c, false);
            if (_layout.AutoFitStyle == AutoFitStyle.ExtendLastColumn)
            {
                int last = LastVisibleDgvColumn();
                if (last >= 0) Dgv.Columns[last].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            }
            ApplyColumnOrder();
            BindChildBand();
        }

        // the columns stand in the order of their visible positions
        private void ApplyColumnOrder()
        {
            List<DataGridViewColumn> order = new List<DataGridViewColumn>();
            foreach (DataGridViewColumn c in Dgv.Columns) order.Add(c);
            Func<DataGridViewColumn, int> pos = c => (c.Tag as UltraGridColumn)?.Header.VisiblePosition ?? c.Index;
            order.Sort((a, b) => pos(a) != pos(b) ? pos(a).CompareTo(pos(b)) : a.Index.CompareTo(b.Index));
            for (int i = 0; i < order.Count; i++) if (order[i].DisplayIndex != i) { ((MonoDataGridView)Dgv).ShowInOrder(order); return; }
        }

        private static void ApplyStyle(DataGridViewCellStyle style, Appearance a, Appearance fallback)
        {
            AppearanceData d = new AppearanceData();
            a?.MergeInto(d);
            fallback?.MergeInto(d);
            if (!d.BackColor.IsEmpty) style.BackColor = d.BackColor;
            if (!d.ForeColor.IsEmpty) style.ForeColor = d.ForeColor;
            if (d.TextHAlign != HAlign.Default || d.TextVAlign != VAlign.Default) style.Alignment = AlignmentOf(d.TextHAlign, d.TextVAlign);
            Font f = d.FontData.CreateFont(style.Font);
            if (f != null) style.Font = f;
        }

        private static DataGridViewContentAlignment AlignmentOf(HAlign h, VAlign v)
        {
            int col = h == HAlign.Center ? 1 : h == HAlign.Right ? 2 : 0;
            int row = v == VAlign.Top ? 0 : v == VAlign.Bottom ? 2 : 1;
            DataGridViewContentAlignment[,] map =
            {
                { DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight },
                { DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight },
                { DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight },
            };
            return map[row, col];
        }

        /// <summary>Creates or updates the DataGridView column of a band-0 column.</summary>
        internal void SyncColumn(UltraGridColumn column, bool rebuild)
        {
            if (_childBand != null && column.Band == _childBand && !_building) SyncChildColumn(column);
            if (!ShowsData || column.Band != Band0 || _initializing) return;
            if (_building && !rebuild) return;
            DataGridViewColumn dc = DgvColumnOf(column);
            Type want = DgvColumnTypeOf(column);
            if (dc == null || dc.GetType() != want || (rebuild && dc is DataGridViewComboBoxColumn))
            {
                DataGridViewColumn n = (DataGridViewColumn)Activator.CreateInstance(want);
                n.Name = column.Key;
                n.Tag = column;
                if (column.IsBound) n.DataPropertyName = column.Key;
                if (n is DataGridViewComboBoxColumn combo) { combo.CellTemplate = new ValueListComboCell(); FillCombo(combo, column); }
                if (n is DataGridViewButtonColumn btn) btn.UseColumnTextForButtonValue = false;
                if (n is DataGridViewImageColumn img) img.ImageLayout = DataGridViewImageCellLayout.Zoom;
                if (n.CellTemplate.GetType() == typeof(DataGridViewTextBoxCell)) n.CellTemplate = new TextCell();
                if (n is DataGridViewTextBoxColumn tb && column.MaxLength > 0) tb.MaxInputLength = column.MaxLength;
                if (column.WidthIfSet > 0) n.Width = column.WidthIfSet;
                int index = dc != null ? dc.Index : Math.Min(column.Index, Dgv.Columns.Count);
                if (dc != null) Dgv.Columns.Remove(dc);
                if (index < 0 || index > Dgv.Columns.Count) index = Dgv.Columns.Count;
                Dgv.Columns.Insert(index, n);
                dc = n;
            }
            dc.HeaderText = column.Header.Caption;
            dc.Visible = !column.Hidden && !column.Band.Hidden;
            if (column.WidthIfSet > 0 && dc.Width != column.WidthIfSet && dc.AutoSizeMode != DataGridViewAutoSizeColumnMode.Fill) dc.Width = column.WidthIfSet;
            if (column.Header.VisiblePosition != column.Index && column.Header.VisiblePosition >= 0 && column.Header.VisiblePosition < Dgv.Columns.Count)
                dc.DisplayIndex = column.Header.VisiblePosition;
            dc.DefaultCellStyle.Format = column.Format ?? "";
            bool editable = column.CellActivation == Activation.AllowEdit && column.Band.AllowUpdateResolved;
            dc.ReadOnly = !editable;
            if (column.CellActivation == Activation.Disabled) dc.DefaultCellStyle.ForeColor = SystemColors.GrayText;
            ApplyStyle(dc.DefaultCellStyle, column.CellAppearanceIfSet, null);
            if (column.Header.AppearanceIfSet != null && !column.Header.AppearanceIfSet.IsEmpty) { Dgv.EnableHeadersVisualStyles = false; ApplyStyle(dc.HeaderCell.Style, column.Header.AppearanceIfSet, null); }
            DefaultableBoolean multi = column.CellMultiLine != DefaultableBoolean.Default ? column.CellMultiLine : column.Band.Resolve(o => o.CellMultiLine, DefaultableBoolean.False);
            dc.DefaultCellStyle.WrapMode = multi == DefaultableBoolean.True ? DataGridViewTriState.True : DataGridViewTriState.NotSet;
            HeaderClickAction hca = column.Band.Resolve(o => o.HeaderClickAction, HeaderClickAction.SortSingle);
            // SortMulti behaves like SortSingle here, since the DataGridView sorts by one column
            // per header click. In Infragistics, SortMulti lets further columns be added to the
            // sort.
            dc.SortMode = hca == HeaderClickAction.Select ? DataGridViewColumnSortMode.NotSortable : DataGridViewColumnSortMode.Automatic;
        }

        internal void RemoveDgvColumn(UltraGridColumn column) { DataGridViewColumn dc = DgvColumnOf(column); if (dc != null) Dgv.Columns.Remove(dc); }

        private static Type DgvColumnTypeOf(UltraGridColumn column)
        {
            switch (column.StyleResolved)
            {
                case ColumnStyle.CheckBox:
                // The check box column is made two-state here, so a click toggles only between
                // checked and unchecked. Infragistics' TriStateCheckBox also cycles through the
                // indeterminate state.
                case ColumnStyle.TriStateCheckBox:
                    return column.DataType == typeof(bool) || column.DataType == typeof(object) ? typeof(DataGridViewCheckBoxColumn) : typeof(DataGridViewTextBoxColumn);
                case ColumnStyle.DropDown:
                case ColumnStyle.DropDownList:
                case ColumnStyle.DropDownValidate:
                    return column.ValueList is IValueList ? typeof(DataGridViewComboBoxColumn) : typeof(DataGridViewTextBoxColumn);
                case ColumnStyle.EditButton:
                    return column.Editor is EmbeddableImageRenderer ? typeof(DataGridViewButtonColumn) : typeof(EditButtonColumn);
                case ColumnStyle.Button:
                    return typeof(DataGridViewButtonColumn);
                case ColumnStyle.Image:
                    return typeof(DataGridViewImageColumn);
                // Every other style, such as a date drop-down or a masked edit, becomes a plain
                // text box here. Infragistics gives each style its own editor.
                default:
                    return typeof(DataGridViewTextBoxColumn);
            }
        }

        internal sealed class ComboItem
        {
            public object DataValue { get; set; }
            public string DisplayText { get; set; }
        }

        /// <summary>A text cell that writes its edit back only when the value changed, as .NET's grid writes only a dirty cell
        /// (Mono's grid writes the edited value whenever the edit ends: an unchanged one still marked its row changed).</summary>
        internal class TextCell : DataGridViewTextBoxCell
        {
            protected override bool SetValue(int rowIndex, object value) { return !Unchanged(this, value) && base.SetValue(rowIndex, value); }
            internal static bool Unchanged(DataGridViewCell cell, object value)
            {
                return ReferenceEquals(cell.DataGridView?.CurrentCell, cell) && cell.DataGridView.IsCurrentCellInEditMode
                    && Convert.ToString(cell.Value, CultureInfo.InvariantCulture) == Convert.ToString(value, CultureInfo.InvariantCulture);
            }
        }

        /// <summary>EditButton: a text cell with a button at its right end; a click on the button raises ClickCellButton.</summary>
        internal sealed class EditButtonColumn : DataGridViewTextBoxColumn { public EditButtonColumn() { CellTemplate = new EditButtonCell(); } }
        internal sealed class EditButtonCell : TextCell
        {
            private const int ButtonWidth = 18;
            internal bool OnButton(int x) { return x >= Size.Width - ButtonWidth; }

            public override void PositionEditingControl(bool setLocation, bool setSize, Rectangle cellBounds, Rectangle cellClip, DataGridViewCellStyle cellStyle, bool singleVerticalBorderAdded, bool singleHorizontalBorderAdded, bool isFirstDisplayedColumn, bool isFirstDisplayedRow)
            {
                cellBounds.Width = Math.Max(0, cellBounds.Width - ButtonWidth);
                base.PositionEditingControl(setLocation, setSize, cellBounds, cellClip, cellStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, isFirstDisplayedColumn, isFirstDisplayedRow);
            }

            protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
                Rectangle b = new Rectangle(cellBounds.Right - ButtonWidth - 1, cellBounds.Y + 1, ButtonWidth, cellBounds.Height - 3);
                ControlPaint.DrawButton(graphics, b, ButtonState.Normal);
                TextRenderer.DrawText(graphics, "...", cellStyle.Font, b, SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
        }

        /// <summary>A drop-down cell that shows and selects the item of its value and turns the chosen text back into the
        /// item's value (Mono's cell shows the value itself, selects no item of a bound list and converts the text).</summary>
        private sealed class ValueListComboCell : DataGridViewComboBoxCell
        {
            protected override bool SetValue(int rowIndex, object value) { return !TextCell.Unchanged(this, value) && base.SetValue(rowIndex, value); }
            // A DropDown cell of text takes and shows a text that is no item of its list.
            private bool FreeText { get { return OwningColumn?.Tag is UltraGridColumn uc && uc.StyleResolved == ColumnStyle.DropDown && uc.DataType == typeof(string); } }
            private ComboItem ItemOf(object value)
            {
                List<ComboItem> items = (DataSource ?? (OwningColumn as DataGridViewComboBoxColumn)?.DataSource) as List<ComboItem>;
                if (items == null || value == null || value == DBNull.Value) return null;
                return items.Find(i => Equals(i.DataValue, value)) ?? items.Find(i => Convert.ToString(i.DataValue, CultureInfo.InvariantCulture) == Convert.ToString(value, CultureInfo.InvariantCulture));
            }

            protected override object GetFormattedValue(object value, int rowIndex, ref DataGridViewCellStyle cellStyle, TypeConverter valueTypeConverter, TypeConverter formattedValueTypeConverter, DataGridViewDataErrorContexts context)
            {
                ComboItem item = ItemOf(value);
                return item != null ? item.DisplayText : base.GetFormattedValue(value, rowIndex, ref cellStyle, valueTypeConverter, formattedValueTypeConverter, context);
            }

            public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
            {
                base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
                if (DataGridView?.EditingControl is ComboBox cb && cb.DataSource is List<ComboItem> items)
                {
                    ComboItem item = ItemOf(GetValue(rowIndex));
                    // (Mono's editing control comes as a list, which empties a text that is no item: Mono's grid wrote that empty
                    // text back into the row when Enter took the cell on into the add row)
                    if (FreeText) cb.DropDownStyle = ComboBoxStyle.DropDown;
                    cb.SelectedIndex = item != null ? items.IndexOf(item) : -1;
                    if (item == null && FreeText) cb.Text = initialFormattedValue as string;
                }
            }

            public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle, TypeConverter formattedValueTypeConverter, TypeConverter valueTypeConverter)
            {
                string text = formattedValue as string;
                if (OwningColumn is DataGridViewComboBoxColumn col && col.DataSource is List<ComboItem> items)
                    foreach (ComboItem item in items)
                        if (string.Equals(item.DisplayText, text, StringComparison.CurrentCulture)) return item.DataValue ?? DBNull.Value;
                if (string.IsNullOrEmpty(text)) return DBNull.Value;
                if (FreeText) return text;
                try { return base.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter); }
                catch (FormatException) { return Value; }
                catch (ArgumentException) { return Value; }
            }
        }

        internal static void FillCombo(DataGridViewComboBoxColumn combo, UltraGridColumn column)
        {
            IValueList vl = column.ValueList as IValueList;
            List<ComboItem> items = new List<ComboItem>();
            if (vl != null)
            {
                for (int i = 0; i < vl.ItemCount; i++)
                {
                    object v = vl.GetValue(i);
                    try { if (v != null && v != DBNull.Value && column.DataType != typeof(object) && v.GetType() != column.DataType) v = Convert.ChangeType(v, column.DataType, CultureInfo.CurrentCulture); } catch (Exception) { }
                    items.Add(new ComboItem { DataValue = v, DisplayText = vl.GetText(i) });
                }
            }
            combo.DataSource = items;
            combo.ValueMember = "DataValue";
            combo.DisplayMember = "DisplayText";
            combo.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
            combo.FlatStyle = FlatStyle.Flat;
        }

        internal void ApplyRowAppearance(UltraGridRow row)
        {
            if (row.DgvRow == null || row.DgvRow.Index < 0) return;
            Appearance a = row.AppearanceIfSet;
            if (a != null) ApplyStyle(row.DgvRow.DefaultCellStyle, a, null);
            Appearance rs = row.RowSelectorAppearanceIfSet;
            if (rs != null) ApplyStyle(row.DgvRow.HeaderCell.Style, rs, null);
        }

        internal void ApplyCellAppearance(UltraGridCell cell)
        {
            DataGridViewColumn dc = cell.Row.DgvRow != null && cell.Row.DgvRow.Index >= 0 ? DgvColumnOf(cell.Column) : null;
            if (dc == null) return;
            DataGridViewCell c = cell.Row.DgvRow.Cells[dc.Index];
            if (cell.AppearanceIfSet != null) ApplyStyle(c.Style, cell.AppearanceIfSet, null);
            c.ReadOnly = cell.ActivationResolved != Activation.AllowEdit || dc.ReadOnly;
        }

        internal int DgvColumnWidth(UltraGridColumn column) { DataGridViewColumn dc = DgvColumnOf(column); return dc != null ? dc.Width : 100; }
        internal int RowSelectorWidth { get { return Dgv.RowHeadersVisible ? Dgv.RowHeadersWidth : 0; } }
        internal int ColumnHeaderHeight { get { return Dgv.ColumnHeadersHeight; } }
        internal int RowHeight { get { return Dgv.RowTemplate.Height; } }
        internal int BandExtent(BandOrigin origin)
        {
            int w = 0;
            foreach (DataGridViewColumn c in Dgv.Columns) if (c.Visible) w += c.Width;
            return origin == BandOrigin.RowCellArea ? w : w + RowSelectorWidth;
        }
        internal void AutoResizeColumns() { if (ShowsData) Dgv.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells); }
        internal int HorizontalScrollRange { get { return Math.Max(0, BandExtent(BandOrigin.VisibleRegion) - Dgv.ClientSize.Width); } }
        internal int HorizontalScrollPosition { get { return Dgv.HorizontalScrollingOffset; } set { Dgv.HorizontalScrollingOffset = value; } }
        internal void ScrollRows(RowScrollAction action)
        {
            int first = Dgv.FirstDisplayedScrollingRowIndex;
            if (first < 0) return;
            // Only LineUp and LineDown scroll here. Any other action, such as a page up or down,
            // leaves the first shown row where it is, where Infragistics scrolls by that action.
            int next = action == RowScrollAction.LineDown ? NextVisibleDgvRow(first, 1) : action == RowScrollAction.LineUp ? NextVisibleDgvRow(first, -1) : first;
            if (next >= 0) Dgv.FirstDisplayedScrollingRowIndex = next;
        }
        internal void ScrollRowIntoView(UltraGridRow row)
        {
            if (row.DgvRow == null || row.DgvRow.Index < 0 || !row.DgvRow.Visible) return;
            int shown = Dgv.DisplayedRowCount(false);
            int first = Dgv.FirstDisplayedScrollingRowIndex;
            if (row.DgvRow.Index < first || row.DgvRow.Index >= first + shown) Dgv.FirstDisplayedScrollingRowIndex = row.DgvRow.Index;
        }
        internal IEnumerable<UltraGridRow> VisibleRowsOnScreen()
        {
            List<UltraGridRow> rows = new List<UltraGridRow>();
            int first = Dgv.FirstDisplayedScrollingRowIndex;
            if (first < 0) return rows;
            int n = Dgv.DisplayedRowCount(true);
            for (int i = first; i < Dgv.Rows.Count && rows.Count < n; i++)
                if (Dgv.Rows[i].Visible && !Dgv.Rows[i].IsNewRow) rows.Add(Wrap(Dgv.Rows[i]));
            return rows;
        }

        internal UIElement CellElementOnScreen(UltraGridCell cell)
        {
            DataGridViewColumn dc = cell.Row.DgvRow != null && cell.Row.DgvRow.Index >= 0 ? DgvColumnOf(cell.Column) : null;
            if (dc == null) return null;
            Rectangle r = Dgv.GetCellDisplayRectangle(dc.Index, cell.Row.DgvRow.Index, false);
            return r.Width > 0 && r.Height > 0 ? GridElements.ForCell(cell, r) : null;
        }

        internal ControlUIElementBase MainUIElement { get { return _uiElement ?? (_uiElement = new GridUIElement(this)); } }

        private sealed class GridUIElement : UltraGridUIElement
        {
            private readonly UltraGridBase _grid;
            internal GridUIElement(UltraGridBase grid) { _grid = grid; Rect = new Rectangle(Point.Empty, grid.ClientSize); }
            public override UIElement ElementFromPoint(Point point) { return GridElements.Build(_grid, this, point); }
        }

        private void RaiseDataError(Exception ex, UltraGridRow row, UltraGridCell cell)
        {
            DataErrorInfo info = new DataErrorInfo(ex, null, row, cell, ex.Message);
            if (row != null) row.LastError = info;
            ErrorEventArgs e = new ErrorEventArgs(info, ex.Message);
            Raise(Error, e, null);
            if (!e.Cancel) MessageBox.Show(FindForm(), info.ErrorText, "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }

    /// <summary>The grid control.</summary>
    public class UltraGrid : UltraGridBase
    {
        private UltraGridRow _activeRowSeen;
        private UIElement _lastEntered;

        public UltraGrid()
        {
            Dgv.CurrentCellChanged += Dgv_CurrentCellChanged;
            Dgv.CellValueChanged += Dgv_CellValueChanged;
            Dgv.CurrentCellDirtyStateChanged += Dgv_CurrentCellDirtyStateChanged;
            Dgv.CellBeginEdit += Dgv_CellBeginEdit;
            Dgv.EditingControlShowing += Dgv_EditingControlShowing;
            Dgv.CellValidating += Dgv_CellValidating;
            Dgv.CellEndEdit += (s, e) => { _exitRaised = false; RaiseEvent(nameof(AfterExitEditMode), EventArgs.Empty); };
            Dgv.RowValidating += Dgv_RowValidating;
            Dgv.RowValidated += Dgv_RowValidated;
            Dgv.CellDoubleClick += Dgv_CellDoubleClick;
            // a click on a row selector activates its row as well (Mono's DataGridView only selects it and raises no row header events)
            Dgv.MouseUp += (s, e) =>
            {
                DataGridView.HitTestInfo h = Dgv.HitTest(e.X, e.Y);
                int c = Dgv.CurrentCell?.ColumnIndex ?? -1;
                for (int i = 0; c < 0 && i < Dgv.Columns.Count; i++) if (Dgv.Columns[i].Visible) c = i;
                if (h.Type != DataGridViewHitTestType.RowHeader || h.RowIndex < 0 || c < 0) return;
                if (ModifierKeys == Keys.None && Dgv.CurrentCell?.RowIndex != h.RowIndex) { Dgv.CurrentCell = Dgv.Rows[h.RowIndex].Cells[c]; Dgv.Rows[h.RowIndex].Selected = true; }
                // nor is a cell of the row edited (EditOnEnter opens it): Delete deletes the selected rows
                if (Dgv.IsCurrentCellInEditMode) Dgv.EndEdit();
            };
            Dgv.RowHeaderMouseDoubleClick += (s, e) => { UltraGridRow r = RowOfDgvIndex(e.RowIndex); if (r != null) RaiseEvent(nameof(DoubleClickRow), new DoubleClickRowEventArgs(r, RowArea.RowSelectorArea)); };
            Dgv.CellClick += Dgv_CellClick;
            Dgv.CellContentClick += Dgv_CellContentClick;
            Dgv.CellMouseClick += (s, e) =>
            {
                if (e.Button == MouseButtons.Left && e.RowIndex >= 0 && e.ColumnIndex >= 0 && Dgv.Rows[e.RowIndex].Cells[e.ColumnIndex] is EditButtonCell b && b.OnButton(e.X))
                    RaiseCellButton(e.RowIndex, e.ColumnIndex);
            };
            Dgv.DataError += Dgv_DataError;
            ((MonoDataGridView)Dgv).RowAdded += (s, e) => { UltraGridRow r = ActiveRow; if (r != null) RaiseEvent(nameof(AfterRowInsert), new RowEventArgs(r)); };
            Dgv.ColumnDisplayIndexChanged += Dgv_ColumnDisplayIndexChanged;
            Dgv.ColumnWidthChanged += Dgv_ColumnWidthChanged;
            Dgv.RowHeightChanged += (s, e) => { UltraGridRow r = RowOfDgvIndex(e.Row.Index); if (r != null) RaiseEvent(nameof(AfterRowResize), new RowEventArgs(r)); };
            Dgv.ColumnHeaderMouseClick += Dgv_ColumnHeaderMouseClick;
            Dgv.CellMouseEnter += Dgv_CellMouseEnter;
            Dgv.CellMouseLeave += Dgv_CellMouseLeave;
            Dgv.CellPainting += Dgv_CellPainting;
            Dgv.KeyDown += Dgv_KeyDown;
            Dgv.KeyUp += (s, e) => OnKeyUp(e);
            Dgv.KeyPress += (s, e) => OnKeyPress(e);
            Dgv.MouseDown += (s, e) => OnMouseDown(e);
            HookSelection(Dgv);
            Dgv.MouseUp += (s, e) => OnMouseUp(e);
            // the element under the mouse, also where Mono raises no cell enter (row selectors, headers, the empty area) or
            // raises the cell's leave after the move
            Dgv.MouseMove += (s, e) => { ((ControlUIElementBase)MainUIElement).LastElementEntered = MainUIElement.ElementFromPoint(e.Location); OnMouseMove(e); };
            Dgv.MouseClick += (s, e) => OnMouseClick(e);
            Dgv.MouseDoubleClick += (s, e) => OnMouseDoubleClick(e);
            Dgv.Click += (s, e) => OnClick(e);
            Dgv.DoubleClick += (s, e) => OnDoubleClick(e);
            Dgv.MouseEnter += (s, e) => OnMouseEnter(e);
            Dgv.MouseLeave += (s, e) => OnMouseLeave(e);
            Dgv.MouseHover += (s, e) => OnMouseHover(e);
            Dgv.MouseWheel += (s, e) => OnMouseWheel(e);
            Dgv.DragEnter += (s, e) => OnDragEnter(e);
            Dgv.DragOver += (s, e) => RaiseDrag(e, OnDragOver);
            Dgv.DragDrop += (s, e) => RaiseDrag(e, OnDragDrop);
            Dgv.DragLeave += (s, e) => OnDragLeave(e);
            Dgv.Enter += (s, e) => OnEnter(e);
            Dgv.Leave += Dgv_Leave;
            Dgv.GotFocus += (s, e) => OnGotFocus(e);
            Dgv.LostFocus += (s, e) => OnLostFocus(e);
            Dgv.PreviewKeyDown += (s, e) => OnPreviewKeyDown(e);
        }

        // a grid view's selection (band 0's, the child band's): AfterSelectChange, and SelectionDrag when the mouse, pressed on a
        // selected row, moves beyond the system's drag size (Mono's grid starts no drag)
        internal override void HookSelection(DataGridView g)
        {
            // (not for the rows that a binding brings)
            g.SelectionChanged += (s, e) => { if (!_building) RaiseEvent(nameof(AfterSelectChange), new AfterSelectChangeEventArgs(typeof(UltraGridRow))); };
            DataGridViewRow[] pressed = null;
            Rectangle dragBox = Rectangle.Empty;
            g.MouseDown += (s, e) =>
            {
                int i = g.HitTest(e.X, e.Y).RowIndex;
                Size d = SystemInformation.DragSize;
                dragBox = e.Button == MouseButtons.Left && i >= 0 && g.Rows[i].Selected ? new Rectangle(e.X - d.Width / 2, e.Y - d.Height / 2, d.Width, d.Height) : Rectangle.Empty;
                pressed = g.SelectedRows.Cast<DataGridViewRow>().ToArray();
            };
            g.MouseMove += (s, e) =>
            {
                if (dragBox.IsEmpty || e.Button != MouseButtons.Left || dragBox.Contains(e.Location)) return;
                dragBox = Rectangle.Empty;
                // the drag takes the rows selected when it was pressed (Mono's grid has selected the pressed row alone since)
                foreach (DataGridViewRow r in pressed) r.Selected = true;
                RaiseEvent(nameof(SelectionDrag), new CancelEventArgs());
            };
        }

        // Mono's X11 drag gives the grid no KeyState (always 0): the handlers get the keys and buttons held (Ctrl = 8 ...)
        private void RaiseDrag(DragEventArgs e, Action<DragEventArgs> raise)
        {
            Keys k = ModifierKeys;
            MouseButtons b = MouseButtons;
            int state = ((b & MouseButtons.Left) != 0 ? 1 : 0) | ((b & MouseButtons.Right) != 0 ? 2 : 0) | ((k & Keys.Shift) != 0 ? 4 : 0)
                | ((k & Keys.Control) != 0 ? 8 : 0) | ((b & MouseButtons.Middle) != 0 ? 16 : 0) | ((k & Keys.Alt) != 0 ? 32 : 0);
            DragEventArgs a = new DragEventArgs(e.Data, state, e.X, e.Y, e.AllowedEffect, e.Effect);
            raise(a);
            e.Effect = a.Effect;
        }

        // events are raised through one helper so that the event manager can switch them off
        private void RaiseEvent(string name, EventArgs e)
        {
            Delegate d = EventFields(name);
            if (d == null) return;
            GridEventIds id;
            if (!EventManager.CanFire(Enum.TryParse(name, out id) ? id : (GridEventIds?)null)) return;
            d.DynamicInvoke(this, e);
        }

        private Delegate EventFields(string name)
        {
            System.Reflection.FieldInfo f = typeof(UltraGridBase).GetField(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            return f?.GetValue(this) as Delegate;
        }

        internal override void OnBound() { Dgv_CurrentCellChanged(Dgv, EventArgs.Empty); }

        private void Dgv_CurrentCellChanged(object sender, EventArgs e)
        {
            // while binding, the grid passes through the data source's own list (a DataSet's tables)
            if (_building) return;
            UltraGridRow row = ActiveRow;
            if (!ReferenceEquals(row, _activeRowSeen))
            {
                _activeRowSeen = row;
                if (row != null) RaiseEvent(nameof(AfterRowActivate), EventArgs.Empty);
            }
            UltraGridCell cell = ActiveCell;
            if (cell != null)
            {
                // BeforeCellActivate comes here after the cell has already become active, and its
                // Cancel is not read. In Infragistics a cancel keeps the cell from being
                // activated.
                RaiseEvent(nameof(BeforeCellActivate), new CancelableCellEventArgs(cell));
                RaiseEvent(nameof(AfterCellActivate), EventArgs.Empty);
            }
        }

        private void Dgv_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            UltraGridRow row = RowOfDgvIndex(e.RowIndex);
            UltraGridColumn col = ColumnOfDgvIndex(e.ColumnIndex);
            if (row == null || col == null) return;
            // Mono's grid writes the edited cell back whenever its edit ends (also when the list resets): only a new value is an update
            if (_editCell != null && ReferenceEquals(_editCell, Dgv.CurrentCell) && _editCell.RowIndex == e.RowIndex && _editCell.ColumnIndex == e.ColumnIndex)
            {
                object v = _editCell.Value;
                if (Convert.ToString(v, CultureInfo.InvariantCulture) == Convert.ToString(_valueAtEdit, CultureInfo.InvariantCulture)) return;
                _valueAtEdit = v;
            }
            MarkDirty(row);
            RaiseEvent(nameof(AfterCellUpdate), new CellEventArgs(row.Cells[col]));
            // With the OnCellChange modes the commit is queued to run later, and it is skipped if
            // a cell is in edit by then. Infragistics updates the data source as the cell's value
            // changes.
            if (UpdateMode == UpdateMode.OnCellChange || UpdateMode == UpdateMode.OnCellChangeOrLostFocus)
                BeginInvokeSafe(() => { if (!Dgv.IsCurrentCellInEditMode) UpdateData(); });
        }

        private void BeginInvokeSafe(Action a) { if (IsHandleCreated) BeginInvoke(a); else a(); }

        private readonly HashSet<UltraGridRow> _dirty = new HashSet<UltraGridRow>();
        private void MarkDirty(UltraGridRow row) { _dirty.Add(row); }
        // a row changed in the DataGridView counts as changed until it is committed (UpdateData raises AfterRowUpdate)
        internal override bool IsRowDirty(UltraGridRow row) { return _dirty.Contains(row) || base.IsRowDirty(row); }
        internal override void RowCommitted(UltraGridRow row) { _dirty.Remove(row); }

        private void Dgv_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            UltraGridCell cell = ActiveCell;
            if (cell == null || !Dgv.IsCurrentCellDirty) return;
            RaiseEvent(nameof(CellChange), new CellEventArgs(cell));
            if (Dgv.CurrentCell is DataGridViewCheckBoxCell || Dgv.CurrentCell is DataGridViewComboBoxCell)
                Dgv.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private DataGridViewCell _editCell;
        private object _valueAtEdit;
        private void Dgv_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            _exitRaised = false;
            _editCell = Dgv.CurrentCell;
            _valueAtEdit = _editCell?.Value;
            UltraGridCell cell = ActiveCell;
            if (_deletingRows || (cell != null && cell.ActivationResolved != Activation.AllowEdit)) { e.Cancel = true; return; }
            CancelEventArgs ce = new CancelEventArgs();
            RaiseEvent(nameof(BeforeEnterEditMode), ce);
            if (ce.Cancel) { e.Cancel = true; return; }
            if (Dgv.CurrentCell is DataGridViewComboBoxCell && cell != null)
            {
                // This is raised as the combo cell's edit begins, whether or not its list ever
                // drops down, and its Cancel is not read. Infragistics raises it just before the
                // list drops down, and a cancel keeps the list closed.
                RaiseEvent(nameof(BeforeCellListDropDown), new CancelableCellEventArgs(cell));
                // A list the handler has just loaded is offered in the drop-down.
                IValueList vl = cell.Column.ValueList as IValueList;
                if (vl != null && DgvColumnOf(cell.Column) is DataGridViewComboBoxColumn combo && combo.DataSource is List<ComboItem> items && items.Count != vl.ItemCount)
                {
                    FillCombo(combo, cell.Column);
                    // Mono gives a column's new list to new cells only: the edited cell's editor would show no value.
                    DataGridViewComboBoxCell cc = (DataGridViewComboBoxCell)Dgv.CurrentCell;
                    cc.DataSource = combo.DataSource; cc.ValueMember = combo.ValueMember; cc.DisplayMember = combo.DisplayMember;
                }
            }
        }

        private void Dgv_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            if (e.Control is TextBox tb)
            {
                tb.TextChanged -= EditingText_Changed;
                tb.TextChanged += EditingText_Changed;
                UltraGridCell cell = ActiveCell;
                if (cell != null) { tb.Multiline = cell.Column.CellMultiLine == DefaultableBoolean.True; tb.CharacterCasing = cell.Column.CharacterCasing; }
            }
            // A DropDown cell takes typed text besides its list.
            if (e.Control is ComboBox cb) cb.DropDownStyle = ActiveCell?.StyleResolved == ColumnStyle.DropDown ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            RaiseEvent(nameof(AfterEnterEditMode), EventArgs.Empty);
        }

        private void EditingText_Changed(object sender, EventArgs e)
        {
            UltraGridCell cell = ActiveCell;
            if (cell != null && Dgv.IsCurrentCellInEditMode) RaiseEvent(nameof(CellChange), new CellEventArgs(cell));
        }

        // BeforeExitEditMode comes before the grid reads the edited text, so that a handler's change of
        // the text is what the cell gets (Mono's grid reads it before it raises CellValidating).
        internal override bool BeforeEditEnds()
        {
            if (!Dgv.IsCurrentCellInEditMode || _exitRaised) return true;
            _exitRaised = true;
            BeforeExitEditModeEventArgs be = new BeforeExitEditModeEventArgs(false, false);
            RaiseEvent(nameof(BeforeExitEditMode), be);
            if (be.Cancel) _exitRaised = false;
            return !be.Cancel;
        }
        private bool _exitRaised;

        private void Dgv_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (!Dgv.IsCurrentCellInEditMode) return;
            if (!BeforeEditEnds()) { e.Cancel = true; return; }
            if (Dgv.IsCurrentCellDirty)
            {
                UltraGridCell cell = ActiveCell;
                if (cell != null)
                {
                    CancelableCellEventArgs ce = new CancelableCellEventArgs(cell);
                    RaiseEvent(nameof(BeforeCellUpdate), ce);
                    if (ce.Cancel) { Dgv.CancelEdit(); RaiseEvent(nameof(AfterCellCancelUpdate), new CellEventArgs(cell)); }
                }
            }
        }

        private void Dgv_RowValidating(object sender, DataGridViewCellCancelEventArgs e)
        {
            UltraGridRow row = RowOfDgvIndex(e.RowIndex);
            if (row == null || !_dirty.Contains(row)) return;
            CancelableRowEventArgs re = new CancelableRowEventArgs(row);
            RaiseEvent(nameof(BeforeRowUpdate), re);
            if (re.Cancel)
            {
                if (RowUpdateCancelAction == RowUpdateCancelAction.RetainDataAndActivation) e.Cancel = true;
                else { Dgv.CancelEdit(); _dirty.Remove(row); RaiseEvent(nameof(AfterRowCancelUpdate), new RowEventArgs(row)); }
            }
        }

        private void Dgv_RowValidated(object sender, DataGridViewCellEventArgs e)
        {
            UltraGridRow row = RowOfDgvIndex(e.RowIndex);
            if (row == null || !_dirty.Remove(row)) return;
            // AfterRowUpdate is queued here and comes only once the message queue runs it, after
            // the move to the other row; it comes at once when the control has no handle.
            // Infragistics raises it as part of the update itself.
            BeginInvokeSafe(() => RaiseEvent(nameof(AfterRowUpdate), new RowEventArgs(row)));
        }

        private void Dgv_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            UltraGridRow row = RowOfDgvIndex(e.RowIndex);
            if (row == null) return;
            UltraGridColumn col = ColumnOfDgvIndex(e.ColumnIndex);
            if (col != null) RaiseEvent(nameof(DoubleClickCell), new DoubleClickCellEventArgs(row.Cells[col]));
            RaiseEvent(nameof(DoubleClickRow), new DoubleClickRowEventArgs(row, e.ColumnIndex >= 0 ? RowArea.Cell : RowArea.RowSelectorArea));
        }

        private void Dgv_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            UltraGridRow row = RowOfDgvIndex(e.RowIndex);
            UltraGridColumn col = ColumnOfDgvIndex(e.ColumnIndex);
            if (row != null && col != null) RaiseEvent(nameof(ClickCell), new CellEventArgs(row.Cells[col]));
        }

        private void Dgv_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex < 0 || !(Dgv.Columns[e.ColumnIndex] is DataGridViewButtonColumn)) return;
            RaiseCellButton(e.RowIndex, e.ColumnIndex);
        }

        private void RaiseCellButton(int rowIndex, int columnIndex)
        {
            UltraGridRow row = RowOfDgvIndex(rowIndex);
            UltraGridColumn col = ColumnOfDgvIndex(columnIndex);
            if (row == null || col == null) return;
            RaiseEvent(nameof(ClickCellButton), new CellEventArgs(row.Cells[col]));
            // The click added the add row's row (Mono's grid adds it when its cell is entered): a
            // button whose dialog set nothing leaves no empty row.
            if (ReferenceEquals(row, ActiveRow) && ((MonoDataGridView)Dgv).NewRowAsAdded) CancelRowUpdate(row);
        }

        private void Dgv_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            e.ThrowException = false;
            if ((e.Context & (DataGridViewDataErrorContexts.Formatting | DataGridViewDataErrorContexts.Display | DataGridViewDataErrorContexts.PreferredSize)) != 0
                && (e.Context & (DataGridViewDataErrorContexts.Commit | DataGridViewDataErrorContexts.Parsing)) == 0) return;
            UltraGridRow row = RowOfDgvIndex(e.RowIndex);
            UltraGridColumn col = ColumnOfDgvIndex(e.ColumnIndex);
            UltraGridCell cell = row != null && col != null ? row.Cells[col] : null;
            CellDataErrorEventArgs cde = new CellDataErrorEventArgs(false);
            RaiseEvent(nameof(CellDataError), cde);
            if (cde.RestoreOriginalValue && Dgv.IsCurrentCellInEditMode) Dgv.CancelEdit();
            if (!cde.RaiseErrorEvent) { e.Cancel = cde.StayInEditMode; return; }
            string text = e.Exception != null ? e.Exception.Message : "Invalid value";
            DataErrorInfo info = new DataErrorInfo(e.Exception, Dgv.EditingControl?.Text, row, cell, text);
            if (row != null) row.LastError = info;
            ErrorEventArgs ee = new ErrorEventArgs(info, text);
            RaiseEvent(nameof(Error), ee);
            if (!ee.Cancel) MessageBox.Show(FindForm(), info.ErrorText, "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            e.Cancel = cde.StayInEditMode;
        }

        private void Dgv_ColumnDisplayIndexChanged(object sender, DataGridViewColumnEventArgs e)
        {
            UltraGridColumn col = e.Column.Tag as UltraGridColumn;
            if (col == null || !Dgv.Focused) return;
            RaiseEvent(nameof(AfterColPosChanged), new AfterColPosChangedEventArgs(PosChanged.Moved, new[] { col.Header }));
        }

        private void Dgv_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            UltraGridColumn col = e.Column.Tag as UltraGridColumn;
            if (col == null || !Dgv.Focused) return;
            RaiseEvent(nameof(AfterColPosChanged), new AfterColPosChangedEventArgs(PosChanged.Sized, new[] { col.Header }));
        }

        private void Dgv_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // the DataGridView sorted the list itself: keep the columns' sort indicators in step
            UltraGridColumn col = ColumnOfDgvIndex(e.ColumnIndex);
            if (col == null || Dgv.SortedColumn == null) return;
            foreach (UltraGridColumn c in col.Band.SortedColumns.List) c.SetSortIndicatorQuiet(SortIndicator.None);
            col.Band.SortedColumns.List.Clear();
            col.Band.SortedColumns.List.Add(col);
            col.SetSortIndicatorQuiet(Dgv.SortOrder == SortOrder.Descending ? SortIndicator.Descending : SortIndicator.Ascending);
            RaiseEvent(nameof(AfterSortChange), new BandEventArgs(col.Band));
            ApplyFilters();
        }

        private void Dgv_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            Rectangle r = e.RowIndex >= -1 && e.ColumnIndex >= -1 ? Dgv.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false) : Rectangle.Empty;
            UIElement el = MainUIElement.ElementFromPoint(new Point(r.X + r.Width / 2, r.Y + r.Height / 2));
            if (el == null) return;
            ((ControlUIElementBase)MainUIElement).LastElementEntered = el;
            _lastEntered = el;
            RaiseEvent(nameof(MouseEnterElement), new UIElementEventArgs(el));
        }

        private void Dgv_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            if (_lastEntered == null) return;
            UIElement el = _lastEntered;
            _lastEntered = null;
            RaiseEvent(nameof(MouseLeaveElement), new UIElementEventArgs(el));
        }

        /// <summary>Lets the draw filter paint cells in the phases it asks for.</summary>
        private void Dgv_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            IUIElementDrawFilter filter = DrawFilter;
            // The draw filter sees only the cells of data rows here, and only in the
            // AfterDrawImageBackground and BeforeDrawChildElements phases. Infragistics offers it
            // every element, such as headers and row selectors, in every phase it asks for.
            if (filter == null || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            UltraGridRow row = RowOfDgvIndex(e.RowIndex);
            UltraGridColumn col = ColumnOfDgvIndex(e.ColumnIndex);
            if (row == null || col == null) return;
            CellUIElement el = GridElements.ForCell(row.Cells[col], e.CellBounds);
            UIElementDrawParams probe = new UIElementDrawParams(el, e.Graphics, DrawPhase.None);
            DrawPhase phases = filter.GetPhasesToFilter(ref probe);
            if (phases == DrawPhase.None) return;
            e.Paint(e.ClipBounds, DataGridViewPaintParts.Background | DataGridViewPaintParts.Border | DataGridViewPaintParts.SelectionBackground);
            if ((phases & DrawPhase.AfterDrawImageBackground) != 0)
            {
                UIElementDrawParams p = new UIElementDrawParams(el, e.Graphics, DrawPhase.AfterDrawImageBackground);
                filter.DrawElement(DrawPhase.AfterDrawImageBackground, ref p);
            }
            bool skipContent = false;
            if ((phases & DrawPhase.BeforeDrawChildElements) != 0)
            {
                UIElementDrawParams p = new UIElementDrawParams(el, e.Graphics, DrawPhase.BeforeDrawChildElements);
                skipContent = filter.DrawElement(DrawPhase.BeforeDrawChildElements, ref p);
            }
            if (!skipContent) e.Paint(e.ClipBounds, DataGridViewPaintParts.ContentForeground | DataGridViewPaintParts.ContentBackground | DataGridViewPaintParts.ErrorIcon);
            e.Handled = true;
        }

        private void Dgv_KeyDown(object sender, KeyEventArgs e)
        {
            OnKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.Delete && !Dgv.IsCurrentCellInEditMode && Dgv.SelectedRows.Count > 0 && Band0 != null && Band0.AllowDeleteResolved)
            {
                e.Handled = true;
                DeleteRows(SelectedRowsList().ToArray(), true);
            }
        }

        private void Dgv_Leave(object sender, EventArgs e)
        {
            OnLeave(e);
            // a click's handler that makes the grid control itself its active control (041's MouseUp) leaves the focus with the
            // grid (see MonoDataGridView.OnMouseUp): only a grid that has lost it then updates (a new row as it came would go)
            if (UpdateMode == UpdateMode.OnRowChangeOrLostFocus || UpdateMode == UpdateMode.OnCellChangeOrLostFocus)
                if (((MonoDataGridView)Dgv)._clicking) BeginInvokeSafe(() => { if (!ContainsFocus) UpdateData(); }); else UpdateData();
        }

        public void DisplayLayoutChanged() { ApplyLayout(); }
    }

    /// <summary>A list for drop-down cells: its band-0 rows give the values (ValueMember) and texts (DisplayMember).</summary>
    public class UltraDropDown : UltraGridBase, IValueList
    {
        // Only its list shows (in the cells it serves): the control itself stays hidden, also where it is added to a form's collection.
        public UltraDropDown() { Visible = false; }
        internal override bool ShowsData { get { return false; } }
        /// <summary>The drop-down's key: its name (the column's key it is made for).</summary>
        public string Key { get { return Name; } set { Name = value; } }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public int DropDownWidth { get; set; }
        public int MaxDropDownItems { get; set; } = 8;
        public int SelectedItemIndex { get; set; } = -1;

        private IList Items { get { return DataSource == null ? null : ListBindingHelper.GetList(DataSource, DataMember) as IList; } }
        private object Field(object item, string member)
        {
            if (item == null) return null;
            if (string.IsNullOrEmpty(member)) return item;
            PropertyDescriptor pd = TypeDescriptor.GetProperties(item).Find(member, true);
            return pd != null ? pd.GetValue(item) : null;
        }

        public int ItemCount { get { return Items?.Count ?? 0; } }
        public object GetValue(int index) { return Field(Items[index], ValueMember ?? DisplayMember); }
        public string GetText(int index) { return Convert.ToString(Field(Items[index], DisplayMember ?? ValueMember), CultureInfo.CurrentCulture); }
        public string GetText(object dataValue, ref int index)
        {
            IList items = Items;
            if (items != null)
                for (int i = 0; i < items.Count; i++)
                {
                    object v = Field(items[i], ValueMember ?? DisplayMember);
                    if (Equals(v, dataValue) || (v != null && dataValue != null && Convert.ToString(v) == Convert.ToString(dataValue))) { index = i; return GetText(i); }
                }
            index = -1;
            return null;
        }
    }
}
