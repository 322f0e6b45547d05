/*
 * State of the uint graph: the node set, each edge stored under its end and under its start, and a
 * cached next-hop table.
 */
using System;
using SolreTra.Tools.Useful.Annotations;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Useful.DataStructures
{
    public partial class Graph
    {
        private readonly OneToManyDictionary<uint, uint> incoming = new OneToManyDictionary<uint, uint>();
        private readonly OneToManyDictionary<uint, uint> outgoing = new OneToManyDictionary<uint, uint>();
        private readonly EquatableSet<uint> nodes = new EquatableSet<uint>();
        /// <summary>
        /// Null until ShortestPath rebuilds it; GraphChanged clears it after each change.
        /// </summary>
        private OneToOneDictionary<ValueTuple<uint, uint>, uint> floydWarshallNext;
    }
}
