/*
 * Wraps the WiX engine's numeric variables behind IVariables<long>, logging before it throws when
 * a missing name is read. Writes go straight through unchecked, so callers that may meet absent
 * names test Contains first, as WixEngine does for its saved progress values.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;

namespace JALBERIO.Setup.Stick.Engines.Variables
{
    public class NumericVariables : IVariables<long>
    {
        private Microsoft.Tools.WindowsInstallerXml.Bootstrapper.Engine.Variables<long> variables;
        private ILog log;

        public NumericVariables(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.Engine.Variables<long> variables, ILog log)
        {
            this.variables = variables;
            this.log = log;
        }

        public long this[string name]
        {
            get
            {
                if (!this.variables.Contains(name))
                {
                    string errorMessage = "Numeric variable '" + name + "' not found.";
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
