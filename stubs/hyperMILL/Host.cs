// Stand-in for hyperCAD-S with hyperMILL (hmc.exe) and the API objects it serves to other programs (the hmAPI
// ApplicationCreator; ROTUtil, the helper over the Windows running object table). No CAD system runs here:
// `hmc.exe -o <document>` registers itself as a running application in <temp>/hyperCAD-S/<process id>.xml (its
// document and its application properties) and shows the document until its window is closed. A document (.hmc) is
// an XML side file: <Document> with <Property Name>, <Joblist UUID Name> (with properties) and <Object> elements
// carrying <Tag Key Type> values (Type as TagType: 2 text, 4 integer, 8 real). The API objects read and write
// these files; ApiObject hands each interface call on to the same-named member of a plain class below. The API
// licence that a caller registers (CheckLicense) is refused for every id.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using System.Xml.Linq;

namespace JALBETRA.hyperMILL.API
{
    /// <summary>hmAPI's entry object: the running applications.</summary>
    public class ApplicationCreator
    {
        public List<IApplication> GetApplications()
        {
            return HostApplication.Running().Select(a => ApiObject.Wrap<IApplication>(a)).ToList();
        }

        public IApplication GetApplicationWithProcessID(int processId)
        {
            HostApplication app = HostApplication.Running().FirstOrDefault(a => a.ProcessId == processId);
            return app == null ? null : ApiObject.Wrap<IApplication>(app);
        }

        /// <summary>A side-file document is ready as soon as its application is registered.</summary>
        public void WaitDocumentInit(IApplication app, int timeout)
        {
        }
    }

    /// <summary>An API interface over a plain object: each call goes to the object's member of that name.</summary>
    public class ApiObject : RealProxy, IRemotingTypeInfo
    {
        private readonly object _target;

        private ApiObject(object target) : base(typeof(MarshalByRefObject))
        {
            _target = target;
        }

        public static T Wrap<T>(object target)
        {
            return (T)new ApiObject(target).GetTransparentProxy();
        }

        public string TypeName { get; set; }

