/*
 * Wraps another translation source with a bounded cache that evicts the least-used set when full.
 * LoadSet wraps each loaded set so that reading it raises its usage count. Sets and Counts hold
 * the same entries and must be changed together.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Translations {
    public class CachedTranslationSource : ITranslationSource {
        private ITranslationSource Source { get; set; }
        private int CacheSize { get; set; }
        private Dictionary<int, TranslationSet> Sets { get; set; } = new Dictionary<int, TranslationSet>();
        private SortedSet<SetCount> Counts { get; set; } = new SortedSet<SetCount>();

        /// <summary>
        /// Usage record for one cached set. Ties on count fall back to SetId, because SortedSet
        /// drops any item that compares equal to one it already holds.
        /// </summary>
        private class SetCount : IComparable<SetCount> {
            public TranslationSet Set { get; set; }
            public int Count { get; set; }

            public void Increment() {
                // Saturates instead of wrapping negative, which would make a busy set sort first
                // for eviction.
                if ( Count < int.MaxValue ) Count++;
            }

            public int CompareTo(SetCount other) {
                var c = Count.CompareTo(other.Count);
                if ( c == 0 ) {
                    return Set.SetId.CompareTo(other.Set.SetId);
                }
                else return c;
            }
        }

        class CachedTranslationSet : TranslationSet {
            private CachedTranslationSource Source { get; set; }

            private TranslationSet Set { get; set; }

            public CachedTranslationSet(CachedTranslationSource cachedSource, TranslationSet translationSet) 
                : base(translationSet.SetId, translationSet.Size, translationSet) {
                Source = cachedSource;
                Set = translationSet;
            }

            public override string this[int member] {
                get {
                    Increment();
                    return base[member];
                }
            }

            public override IEnumerator<KeyValuePair<int, string>> GetEnumerator() {
                Increment();
                return base.GetEnumerator();
            }

            /// <summary>
            /// Changing Count in place would break the SortedSet's ordering, so the entry is
            /// removed, bumped and re-added. The lookup is a linear scan, and a set already evicted
            /// has no entry and is skipped.
            /// </summary>
            private void Increment() {
                var c = Source.Counts.FirstOrDefault(setCount => setCount.Set.SetId == Set.SetId);
                if ( c == null ) return;
                Source.Counts.Remove(c);
                c.Increment();
                Source.Counts.Add(c);
            }
        }
        public CachedTranslationSource(ITranslationSource source, int cacheSize = 200) {
            Source = source;
            CacheSize = cacheSize;
        }

        public TranslationSet GetSet(int setId) {
            if ( !Sets.TryGetValue(setId, out var set) ) {
                set = LoadSet(setId);
            }
            return set;
        }

        private TranslationSet LoadSet(int setId) {
            // Drops the lowest count, with ties going to the smaller SetId. Example: size 2
            // holding set 5 (count 3) and set 9 (count 0), so loading set 7 drops set 9.
            if ( Counts.Count >= CacheSize ) {
                Sets.Remove(Counts.Min.Set.SetId);
                Counts.Remove(Counts.Min);
            }
            var cast = new CachedTranslationSet(this, Source.GetSet(setId));
            Sets[setId] = cast;
            // New entries start at zero, and being returned by GetSet does not count as use.
            Counts.Add(new SetCount() {Count = 0, Set = cast});
            return cast;
        }

        public bool Contains(int setId) {
            // Checks the cache before the wrapped source, and neither path loads the set.
            if ( Sets.ContainsKey(setId) ) return true;
            return Source.Contains(setId);
        }
    }
}
