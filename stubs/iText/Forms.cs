// Stand-in for iText 7's PDF objects and forms (iText.Kernel.Pdf: PdfObject, PdfName, PdfString,
// PdfDictionary, PdfObjectWrapper, PdfCatalog; iText.Forms: PdfAcroForm; iText.Forms.Fields: the
// form field types). Objects and fields wrap the dictionaries of the PDFsharp document; text field
// values are set through PDFsharp, which draws their appearance.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Pdf.Advanced;
using Sharp = PdfSharp.Pdf;

namespace iText.Kernel.Pdf
{
    public abstract class PdfObject
    {
        public virtual bool IsDictionary() { return false; }
        public virtual bool IsString() { return false; }

        internal abstract Sharp.PdfItem ToSharp();

        /// <summary>The wrapper of a PDFsharp item (references resolved), or null.</summary>
        internal static PdfObject FromSharp(Sharp.PdfItem item)
        {
            if (item is PdfReference reference) item = reference.Value;
            if (item is Sharp.PdfString s) return new PdfString(s.Value);
            if (item is Sharp.PdfName n) return new PdfName(n.Value.Substring(1));
            if (item is Sharp.PdfDictionary d) return new PdfDictionary(d);
            return item == null ? null : new PdfOtherObject(item);
        }
    }

    /// <summary>Any other object (number, array ...): passed through unchanged.</summary>
    internal sealed class PdfOtherObject : PdfObject
    {
        private readonly Sharp.PdfItem _item;
        internal PdfOtherObject(Sharp.PdfItem item) { _item = item; }
        internal override Sharp.PdfItem ToSharp() { return _item; }
    }

    public class PdfName : PdfObject
    {
        public static readonly PdfName Tx = new PdfName("Tx");
        public static readonly PdfName Ch = new PdfName("Ch");
        public static readonly PdfName Btn = new PdfName("Btn");
        public static readonly PdfName Sig = new PdfName("Sig");
        public static readonly PdfName TU = new PdfName("TU");

        internal readonly string Value;
        public PdfName(string value) { Value = value; }

        /// <summary>The key in PDFsharp's dictionaries, with its leading slash.</summary>
        internal string Key { get { return "/" + Value; } }

        internal override Sharp.PdfItem ToSharp() { return new Sharp.PdfName(Key); }
        public override bool Equals(object obj) { return obj is PdfName other && other.Value == Value; }
        public override int GetHashCode() { return Value.GetHashCode(); }
        public override string ToString() { return Key; }
    }

    public class PdfString : PdfObject
    {
        private readonly string _value;
        public PdfString(string value) { _value = value ?? ""; }

        public string GetValue() { return _value; }
        public override bool IsString() { return true; }

        /// <summary>Text beyond ASCII is stored as Unicode.</summary>
        internal override Sharp.PdfItem ToSharp()
        {
            return _value.Any(c => c > 127) ? new Sharp.PdfString(_value, Sharp.PdfStringEncoding.Unicode) : new Sharp.PdfString(_value);
        }

        public override string ToString() { return _value; }
    }

    public class PdfDictionary : PdfObject
    {
        internal readonly Sharp.PdfDictionary Inner;
        public PdfDictionary() { Inner = new Sharp.PdfDictionary(); }
        internal PdfDictionary(Sharp.PdfDictionary inner) { Inner = inner; }

        public override bool IsDictionary() { return true; }
        internal override Sharp.PdfItem ToSharp() { return Inner; }

        public PdfObject Get(PdfName key) { return FromSharp(Inner.Elements[key.Key]); }
        public PdfString GetAsString(PdfName key) { return Get(key) as PdfString; }
        public void Put(PdfName key, PdfObject value) { Inner.Elements[key.Key] = value.ToSharp(); }
        public ICollection<PdfName> KeySet() { return Inner.Elements.Keys.Select(k => new PdfName(k.Substring(1))).ToList(); }
        public int Size() { return Inner.Elements.Count; }
    }

    public class PdfObjectWrapper<T> where T : PdfObject
    {
        private readonly T _pdfObject;
        protected PdfObjectWrapper(T pdfObject) { _pdfObject = pdfObject; }
        public T GetPdfObject() { return _pdfObject; }
    }

    public class PdfCatalog : PdfObjectWrapper<PdfDictionary>
    {
        internal PdfCatalog(PdfDictionary catalog) : base(catalog) { }
        public PdfCatalog Put(PdfName key, PdfObject value) { GetPdfObject().Put(key, value); return this; }
    }

