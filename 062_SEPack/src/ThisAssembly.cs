using System;


/// <summary>
/// Inserts project build information into code.
/// </summary>
[global::System.CodeDom.Compiler.GeneratedCodeAttribute("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
[global::System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverageAttribute()]
internal static class ThisAssembly {
    
    /// <summary>
    /// The value of the MSBuild <c>Configuration</c> property at build time.
    /// </summary>
    internal const string AssemblyConfiguration = "Release";
    
    /// <summary>
    /// The version assigned to the file during build.
    /// </summary>
    internal const string AssemblyFileVersion = "1.0.355.51851";
    
    /// <summary>
    /// The informational version of the product.
    /// </summary>
    internal const string AssemblyInformationalVersion = "1.0.355+ca8b8";
    
    /// <summary>
    /// The full assembly name at build time.
    /// </summary>
    internal const string AssemblyName = "SolreTra.Tools.SmartEquipment.SEPack";
    
    /// <summary>
    /// The value of the MSBuild <c>Title</c> property at build time.
    /// </summary>
    internal const string AssemblyTitle = "SolreTra.Tools.SmartEquipment.SEPack";
    
    /// <summary>
    /// The full assembly version at build time.
    /// </summary>
    internal const string AssemblyVersion = "1.0.0.0";
    
    /// <summary>
    /// The Git commit ID of HEAD at build time.
    /// </summary>
    internal const string GitCommitId = "ca8b84400d00a529907e41d71b8b4c7098cbbfb8";
    
    /// <summary>
    /// The date of the Git commit at build time, in UTC.
    /// </summary>
    internal static readonly System.DateTime GitCommitDate = new System.DateTime(638623557490000000, System.DateTimeKind.Utc);
    
    /// <summary>
    /// Whether the build is a prerelease.
    /// </summary>
    internal const bool IsPrerelease = false;
    
    /// <summary>
    /// Whether the build is a public release.
    /// </summary>
    internal const bool IsPublicRelease = true;
    
    /// <summary>
    /// The root namespace of the project.
    /// </summary>
    internal const string RootNamespace = "SolreTra.Tools.SmartEquipment.SEPack";
}
