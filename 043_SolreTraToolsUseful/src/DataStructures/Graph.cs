/*
 * Keeps a directed graph over uint node ids in which each edge is stored twice: under its start in
 * outgoing and under its end in incoming. Connect and Disconnect keep the two maps in step.
 * Changes to nodes or edges go through GraphChanged, which drops the cached next-hop table.
 * ShortestPath rebuilds that table with Floyd–Warshall on its first call after a change and then
 * walks it. TopologicalSort works on copies of both maps, and equality and hashing look only at
 * the node set and outgoing edges.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Annotations;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Useful.DataStructures
{
    public partial class Graph : IValueEquatable<Graph>, IValueHashable
    {
        public IEnumerable<uint> Nodes
        {
            get
            {
                foreach (var val in nodes)
                {
                    yield return val;
                }
            }
        }

        /// <summary>
        /// Adds both endpoints as nodes, then the edge. The non-short-circuiting | makes both maps
        /// receive the edge even if the first Add returns false; the result is true when either map
        /// changed.
        /// </summary>
        public bool Connect(uint start, uint end)
        {
            nodes.Add(start);
            nodes.Add(end);

            var result = incoming.Add(end, start) | outgoing.Add(start, end);

            if (result)
            {
                GraphChanged();
            }

            return result;
        }

        /// <summary>
        /// Uses | again, so neither removal is skipped; the endpoint nodes stay in the graph.
        /// </summary>
        public bool Disconnect(uint start, uint end)
        {
            var result = incoming.Remove(end, start) | outgoing.Remove(start, end);

            if (result)
            {
                GraphChanged();
            }

            return result;
        }

        /// <summary>
        /// A node with no incoming key yields an empty sequence rather than reaching the indexer.
        /// </summary>
        public IEnumerable<uint> IncomingConnections(uint node)
        {
            return incoming.Keys.Contains(node) == false ? Enumerable.Empty<uint>() : incoming[node];
        }

        public IEnumerable<uint> OutgoingConnections(uint node)
        {
            return outgoing.Keys.Contains(node) == false ? Enumerable.Empty<uint>() : outgoing[node];
        }

        public bool Add(uint node)
        {
            var result = nodes.Add(node);

            if (result)
            {
                GraphChanged();
            }

            return result;
        }

        public bool Contains(uint node)
        {
            return nodes.Contains(node);
        }

        public bool ContainsEdge(uint start, uint end)
        {
            return outgoing.Contains(start, end);
        }

        public bool Remove(uint node)
        {
            // Neighbours are copied to arrays first because Disconnect edits the collections these
            // sequences read from.
            var outgoingNodes = OutgoingConnections(node).ToArray();
            var incomingNodes = IncomingConnections(node).ToArray();

            foreach (var target in outgoingNodes)
            {
                Disconnect(node, target);
            }

            foreach (var source in incomingNodes)
            {
                Disconnect(source, node);
            }

            var result = nodes.Remove(node);

            if (result)
            {
                GraphChanged();
            }

            return result;
        }

        private void GraphChanged()
        {
            floydWarshallNext = null;
        }

        public IEnumerable<uint> ShortestPath(uint start, uint end)
        {
            // The table is rebuilt here, outside the iterator, so the cost is paid when
            // ShortestPath is called rather than on first enumeration.
            if (floydWarshallNext == null)
            {
                FloydWarshall();
            }

            return ShortestPathIterator();

            // Yields start, then follows next hops toward end. With edges a→b and b→c the table
            // holds (a,c)→b and (b,c)→c, so the path is a, b, c. Missing endpoints yield nothing.
            IEnumerable<uint> ShortestPathIterator()
            {
                if (Contains(start) == false || Contains(end) == false)
                {
                    yield break;
                }

                // A missing entry means there is no path. start equal to end has no entry but
                // still gets the one-element path.
                if (floydWarshallNext.Keys.Contains((start, end)) == false && start != end)
                {
                    yield break;
                }

                var next = start;
                yield return next;

                while (next != end)
                {
                    next = floydWarshallNext[(next, end)];
                    yield return next;
                }
            }
        }

        /// <summary>
        /// All-pairs shortest paths with every edge of length 1, cubic in the node count. A missing
        /// distance entry stands for infinity, and next[(i, j)] holds the first hop from i toward
        /// j.
        /// </summary>
        private void FloydWarshall()
        {
            int? AddDistances(int? a, int? x)
            {
                if (a != null && x != null)
                {
                    return a + x;
                }

                return null;
            }

            // Ranks null above every number, so a known route always beats a missing one and two
            // missing routes tie.
            bool GreaterThan(int? a, int? x)
            {
                if (a == null && x == null)
                {
                    return false;
                }

                if (a == null)
                {
                    return true;
                }

                if (x == null)
                {
                    return false;
                }

                return a > x;
            }

            var distances = new OneToOneDictionary<ValueTuple<uint, uint>, int>();
            int? GetDistance(uint a, uint by)
            {
                if (distances.TryGetValue((a, by), out var dist))
                {
                    return dist;
                }

                return null;
            }
            var next = new OneToOneDictionary<ValueTuple<uint, uint>, uint>();

            var nodes = Nodes.ToArray();

            // Each direct edge starts at length 1, with its end as the first hop.
            foreach (var sourceNode in outgoing)
            {
                foreach (var node in sourceNode.Values)
                {
                    distances.Add((sourceNode.Key, node), 1);
                    next.Add((sourceNode.Key, node), node);
                }
            }

            // With self-distance 0, a route via k = i or k = j only ties the current entry and so
            // never replaces it.
            foreach (var node in nodes)
            {
                distances[(node, node)] = 0;
            }

            for (var k = 0; k < nodes.Length; k++)
            {
                for (var i = 0; i < nodes.Length; i++)
                {
                    for (var j = 0; j < nodes.Length; j++)
                    {
                        var vi = nodes[i];
                        var vj = nodes[j]; 
                        var vk = nodes[k];
                        
                        // Example: with a→b and b→c, when vk is b the pair (a, c) has no entry.
                        // The sum 1 + 1 = 2 beats it, so the distance becomes 2 and next[(a, c)]
                        // takes next[(a, b)], which is b.
                        var distanceUsingVk = AddDistances(GetDistance(vi, vk), GetDistance(vk, vj));

                        // Only a strictly shorter route through vk replaces the current one; a
                        // missing route through vk never does.
                        if (GreaterThan(GetDistance(vi,vj), distanceUsingVk) == false)
                        {
                            continue;
                        }

                        if (distanceUsingVk != null)
                        {
                            distances[(vi, vj)] = distanceUsingVk.Value;
                        }
                        else
                        {
                            distances.Keys.Remove((vi, vj));
                        }

                        next[(vi, vj)] = next[(vi, vk)];
                    }
                }
            }

            floydWarshallNext = next;
        }

        /// <summary>
        /// Kahn's algorithm on copies, so the graph itself is untouched. Nodes with no incoming
        /// entry are emitted, and dropping their outgoing edges frees further nodes. Leftover edges
        /// mean a cycle, giving false and a null list. For a→b, a→c, b→c the output is a, b, c; for
        /// a→b, b→a no node is ever free.
        /// </summary>
        public bool TopologicalSort(
            [NotNullWhenTrue]
            out List<uint> topologicalOrdering)
        {
            var output = new List<uint>();
            var outgoing = this.outgoing.Copy();
            var incoming = this.incoming.Copy();

            var independent = new EquatableSet<uint>();
            foreach (var node in nodes)
            {
                if (incoming.Keys.Contains(node) == false)
                {
                    independent.Add(node);
                }
            }

            while (independent.Count > 0)
            {
                // Which free node goes next follows the set's enumeration order, so the choice
                // among valid orderings is not fixed here.
                var node = independent.First();

                independent.Remove(node);

                output.Add(node);

                if (outgoing.Keys.Contains(node))
                {
                    // Targets are copied into a new set because the loop removes from
                    // outgoing[node] while walking it.
                    foreach (var opposite in new EquatableSet<uint>(outgoing[node]))
                    {
                        outgoing.Remove(node, opposite);
                        incoming.Remove(opposite, node);

                        if (incoming.Keys.Contains(opposite) == false)
                        {
                            independent.Add(opposite);
                        }
                    }
                }
            }

            topologicalOrdering = outgoing.Count > 0 ? null : output;
            return outgoing.Count <= 0;
        }

        /// <inheritdoc />
        public bool ValueEquals(Graph other)
        {
            if (other == null)
            {
                return false;
            }

            // Incoming is not compared because it holds the same edges as outgoing.
            if (nodes.ValueEquals(other.nodes) == false)
            {
                return false;
            }
            
            if (outgoing.ValueEquals(other.outgoing) == false)
            {
                return false;
            }

            return true;
        }

        /// <inheritdoc />
        public int GetValueHashCode()
        {
            unchecked
            {
                var result = 1175948520;

                // Nodes and each node's targets are sorted, so equal graphs hash alike whatever
                // order their sets enumerate in.
                var sorted = nodes.ToList();
                sorted.Sort();

                foreach (var node in sorted)
                {
                    result = (result * -1521134295) + node.GetHashCode();

                    if (outgoing.TryGetValues(node, out var outgoingNodes))
                    {
                        foreach (var outNode in outgoingNodes.OrderBy(node => node))
                        {
                            result = (result * -1521134295) + node.GetHashCode();
                            result = (result * -1521134295) + outNode.GetHashCode();
                        }
                    }
                }

                return result;
            }
        }
    }
}
