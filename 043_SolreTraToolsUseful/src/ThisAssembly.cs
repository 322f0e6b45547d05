using System;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;

[ExcludeFromCodeCoverage]
[GeneratedCode("Nerdbank.GitVersioning.Tasks", "3.7.115.8147")]
internal static class ThisAssembly
{
    internal const string AssemblyVersion = "1.1.0.0";
    internal const string AssemblyFileVersion = "1.1.29.52125";
    internal const string AssemblyInformationalVersion = "1.1.29+cb9dd";
    internal const string AssemblyName = "SolreTra.Tools.Useful";
    internal const string AssemblyTitle = "SolreTra.Tools.Useful";
    internal const string AssemblyConfiguration = "Release";
    internal const bool IsPublicRelease = true;
    internal const bool IsPrerelease = false;
    internal const string GitCommitId = "cb9dd99136141e81ce7030e1ee9c8a42ec380990";
    internal static readonly DateTime GitCommitDate = new DateTime(638814431850000000L, DateTimeKind.Utc);
    internal static readonly DateTime GitCommitAuthorDate = new DateTime(638814431850000000L, DateTimeKind.Utc);
    internal const string RootNamespace = "SolreTra.Tools.Useful";
}
