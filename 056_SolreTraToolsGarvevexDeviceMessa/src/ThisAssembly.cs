using System;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
#pragma warning disable IDE1006
[GeneratedCode("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
[ExcludeFromCodeCoverage]
internal static class ThisAssembly
{
    /// <summary>The revision passed to the version element in the source NuGet package.</summary>
    internal const string AssemblyInformationalVersion = "3.0.5+0d293";

    /// <summary>The Version element in the source NuGet package.</summary>
    internal const string AssemblyVersion = "3.0.0.0";

    /// <summary>The windows version numbers for the assembly.</summary>
    internal const string AssemblyFileVersion = "3.0.5.3369";

    /// <summary>The name of the actual assembly this was added to.</summary>
    internal const string AssemblyName = "SolreTra.Tools.Garvevex.DeviceMessaging.Mce";

    /// <summary>The title of the assembly.</summary>
    internal const string AssemblyTitle = "SolreTra.Tools.Garvevex.DeviceMessaging.Mce";

    /// <summary>The configuration of the assembly.</summary>
    internal const string AssemblyConfiguration = "Release";

    /// <summary>The full git commit Id of the producing commit.</summary>
    internal const string GitCommitId = "0d2937f30367be31ca645d4970a05afbc320c9a5";

    /// <summary>The default namespace of the project.</summary>
    internal const string RootNamespace = "SolreTra.Tools.Garvevex.DeviceMessaging.Mce";
    /// <summary>Gets the commit date from the git repository containing this project.</summary>
    internal static readonly DateTime GitCommitDate = new DateTime(638500151580000000, DateTimeKind.Utc);

    /// <summary>Gets a value indicating whether the project is publicly released from the commit at which this assembly was built.</summary>
    internal const bool IsPublicRelease = true;

    /// <summary>Gets a value indicating whether this project is prerelease.</summary>
    internal const bool IsPrerelease = false;
}
