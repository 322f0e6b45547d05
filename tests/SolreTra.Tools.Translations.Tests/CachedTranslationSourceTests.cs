/*
 * Tests CachedTranslationSource with capacity two over a source that records each set it loads.
 */
using System.Collections.Generic;
using SolreTra.Tools.Translations;
using Xunit;

namespace SolreTra.Tools.Translations.Tests
{
    public class CachedTranslationSourceTests
    {
        class CountingSource : ITranslationSource
        {
            public List<int> Loads { get; } = new List<int>();

            public TranslationSet GetSet(int setId)
            {
                Loads.Add(setId);
                // Keys are given as 2 then 1, yet the test expects FirstMember to be 1.
                return new TranslationSet(setId, null, new Dictionary<int, string> { { 2, "two of " + setId }, { 1, "one of " + setId } });
            }

            public bool Contains(int setId) => setId < 10;
        }

        [Fact]
        public void AFullCacheDropsTheSetReadLeast()
        {
            var source = new CountingSource();
            // Capacity two: a third set forces one cached set out.
            var cache = new CachedTranslationSource(source, 2);
            var first = cache.GetSet(1);
            Assert.Equal("one of 1", first[1]);
            Assert.Equal(1, first.FirstMember);
            cache.GetSet(2);
            cache.GetSet(3);
            cache.GetSet(1);
            cache.GetSet(2);
            // Loads shows set 2, not set 1, was dropped when set 3 came in, since set 1 was still
            // cached at the fourth call. Set 2 had to be loaded again at the fifth.
            Assert.Equal(new[] { 1, 2, 3, 2 }, source.Loads);
            // Contains is answered by the source, which accepts only ids below 10.
            Assert.False(cache.Contains(11));
        }
    }
}
