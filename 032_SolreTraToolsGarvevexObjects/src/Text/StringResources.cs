/*
 * Chains string sources in the order they were added. A lookup asks each source in turn, and the
 * first source that contains the key supplies its text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.Text
{
    public class StringResources : IStringResourceSource, IValidationsStringSource
    {
        private List<IStringResourceSource> Sources
        {
            get;set;
        }

        public StringResources()
        {
            Sources = new List<IStringResourceSource>();
        }

        public void AddSource(IStringResourceSource source)
        {
            Sources.Add(source);
        }

        public bool Contains(string key)
        {
            foreach (IStringResourceSource source in Sources)
                if (source.Contains(key))
                    return true;
            return false;
        }
        public string Get(string key)
        {
            foreach (IStringResourceSource source in Sources)
                if (source.Contains(key))
                    return source.Get(key);
            // When no source has the key, the key itself is returned instead of an exception, so a
            // missing entry shows up as its key.
            return key;
        }
    }
}
