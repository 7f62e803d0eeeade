/// <summary>
/// Holds compile-time constants that identify this assembly: its resource base name, name, product,
/// description, build configuration and the full design-time assembly reference. The resource
/// customizer locator below keeps one shared customizer instance.
/// </summary>
internal class AssemblyRef {
    public const string BaseResourceName = "Infragistics.Win.UltraWinGrid.WordWriter.strings";
    internal const string AssemblyPrefix = "Infragistics4";
    internal const string DesignAssemblyPrefix = "Infragistics4";
    /// <summary>
    /// Public constants are copied into any assembly that references them at compile time, so
    /// changing this value needs those assemblies rebuilt.
    /// </summary>
    public const string Design = "Infragistics4.Win.v24.1.Design, Version=24.1.20241.38, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";
    internal const string AssemblyName = "Infragistics4.Win.UltraWinGrid.WordWriter.v24.1";
    internal const string AssemblyProduct = "Infragistics4.Win.UltraWinGrid.WordWriter";
    internal const string AssemblyDescriptionBase = "Infragistics UltraWinGrid Word Writer class library";
    internal const string Configuration = "Release";
    internal const string ProductTitleSuffix = "";
    public AssemblyRef() {
    }
}
internal class ResourceCustomizerLocator {
    public ResourceCustomizerLocator() {
    }
    /// <summary>
    /// The customizer is created once, when the type initializes, and the readonly static field
    /// then gives every internal caller the same instance.
    /// </summary>
    internal readonly static Infragistics.Shared.ResourceCustomizer Customizer = new Infragistics.Shared.ResourceCustomizer();
}
