using System;
using System.Linq;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System.Security;
using System.IO;

namespace JALBERIO.Setup.Stick
{
    // Implement the necessary methods of the engine
    public interface IEngine : IDisposable
    {
        // Objects to find pertinent information about the engine, the bundle, and this application.
        IBundle Bundle { get; }
        IEngineStatus Status { get; }
        DirectoryInfo DefaultInstallLocation { get; }
        /// <summary>
        /// Gives the raw WiX object for calls that this interface does not cover.
        /// </summary>
        BootstrapperApplication BootstrapperApplication { get; }
        IBootstrapperStrings BootstrapperStrings { get; }

        // Collections of variables from the engine
        IVariables<string> StringVariables { get; }
        /// <summary>
        /// Kept apart from StringVariables so that secret values are held as SecureString.
        /// </summary>
        IVariables<SecureString> SecureStringVariables { get; }
        /// <summary>
        /// Values are 64-bit, matching Burn's numeric variables.
        /// </summary>
        IVariables<long> NumericVariables { get; }
        IVariables<Version> VersionVariables { get; }

        // Methods to select particular Packages to take part in the LaunchConditions
        void DisablePackage(string id);
        /// <summary>
        /// Counterpart to DisablePackage, taking the same package id.
        /// </summary>
        void EnablePackage(string id);

        // Run bundle based on a configuration and action
        LaunchCondition[] Run(LaunchCondition[] launchConditions, LaunchAction action);

        // Invoke Burn Engine's method Evaluate Condition
        bool EvaluateCondition(string condition);
    }
}
