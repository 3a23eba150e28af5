/*
 * Holds compile-time string constants naming the design-time assembly, the resource base name, and
 * this assembly's name, product, description and build configuration.
 */
using System;

internal class AssemblyRef
{
	/// <summary>
	/// Full strong-name display form: simple name, version, culture and public key token.
	/// </summary>
	public const string Design = "Infragistics4.Win.v19.1.Design, Version=19.1.20191.294, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";

	public const string BaseResourceName = "Infragistics.Win.UltraWinGrid.ExcelExport.strings";

	internal const string AssemblyPrefix = "Infragistics4";

	internal const string DesignAssemblyPrefix = "Infragistics4";

	internal const string AssemblyName = "Infragistics4.Win.UltraWinGrid.ExcelExport.v19.1";

	internal const string AssemblyProduct = "Infragistics4.Win.UltraWinGrid.ExcelExport";

	internal const string AssemblyDescriptionBase = "Infragistics UltraWinGrid Excel Export class library";

	internal const string Configuration = "Release";

	internal const string ProductTitleSuffix = "";
}
