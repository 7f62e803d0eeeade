// Stand-in for TopSolid 7 with its PDM as the Automating API reaches them (TopSolidHost and its Pdm, Documents,
// Parameters, Elements and Application; the design and drafting hosts). No CAD system runs here: the PDM is an XML
// side file, <local application data>/TopSolid/Pdm.xml, read on Connect and written on Disconnect. It holds project
// folders, projects and documents (each with its document's parameters); every new project or document gets the
// blank parameters $Description, $PartNumber and $Author (a .TopPrd definition document also $...Domain); user
// property parameters point at their definition document. A document's properties are its <Property Name> elements
// there (a library project's $TopSolid.Kernel.TX.Properties.LicenseModuleIdentifier); licence modules are never valid here.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace TopSolid.Kernel.Automating
{
    public static class TopSolidHost
    {
        internal static XElement Db;
        internal static string DbFile => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TopSolid", "Pdm.xml");

        public static void Connect()
        {
            Db = File.Exists(DbFile) ? XElement.Load(DbFile) : new XElement("Pdm", new XAttribute("Next", 1), new XElement("Folder", new XAttribute("Id", "F0"), new XAttribute("Name", "")));
        }

        public static void Disconnect()
        {
            if (Db == null) return;
            Directory.CreateDirectory(Path.GetDirectoryName(DbFile));
            Db.Save(DbFile);
            Db = null;
        }

        public static Pdm Pdm { get; } = new Pdm();
        public static Documents Documents { get; } = new Documents();
        public static Parameters Parameters { get; } = new Parameters();
        public static Elements Elements { get; } = new Elements();
        public static Application Application { get; } = new Application();

        internal static string NewId(string prefix)
        {
            int n = (int)Db.Attribute("Next");
            Db.SetAttributeValue("Next", n + 1);
            return prefix + n;
        }

        internal static XElement Obj(string id)
        {
            return Db.Elements("Object").FirstOrDefault(o => (string)o.Attribute("Id") == id) ?? throw new ArgumentException("No PDM object " + id);
        }

        internal static XElement Param(string id)
        {
            return Db.Descendants("Parameter").FirstOrDefault(p => (string)p.Attribute("Id") == id) ?? throw new ArgumentException("No element " + id);
        }

        internal static XElement NewObj(PdmObjectType type, string owner, string name, string ext, bool library)
        {
            var o = new XElement("Object", new XAttribute("Id", NewId(type == PdmObjectType.Project ? "P" : "D")), new XAttribute("Type", type),
                                 new XAttribute("Name", name), new XAttribute("Description", ""), new XAttribute("Ext", ext), new XAttribute("Owner", owner ?? ""),
                                 new XAttribute("Folder", type == PdmObjectType.Project ? "F0" : ""), new XAttribute("State", PdmObjectState.Unknown),
                                 new XAttribute("Library", library), new XAttribute("Domain", ""), new XAttribute("UniName", ""));
            Db.Add(o);
            foreach (var n in new[] { "$Description", "$PartNumber", "$Author" }) AddParam(o, n, ParameterType.Text, "");
            if (ext == ".TopPrd") AddParam(o, "$TopSolid.Kernel.TX.Properties.Domain", ParameterType.Text, "");
            return o;
        }

        internal static ElementId AddParam(XElement o, string name, ParameterType type, string value, string userProp = "")
        {
            string id = NewId("E");
            o.Add(new XElement("Parameter", new XAttribute("Id", id), new XAttribute("Name", name), new XAttribute("Description", ""),
                               new XAttribute("Type", type), new XAttribute("UserProp", userProp), value));
            return new ElementId(id);
        }
    }

    public class Pdm
    {
        private static XElement Obj(PdmObjectId id) => TopSolidHost.Obj(id.Id);
        private static IEnumerable<XElement> Objects => TopSolidHost.Db.Elements("Object");

        public bool Exists(PdmObjectId id) => !id.IsEmpty && Objects.Any(o => (string)o.Attribute("Id") == id.Id);
        public PdmObjectState GetState(PdmObjectId id) => (PdmObjectState)Enum.Parse(typeof(PdmObjectState), (string)Obj(id).Attribute("State"));
        public string GetName(PdmObjectId id) => (string)Obj(id).Attribute("Name");
        public void SetName(PdmObjectId id, string name) => Obj(id).SetAttributeValue("Name", name);
        public string GetDescription(PdmObjectId id) => (string)Obj(id).Attribute("Description");
        public void SetDescription(PdmObjectId id, string text) => Obj(id).SetAttributeValue("Description", text);

        public PdmObjectType GetType(PdmObjectId id, out string typeName)
        {
            typeName = (string)Obj(id).Attribute("Ext");
            return (PdmObjectType)Enum.Parse(typeof(PdmObjectType), (string)Obj(id).Attribute("Type"));
        }

        public PdmObjectId CreateProject(string name, bool isLibrary) => new PdmObjectId((string)TopSolidHost.NewObj(PdmObjectType.Project, "", name, "", isLibrary).Attribute("Id"));

        public PdmObjectId CreateProjectWithTemplate(string name, PdmObjectId template)
        {
            var o = TopSolidHost.NewObj(PdmObjectType.Project, "", name, "", false);
            CopyParams(Obj(template), o);
            return new PdmObjectId((string)o.Attribute("Id"));
        }

        public PdmObjectId CreateDocument(PdmObjectId owner, string extension, bool open) => new PdmObjectId((string)TopSolidHost.NewObj(PdmObjectType.Document, owner.Id, "", extension, false).Attribute("Id"));

        public PdmObjectId CreateDocumentWithTemplate(PdmObjectId owner, PdmObjectId template)
        {
            var o = TopSolidHost.NewObj(PdmObjectType.Document, owner.Id, "", (string)Obj(template).Attribute("Ext"), false);
            CopyParams(Obj(template), o);
            return new PdmObjectId((string)o.Attribute("Id"));
        }

        private static void CopyParams(XElement from, XElement to)
        {
            to.Elements("Parameter").Remove();
            foreach (var p in from.Elements("Parameter"))
                TopSolidHost.AddParam(to, (string)p.Attribute("Name"), (ParameterType)Enum.Parse(typeof(ParameterType), (string)p.Attribute("Type")), p.Value);
        }

        public PdmProjectFolderId WorkingProjectsRootFolder => new PdmProjectFolderId("F0");

        public PdmProjectFolderId CreateProjectFolder(PdmProjectFolderId parent, string name)
        {
            string id = TopSolidHost.NewId("F");
            TopSolidHost.Db.Add(new XElement("Folder", new XAttribute("Id", id), new XAttribute("Name", name), new XAttribute("Parent", parent.Id)));
            return new PdmProjectFolderId(id);
        }

        public string GetProjectFolderName(PdmProjectFolderId id) => (string)TopSolidHost.Db.Elements("Folder").First(f => (string)f.Attribute("Id") == id.Id).Attribute("Name");

        public void GetProjectFolderConstituents(PdmProjectFolderId id, List<PdmProjectFolderId> folders, List<PdmObjectId> projects)
        {
            folders.AddRange(TopSolidHost.Db.Elements("Folder").Where(f => (string)f.Attribute("Parent") == id.Id).Select(f => new PdmProjectFolderId((string)f.Attribute("Id"))));
            projects.AddRange(Objects.Where(o => (string)o.Attribute("Folder") == id.Id).Select(o => new PdmObjectId((string)o.Attribute("Id"))));
        }

        public void MoveProject(PdmObjectId project, PdmProjectFolderId folder) => Obj(project).SetAttributeValue("Folder", folder.Id);

        public void GetConstituents(PdmObjectId id, List<PdmObjectId> folders, List<PdmObjectId> objects)
        {
            objects.AddRange(Objects.Where(o => (string)o.Attribute("Owner") == id.Id && (string)o.Attribute("State") != PdmObjectState.Discarded.ToString())
                                    .Select(o => new PdmObjectId((string)o.Attribute("Id"))));
        }

        public List<PdmObjectId> GetProjects(bool workingProjects, bool libraries)
        {
            return Objects.Where(o => (string)o.Attribute("Type") == PdmObjectType.Project.ToString() && ((bool)o.Attribute("Library") ? libraries : workingProjects))
                          .Select(o => new PdmObjectId((string)o.Attribute("Id"))).ToList();
        }

        public void AddReferencedProjects(PdmObjectId project, List<PdmObjectId> references)
        {
            foreach (var r in references) Obj(project).Add(new XElement("Reference", r.Id));
        }

        public PdmObjectId SearchDocumentByUniversalId(PdmObjectId project, string domain, string name)
        {
            var o = Objects.FirstOrDefault(x => (project.IsEmpty || (string)x.Attribute("Owner") == project.Id) && (string)x.Attribute("Domain") == domain
                                                && (string)x.Attribute("UniName") == name && (string)x.Attribute("State") != PdmObjectState.Discarded.ToString());
            return o == null ? PdmObjectId.Empty : new PdmObjectId((string)o.Attribute("Id"));
        }

        public List<PdmObjectId> SearchDocumentByName(PdmObjectId project, string name)
        {
            var l = new List<PdmObjectId>();
            GetConstituents(project, null, l);
            return l.Where(d => GetName(d) == name).ToList();
        }

        public void GetTemplates(out PdmObjectId userDocuments, out PdmObjectId companyDocuments, out PdmObjectId userProjects, out PdmObjectId companyProjects)
        {
            userDocuments = companyDocuments = userProjects = companyProjects = PdmObjectId.Empty;
        }

        public void GetProjectTemplates(PdmObjectId project, out PdmObjectId templates, out PdmObjectId userTemplates)
        {
            templates = userTemplates = PdmObjectId.Empty;
        }

        public void OpenProject(PdmObjectId id) => Obj(id).SetAttributeValue("Open", true);
        public void CloseProject(PdmObjectId id) => Obj(id).SetAttributeValue("Open", false);
        public void Save(PdmObjectId id, bool withConstituents) => Obj(id).SetAttributeValue("Saved", DateTime.Now.ToString("s"));

        public void CheckIn(PdmObjectId id, bool withConstituents)
        {
            if (GetState(id) != PdmObjectState.Discarded) Obj(id).SetAttributeValue("State", PdmObjectState.CheckedIn);
            if (withConstituents) foreach (var o in Objects.Where(x => (string)x.Attribute("Owner") == id.Id).ToList()) CheckIn(new PdmObjectId((string)o.Attribute("Id")), true);
        }

        public void CheckInSeveral(List<PdmObjectId> ids, bool withConstituents) => ids.ForEach(i => CheckIn(i, withConstituents));

        public void DeleteSeveral(List<PdmObjectId> ids)
        {
            foreach (var i in ids) Obj(i).SetAttributeValue("State", PdmObjectState.Discarded);
        }

        public void PurgeSeveral(List<PdmObjectId> ids)
        {
            foreach (var i in ids.Where(Exists).ToList())
            {
                PurgeSeveral(Objects.Where(x => (string)x.Attribute("Owner") == i.Id).Select(x => new PdmObjectId((string)x.Attribute("Id"))).ToList());
                Obj(i).Remove();
            }
        }

        public void ExportViewerPackage(List<PdmObjectId> ids, bool a, bool b, bool c, string file)
        {
            new XElement("ViewerPackage", ids.Select(Obj)).Save(file);
        }

        /// <summary>
        /// Gives a new blank 64 by 64 bitmap for any revision, where TopSolid returns the stored
        /// preview image of that minor revision.
        /// </summary>
        public Bitmap GetMinorRevisionPreviewBitmap(PdmMinorRevisionId id) => new Bitmap(64, 64);
    }

    public class Documents
    {
        private static XElement Obj(DocumentId id) => TopSolidHost.Obj(id.Id);

        public DocumentId GetDocument(PdmObjectId id) => new DocumentId(id.Id);
        public PdmObjectId GetPdmObject(DocumentId id) => new PdmObjectId(id.Id);
        public PdmMinorRevisionId GetPdmMinorRevision(DocumentId id) => new PdmMinorRevisionId(id.Id);
        public void Open(DocumentId id) => Obj(id).SetAttributeValue("Open", true);
        public void Close(DocumentId id, bool save, bool confirm) => Obj(id).SetAttributeValue("Open", false);
        public void Save(DocumentId id) => Obj(id).SetAttributeValue("Saved", DateTime.Now.ToString("s"));
        /// <summary>
        /// Does nothing in this stub, because nothing here tracks unsaved changes; in TopSolid the
        /// call marks the document as modified so that it can be saved.
        /// </summary>
        public void EnsureIsDirty(DocumentId id) { }
        public string GetName(DocumentId id) => (string)Obj(id).Attribute("Name");
        public void SetName(DocumentId id, string name) => Obj(id).SetAttributeValue("Name", name);

        public void GetUniversalId(DocumentId id, out string domain, out string name)
        {
            domain = (string)Obj(id).Attribute("Domain");
            name = (string)Obj(id).Attribute("UniName");
        }

        public void SetUniversalId(DocumentId id, string domain, string name)
        {
            Obj(id).SetAttributeValue("Domain", domain);
            Obj(id).SetAttributeValue("UniName", name);
        }

        /// <summary>A document's properties are its <Property Name="..."> elements in the PDM file (e.g. a library's licence module).</summary>
        public List<string> GetProperties(DocumentId id) => Obj(id).Elements("Property").Select(p => (string)p.Attribute("Name")).ToList();
        public int GetPropertyIntegerValue(DocumentId id, string name)
            => int.Parse(Obj(id).Elements("Property").FirstOrDefault(p => (string)p.Attribute("Name") == name)?.Value ?? throw new ArgumentException("No property " + name), CultureInfo.InvariantCulture);

        /// <summary>The one importer (see Application) makes a part document named after the file.</summary>
        public List<DocumentId> Import(int importer, string file, PdmObjectId owner, List<string> warnings, List<DocumentId> errors)
        {
            var o = TopSolidHost.NewObj(PdmObjectType.Document, owner.Id, Path.GetFileNameWithoutExtension(file), ".TopPrt", false);
            o.SetAttributeValue("Imported", file);
            return new List<DocumentId> { new DocumentId((string)o.Attribute("Id")) };
        }

        public List<DocumentId> ImportWithOptions(int importer, List<KeyValue> options, string file, PdmObjectId owner, List<string> warnings, List<DocumentId> errors)
            => Import(importer, file, owner, warnings, errors);

        /// <summary>Writes the document (its name and parameters) as XML.</summary>
        public void Export(int exporter, DocumentId id, string file) => new XElement(Obj(id)).Save(file);
    }

    public class Parameters
    {
        private static XElement P(ElementId id) => TopSolidHost.Param(id.Id);

        public List<ElementId> GetParameters(DocumentId id) => TopSolidHost.Obj(id.Id).Elements("Parameter").Select(p => new ElementId((string)p.Attribute("Id"))).ToList();
        public ParameterType GetParameterType(ElementId id) => (ParameterType)Enum.Parse(typeof(ParameterType), (string)P(id).Attribute("Type"));

        public bool GetBooleanValue(ElementId id) => P(id).Value == "True";
        public DateTime GetDateTimeValue(ElementId id) => P(id).Value.Length == 0 ? DateTime.MinValue : DateTime.Parse(P(id).Value, CultureInfo.InvariantCulture);
        public int GetIntegerValue(ElementId id) => P(id).Value.Length == 0 ? 0 : int.Parse(P(id).Value, CultureInfo.InvariantCulture);
        public double GetRealValue(ElementId id) => P(id).Value.Length == 0 ? 0 : double.Parse(P(id).Value, CultureInfo.InvariantCulture);
        public string GetTextValue(ElementId id) => P(id).Value;
        public void SetBooleanValue(ElementId id, bool value) => P(id).Value = value.ToString();
        public void SetDateTimeValue(ElementId id, DateTime value) => P(id).Value = value.ToString("o", CultureInfo.InvariantCulture);
        public void SetIntegerValue(ElementId id, int value) => P(id).Value = value.ToString(CultureInfo.InvariantCulture);
        public void SetRealValue(ElementId id, double value) => P(id).Value = value.ToString("R", CultureInfo.InvariantCulture);
        public void SetTextValue(ElementId id, string value) => P(id).Value = value ?? "";

        public ElementId CreateBooleanParameter(DocumentId id, bool value) => TopSolidHost.AddParam(TopSolidHost.Obj(id.Id), "", ParameterType.Boolean, value.ToString());
        public ElementId CreateDateTimeParameter(DocumentId id, DateTime value) => TopSolidHost.AddParam(TopSolidHost.Obj(id.Id), "", ParameterType.DateTime, value.ToString("o", CultureInfo.InvariantCulture));
        public ElementId CreateIntegerParameter(DocumentId id, int value) => TopSolidHost.AddParam(TopSolidHost.Obj(id.Id), "", ParameterType.Integer, value.ToString(CultureInfo.InvariantCulture));
        public ElementId CreateRealParameter(DocumentId id, UnitType unit, double value) => TopSolidHost.AddParam(TopSolidHost.Obj(id.Id), "", ParameterType.Real, value.ToString("R", CultureInfo.InvariantCulture));
        public ElementId CreateTextParameter(DocumentId id, string value) => TopSolidHost.AddParam(TopSolidHost.Obj(id.Id), "", ParameterType.Text, value ?? "");

        public ElementId SearchUserPropertyParameter(DocumentId id, DocumentId definition)
        {
            var p = TopSolidHost.Obj(id.Id).Elements("Parameter").FirstOrDefault(x => (string)x.Attribute("UserProp") == definition.Id);
            return p == null ? new ElementId() : new ElementId((string)p.Attribute("Id"));
        }

        /// <summary>A parameter of the definition document's own parameter's name and type, pointing at the definition.</summary>
        public ElementId CreateUserPropertyParameter(DocumentId id, DocumentId definition)
        {
            var d = TopSolidHost.Obj(definition.Id).Elements("Parameter").First(x => !((string)x.Attribute("Name")).StartsWith("$"));
            return TopSolidHost.AddParam(TopSolidHost.Obj(id.Id), (string)d.Attribute("Name"), (ParameterType)Enum.Parse(typeof(ParameterType), (string)d.Attribute("Type")), "", definition.Id);
        }
    }

    public class Elements
    {
        private static XElement P(ElementId id) => TopSolidHost.Param(id.Id);

        public string GetName(ElementId id) => (string)P(id).Attribute("Name");
        public void SetName(ElementId id, string name) => P(id).SetAttributeValue("Name", name);
        public string GetDescription(ElementId id) => (string)P(id).Attribute("Description");
        public void SetDescription(ElementId id, string text) => P(id).SetAttributeValue("Description", text);
        public string GetFriendlyName(ElementId id) => GetName(id).TrimStart('$');
        public string GetTypeFullName(ElementId id) => "Parameter";
        public bool IsModifiable(ElementId id) => true;
        public List<ElementId> GetConstituents(ElementId id) => new List<ElementId>();

        public ElementId SearchByName(DocumentId doc, string name)
        {
            var p = TopSolidHost.Obj(doc.Id).Elements("Parameter").FirstOrDefault(x => (string)x.Attribute("Name") == name);
            return p == null ? new ElementId() : new ElementId((string)p.Attribute("Id"));
        }

        /// <summary>Elements carry no properties here.</summary>
        public List<string> GetProperties(ElementId id) => new List<string>();
        public PropertyType GetPropertyType(ElementId id, string name) => PropertyType.None;
        public bool GetPropertyBooleanValue(ElementId id, string name) => throw new ArgumentException(name);
        public DateTime GetPropertyDateTimeValue(ElementId id, string name) => throw new ArgumentException(name);
        public int GetPropertyIntegerValue(ElementId id, string name) => throw new ArgumentException(name);
        public double GetPropertyRealValue(ElementId id, string name) => throw new ArgumentException(name);
        public string GetPropertyTextValue(ElementId id, string name) => throw new ArgumentException(name);
    }

    public class Application
    {
        private static readonly string[] FileTypes = { "STEP", ".stp;.step" };

        public string ActiveCommandName => "";
        public int ProcessId => System.Diagnostics.Process.GetCurrentProcess().Id;
        public bool IsWindowMinimized => false;
        public void RestoreWindow() { }
        public void BringToFrontWindow() { }
        /// <summary>No licence module is valid here.</summary>
        public bool IsLicenseValid(int module) => false;
        public bool StartModification(string name, bool a) => true;
        public void EndModification(bool apply, bool b) { }
        public void StartJournaling(string file) { }
        public void EndJournaling() { }

        public int ImporterCount => 1;
        public int ExporterCount => 1;
        public void GetImporterFileType(int index, out string name, out string[] extensions) { name = FileTypes[0]; extensions = FileTypes[1].Split(';'); }
        public void GetExporterFileType(int index, out string name, out string[] extensions) { name = FileTypes[0]; extensions = FileTypes[1].Split(';'); }
        public List<KeyValue> GetImporterOptions(int index) => new List<KeyValue>();
        public List<KeyValue> GetExporterOptions(int index) => new List<KeyValue>();
    }
}

namespace TopSolid.Cad.Design.Automating
{
    public static class TopSolidDesignHost
    {
        /// <summary>
        /// Connect and Disconnect do nothing in this stub, unlike TopSolid, where they attach the
        /// design API to the running TopSolid session.
        /// </summary>
        public static void Connect() { }
        public static void Disconnect() { }
    }
}

namespace TopSolid.Cad.Drafting.Automating
{
    public static class TopSolidDraftingHost
    {
        /// <summary>
        /// Both calls are empty here as well, while in TopSolid they attach the drafting API to the
        /// running session.
        /// </summary>
        public static void Connect() { }
        public static void Disconnect() { }
    }
}
