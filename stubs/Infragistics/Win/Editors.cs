// Stand-in for Infragistics.Win embeddable editors (not served by any registry), written from the project's calls.
// A grid cell in edit mode is edited by the DataGridView's own editing control; these editors wrap it.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public class EditorDataFilterConvertArgs
    {
        public EditorDataFilterConvertArgs(object value, ConversionDirection direction) { Value = value; Direction = direction; }
        public object Value { get; }
        public ConversionDirection Direction { get; }
        public bool Handled { get; set; }
    }

    /// <summary>Converts values between a cell's owner (the data) and its editor.</summary>
    public interface IEditorDataFilter
    {
        object Convert(EditorDataFilterConvertArgs args);
    }

    public class EmbeddableEditorBase
    {
        /// <summary>The control that edits now (set by the grid while a cell is in edit mode).</summary>
        internal Func<Control> EditingControlSource;
        internal Func<object> ValueSource;
        internal Action<object> ValueSink;
        internal Func<bool> ExitEditModeAction;
        internal Func<Type> DataTypeSource;

        internal TextBoxBase EditingTextBox { get { return EditingControlSource?.Invoke() as TextBoxBase; } }

        public IEditorDataFilter DataFilter { get; set; }
        public bool IsInEditMode { get { return EditingControlSource?.Invoke() != null; } }

        public object Value
        {
            get { Control c = EditingControlSource?.Invoke(); if (c != null) return c.Text; return ValueSource?.Invoke(); }
            set { Control c = EditingControlSource?.Invoke(); if (c != null) c.Text = Convert.ToString(value); else ValueSink?.Invoke(value); }
        }
        public string CurrentEditText { get { Control c = EditingControlSource?.Invoke(); return c != null ? c.Text : Convert.ToString(ValueSource?.Invoke()); } }
        /// <summary>True when the edited text fits the type of the owner's values (no text stands for no value).</summary>
        public bool IsValid
        {
            get
            {
                Type t = DataTypeSource?.Invoke();
                string text = CurrentEditText;
                if (t == null || t == typeof(string) || t == typeof(object) || string.IsNullOrEmpty(text)) return true;
                try { TypeDescriptor.GetConverter(t).ConvertFromString(null, CultureInfo.CurrentCulture, text); return true; }
                catch (Exception) { return false; }
            }
        }
        public int SelectionStart
        {
            get { TextBoxBase t = EditingTextBox; return t != null ? t.SelectionStart : 0; }
            set { TextBoxBase t = EditingTextBox; if (t != null) t.SelectionStart = value; }
        }
        public int SelectionLength
        {
            get { TextBoxBase t = EditingTextBox; return t != null ? t.SelectionLength : 0; }
            set { TextBoxBase t = EditingTextBox; if (t != null) t.SelectionLength = value; }
        }
        public bool ExitEditMode(bool forceExit, bool applyChanges) { return ExitEditModeAction == null || ExitEditModeAction(); }
        public bool ExitEditMode() { return ExitEditMode(false, true); }
        public bool ExitEditMode(bool forceExit) { return ExitEditMode(forceExit, true); }
        public void GetEditStatus(ref EmbeddableUIElementBase element, ref bool editable)
        {
            editable = IsInEditMode && !(EditingTextBox?.ReadOnly ?? false);
            element = null;
        }

        internal object ToEditor(object value)
        {
            if (DataFilter == null) return value;
            EditorDataFilterConvertArgs a = new EditorDataFilterConvertArgs(value, ConversionDirection.OwnerToEditor);
            object r = DataFilter.Convert(a);
            return a.Handled ? r : value;
        }
        internal object ToOwner(object value)
        {
            if (DataFilter == null) return value;
            EditorDataFilterConvertArgs a = new EditorDataFilterConvertArgs(value, ConversionDirection.EditorToOwner);
            object r = DataFilter.Convert(a);
            return a.Handled ? r : value;
        }
    }

    /// <summary>The text box of a text editor: the grid's editing text box while a cell is edited.</summary>
    public class EmbeddableTextBox
    {
        private readonly EmbeddableEditorBase _editor;
        private bool _multiline, _wordWrap = true;
        internal EmbeddableTextBox(EmbeddableEditorBase editor) { _editor = editor; }
        private TextBoxBase Box { get { return _editor.EditingTextBox; } }
        public string Text { get { return Box != null ? Box.Text : _editor.CurrentEditText; } set { if (Box != null) Box.Text = value; else _editor.Value = value; } }
        public int SelectionStart { get { return _editor.SelectionStart; } set { _editor.SelectionStart = value; } }
        public int SelectionLength { get { return _editor.SelectionLength; } set { _editor.SelectionLength = value; } }
        public bool Multiline { get { return Box != null ? Box.Multiline : _multiline; } set { _multiline = value; if (Box != null) Box.Multiline = value; } }
        public bool WordWrap { get { return Box is TextBox tb ? tb.WordWrap : _wordWrap; } set { _wordWrap = value; if (Box is TextBox tb) tb.WordWrap = value; } }
        public void SelectAll() { Box?.SelectAll(); }
    }

    public class EditorWithText : EmbeddableEditorBase
    {
        private EmbeddableTextBox _textBox;
        public EmbeddableTextBox TextBox { get { return _textBox ?? (_textBox = new EmbeddableTextBox(this)); } }
    }

    /// <summary>Shows cells as check boxes.</summary>
    public class CheckEditor : EmbeddableEditorBase
    {
        public ContentAlignment CheckAlign { get; set; } = ContentAlignment.MiddleCenter;
    }

    /// <summary>Shows and picks colours (the data filter converts stored values).</summary>
    public class ColorPickerEditor : EmbeddableEditorBase { }

    /// <summary>Shows images held in cells.</summary>
    public class EmbeddableImageRenderer : EmbeddableEditorBase { }
}