    public partial class PdfPage
    {
        /// <summary>The document of the page and its number, counted from 1.</summary>
        internal PdfDocument Owner;
        internal int Number;
    }

    public partial class PdfReader : IDisposable
    {
        public void Dispose() { }
    }

    public partial class PdfDocument : IDisposable
    {
        /// <summary>The bytes the document was read from (text extraction reads them with PdfPig).</summary>
        internal byte[] Source;
        private UglyToad.PdfPig.PdfDocument _pig;

        internal UglyToad.PdfPig.PdfDocument Pig
        {
            get { return _pig ?? (_pig = UglyToad.PdfPig.PdfDocument.Open(Source)); }
        }

        public PdfCatalog GetCatalog() { return new PdfCatalog(new PdfDictionary(Document.Internals.Catalog)); }

        public void Dispose()
        {
            Close();
            _pig?.Dispose();
        }
    }
}

namespace iText.Forms
{
    using iText.Forms.Fields;
    using iText.Kernel.Pdf;

    public class PdfAcroForm
    {
        private readonly Sharp.PdfDictionary _form;
        private readonly Sharp.AcroForms.PdfAcroForm _sharpForm;

        private PdfAcroForm(Sharp.AcroForms.PdfAcroForm form) { _form = form; _sharpForm = form; }

        /// <summary>The form of the document, or null if it has none (a form is never created here).</summary>
        public static PdfAcroForm GetAcroForm(PdfDocument document, bool createIfNotExist)
        {
            Sharp.AcroForms.PdfAcroForm form = document.Document.AcroForm;
            return form == null ? null : new PdfAcroForm(form);
        }

        /// <summary>All fields, parents and kids, by their full names ("parent.kid") in document order.</summary>
        public IDictionary<string, PdfFormField> GetAllFormFields()
        {
            var fields = new Dictionary<string, PdfFormField>();
            Sharp.PdfArray array = _form.Elements.GetArray("/Fields");
            if (array != null)
                for (int i = 0; i < array.Elements.Count; i++) Add(array.Elements.GetDictionary(i), null, fields);
            return fields;
        }

        private void Add(Sharp.PdfDictionary field, string parent, Dictionary<string, PdfFormField> fields)
        {
            // A kid without a name is only a widget of its field.
            if (field == null || !field.Elements.ContainsKey("/T")) return;
            string name = parent == null ? field.Elements.GetString("/T") : parent + "." + field.Elements.GetString("/T");
            fields[name] = PdfFormField.Create(field, name, _sharpForm);
            Sharp.PdfArray kids = field.Elements.GetArray("/Kids");
            if (kids != null)
                for (int i = 0; i < kids.Elements.Count; i++) Add(kids.Elements.GetDictionary(i), name, fields);
        }
    }
}

namespace iText.Forms.Fields
{
    using iText.Kernel.Pdf;

    public abstract class AbstractPdfFormField : PdfObjectWrapper<PdfDictionary>
    {
        internal readonly Sharp.PdfDictionary Field;
        protected AbstractPdfFormField(Sharp.PdfDictionary field) : base(new PdfDictionary(field)) { Field = field; }
    }

    public class PdfFormField : AbstractPdfFormField
    {
        private readonly string _fullName;
        private readonly Sharp.AcroForms.PdfAcroForm _form;

        internal PdfFormField(Sharp.PdfDictionary field, string fullName, Sharp.AcroForms.PdfAcroForm form) : base(field)
        {
            _fullName = fullName;
            _form = form;
        }

        internal static PdfFormField Create(Sharp.PdfDictionary field, string fullName, Sharp.AcroForms.PdfAcroForm form)
        {
            switch (Inherited(field, "/FT")?.ToString())
            {
                case "/Btn": return new PdfButtonFormField(field, fullName, form);
                case "/Ch": return new PdfChoiceFormField(field, fullName, form);
                default: return new PdfFormField(field, fullName, form);
            }
        }

        /// <summary>A value of the field or of its nearest parent that has it.</summary>
        internal static Sharp.PdfItem Inherited(Sharp.PdfDictionary field, string key)
        {
            for (Sharp.PdfDictionary d = field; d != null; d = d.Elements.GetDictionary("/Parent"))
                if (d.Elements.ContainsKey(key))
                    return d.Elements[key] is PdfReference reference ? reference.Value : d.Elements[key];
            return null;
        }

