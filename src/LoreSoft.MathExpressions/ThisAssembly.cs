/// <summary>
/// Holds assembly metadata for the math expression library as internal string constants; the
/// private constructor prevents instances, so the values are reached only through the class name.
/// </summary>
internal sealed class ThisAssembly {
	internal const string AssemblyTitle = "LoreSoft.MathExpressions";
	internal const string AssemblyProduct = "LoreSoft.MathExpressions";
	internal const string AssemblyDescription = "Math Expression Parser.";
	internal const string AssemblyCompany = "LoreSoft";
	internal const string AssemblyCopyright = "Copyright © 2015 Tomas Berg";
	internal const string Guid = "348985f4-3fcf-4ec3-b207-6f09e918b297";
	internal const string AssemblyConfiguration = "Release";
	internal const string AssemblyVersion = "1.2.0.0";
	internal const string AssemblyFileVersion = "1.2.0.0";
	internal const string AssemblyInformationalVersion = "1.2.0.0";
	private ThisAssembly() { }
}
