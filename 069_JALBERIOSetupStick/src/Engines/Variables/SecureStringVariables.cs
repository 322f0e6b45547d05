/*
 * Gives IVariables<SecureString> access to the WiX engine's secure string variables. Reading an
 * absent name writes an 'ERROR - ...' message to the bundle log, which the custom HTML log later
 * marks as an error, and then throws. Contains checks presence without that side effect, and the
 * setter passes values straight to the engine.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Security;

namespace JALBERIO.Setup.Stick.Engines.Variables
{
    public class SecureStringVariables : IVariables<SecureString>
    {
        private Microsoft.Tools.WindowsInstallerXml.Bootstrapper.Engine.Variables<SecureString> variables;
        private ILog log;

        public SecureStringVariables(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.Engine.Variables<SecureString> variables, ILog log)
        {
            this.variables = variables;
            this.log = log;
        }

        public SecureString this[string name]
        {
            get
            {
                if (!this.variables.Contains(name))
                {
                    string errorMessage = "Secure string variable '" + name + "' not found.";
                    this.log.LogMessage("ERROR - " + errorMessage);
                    throw new Exception(errorMessage);
                }

                return this.variables[name];
            }
            set { this.variables[name] = value; }
        }

        public bool Contains(string name)
        {
            return this.variables.Contains(name);
        }
    }
}
