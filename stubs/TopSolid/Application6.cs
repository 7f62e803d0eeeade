// Stand-in for TopSolid 6, the CAD host program that AppLink (075) reaches by COM (CreateObject/GetObject
// "TopSolid.Application"; Mono's CreateObject finds it by its ProgId beside the program). No CAD runs: a document is
// its file, SaveAs writes a copy of it (or an empty file for a new one); its named elements and their text properties
// are kept in a side file "<file>.props.xml" (element name, value), and each SetProperty writes it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace TopSolid6
{
    [ProgId("TopSolid.Application")]
    public class Application
    {
        private System.Windows.Forms.Form _Window;

        /// <summary>A visible application is a small window titled with its name.</summary>
        public bool Visible
        {
            get => _Window != null && _Window.Visible;
            set
            {
                if (value && _Window == null) _Window = new System.Windows.Forms.Form { Text = Name, Size = new System.Drawing.Size(360, 200), ShowInTaskbar = true };
                if (_Window != null) _Window.Visible = value;
            }
        }

        public string Name => "TopSolid";
        public int MainWindow => _Window == null ? 0 : _Window.Handle.ToInt32();
        public bool IsReady => true;
        public Documents Documents { get; } = new Documents();
    }

    public class Documents : IEnumerable
    {
        private readonly List<Document> _List = new List<Document>();

        public Document Open(string FileName)
        {
            if (!File.Exists(FileName)) throw new FileNotFoundException(FileName);
            return Add(FileName);
        }

        /// <summary>A new document for the file; nothing is written until SaveAs.</summary>
        public Document Add(string FileName)
        {
            var doc = new Document(FileName);
            _List.Add(doc);
            return doc;
        }

        public IEnumerator GetEnumerator() => _List.ToArray().GetEnumerator();
    }

    public class Element
    {
        public string Name { get; internal set; }
        internal string Value;
    }

    public class Document
    {
        private readonly List<Element> _Elements = new List<Element>();
        public string FullName { get; private set; }
        public bool Visible { get; set; }

        internal Document(string file)
        {
            FullName = file;
            if (File.Exists(file + ".props.xml"))
                _Elements.AddRange(XElement.Load(file + ".props.xml").Elements().Select(x => new Element { Name = (string)x.Attribute("Name"), Value = x.Value }));
        }

        public IEnumerable Elements => _Elements.ToArray();

        public string GetProperty(string Name) => _Elements.FirstOrDefault(e => e.Name == Name)?.Value ?? "";

        public void SetProperty(string Name, string Value)
        {
            var e = _Elements.FirstOrDefault(x => x.Name == Name);
            if (e == null) throw new COMException("No element " + Name);
            e.Value = Value;
            Save();
        }

        public void SaveAs(string FileName, bool Copy)
        {
            if (File.Exists(FullName)) File.Copy(FullName, FileName, true); else File.WriteAllBytes(FileName, new byte[0]);
            FullName = FileName;
            Save();
        }

        private void Save()
        {
            if (File.Exists(FullName))
                new XElement("Properties", _Elements.Select(e => new XElement("Property", new XAttribute("Name", e.Name), e.Value))).Save(FullName + ".props.xml");
        }
    }
}
