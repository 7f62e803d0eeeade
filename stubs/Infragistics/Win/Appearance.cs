// Stand-in for Infragistics.Win appearances (not served by any registry), written from the project's calls.
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using Infragistics.Shared;

namespace Infragistics.Win
{
    /// <summary>Font settings of an appearance; DefaultableBoolean.Default leaves the owner's font.</summary>
    public class FontData : SubObjectBase
    {
        private string _name;
        private float _size;
        private DefaultableBoolean _bold, _italic, _strikeout, _underline;
        public string Name { get { return _name; } set { _name = value; NotifyChanged(); } }
        public float SizeInPoints { get { return _size; } set { _size = value; NotifyChanged(); } }
        public DefaultableBoolean Bold { get { return _bold; } set { _bold = value; NotifyChanged(); } }
        public DefaultableBoolean Italic { get { return _italic; } set { _italic = value; NotifyChanged(); } }
        public DefaultableBoolean Strikeout { get { return _strikeout; } set { _strikeout = value; NotifyChanged(); } }
        public DefaultableBoolean Underline { get { return _underline; } set { _underline = value; NotifyChanged(); } }

        internal bool IsSet
        {
            get { return !string.IsNullOrEmpty(_name) || _size > 0 || _bold != DefaultableBoolean.Default || _italic != DefaultableBoolean.Default || _strikeout != DefaultableBoolean.Default || _underline != DefaultableBoolean.Default; }
        }

        internal void CopyFrom(FontData other)
        {
            _name = other._name; _size = other._size; _bold = other._bold; _italic = other._italic; _strikeout = other._strikeout; _underline = other._underline;
        }

        /// <summary>The font these settings give over a base font, or Nothing when nothing is set.</summary>
        internal Font CreateFont(Font baseFont)
        {
            if (!IsSet) return null;
            if (baseFont == null) baseFont = System.Windows.Forms.Control.DefaultFont;
            FontStyle style = baseFont.Style;
            style = Apply(style, FontStyle.Bold, _bold);
            style = Apply(style, FontStyle.Italic, _italic);
            style = Apply(style, FontStyle.Strikeout, _strikeout);
            style = Apply(style, FontStyle.Underline, _underline);
            return new Font(string.IsNullOrEmpty(_name) ? baseFont.FontFamily.Name : _name, _size > 0 ? _size : baseFont.SizeInPoints, style);
        }

        private static FontStyle Apply(FontStyle style, FontStyle flag, DefaultableBoolean value)
        {
            if (value == DefaultableBoolean.True) return style | flag;
            if (value == DefaultableBoolean.False) return style & ~flag;
            return style;
        }

    }

    /// <summary>Common base of appearances.</summary>
    public abstract class AppearanceBase : SubObjectBase
    {
        public abstract Color BackColor { get; set; }
        public abstract Color ForeColor { get; set; }
    }

    /// <summary>Colours, font, alignment and image of an element; the grid maps them onto cell styles.</summary>
    public class Appearance : AppearanceBase
    {
        private Color _backColor = Color.Empty, _backColor2 = Color.Empty, _foreColor = Color.Empty, _borderColor = Color.Empty;
        private Color _foreColorDisabled = Color.Empty, _backColorDisabled2 = Color.Empty;
        private HAlign _textHAlign; private VAlign _textVAlign;
        private object _image; private Image _imageBackground;
        private FontData _fontData;

        public Appearance() { }
        public Appearance(string key) { Key = key; }

        public string Key { get; set; }
        public override Color BackColor { get { return _backColor; } set { _backColor = value; NotifyChanged(); } }
        public Color BackColor2 { get { return _backColor2; } set { _backColor2 = value; NotifyChanged(); } }
        public override Color ForeColor { get { return _foreColor; } set { _foreColor = value; NotifyChanged(); } }
        public Color BorderColor { get { return _borderColor; } set { _borderColor = value; NotifyChanged(); } }
        public Color ForeColorDisabled { get { return _foreColorDisabled; } set { _foreColorDisabled = value; NotifyChanged(); } }
        public Color BackColorDisabled2 { get { return _backColorDisabled2; } set { _backColorDisabled2 = value; NotifyChanged(); } }
        /// <summary>
        /// In this stub, BackGradientStyle, BackGradientAlignment, TextTrimming, ImageHAlign,
        /// ImageVAlign and ImageBackgroundStyle are plain auto-properties that raise no change
        /// notification, unlike Infragistics, where setting an appearance property notifies its
        /// owner.
        /// </summary>
        public GradientStyle BackGradientStyle { get; set; }
        public GradientAlignment BackGradientAlignment { get; set; }
        public TextTrimming TextTrimming { get; set; }
        public HAlign TextHAlign { get { return _textHAlign; } set { _textHAlign = value; NotifyChanged(); } }
        public VAlign TextVAlign { get { return _textVAlign; } set { _textVAlign = value; NotifyChanged(); } }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }
        public string TextHAlignAsString { get { return _textHAlign.ToString(); } set { HAlign h; if (Enum.TryParse(value, true, out h)) TextHAlign = h; } }
        public object Image { get { return _image; } set { _image = value; NotifyChanged(); } }
        public Image ImageBackground { get { return _imageBackground; } set { _imageBackground = value; NotifyChanged(); } }
        public ImageBackgroundStyle ImageBackgroundStyle { get; set; }

