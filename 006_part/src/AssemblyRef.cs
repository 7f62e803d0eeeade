/*
 * Gathers the assembly's identity strings, its resource base name and a design-time assembly
 * reference, as compile-time constants in one class.
 */
using Infragistics.Shared;

internal class AssemblyRef
{
	public const string BaseResourceName = "Infragistics.Win.UltraWinGrid.DocumentExport.strings";
	private const string AssemblyPrefix = "Infragistics4";
	internal const string AssemblyName = "Infragistics4.Win.UltraWinGrid.DocumentExport.v19.2";
	internal const string AssemblyProduct = "Infragistics4.Win.UltraWinGrid.DocumentExport";
    internal const string AssemblyDescriptionBase = "Infragistics UltraWinGrid Document Export class library";
    internal const string Configuration = "Release";
    internal const string ProductTitleSuffix = "";
	/// <summary>
	/// A full strong name, so its version and key token must match the design assembly being
	/// referenced.
	/// </summary>
	public const string Design = "Infragistics4.Win.v19.2.Design, Version=19.2.20192.476, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";
}
