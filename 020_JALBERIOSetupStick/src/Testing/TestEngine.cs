/*
 * Engine for tests that wires together one mock of each kind: dictionary-backed variables, a fixed
 * bundle, a string table, an idle bootstrapper application and a status with default values.
 * Enabling or disabling a package is recorded as 1 or 0 in the numeric variables under the package
 * id. Arguments are collected in a dictionary that tests can inspect. The install locations,
 * EvaluateCondition, Run and Dispose throw NotSupportedException, so code that reaches them cannot
 * run against this engine, for example a strategy's Execute, which calls Run.
 */
using JALBERIO.Setup.Stick;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Collections.Generic;
using System.IO;
using System.Security;

namespace JALBERIO.Setup.Stick.Testing
{
    /// <summary>
    /// Mock Class for IEngine
    /// </summary>
    public class TestEngine : IEngine
    {
        /// <summary>
        /// Holds every value passed to SetArgument, keyed by argument name.
        /// </summary>
        public Dictionary<String, String> Arguments { get; private set; }

        public TestEngine()
        {
            this.Arguments = new Dictionary<string, string>();
            this.BootstrapperApplication = new BootstrapperApplicationMock();
            this.StringVariables = new StringVariablesMock();
            this.SecureStringVariables = new SecureStringVariablesMock();
            this.NumericVariables = new NumericVariablesMock();
            this.VersionVariables = new VersionVariablesMock();
            this.Bundle = new BundleMock();
            this.BootstrapperStrings = new BootstrapperStringsMock();
            this.Status = new EngineStatusMock();
        }

        public IBundle Bundle { get; private set; }

        public DirectoryInfo DefaultInstallLocation { get => throw new NotSupportedException(); }

        public DirectoryInfo DefaultThirdPartyInstallLocation { get => throw new NotSupportedException(); }

        public IEngineStatus Status { get; }

        public IBootstrapperStrings BootstrapperStrings { get; private set; }

        public BootstrapperApplication BootstrapperApplication { get; private set; }

        public IVariables<String> StringVariables { get; private set; }

        public IVariables<SecureString> SecureStringVariables { get; private set; }

        public IVariables<Int64> NumericVariables { get; private set; }

        public IVariables<Version> VersionVariables { get; private set; }

        public void DisablePackage(String id)
        {
            // Example: DisablePackage("A") followed by EnablePackage("A") leaves
            // NumericVariables["A"] at 1, because the later call overwrites the earlier one.
            this.NumericVariables[id] = 0;
        }

        public void EnablePackage(String id)
        {
            this.NumericVariables[id] = 1;
        }

        public void Dispose()
        {
            throw new NotSupportedException();
        }

        public Boolean EvaluateCondition(string condition)
        {
            throw new NotSupportedException();
        }

        public LaunchCondition[] Run(LaunchCondition[] launchConditions, LaunchAction action)
        {
            throw new NotSupportedException();
        }

        public void SetArgument(string argumentName, object value)
        {
            // Dictionary.Add throws ArgumentException for a name that is already present. A value
            // that is not a string fails the cast with InvalidCastException, and null is stored as
            // null.
            this.Arguments.Add(argumentName, (String)value);
        }
    }
}
