/*
 * In-memory string table backed by a dictionary. Reading an id that was never set throws
 * KeyNotFoundException, and setting an existing id replaces its value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Setup.Stick;

namespace JALBERIO.Setup.Stick.Testing
{
    public class BootstrapperStringsMock : IBootstrapperStrings
    {
        private Dictionary<String, String> StringEntries = new Dictionary<String, String>();

        public string this[string id] 
        { 
            get 
            { 
                return this.StringEntries[id]; 
            }
            set 
            {
                this.StringEntries[id] = value;
            }
        }

        public bool Contains(string id)
        {
            return this.StringEntries.ContainsKey(id);
        }

        /// <summary>
        /// The default-language flag is ignored; the answer is always the same as Contains(id).
        /// </summary>
        public bool Contains(string id, bool includeDefaultLanguage)
        {
            return this.Contains(id);
        }
    }
}
