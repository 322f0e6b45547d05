using System;

// ReSharper disable All
[System.CodeDom.Compiler.GeneratedCode("Nerdbank.GitVersioning.Tasks", "3.5.119.9565")]
[System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage]
internal static class ThisAssembly
{
    internal const string AssemblyConfiguration = "Release";
    internal const string AssemblyFileVersion = "5.0.6.16096";
    internal const string AssemblyInformationalVersion = "5.0.6+3ee08";
    internal const string AssemblyName = "Garvevex.Components";
    internal const string AssemblyTitle = "Garvevex.Components";
    internal const string AssemblyVersion = "5.0.6.0";
    internal static readonly DateTime GitCommitDate = new DateTime(638664888290000000, DateTimeKind.Utc);
    internal const string GitCommitId = "3ee08c252a31aa33f9ddee319e0c835da75b8037";
    internal const bool IsPrerelease = false;
    internal const bool IsPublicRelease = true;
    internal const string RootNamespace = "Garvevex.Components";
}
