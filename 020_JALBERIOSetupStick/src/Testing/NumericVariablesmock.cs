/*
 * Named Int64 variables held in a dictionary. Setting a name adds it or overwrites it, reading an
 * unset name throws KeyNotFoundException, and Contains reports whether the name has been set.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class NumericVariablesMock : IVariables<Int64>
    {
        private Dictionary<String, Int64> variables;

        public NumericVariablesMock()
        {
            variables = new Dictionary<string, long>();
        }

        public Int64 this[string name]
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
