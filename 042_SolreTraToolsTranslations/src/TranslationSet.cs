/*
 * Holds one set's member-to-string translations in a private dictionary filled at construction,
 * and records the smallest member key as FirstMember.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;

namespace SolreTra.Tools.Translations {
    public class TranslationSet : IEnumerable<KeyValuePair<int, string>> {
        public int SetId { get; private set; }
        public int? Size { get; private set; }

        public int FirstMember { get; private set; }

        private Dictionary<int, string> Values { get; set; } = new Dictionary<int, string>();

        public TranslationSet(int setId, int? setSize, IEnumerable<KeyValuePair<int, string>> values) {
            SetId = setId;
            Size = setSize;
            Values = new Dictionary<int, string>();
            // Seeds the minimum with the first key, so an empty sequence throws here, and a
            // duplicate key makes Dictionary.Add throw below. Example: keys 4, 2, 9 give
            // FirstMember 2.
            FirstMember = values.First().Key;
            foreach ( var val in values ) {
                Values.Add(val.Key, val.Value);
                FirstMember = Math.Min(FirstMember, val.Key);
            }
        }

        public bool Contains(int member) {
            return Values.ContainsKey(member);
        }

        public virtual string this[int member] {
            get {
                // A missing member yields null rather than an exception.
                Values.TryGetValue(member, out var val);
                return val;
            }
        }

        public string Get(int member) {
            // Goes through the virtual indexer, so overrides such as usage counting apply here
            // too.
            return this[member];
        }

        public virtual IEnumerator<KeyValuePair<int, string>> GetEnumerator() {
            return Values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }
    }
}
