// Stand-in for the types of the TopSolid 7 Automating API (TopSolid.Kernel.Automating): the ids of PDM objects,
// documents, elements, project folders and minor revisions (a string each, empty = none), and the enums and the
// option pair the callers use.
namespace TopSolid.Kernel.Automating
{
    public struct PdmObjectId
    {
        public PdmObjectId(string id) { Id = id; }
        public string Id { get; }
        public bool IsEmpty => string.IsNullOrEmpty(Id);
        public static PdmObjectId Empty => new PdmObjectId();
        public override string ToString() => Id ?? "";
    }

    public struct DocumentId
    {
        public DocumentId(string id) { Id = id; }
        public string Id { get; }
        public bool IsEmpty => string.IsNullOrEmpty(Id);
        public override string ToString() => Id ?? "";
    }

    public struct ElementId
    {
        public ElementId(string id) { Id = id; }
        public string Id { get; }
        public bool IsEmpty => string.IsNullOrEmpty(Id);
        public override string ToString() => Id ?? "";
    }

    public struct PdmProjectFolderId
    {
        public PdmProjectFolderId(string id) { Id = id; }
        public string Id { get; }
        public bool IsEmpty => string.IsNullOrEmpty(Id);
        public static PdmProjectFolderId Empty => new PdmProjectFolderId();
        public override string ToString() => Id ?? "";
    }

    public struct PdmMinorRevisionId
    {
        public PdmMinorRevisionId(string id) { Id = id; }
        public string Id { get; }
        public bool IsEmpty => string.IsNullOrEmpty(Id);
    }

    public struct KeyValue
    {
        public KeyValue(string key, string value) { Key = key; Value = value; }
        public string Key { get; set; }
        public string Value { get; set; }
    }

    public enum PdmObjectType { None = 0, Project = 1, Folder = 2, Document = 11 }
    public enum PdmObjectState { Unknown = 0, CheckedIn = 1, CheckedOut = 2, Discarded = 3 }
    public enum ParameterType { None = 0, Boolean = 1, DateTime = 2, Integer = 3, Real = 4, Text = 5 }
    public enum PropertyType { None = 0, Boolean = 1, DateTime = 2, Integer = 3, Real = 4, Text = 5 }
    public enum UnitType { Undefined = 0 }
}
