// Stand-in for Infragistics.Win.Misc (Infragistics, not served by any registry): imported by the project, no type of it is used.
namespace Infragistics.Win.Misc
{
    /// <summary>Keeps the namespace visible to the files that import it.</summary>
    public static class NamespaceMarker { }
}