        internal int Flags { get { return Inherited(Field, "/Ff") is Sharp.PdfInteger i ? i.Value : 0; } }

        public PdfName GetFormType() { return PdfObject.FromSharp(Inherited(Field, "/FT")) as PdfName; }

        public PdfString GetFieldName() { return new PdfString(Field.Elements.GetString("/T")); }

        public PdfFormField SetFieldName(string name)
        {
            Field.Elements["/T"] = new PdfString(name).ToSharp();
            return this;
        }

        public PdfFormField Put(PdfName key, PdfObject value)
        {
            Field.Elements[key.Key] = value.ToSharp();
            return this;
        }

        /// <summary>The widgets of the field: the field itself, or its kids without a name.</summary>
        private IEnumerable<Sharp.PdfDictionary> Widgets()
        {
            Sharp.PdfArray kids = Field.Elements.GetArray("/Kids");
            if (kids == null) return new[] { Field };
            return Enumerable.Range(0, kids.Elements.Count).Select(i => kids.Elements.GetDictionary(i))
                .Where(k => k != null && !k.Elements.ContainsKey("/T"));
        }

        /// <summary>The states of the widgets' normal and down appearances and, for a choice, its options.</summary>
        public string[] GetAppearanceStates()
        {
            var states = new List<string>();
            foreach (Sharp.PdfDictionary widget in Widgets())
            {
                Sharp.PdfDictionary ap = widget.Elements.GetDictionary("/AP");
                foreach (string kind in new[] { "/N", "/D" })
                {
                    // A dictionary of states, not the one appearance stream of a text field.
                    Sharp.PdfDictionary appearances = ap?.Elements.GetDictionary(kind);
                    if (appearances != null && appearances.Stream == null)
                        states.AddRange(appearances.Elements.Keys.Select(k => k.Substring(1)));
                }
            }
            if (Inherited(Field, "/Opt") is Sharp.PdfArray options)
                foreach (Sharp.PdfItem option in options.Elements)
                {
                    Sharp.PdfItem o = option is Sharp.PdfArray pair ? pair.Elements[0] : option;
                    if (o is Sharp.PdfString s) states.Add(s.Value);
                }
            return states.Distinct().ToArray();
        }

        public string GetValueAsString()
        {
            Sharp.PdfItem value = Inherited(Field, "/V");
            if (value is Sharp.PdfString s) return s.Value;
            if (value is Sharp.PdfName n) return n.Value.Substring(1);
            return "";
        }

        public virtual PdfFormField SetValue(string value)
        {
            // PDFsharp's text field draws with a font of its own, found by the font resolver.
            iText.Kernel.Font.FileFontResolver.Use();
            if (_form.Fields[_fullName] is Sharp.AcroForms.PdfTextField text)
                text.Text = value;
            else
                Field.Elements["/V"] = new PdfString(value).ToSharp();
            return this;
        }

        /// <summary>A button's value is a name; each widget shows it if it has such a state, else Off.</summary>
        internal void SetStateValue(string value)
        {
            Field.Elements["/V"] = new Sharp.PdfName("/" + value);
            foreach (Sharp.PdfDictionary widget in Widgets())
            {
                Sharp.PdfDictionary normal = widget.Elements.GetDictionary("/AP")?.Elements.GetDictionary("/N");
                widget.Elements["/AS"] = new Sharp.PdfName(normal != null && normal.Elements.ContainsKey("/" + value) ? "/" + value : "/Off");
            }
        }
    }

    public class PdfButtonFormField : PdfFormField
    {
        internal PdfButtonFormField(Sharp.PdfDictionary field, string fullName, Sharp.AcroForms.PdfAcroForm form) : base(field, fullName, form) { }

        public bool IsPushButton() { return (Flags & (1 << 16)) != 0; }
        public bool IsRadio() { return (Flags & (1 << 15)) != 0; }

        public override PdfFormField SetValue(string value)
        {
            if (!IsPushButton()) SetStateValue(value);
            return this;
        }
    }

    public class PdfChoiceFormField : PdfFormField
    {
        internal PdfChoiceFormField(Sharp.PdfDictionary field, string fullName, Sharp.AcroForms.PdfAcroForm form) : base(field, fullName, form) { }

        public bool IsCombo() { return (Flags & (1 << 17)) != 0; }
    }
}
