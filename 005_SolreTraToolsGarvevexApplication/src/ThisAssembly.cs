namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    using System;

    /// <summary>
    /// The version of this assembly.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCode("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
    [global::System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage]
    internal static partial class ThisAssembly
    {
        /// <summary>
        /// Gets the version (including revision and build numbers) of this assembly.
        /// </summary>
        internal const string AssemblyVersion = "2.2.0.0";

        /// <summary>
        /// Gets the version and build numbers of this assembly.
        /// </summary>
        internal const string AssemblyFileVersion = "2.2.11.26567";

        /// <summary>
        /// Gets the version and build numbers of this assembly.
        /// </summary>
        internal const string AssemblyInformationalVersion = "2.2.11+67c72";

        /// <summary>
        /// Gets a value indicating whether this element is a prerelease version of this assembly.
        /// </summary>
        internal const bool IsPrerelease =
#if PRERELEASE
            true;
#else
            false;
#endif

        /// <summary>
        /// Gets a value indicating whether this element is a final, public release version of this assembly.
        /// </summary>
        internal const bool IsPublicRelease =
#if PUBLICRELEASE || !PRERELEASE
            true;
#else
            false;
#endif

        /// <summary>
        /// Gets the title of this assembly.
        /// </summary>
        internal const string AssemblyTitle = "SolreTra.Tools.Garvevex.Applications.Controllers";

        /// <summary>
        /// Gets the name of this assembly.
        /// </summary>
        internal const string AssemblyName = "SolreTra.Tools.Garvevex.Applications.Controllers";

        /// <summary>
        /// Gets the root namespace of this project.
        /// </summary>
        internal const string RootNamespace = "SolreTra.Tools.Garvevex.Applications.Controllers";

        /// <summary>
        /// Gets the configuration (Debug or Release) for this build.
        /// </summary>
        internal const string AssemblyConfiguration = "Release";

        /// <summary>
        /// Gets the UTC date and time of the Git commit this assembly is built from.
        /// </summary>
        internal static readonly DateTime GitCommitDate = new DateTime(638864694680000000L, DateTimeKind.Utc);

        /// <summary>
        /// Gets the Git commit ID this assembly is built from.
        /// </summary>
        internal const string GitCommitId = "67c72f101641e18d1651305b22c36662d56c783a";
    }
}
