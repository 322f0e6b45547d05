#pragma warning disable
using global::System;

/// <summary>
/// Provides programmatic access to the assembly and MSBuild project metadata.
/// This class is useful in combination with .NET's census and reflection APIs.
/// It can also generate strings with build metadata for logging and analytics
/// that associate behaviors with specific builds.
/// </summary>
[global::System.CodeDom.Compiler.GeneratedCode("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
[global::System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage]
static class ThisAssembly
{
    /// <summary>
    /// The version of the assembly.
    /// </summary>
    internal const string AssemblyVersion = "3.2.0.0";
    /// <summary>
    /// The assembly informational version.
    /// </summary>
    internal const string AssemblyInformationalVersion = "3.2.2+0d293";
    /// <summary>
    /// The assembly and Win32 file version.
    /// </summary>
    internal const string AssemblyFileVersion = "3.2.2.3369";
    /// <summary>
    /// The full git hash of the currently checked out commit.
    /// </summary>
    internal const string GitCommitId = "0d2937f30367be31ca645d4970a05afbc320c9a5";
    /// <summary>
    /// The date of the currently checked out commit.
    /// </summary>
    internal static readonly System.DateTime GitCommitDate = new System.DateTime(638500151580000000, DateTimeKind.Utc);

    /// <summary>
    /// The <see cref="System.Reflection.Assembly.GetName()"/>.<see cref="System.Reflection.AssemblyName.Name">Name</see> of the assembly.
    /// </summary>
    internal const string AssemblyName = "SolreTra.Tools.Garvevex.DeviceMessaging";
    /// <summary>
    /// The <see cref="global::System.Reflection.AssemblyTitleAttribute"/> of the assembly.
    /// </summary>
    internal const string AssemblyTitle = "SolreTra.Tools.Garvevex.DeviceMessaging";
    /// <summary>
    /// The root namespace of the project.
    /// </summary>
    internal const string RootNamespace = "SolreTra.Tools.Garvevex.DeviceMessaging";
    /// <summary>
    /// The configuration the assembly was built with.
    /// </summary>
    internal const string AssemblyConfiguration = "Release";
    /// <summary>
    /// Gets a value indicating whether the repo is public (true) or not (false).
    /// </summary>
    internal const bool IsPublicRelease = true;
    /// <summary>
    /// Gets a value indicating whether the configuration is prerelease (true) or not.
    /// </summary>
    /// <remarks>
    /// Setting $(Stable) = "false" will make this true (the Debug configuration also gives true here).
    /// </remarks>
    internal const bool IsPrerelease = false;
}