        public bool CanCastTo(Type fromType, object o)
        {
            return fromType.IsInterface && fromType.Namespace == typeof(IApplication).Namespace;
        }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            object[] args = call.Args;
            try
            {
                object ret = _target.GetType().GetMethod(call.MethodName, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance).Invoke(_target, args);
                return new ReturnMessage(ret, args, args.Length, call.LogicalCallContext, call);
            }
            catch (System.Reflection.TargetInvocationException ex)
            {
                return new ReturnMessage(ex.InnerException, call);
            }
        }
    }

    /// <summary>A running hyperCAD-S: its registration file holds the open document and the application properties.</summary>
    public class HostApplication
    {
        public static readonly string RunningDir = Path.Combine(Path.GetTempPath(), "hyperCAD-S");
        public readonly int ProcessId;
        private readonly string _file;

        public HostApplication(int processId)
        {
            ProcessId = processId;
            _file = Path.Combine(RunningDir, processId + ".xml");
        }

        /// <summary>The registered applications whose process still runs.</summary>
        public static IEnumerable<HostApplication> Running()
        {
            if (!Directory.Exists(RunningDir)) yield break;
            foreach (string file in Directory.GetFiles(RunningDir, "*.xml"))
            {
                int pid = int.Parse(Path.GetFileNameWithoutExtension(file));
                try
                {
                    Process.GetProcessById(pid).Dispose();
                }
                catch (ArgumentException)
                {
                    File.Delete(file);
                    continue;
                }
                yield return new HostApplication(pid);
            }
        }

        public static void Register(string document)
        {
            string file = new HostApplication(Process.GetCurrentProcess().Id)._file;
            // A started application shows its messages (*MESSAGEMODE 1).
            new XElement("Application", new XAttribute("Document", document),
                new XElement("Property", new XAttribute("Name", "*MESSAGEMODE"), "1")).Save(file + ".tmp");
            File.Move(file + ".tmp", file);
        }

        public string DocumentFile
        {
            get { return (string)XElement.Load(_file).Attribute("Document"); }
            set
            {
                XElement xApp = XElement.Load(_file);
                xApp.SetAttributeValue("Document", value);
                xApp.Save(_file);
            }
        }

        public IDocument ActiveDocument
        {
            get { return File.Exists(DocumentFile) ? ApiObject.Wrap<IDocument>(new HostDocument(DocumentFile)) : null; }
        }

        public IBaseApplication BaseApplication
        {
            get { return ApiObject.Wrap<IBaseApplication>(new HostBaseApplication(this, new HostDocument(DocumentFile))); }
        }

        public string GetProperty(string propName)
        {
            return HostDocument.GetProperty(XElement.Load(_file), propName);
        }

        /// <summary>The API licence (CheckLicense) is refused for every id, as the API answers a caller without one.</summary>
        public void SetProperty(string propName, string propVal)
        {
            if (propName == "CheckLicense")
                throw new System.Runtime.InteropServices.COMException("No licence for the hyperMILL API: licence id '" + propVal + "' refused", (int)ReturnCode.kErrorCodeNoLicense);
            XElement xApp = XElement.Load(_file);
            HostDocument.SetProperty(xApp, propName, propVal);
            xApp.Save(_file);
        }
    }

    /// <summary>A document side file; every change is saved at once.</summary>
    public class HostDocument
    {
        public readonly string Name;
        public readonly XElement Root;

        public HostDocument(string file)
        {
            Name = file;
            Root = new FileInfo(file).Length == 0 ? new XElement("Document") : XElement.Load(file);
        }

        public void Save()
        {
            Root.Save(Name);
        }

        public static string GetProperty(XElement owner, string propName)
        {
            XElement xProp = owner.Elements("Property").FirstOrDefault(x => (string)x.Attribute("Name") == propName);
            return xProp == null ? "" : xProp.Value;
        }

        public static void SetProperty(XElement owner, string propName, string propVal)
        {
            XElement xProp = owner.Elements("Property").FirstOrDefault(x => (string)x.Attribute("Name") == propName);
            if (xProp == null) owner.Add(xProp = new XElement("Property", new XAttribute("Name", propName)));
            xProp.Value = propVal;
        }

        public string get_Name() { return Name; }

        public string GetProperty(string propName) { return GetProperty(Root, propName); }

        public void SetProperty(string propName, string propVal)
        {
            SetProperty(Root, propName, propVal);
            Save();
        }

        public IJoblistSet get_JoblistSet() { return ApiObject.Wrap<IJoblistSet>(new HostJoblistSet(this)); }
    }

    public class HostJoblistSet
    {
        private readonly HostDocument _doc;

        public HostJoblistSet(HostDocument doc) { _doc = doc; }

        private List<XElement> Items { get { return _doc.Root.Elements("Joblist").ToList(); } }

        public IJoblists get_Joblists() { return ApiObject.Wrap<IJoblists>(this); }

        public int get_Count() { return Items.Count; }

        public IJoblist GetItem(int item) { return ApiObject.Wrap<IJoblist>(new HostJoblist(_doc, Items[item])); }

        public void Rename(string UUID, string newName)
        {
            Items.Single(x => (string)x.Attribute("UUID") == UUID).SetAttributeValue("Name", newName);
            _doc.Save();
        }
    }

    public class HostJoblist
    {
        private readonly HostDocument _doc;
        private readonly XElement _x;

        public HostJoblist(HostDocument doc, XElement x) { _doc = doc; _x = x; }

        public string get_Name() { return (string)_x.Attribute("Name"); }

        public string get_UUID() { return (string)_x.Attribute("UUID"); }

        public string GetProperty(string propName) { return HostDocument.GetProperty(_x, propName); }

        public void SetProperty(string propName, string propVal)
        {
            HostDocument.SetProperty(_x, propName, propVal);
            _doc.Save();
        }
    }

    /// <summary>The CAD side of the application (hyperCAD-S): its active document, file merger, services and tags.</summary>
    public class HostBaseApplication
    {
        private readonly HostApplication _app;
        private readonly HostDocument _doc;

        public HostBaseApplication(HostApplication app, HostDocument doc) { _app = app; _doc = doc; }

        public IBaseDocumentManager get_BaseDocumentManager() { return ApiObject.Wrap<IBaseDocumentManager>(this); }

        public IBaseDocument get_ActiveBaseDocument() { return ApiObject.Wrap<IBaseDocument>(this); }

        public IBaseDocFileMerger GetFileMerger() { return ApiObject.Wrap<IBaseDocFileMerger>(this); }

        /// <summary>Merges a model file into the document: it is listed as a model of the document.</summary>
        public void Merge(string fileName, double[] matrix)
        {
            _doc.Root.Add(new XElement("Model", new XAttribute("File", fileName)));
            _doc.Save();
        }

        /// <summary>Saves the document under another name, which the application then has open.</summary>
        public void SaveAsDocument(string path, IBaseDocument pBaseDocument)
        {
            _doc.Root.Save(path);
            _app.DocumentFile = path;
        }

        public IBaseDocumentServices GetBaseDocumentServices() { return ApiObject.Wrap<IBaseDocumentServices>(this); }

        public void FitToView() { }

        public ITagManager GetTagManager() { return ApiObject.Wrap<ITagManager>(this); }

        public void GetAllTaggedObjects(out ITaggedObject[] ppTagObjs, string KeyWord)
        {
            ppTagObjs = _doc.Root.Elements("Object").Where(x => x.Elements("Tag").Any(t => (string)t.Attribute("Key") == KeyWord))
                .Select(x => ApiObject.Wrap<ITaggedObject>(new HostTaggedObject(_doc, x))).ToArray();
        }
    }

    public class HostTaggedObject
    {
        private readonly HostDocument _doc;
        private readonly XElement _x;

        public HostTaggedObject(HostDocument doc, XElement x) { _doc = doc; _x = x; }

        public void GetAllTags(out ITag[] ppTagArr)
        {
            ppTagArr = _x.Elements("Tag").Select(t => ApiObject.Wrap<ITag>(new HostTag(_doc, t))).ToArray();
        }
    }

    public class HostTag
    {
        private readonly HostDocument _doc;
        private readonly XElement _x;

        public HostTag(HostDocument doc, XElement x) { _doc = doc; _x = x; }

        public string get_key() { return (string)_x.Attribute("Key"); }

        public int get_IsATypeOf() { return (int)_x.Attribute("Type"); }

        public int get_Int() { return _x.Value.Length == 0 ? 0 : int.Parse(_x.Value, System.Globalization.CultureInfo.InvariantCulture); }

        public double get_Real() { return _x.Value.Length == 0 ? 0 : double.Parse(_x.Value, System.Globalization.CultureInfo.InvariantCulture); }

        public string get_text() { return _x.Value; }

        public void SetInt(int value) { SetText(value.ToString(System.Globalization.CultureInfo.InvariantCulture)); }

        public void SetReal(double value) { SetText(value.ToString(System.Globalization.CultureInfo.InvariantCulture)); }

        public void SetText(string value)
        {
            _x.Value = value;
            _doc.Save();
        }
    }

    /// <summary>The add-in manager that a running application puts into the running object table.</summary>
    public class HostAddInManager : IHmAddInManager, IHmAddInManagerROT
    {
        private readonly HostApplication _app;

        public HostAddInManager(HostApplication app) { _app = app; }

        public int GetROTRegistrationID() { return _app.ProcessId; }

        public int GetProcessID() { return _app.ProcessId; }

        public Application GetAPIApplication() { return ApiObject.Wrap<Application>(_app); }
    }

    /// <summary>hmc.exe: registers as a running application and shows its document until the window closes.</summary>
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            int i = Array.IndexOf(args, "-o");
            string document = i >= 0 && i + 1 < args.Length ? Path.GetFullPath(args[i + 1]) : "";
            Directory.CreateDirectory(HostApplication.RunningDir);
            if (document.Length == 0)
            {
                // A new document: an empty side file until it is saved under a name.
                document = Path.Combine(HostApplication.RunningDir, Process.GetCurrentProcess().Id + ".hmc");
                File.WriteAllText(document, "");
            }
            HostApplication.Register(document);
            var frm = new Form { Text = "hyperCAD-S - " + Path.GetFileName(document), Width = 800, Height = 600 };
            var tb = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };
            frm.Controls.Add(tb);
            var timer = new Timer { Interval = 1000, Enabled = true };
            var app = new HostApplication(Process.GetCurrentProcess().Id);
            timer.Tick += (s, e) => tb.Text = File.ReadAllText(app.DocumentFile);
            frm.FormClosed += (s, e) => File.Delete(Path.Combine(HostApplication.RunningDir, Process.GetCurrentProcess().Id + ".xml"));
            System.Windows.Forms.Application.Run(frm);
        }
    }
}

/// <summary>The running object table (ole32), which does not exist here: the registered hyperCAD-S add-in managers.</summary>
public static class ROTUtil
{
    public static Dictionary<string, object> GetActiveObjectList()
    {
        return JALBETRA.hyperMILL.API.HostApplication.Running().ToDictionary(a => "hmAPI.AddInManager." + a.ProcessId, a => (object)new JALBETRA.hyperMILL.API.HostAddInManager(a));
    }

    public static string ConvertClassIdToProgId(string classId)
    {
        return classId;
    }

    public static object GetActiveObject(string progId)
    {
        object obj;
        return GetActiveObjectList().TryGetValue(progId, out obj) ? obj : null;
    }
}
