using Infragistics.Shared;

// ResourceCustomizerLocator resides in global namespace to make it easier/shorter to access.

internal class ResourceCustomizerLocator 
{
    #region Customizer

	/// <summary>
	/// One shared instance, created once when the type is first used, through which all display
	/// strings can be replaced.
	/// </summary>
	internal static readonly Infragistics.Shared.ResourceCustomizer Customizer = new Infragistics.Shared.ResourceCustomizer();
	#endregion
}
