/*
 * Exposes one shared ResourceCustomizer, created once when the class is initialized.
 */
using Infragistics.Shared;

internal class ResourceCustomizerLocator
{
	public ResourceCustomizerLocator()
	{
	}

	internal static readonly ResourceCustomizer Customizer = new ResourceCustomizer();
}
