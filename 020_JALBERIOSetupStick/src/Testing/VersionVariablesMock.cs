using System;
using System.Collections.Generic;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class VersionVariablesMock : IVariables<Version>
    {
        private Dictionary<String, Version> variables;

        public VersionVariablesMock()
        {
            this.variables = new Dictionary<string, Version>();
        }

        /// <summary>
        /// Reading an unknown name throws KeyNotFoundException. Assigning adds the name or
        /// overwrites its value.
        /// </summary>
        public Version this[string name]
        {
            get
            {
                return this.variables[name];
            }
            set
            {
                this.variables[name] = value;
            }
        }

        public bool Contains(string name)
        {
            return this.variables.ContainsKey(name);
        }
    }
}
