using System;

namespace Infragistics.Win.UltraWinGrid.WordWriter
{
	internal class AssemblyRef
	{
		public const string BaseResourceName = "Infragistics.Win.UltraWinGrid.WordWriter.strings";
		internal const string AssemblyPrefix = "Infragistics4";
		internal const string DesignAssemblyPrefix = "Infragistics4";
		public const string Design = "Infragistics4.Win.v19.2.Design, Version=19.2.20192.476, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";
		internal const string AssemblyName = "Infragistics4.Win.UltraWinGrid.WordWriter.v19.2";
		internal const string AssemblyProduct = "Infragistics4.Win.UltraWinGrid.WordWriter";
		internal const string AssemblyDescriptionBase = "Infragistics UltraWinGrid" + " Word Writer class library";
		internal const string Configuration = "Release";
		internal const string ProductTitleSuffix = "";
	}
}

namespace Infragistics.Win.UltraWinGrid.WordWriter
{
	internal class ResourceCustomizerLocator
	{
		internal static readonly Infragistics.Shared.ResourceCustomizer Customizer = new Infragistics.Shared.ResourceCustomizer();
	}
}
