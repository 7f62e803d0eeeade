// Stand-in for Infragistics.Win.UltraWinEditors (not served by any registry), written from the project's calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    /// <summary>A cell editor that edits with a control of the caller's.</summary>
    public class UltraControlContainerEditor : Component
    {
        /// <summary>
        /// The stub only stores these two controls and never hosts them, while the Infragistics
        /// editor edits a cell with EditingControl and draws cells with RenderingControl.
        /// </summary>
        public Control EditingControl { get; set; }
        public Control RenderingControl { get; set; }
    }

    /// <summary>A date editor whose Value may be Nothing: a DateTimePicker with a check box for "no date".</summary>
    public class UltraDateTimeEditor : Control, ISupportInitialize
    {
        private readonly DateTimePicker _picker = new DateTimePicker();

        public UltraDateTimeEditor()
        {
            _picker.Dock = DockStyle.Fill;
            _picker.ShowCheckBox = true;
            _picker.Format = DateTimePickerFormat.Short;
            _picker.KeyDown += (s, e) => OnKeyDown(e);
            _picker.KeyPress += (s, e) => OnKeyPress(e);
            _picker.KeyUp += (s, e) => OnKeyUp(e);
            _picker.DoubleClick += (s, e) => OnDoubleClick(e);
            _picker.ValueChanged += (s, e) => OnValueChanged(e);
            Controls.Add(_picker);
            Size = new Size(120, 21);
        }

        public event EventHandler ValueChanged;
        protected virtual void OnValueChanged(EventArgs e) { ValueChanged?.Invoke(this, e); }

        public object Value
        {
            get { return _picker.Checked ? (object)_picker.Value : null; }
            set
            {
                if (value == null || value == DBNull.Value) { _picker.Checked = false; }
                else { _picker.Value = Convert.ToDateTime(value); _picker.Checked = true; }
            }
        }

        public DateTime DateTime { get { return _picker.Value; } set { _picker.Value = value; } }

        public override string Text
        {
            get { return _picker.Checked ? _picker.Text : ""; }
            set
            {
                DateTime d;
                if (string.IsNullOrEmpty(value)) _picker.Checked = false;
                else if (DateTime.TryParse(value, out d)) { _picker.Value = d; _picker.Checked = true; }
            }
        }

        public override Color BackColor { get { return base.BackColor; } set { base.BackColor = value; _picker.BackColor = value; } }
        public override Color ForeColor { get { return base.ForeColor; } set { base.ForeColor = value; _picker.ForeColor = value; } }
        public new bool Focus() { return _picker.Focus(); }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A group of option buttons built from value list items; Value is the checked item's DataValue.</summary>
    public class UltraOptionSet : Panel, ISupportInitialize
    {
        private readonly ValueList _list = new ValueList();
        private object _value;
        private int _spacingH, _spacingV;
        private bool _initializing;

        public UltraOptionSet()
        {
            _list.ValueListItems.Changed = Rebuild;
            AutoScroll = true;
        }

        public event EventHandler ValueChanged;

        public ValueListItemsCollection Items { get { return _list.ValueListItems; } }
        public int ItemSpacingHorizontal { get { return _spacingH; } set { _spacingH = value; Rebuild(); } }
        public int ItemSpacingVertical { get { return _spacingV; } set { _spacingV = value; Rebuild(); } }

        public int CheckedIndex
        {
            get { for (int i = 0; i < Items.Count; i++) if (Equals(Items[i].DataValue, _value)) return i; return -1; }
            set { Value = value >= 0 && value < Items.Count ? Items[value].DataValue : null; }
        }
        public ValueListItem CheckedItem { get { int i = CheckedIndex; return i >= 0 ? Items[i] : null; } }

        public object Value
        {
            get { return _value; }
            set
            {
                _value = value;
                foreach (Control c in Controls)
                    if (c is RadioButton rb) rb.Checked = ItemEquals(rb.Tag, value);
                ValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        private static bool ItemEquals(object a, object b)
        {
            if (Equals(a, b)) return true;
            if (a == null || b == null || a == DBNull.Value || b == DBNull.Value) return false;
            return a.ToString() == b.ToString();
        }

        private void Rebuild()
        {
            if (_initializing) return;
            SuspendLayout();
            Controls.Clear();
            int y = _spacingV;
            foreach (ValueListItem item in Items)
            {
                RadioButton rb = new RadioButton { Text = item.DisplayText, Tag = item.DataValue, AutoSize = true, Location = new Point(_spacingH, y) };
                rb.Checked = ItemEquals(item.DataValue, _value);
                rb.CheckedChanged += (s, e) => { RadioButton r = (RadioButton)s; if (r.Checked) { _value = r.Tag; ValueChanged?.Invoke(this, EventArgs.Empty); } };
                Controls.Add(rb);
                y += rb.PreferredSize.Height + _spacingV;
            }
            ResumeLayout();
        }

        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; Rebuild(); }
    }
}
