/*
 * Named string variables held in a dictionary. Setting a name adds it or overwrites it, reading an
 * unset name throws KeyNotFoundException, and Contains reports whether the name has been set.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class StringVariablesMock : IVariables<String>
    {
        private Dictionary<String, String> variables;

        public StringVariablesMock()
        {
            variables = new Dictionary<string, string>();
        }

        public string this[string name]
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
