/*
 * Tests the ordered dictionaries, the DOM attribute collection, the bidirectional dictionary, the
 * one-to-many dictionary and list shuffling. They check key reordering and swapping, subsets in
 * the source order or the requested order, and all-or-nothing AddRange. They also check that a
 * bidirectional update drops the pairs it displaces, and that values are kept per key in insertion
 * order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Stochastic;
using Xunit;

namespace SolreTra.Tools.Useful.Tests
{
    public class CollectionsTests
    {
        [Fact]
        public void OrderedDictionaryKeepsOrderAndRejectsRepeatedKeysWhole()
        {
            var dictionary = new OneToOneOrderedDictionary<string, int>(("b", 2), ("a", 1), ("c", 3));
            // Keys start b, a, c; moving index 2 to 0 gives c, b, a, and swapping 1 and 2 then
            // gives c, a, b.
            dictionary.Keys.Reorder(2, 0);
            dictionary.Keys.Swap(1, 2);
            Assert.Equal(new[] { "c", "a", "b" }, dictionary.Keys.ToArray());

            // The second "d" repeats the first, so the call throws and neither pair is kept,
            // leaving the count at 3.
            Assert.Throws<ArgumentException>(() => dictionary.AddRange(("d", 4), ("d", 5)));
            Assert.Equal(3, dictionary.Count);
            // In source order, with keys c, a, b, the subset is c, a; reversing gives a, c.
            Assert.Equal(new[] { "a", "c" }, dictionary.Subset(SubsetKeyOrder.SourceCollectionOrder, "a", "c").Keys.ToArray().Reverse());
            // Requested order keeps the order of the arguments.
            Assert.Equal(new[] { "a", "c" }, dictionary.Subset(SubsetKeyOrder.RequestedOrder, "a", "c").Keys.ToArray());
        }

        [Fact]
        public void AttributesSubsetFollowsTheChosenOrder()
        {
            var attributes = new DomNodeAttributesCollection();
            attributes.Add("x", "1");
            attributes.Add("y", "2");
            attributes.Add("z", "3");

            Assert.Equal(new[] { "z", "x" }, attributes.Subset(SubsetKeyOrder.RequestedOrder, "z", "x").Keys.Select(k => k.LocalName));
            // Source order follows insertion, x before z, whatever order was asked for.
            Assert.Equal(new[] { "x", "z" }, attributes.Subset(SubsetKeyOrder.SourceCollectionOrder, "z", "x").Keys.Select(k => k.LocalName));

            attributes.Keys.Swap(0, 2);
            // Swapping indexes 0 and 2 of x, y, z gives z, y, x.
            Assert.Equal(new[] { "z", "y", "x" }, attributes.Keys.Select(k => k.LocalName));
        }

        [Fact]
        public void BidirectionalDictionaryDropsStalePairs()
        {
            var dictionary = new BidirectionalDictionary<int, string>();
            dictionary.Add(1, "a");
            dictionary.Add(2, "b");

            // Pointing key 1 at "b" drops both the old pair 1 to "a" and the pair 2 to "b", since
            // each value may belong to one key only.
            dictionary.Forward[1] = "b";

            Assert.Equal(1, dictionary.Count);
            Assert.Equal(1, dictionary.Reverse["b"]);
            Assert.False(dictionary.Reverse.TryGetValue("a", out _));
            // "b" already belongs to key 1, so another key cannot take it.
            Assert.Throws<ArgumentException>(() => dictionary.Add(3, "b"));
        }

        [Fact]
        public void OneToManyOrderedDictionaryKeepsValueOrderPerKey()
        {
            var dictionary = new OneToManyOrderedDictionary<string, int>();
            dictionary.Add("k", 3);
            dictionary.Add("k", 1);
            dictionary.Add("j", 2);

            // The values of one key keep their insertion order.
            Assert.Equal(new[] { 3, 1 }, dictionary["k"].ToArray());
            Assert.Equal(new[] { "k", "j" }, dictionary.Keys.ToArray());
            // Keys.Add returns true for a new key and false for an existing one; a new key starts
            // with no values.
            Assert.True(dictionary.Keys.Add("i"));
            Assert.False(dictionary.Keys.Add("k"));
            Assert.Empty(dictionary["i"]);
        }

        [Fact]
        public void RandomizeShufflesTheListInPlace()
        {
            var list = Enumerable.Range(0, 20).ToList();
            // A fixed seed of 7 makes the shuffle repeat, so asserting a changed order is stable.
            Ordering.Randomize(new RandomSource(7), list);

            Assert.NotEqual(Enumerable.Range(0, 20), list);
            // Sorting gives back the original elements, so the shuffle only moved them.
            Assert.Equal(Enumerable.Range(0, 20), list.OrderBy(i => i));
        }
    }
}