        public FontData FontData
        {
            get
            {
                if (_fontData == null) { _fontData = new FontData(); _fontData.SubObjectChanged += (s, e) => NotifyChanged(); }
                return _fontData;
            }
        }
        public bool HasFontData { get { return _fontData != null && _fontData.IsSet; } }

        public void ResetBackColor() { BackColor = Color.Empty; }
        public void ResetForeColor() { ForeColor = Color.Empty; }
        /// <summary>
        /// Reset in this stub leaves ImageHAlign, ImageVAlign, BackGradientAlignment and
        /// ImageBackgroundStyle unchanged, unlike Infragistics' Appearance.Reset, which returns
        /// every property of the appearance to its default.
        /// </summary>
        public void Reset()
        {
            _backColor = _backColor2 = _foreColor = _borderColor = _foreColorDisabled = _backColorDisabled2 = Color.Empty;
            _textHAlign = HAlign.Default; _textVAlign = VAlign.Default; _image = null; _imageBackground = null; _fontData = null;
            BackGradientStyle = GradientStyle.Default; TextTrimming = TextTrimming.Default;
            NotifyChanged();
        }

        internal bool IsEmpty
        {
            get { return _backColor.IsEmpty && _foreColor.IsEmpty && _textHAlign == HAlign.Default && _textVAlign == VAlign.Default && !HasFontData && _image == null; }
        }

        /// <summary>Copies what is set here into data whose properties are still unset (lower priority last).</summary>
        internal void MergeInto(AppearanceData data)
        {
            if (data.BackColor.IsEmpty) data.BackColor = _backColor;
            if (data.ForeColor.IsEmpty) data.ForeColor = _foreColor;
            if (data.BorderColor.IsEmpty) data.BorderColor = _borderColor;
            if (data.TextHAlign == HAlign.Default) data.TextHAlign = _textHAlign;
            if (data.TextVAlign == VAlign.Default) data.TextVAlign = _textVAlign;
            if (data.Image == null) data.Image = _image;
            if (HasFontData)
            {
                FontData f = data.FontData;
                if (string.IsNullOrEmpty(f.Name)) f.Name = _fontData.Name;
                if (f.SizeInPoints <= 0) f.SizeInPoints = _fontData.SizeInPoints;
                if (f.Bold == DefaultableBoolean.Default) f.Bold = _fontData.Bold;
                if (f.Italic == DefaultableBoolean.Default) f.Italic = _fontData.Italic;
                if (f.Strikeout == DefaultableBoolean.Default) f.Strikeout = _fontData.Strikeout;
                if (f.Underline == DefaultableBoolean.Default) f.Underline = _fontData.Underline;
            }
        }

        public override bool Equals(object obj) { return ReferenceEquals(this, obj); }
        public override int GetHashCode() { return base.GetHashCode(); }
    }

    /// <summary>Resolved appearance values.</summary>
    public class AppearanceData
    {
        private FontData _fontData;
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public HAlign TextHAlign { get; set; }
        public VAlign TextVAlign { get; set; }
        public object Image { get; set; }
        public FontData FontData { get { return _fontData ?? (_fontData = new FontData()); } }
    }

    /// <summary>Named appearances of a layout.</summary>
    public class AppearancesCollection : IEnumerable
    {
        private readonly List<Appearance> _items = new List<Appearance>();
        public int Count { get { return _items.Count; } }
        public Appearance Add(string key)
        {
            Appearance a = new Appearance(key);
            _items.Add(a);
            return a;
        }
        public int Add(Appearance appearance) { _items.Add(appearance); return _items.Count - 1; }
        public void Clear() { _items.Clear(); }
        public bool Exists(string key) { return _items.Exists(a => string.Equals(a.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public Appearance this[int index] { get { return _items[index]; } }
        public Appearance this[string key]
        {
            get
            {
                Appearance a = _items.Find(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase));
                if (a == null) throw new ArgumentException("Key not found: " + key);
                return a;
            }
        }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }
}
