using System.Resources;
using System.Security.Permissions;
using Infragistics.Shared;


/// <summary>
/// Handles resource customization logic
/// </summary>
internal class ResourceCustomizerLocator
{
	/// <summary>
	/// One shared instance, created once per application domain, so every caller sees the same text
	/// overrides.
	/// </summary>
	internal static readonly ResourceCustomizer Customizer = new ResourceCustomizer();
}
