using System;

[System.CodeDom.Compiler.GeneratedCodeAttribute("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
[System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverageAttribute()]
internal static class ThisAssembly
{
    internal const string AssemblyConfiguration = "Release";
    internal const string AssemblyFileVersion = "2.0.4.51851";
    internal const string AssemblyInformationalVersion = "2.0.4+ca8b8";
    internal const string AssemblyName = "SolreTra.Tools.Garvevex.LoadingConversions";
    internal const string AssemblyTitle = "SolreTra.Tools.Garvevex.LoadingConversions";
    internal const string AssemblyVersion = "2.0.0.0";
    internal const string GitCommitId = "ca8b84400d00a529907e41d71b8b4c7098cbbfb8";
    internal static readonly System.DateTime GitCommitDate = new System.DateTime(638623557490000000, System.DateTimeKind.Utc);
    internal const bool IsPrerelease = false;
    internal const bool IsPublicRelease = true;
    internal const string RootNamespace = "SolreTra.Tools.Garvevex.LoadingConversions";
}
