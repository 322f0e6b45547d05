using System;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Resources;

/// <summary>
/// This class offers constants that provide access to the values of
/// the AssemblyInformationalVersionAttribute, AssemblyFileVersionAttribute,
/// AssemblyVersionAttribute, AssemblyName, and AssemblyTitle attributes for
/// the assembly <see cref="SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http" />.
/// </summary>
/// <remarks>
/// <para>
/// These constants cannot simply come from the attributes on the assembly due to a problem in
/// the later versions of the .NET and Mono CLI implementations that
/// <see href="http://stackoverflow.com/questions/13113415/why-is-there-caching-of-assemblyinformationalversion">causes
/// assembly attributes to be cached</see>.
/// </para>
/// <para>
/// This class also include constants describing specific Git metadata for the repo,
/// such as the commit ID and the commit date.
/// </para>
/// </remarks>
[ExcludeFromCodeCoverage]
[GeneratedCode("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
internal static class ThisAssembly {
	/// <summary>
	/// Gets the build configuration in which this assembly was compiled.
	/// </summary>
	internal const string AssemblyConfiguration = "Release";

	/// <summary>
	/// Gets the UTC date when the commit that compiled this assembly was created.
	/// </summary>
	internal static readonly DateTime GitCommitDate = new DateTime(638500151580000000, DateTimeKind.Utc);

	/// <summary>
	/// Gets the SHA1 hash of the commit that compiled this assembly.
	/// </summary>
	internal const string GitCommitId = "0d2937f30367be31ca645d4970a05afbc320c9a5";

	/// <summary>
	/// Gets the version specified in the most recent annotated git tag.
	/// </summary>
	internal const string AssemblyInformationalVersion = "3.0.5+0d293";

	/// <summary>
	/// Gets the assembly's file version.
	/// </summary>
	internal const string AssemblyFileVersion = "3.0.5.3369";

	/// <summary>The value of the AssemblyVersion attribute.</summary>
	internal const string AssemblyVersion = "3.0.0.0";

	/// <summary>The value of the AssemblyTitle attribute.</summary>
	internal const string AssemblyTitle = "SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http";

	/// <summary>The value of the AssemblyName attribute.</summary>
	internal const string AssemblyName = "SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http";

	/// <summary>The value of the RootNamespace MSBuild property.</summary>
	internal const string RootNamespace = "SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http";

	/// <summary>Gets a value indicating whether this build is a public release.</summary>
	internal const bool IsPublicRelease = true;

	/// <summary>Gets a value indicating whether this build is a prerelease build.</summary>
	internal const bool IsPrerelease = false;
}
