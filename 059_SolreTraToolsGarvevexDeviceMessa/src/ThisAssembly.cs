#pragma warning disable 1591

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Xml {
    using System;
    
    
    /// <summary>
    /// Strongly-typed replacement for <see cref="System.Reflection.Assembly"/>.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("Nerdbank.GitVersioning.Tasks", "3.6.133.12845")]
    [System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverageAttribute()]
    internal static class ThisAssembly {
        
        /// <summary>
        /// The AssemblyInformationalVersion property of this assembly at the time it was built.
        /// </summary>
        internal const string AssemblyInformationalVersion = "3.0.5+0d293";
        
        /// <summary>
        /// The AssemblyVersion property of this assembly at the time it was built.
        /// </summary>
        internal const string AssemblyVersion = "3.0.0.0";
        
        /// <summary>
        /// The AssemblyFileVersion property of this assembly at the time it was built.
        /// </summary>
        internal const string AssemblyFileVersion = "3.0.5.3369";
        
        /// <summary>
        /// The Git commit ID (if available) of the sources used in the build of this assembly.
        /// </summary>
        internal const string GitCommitId = "0d2937f30367be31ca645d4970a05afbc320c9a5";
        
        /// <summary>
        /// The date of the Git commit of the sources used in the build of this assembly.
        /// </summary>
        internal static readonly System.DateTime GitCommitDate = new System.DateTime(638500151580000000L, System.DateTimeKind.Utc);
        
        /// <summary>
        /// The AssemblyName property of this assembly at the time it was built.
        /// </summary>
        internal const string AssemblyName = "SolreTra.Tools.Garvevex.DeviceMessaging.Xml";
        
        /// <summary>
        /// The AssemblyConfiguration property of this assembly at the time it was built.
        /// </summary>
        internal const string AssemblyConfiguration = "Release";
        
        /// <summary>
        /// The AssemblyTitle property of this assembly at the time it was built.
        /// </summary>
        internal const string AssemblyTitle = "SolreTra.Tools.Garvevex.DeviceMessaging.Xml";
        
        /// <summary>
        /// The root namespace of this project at the time it was built.
        /// </summary>
        internal const string RootNamespace = "SolreTra.Tools.Garvevex.DeviceMessaging.Xml";
        
        /// <summary>
        /// Indicates whether the current release is a prerelease.
        /// </summary>
        internal const bool IsPrerelease = false;
        
        /// <summary>
        /// Indicates whether the current release is a official, public release.
        /// </summary>
        internal const bool IsPublicRelease = true;
    }
}
