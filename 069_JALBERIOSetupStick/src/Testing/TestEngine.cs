/*
 * An IEngine for tests that keeps variables, bundle data and strings in in-memory mocks created in
 * the constructor. Enabling and disabling a package are recorded as numeric variables. Arguments
 * set by the code under test are collected in Arguments for inspection.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Collections.Generic;
using System.IO;
using System.Security;

namespace JALBERIO.Setup.Stick.Testing
{
    public class TestEngine : IEngine
    {
        #region Properties
        /// <summary>
        /// Filled only by SetArgument, so tests can read it after running the code under test.
        /// </summary>
        public Dictionary<string, string> Arguments { get; private set; }
        #endregion 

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

        }

        public IBundle Bundle { get; private set; }
        public DirectoryInfo DefaultInstallLocation { get { throw new NotImplementedException(); } }
        public IEngineStatus Status { get { throw new NotImplementedException(); } }
        public IBootstrapperStrings BootstrapperStrings { get; private set; }
        public BootstrapperApplication BootstrapperApplication { get; private set; }
        public IVariables<string> StringVariables { get; private set; }
        public IVariables<SecureString> SecureStringVariables { get; private set; }
        public IVariables<long> NumericVariables { get; private set; }
        public IVariables<Version> VersionVariables { get; private set; }

        public void DisablePackage(string id)
        {
            // The package id doubles as the variable name: disabling stores 0 and enabling stores
            // 1. A test can read NumericVariables[id] to see the last choice.
            NumericVariables[id] = 0;
        }
        public void EnablePackage(string id)
        {
            NumericVariables[id] = 1;
        }

        public void Dispose()
        {
            throw new NotImplementedException(); 
        }
        public bool EvaluateCondition(string condition)
        {
            throw new NotImplementedException(); 
        }
        public LaunchCondition[] Run(LaunchCondition[] launchConditions, LaunchAction action)
        {
            throw new NotImplementedException(); 
        }
        public void SetArgument(string argumentName, object value)
        {
            // Values must be strings or null, or the cast throws InvalidCastException. Setting the
            // same name twice throws ArgumentException from Dictionary.Add.
            this.Arguments.Add(argumentName, (string)value);
        }
    }
}
