// Stand-in for Infragistics.Win.UltraWinGrid (see UltraGrid.cs): the rows of a multi-band grid's child band.
// The real grid nests a band-1 row list under each expanded band-0 row; here a grid with ViewStyle MultiBand
// shows the child rows of the active band-0 row in a second DataGridView below it, bound to the row's child view, and
// raises the grid's own events (InitializeRow, AfterRowActivate, BeforeCellListDropDown, AfterCellUpdate, AfterSelectChange,
// SelectionDrag) for them.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public abstract partial class UltraGridBase
    {
        private DataGridView _childDgv;
        private UltraGridBand _childBand;
        private UltraGridRow _childParent;

        /// <summary>Binds the child view to the first child band of band 0 (only in a MultiBand layout).</summary>
        private void BindChildBand()
        {
            // Only the first visible band whose parent is band 0 gets a view here, and it shows
            // the children of the current band-0 row alone; other child bands of band 0 and any
            // deeper bands are never shown, whereas the library nests every child band's rows
            // under each expanded parent row.
            UltraGridBand band = ShowsData && Dgv.DataSource != null && _layout.ViewStyle == ViewStyle.MultiBand
                ? _layout.Bands.List.Find(b => b.ParentBand != null && b.ParentBand == Band0 && !b.Hidden) : null;
            if (band == null) { if (_childDgv != null) _childDgv.Visible = false; _childBand = null; return; }
            if (_childDgv == null)
            {
                _childDgv = new MonoDataGridView
                {
                    Dock = DockStyle.Bottom, Height = Math.Max(80, Height / 3), AutoGenerateColumns = false,
                    AllowUserToDeleteRows = false, BackgroundColor = SystemColors.Window, SelectionMode = DataGridViewSelectionMode.RowHeaderSelect,
                };
                Controls.Add(new Splitter { Dock = DockStyle.Bottom });
                Controls.Add(_childDgv);
                _childDgv.DataBindingComplete += (s, e) => InitializeChildRows();
                // the rows of one band are selected at a time; Selected.Rows holds the child view's too
                _childDgv.SelectionChanged += (s, e) => { if (_childDgv.SelectedRows.Count > 0) Unselect(Dgv); };
                Dgv.SelectionChanged += (s, e) => { if (Dgv.SelectedRows.Count > 0) Unselect(_childDgv); };
                HookSelection(_childDgv);
                Dgv.CurrentCellChanged += (s, e) => ShowChildRows();
                _childDgv.CurrentCellChanged += (s, e) => ActivateChildRow();
                _childDgv.Enter += (s, e) => ActivateChildRow();
                Dgv.Enter += (s, e) => { if (_childActiveRow != null && _childActiveRow.Band == _childBand) { _childActiveRow = null; Raise(AfterRowActivate, GridEventIds.AfterRowActivate); } };
                _childDgv.CellBeginEdit += ChildDgv_CellBeginEdit;
                _childDgv.EditingControlShowing += (s, e) => { if (e.Control is ComboBox cb) cb.DropDownStyle = ChildCell(_childDgv.CurrentCell)?.StyleResolved == ColumnStyle.DropDown ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList; };
                _childDgv.CurrentCellDirtyStateChanged += (s, e) => { if (_childDgv.CurrentCell is DataGridViewComboBoxCell && _childDgv.IsCurrentCellDirty) _childDgv.CommitEdit(DataGridViewDataErrorContexts.Commit); };
                _childDgv.CellValueChanged += ChildDgv_CellValueChanged;
                // A bad value in the child view is dropped silently here, and the grid's Error
                // event is not raised, unlike the library, which reports data errors through that
                // event.
                _childDgv.DataError += (s, e) => e.ThrowException = false;
                _childDgv.KeyDown += (s, e) =>
                {
                    if (e.KeyCode != Keys.Delete || _childDgv.IsCurrentCellInEditMode || _childDgv.SelectedRows.Count == 0 || !_childBand.AllowDeleteResolved) return;
                    List<UltraGridRow> rows = new List<UltraGridRow>();
                    foreach (DataGridViewRow r in _childDgv.SelectedRows) { UltraGridRow row = ChildRowOfDgvIndex(r.Index); if (row != null) rows.Add(row); }
                    e.Handled = true;
                    DeleteRows(rows.ToArray(), true);
                };
            }
            _childDgv.Visible = true;
            _childDgv.RowHeadersVisible = Dgv.RowHeadersVisible;
            _childDgv.AutoSizeColumnsMode = Dgv.AutoSizeColumnsMode;
            if (_childBand != band)
            {
                _childBand = band;
                _childParent = null;
                _childDgv.DataSource = null;
                _childDgv.Columns.Clear();
            }
            foreach (UltraGridColumn c in band.Columns) SyncChildColumn(c);
            ShowChildRows();
        }

        // the child view lists the child rows of band 0's current row (its relation's DataView)
        private void ShowChildRows()
        {
            if (_childBand == null || _building) return;
            UltraGridRow parent = Dgv.CurrentRow != null && !Dgv.CurrentRow.IsNewRow && Dgv.CurrentRow.Index >= 0 ? Wrap(Dgv.CurrentRow) : null;
            if (!ReferenceEquals(parent, _childParent) || (_childDgv.DataSource == null) != (parent == null))
            {
                EndChildEdit();
                _childParent = parent;
                _childDgv.DataSource = parent?.ListObject == null ? null : _childBand.RelationDescriptor?.GetValue(parent.ListObject);
            }
            _childDgv.AllowUserToAddRows = _childBand.AllowAddNewResolved && _childDgv.DataSource is IBindingList bl && bl.AllowNew;
        }

        private CurrencyManager ChildCurrencyManager
        {
            get { try { return _childDgv?.DataSource == null ? null : _childDgv.BindingContext?[_childDgv.DataSource] as CurrencyManager; } catch (Exception) { return null; } }
        }

        /// <summary>Creates or updates the child view's column of a child-band column: a drop-down style gets a list cell.</summary>
        private void SyncChildColumn(UltraGridColumn column)
        {
            DataGridViewColumn dc = null;
            foreach (DataGridViewColumn x in _childDgv.Columns) if (ReferenceEquals(x.Tag, column)) dc = x;
            ColumnStyle st = column.StyleResolved;
            bool list = st == ColumnStyle.DropDown || st == ColumnStyle.DropDownList || st == ColumnStyle.DropDownValidate;
            Type want = list ? typeof(DataGridViewComboBoxColumn) : typeof(DataGridViewTextBoxColumn);
            if (dc == null || dc.GetType() != want)
            {
                DataGridViewColumn n = (DataGridViewColumn)Activator.CreateInstance(want);
                n.Name = column.Key;
                n.Tag = column;
                if (column.IsBound) n.DataPropertyName = column.Key;
                if (n is DataGridViewComboBoxColumn combo) { combo.CellTemplate = new ValueListComboCell(); FillCombo(combo, column); }
                else n.CellTemplate = new TextCell();
                int index = dc != null ? dc.Index : Math.Min(column.Index, _childDgv.Columns.Count);
                if (dc != null) _childDgv.Columns.Remove(dc);
                _childDgv.Columns.Insert(Math.Max(0, Math.Min(index, _childDgv.Columns.Count)), n);
                dc = n;
            }
            dc.HeaderText = column.Header.Caption;
            dc.Visible = !column.Hidden;
            dc.ReadOnly = column.CellActivation != Activation.AllowEdit || !column.Band.AllowUpdateResolved;
        }

        internal UltraGridRow ChildRowOfDgvIndex(int index)
        {
            if (_childBand == null || index < 0 || index >= _childDgv.Rows.Count || _childDgv.Rows[index].IsNewRow) return null;
            object item = _childDgv.Rows[index].DataBoundItem;
            return item == null || _childParent == null ? null : RowOfItem(_childBand, item, _childParent);
        }

        private UltraGridCell ChildCell(DataGridViewCell c)
        {
            UltraGridRow row = c == null ? null : ChildRowOfDgvIndex(c.RowIndex);
            return row != null && _childDgv.Columns[c.ColumnIndex].Tag is UltraGridColumn col ? row.Cells[col] : null;
        }

        // each child row shown gets InitializeRow, then its cells' activation and value lists
        private void InitializeChildRows()
        {
            for (int i = 0; i < _childDgv.Rows.Count; i++) InitializeChildRow(i, false);
        }

        private void InitializeChildRow(int index, bool reInit)
        {
            UltraGridRow row = ChildRowOfDgvIndex(index);
            if (row == null) return;
            FireInitializeRow(row, reInit);
            foreach (DataGridViewCell c in _childDgv.Rows[index].Cells)
            {
                UltraGridCell cell = ChildCell(c);
                if (cell == null) continue;
                bool off = cell.ActivationResolved != Activation.AllowEdit || cell.Hidden;
                c.ReadOnly = off || _childDgv.Columns[c.ColumnIndex].ReadOnly;
                c.Style.ForeColor = off ? SystemColors.GrayText : Color.Empty;
                if (c is DataGridViewComboBoxCell cc) FillChildCellList(cc, cell);
            }
        }

        // a combo cell offers its cell's value list, and its own value where the list lacks it (typed text)
        private static void FillChildCellList(DataGridViewComboBoxCell cc, UltraGridCell cell)
        {
            List<ComboItem> items = new List<ComboItem>();
            if (cell.ValueList is IValueList vl) for (int i = 0; i < vl.ItemCount; i++) items.Add(new ComboItem { DataValue = vl.GetValue(i), DisplayText = vl.GetText(i) });
            object v = cell.Value;
            if (v != null && v != DBNull.Value && !items.Exists(i => Equals(i.DataValue, v))) items.Add(new ComboItem { DataValue = v, DisplayText = Convert.ToString(v) });
            cc.DataSource = items; cc.ValueMember = "DataValue"; cc.DisplayMember = "DisplayText";
        }

        private void ActivateChildRow()
        {
            if (_childDgv.CurrentCell == null || !_childDgv.Focused && !_childDgv.ContainsFocus) return;
            UltraGridRow row = ChildRowOfDgvIndex(_childDgv.CurrentCell.RowIndex);
            if (row == null || ReferenceEquals(row, _childActiveRow)) return;
            _childActiveRow = row;
            Raise(AfterRowActivate, GridEventIds.AfterRowActivate);
        }

        private void ChildDgv_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            UltraGridCell cell = ChildCell(_childDgv.CurrentCell);
            if (cell == null) return;
            if (cell.ActivationResolved != Activation.AllowEdit || cell.Hidden) { e.Cancel = true; return; }
            CancelEventArgs ce = new CancelEventArgs();
            Raise(BeforeEnterEditMode, ce, null);
            if (ce.Cancel) { e.Cancel = true; return; }
            if (!(_childDgv.CurrentCell is DataGridViewComboBoxCell cc)) return;
            CancelableCellEventArgs le = new CancelableCellEventArgs(cell);
            // BeforeCellListDropDown is raised when editing begins, and the Cancel a handler sets
            // on it is never read, so the list is filled and can still open; in the library the
            // event comes as the list is about to drop down, and cancelling it keeps the list
            // closed.
            Raise(BeforeCellListDropDown, le, null);
            FillChildCellList(cc, cell);
        }

        private void ChildDgv_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            UltraGridCell cell = e.RowIndex >= 0 && e.ColumnIndex >= 0 ? ChildCell(_childDgv.Rows[e.RowIndex].Cells[e.ColumnIndex]) : null;
            if (cell == null) return;
            Raise(AfterCellUpdate, new CellEventArgs(cell), GridEventIds.AfterCellUpdate);
            if (IsHandleCreated) BeginInvoke((MethodInvoker)(() => { if (e.RowIndex < _childDgv.Rows.Count) InitializeChildRow(e.RowIndex, true); }));
        }

        // the child row being edited is written to its table with the grid's own rows
        private void EndChildEdit()
        {
            if (_childDgv == null || !_childDgv.Visible) return;
            if (_childDgv.IsCurrentCellInEditMode) _childDgv.EndEdit();
            try { ChildCurrencyManager?.EndCurrentEdit(); } catch (Exception) { }
        }
    }
}
