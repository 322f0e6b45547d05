[System.CodeDom.Compiler.GeneratedCode("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
[System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage]
internal static class ThisAssembly {
    /// <summary>
/// The full version of the assembly whose attribute is being accessed, e.g. "1.6.133-alpha.1.13+gbb43910ff".
/// </summary>
    internal const string AssemblyInformationalVersion = "1.1.10+d80ba";
    /// <summary>
/// The version of the assembly whose attribute is being accessed.
/// </summary>
    internal const string AssemblyVersion = "1.1.0.0";
    /// <summary>
/// The file version of the assembly whose attribute is being accessed, e.g. "1.6.0".
/// </summary>
    internal const string AssemblyFileVersion = "1.1.10.55307";
    /// <summary>
/// The Git commit ID for the assembly whose attribute is being accessed.
/// </summary>
    internal const string GitCommitId = "d80ba16ec73cc79d72b5c2b0b8c7a0aeede43508";
    /// <summary>
/// The Git commit date for the assembly whose attribute is being accessed.
/// </summary>
    internal static readonly System.DateTime GitCommitDate = new System.DateTime(638641737840000000L, System.DateTimeKind.Utc);
    /// <summary>
/// The assembly configuration for the assembly whose attribute is being accessed, e.g. "release" or "debug".
/// </summary>
    internal const string AssemblyConfiguration = "Release";
    /// <summary>
/// A value indicating whether the assembly whose attribute is being accessed is a prerelease.
/// </summary>
    internal const bool IsPrerelease = false;
    /// <summary>
/// A value indicating whether the assembly whose attribute is being accessed is a public release.
/// </summary>
    internal const bool IsPublicRelease = true;
    /// <summary>
/// The name of the assembly whose attribute is being accessed.
/// </summary>
    internal const string AssemblyName = "SolreTra.Tools.Garvevex.DataTypes.Serializers";
    /// <summary>
/// The title of the assembly whose attribute is being accessed.
/// </summary>
    internal const string AssemblyTitle = "SolreTra.Tools.Garvevex.DataTypes.Serializers";
    /// <summary>
/// The root namespace of the assembly whose attribute is being accessed.
/// </summary>
    internal const string RootNamespace = "SolreTra.Tools.Garvevex.DataTypes.Serializers";
}
