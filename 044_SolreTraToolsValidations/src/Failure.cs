/*
 * Represents one validation failure: a message key, a severity, the object that failed and any
 * related objects. Reason looks the key up in the string source and formats the result.
 * Suggestions and more affected objects can be chained on after construction. Reason is built
 * again on each read, so objects added later show up in the text.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SolreTra.Tools.Validations
{
    public class Failure
    {
        private List<object> affectedObjects = new List<object>();
        private List<Suggestion> suggestions = new List<Suggestion>();
        private string reason;

        /// <summary>
        /// The source object fills {0} and affected objects fill {1} onward. For example, a
        /// template "{0} conflicts with {1}" with source A and affected B gives "A conflicts with
        /// B".
        /// </summary>
        public string Reason => 
            string.Format(CultureInfo.InvariantCulture, StringSource.Get(reason), 
                new object[] { SourceObject }.Concat(affectedObjects).ToArray());

        public object SourceObject { get; private set; }

        /// <summary>
        /// Yields items one by one, so callers get an iterator rather than the list itself.
        /// </summary>
        public IEnumerable<object> AffectedObjects
        {
            get
            {
                foreach (var affectedObject in affectedObjects)
                    yield return affectedObject;
            }
        }

        public IEnumerable<Suggestion> Suggestions
        {
            get
            {
                foreach (var suggestion in suggestions)
                    yield return suggestion;
            }
        }

        public Severity Severity { get; private set; }

        private IValidationsStringSource StringSource { get; set; }

        public Failure(string reason, Severity severity, IValidationsStringSource stringSource, object sourceObject,
            params object[] affectedObjects)
        {
            this.reason = reason;
            this.affectedObjects.AddRange(affectedObjects);
            StringSource = stringSource;
            Severity = severity;
            SourceObject = sourceObject;
        }

        /// <summary>
        /// Returns this so calls can be chained.
        /// </summary>
        public Failure AddSuggestions(params Suggestion[] suggestions)
        {
            this.suggestions.AddRange(suggestions);
            return this;
        }

        public Failure AddAffectedObjects(params object[] objects)
        {
            affectedObjects.AddRange(objects);
            return this;
        }

        public override string ToString() => Reason;
    }
}
