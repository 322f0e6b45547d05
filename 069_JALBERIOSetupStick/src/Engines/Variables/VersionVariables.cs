/*
 * Adapts the WiX engine's version variables to IVariables<Version> with the same contract as the
 * other variable wrappers. A missing name on read is logged with an 'ERROR - ' prefix and then
 * thrown as a plain Exception, Contains checks presence quietly, and the setter writes through.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;

namespace JALBERIO.Setup.Stick.Engines.Variables
{
    public class VersionVariables : IVariables<Version>
    {
        private Microsoft.Tools.WindowsInstallerXml.Bootstrapper.Engine.Variables<Version> variables;
        private ILog log;

        public VersionVariables(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.Engine.Variables<Version> variables, ILog log)
        {
            this.variables = variables;
            this.log = log;
        }

        public Version this[string name]
        {
            get
            {
                if (!this.variables.Contains(name))
                {
                    string errorMessage = "Version variable '" + name + "' not found.";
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
