/*
 * Describes a proposed remedy for a failure. Description formats the template looked up by key,
 * and Fix holds the action that applies the remedy.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SolreTra.Tools.Validations
{
    public class Suggestion
    {
        private string description;
        private List<object> affectedObjects = new List<object>();

        public Action Fix { get; private set; }

        /// <summary>
        /// Unlike Failure, there is no source object, so the affected objects start at {0}.
        /// </summary>
        public string Description =>
            string.Format(CultureInfo.InvariantCulture, StringSource.Get(description), affectedObjects.ToArray());

        private IValidationsStringSource StringSource { get; set; }

        /// <summary>
        /// Hands out a raw enumerator, not an IEnumerable as Failure does.
        /// </summary>
        public IEnumerator<object> AffectedObjects => affectedObjects.GetEnumerator();

        public Suggestion(string description, IValidationsStringSource stringSource, Action fix,
            params object[] affectedObjects)
        {
            Fix = fix;
            this.description = description;
            StringSource = stringSource;
            // Copies the params array into a new list, replacing the list from the field
            // initializer.
            this.affectedObjects = new List<object>(affectedObjects);
        }
        public override string ToString() => Description;
    }
}
