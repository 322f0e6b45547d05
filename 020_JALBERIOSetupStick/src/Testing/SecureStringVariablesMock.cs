/*
 * Named SecureString variables held in a dictionary. The given instances are stored as they are,
 * setting a name overwrites any earlier value, and reading an unset name throws
 * KeyNotFoundException.
 */
using System;
using System.Collections.Generic;
using System.Security;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class SecureStringVariablesMock : IVariables<SecureString>
    {
        private Dictionary<String, SecureString> variables;

        public SecureStringVariablesMock()
        {
            this.variables = new Dictionary<string, SecureString>();
        }

        public SecureString this[string name]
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
