/*
 * Holds, as compile-time constants only, the names that identify this export library's assembly,
 * its string resources, its design-time companion assembly and its build configuration.
 */
using System;
using System.Reflection;


internal class AssemblyRef
{
	/// <summary>
	/// Base name for loading localized strings; a resource manager adds culture suffixes to it, so
	/// it must match the embedded resource's name.
	/// </summary>
	public const string BaseResourceName = "Infragistics.Win.UltraWinGrid.ExcelExport.strings";

    internal const string AssemblyPrefix = "Infragistics4";
    internal const string DesignAssemblyPrefix = "Infragistics4";
    public const string Design = "Infragistics4.Win.v24.1.Design, Version=24.1.20241.38, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";

    internal const string AssemblyName = "Infragistics4.Win.UltraWinGrid.ExcelExport.v24.1";
	internal const string AssemblyProduct = "Infragistics4.Win.UltraWinGrid.ExcelExport";
	internal const string AssemblyDescriptionBase = "Infragistics UltraWinGrid Excel Export class library";
	internal const string Configuration = "Release";
    internal const string ProductTitleSuffix = "";
}
