// Stand-in for the support types of Infragistics.Win.DataVisualization (not served by any registry) that part 073's
// files name: licence provider, design-time attributes and editor, and the namespaces its usings import.
global using Infragistics.Shared;   // UltraLicense, UltraLicenseAttribute, IUltraLicensedComponent (stubs/Infragistics)
using System;
using System.ComponentModel;

namespace Infragistics.Win.DataVisualization
{
    /// <summary>The controls' licence provider: the shared provider, which refuses (there is no licence here).</summary>
    internal sealed class UltraLicenseProvider : Infragistics.Shared.UltraLicenseProvider { }

    /// <summary>Design-time About editor of the controls; there is no designer here, so it edits nothing.</summary>
    internal sealed class AboutDialogEditor : System.Drawing.Design.UITypeEditor { }

    /// <summary>Description by resource key; the resource texts are not in the repo, so the key stands.</summary>
    [AttributeUsage(AttributeTargets.All)]
    internal sealed class LocalizedDescriptionAttribute : DescriptionAttribute
    {
        public LocalizedDescriptionAttribute(string key) : base(key) { }
    }

    [AttributeUsage(AttributeTargets.All)]
    internal sealed class LocalizedCategoryAttribute : CategoryAttribute
    {
        public LocalizedCategoryAttribute(string key) : base(key) { }
    }
}

namespace Infragistics
{
    // Named by the using aliases of UltraMaxiCodeBarcode.cs and UltraPdf417Barcode.cs; nothing uses them.
    internal interface IListSourceHelper { }
    internal interface IPositionCalculator { }
}

// Namespaces that UltraMaxiCodeBarcode.cs and UltraPdf417Barcode.cs import; C# needs a type for a namespace to exist.
namespace Infragistics.Controls.Menus { internal static class NamespaceMarker { } }
namespace Infragistics.Controls.Charts { internal static class NamespaceMarker { } }
namespace Infragistics.Controls.Charts.Util { internal static class NamespaceMarker { } }
namespace Infragistics.Controls.Primitives { internal static class NamespaceMarker { } }
