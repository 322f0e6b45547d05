/*
 * Stores Version variables by name in a dictionary for tests, backing the IVariables indexer and
 * Contains.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Setup.Stick.Testing
{
    public class VersionVariablesMock : IVariables<Version>
    {
        private Dictionary<string, Version> variables;

        public VersionVariablesMock()
        {
            this.variables = new Dictionary<string, Version>();
        }

        public Version this[string name] 
	    { 
            get 
		    {
                // An unknown name throws KeyNotFoundException, so check Contains first. The setter
                // adds a new name or overwrites an existing one.
                return variables[name]; 
		    }
            set 
		    {
                variables[name] = value; 
		    }
	    }

        public bool Contains(string name)
        {
            return variables.ContainsKey(name);
        }
    }
}
