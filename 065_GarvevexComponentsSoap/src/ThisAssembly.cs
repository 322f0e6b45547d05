using System;

[System.CodeDom.Compiler.GeneratedCodeAttribute("Nerdbank.GitVersioning.Tasks", "3.5.119.9565")]
[System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage]
internal static class ThisAssembly
{
    /// <summary>
    /// The version associated with this project.
    /// </summary>
    internal const string AssemblyVersion = "5.0.6.0";

    /// <summary>
    /// The version number and revision of this project.
    /// </summary>
    internal const string AssemblyFileVersion = "5.0.6.16096";

    /// <summary>
    /// The version as recorded in a source control tag.
    /// </summary>
    internal const string AssemblyInformationalVersion = "5.0.6+3ee08";

    /// <summary>
    /// The build configuration.
    /// </summary>
    internal const string AssemblyConfiguration = "Release";

    /// <summary>
    /// The title of this project.
    /// </summary>
    internal const string AssemblyTitle = "Garvevex.Components.Soap";

    /// <summary>
    /// The name of the assembly or executable produced by this project.
    /// </summary>
    internal const string AssemblyName = "Garvevex.Components.Soap";

    /// <summary>
    /// The default namespace.
    /// </summary>
    internal const string RootNamespace = "Garvevex.Components.Soap";

    /// <summary>
    /// The full hash of the git commit that produced this build.
    /// </summary>
    /// <remarks>
    /// This will include a + suffix if the working tree is dirty.
    /// </remarks>
    internal const string GitCommitId = "3ee08c252a31aa33f9ddee319e0c835da75b8037";

    /// <summary>
    /// The date that the last commit was made, expressed in UTC.
    /// </summary>
    internal static readonly DateTime GitCommitDate = new DateTime(638664888290000000, DateTimeKind.Utc);

    /// <summary>
    /// <c>true</c> if the public release parameters were used in this build.
    /// <c>false</c> for private/test builds.
    /// </summary>
    internal const bool IsPublicRelease = true;

    /// <summary>
    /// A value indicating whether this build is a prerelease version.
    /// </summary>
    internal const bool IsPrerelease = false;
}
