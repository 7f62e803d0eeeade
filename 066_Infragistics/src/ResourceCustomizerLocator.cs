namespace Infragistics
{
	using Infragistics.Shared;

	// Begin Class ResourceCustomizerLocator
	internal class ResourceCustomizerLocator
	{
		/// <summary>
		/// One instance for the whole process, so any text override applies everywhere.
		/// </summary>
		internal static readonly ResourceCustomizer Customizer = new ResourceCustomizer();
	}
	// End Class ResourceCustomizerLocator
}
