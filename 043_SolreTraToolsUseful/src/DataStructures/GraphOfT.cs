/*
 * Graph over arbitrary items, built on the uint Graph. Each item receives a uint id from a counter
 * and is kept in a bidirectional map. Operations turn items into ids on the way in and ids back
 * into items on the way out. Items are matched with the comparer given at construction, or
 * ValueEquatableEqualityComparer when none is given. Connect adds unknown endpoints, while the
 * other lookups treat unknown items as absent.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Annotations;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Useful.DataStructures
{
    public class Graph<T> : IValueEquatable<Graph<T>>, IValueHashable
    {
        public IEqualityComparer<T> Comparer { get; }

        /// <summary>
        /// The comparer keys the item side of the id map, so it decides which items count as the
        /// same node.
        /// </summary>
        public Graph(IEqualityComparer<T> equalityComparer = null)
        {
            Comparer = equalityComparer ?? ValueEquatableEqualityComparer<T>.Instance;
            graphIds =
                new BidirectionalDictionary<T, uint>(Comparer, null);
        }

        private readonly Graph graph = new Graph();
        private BidirectionalDictionary<T, uint> graphIds;
        /// <summary>
        /// Next id to hand out; it only increases, once per new item.
        /// </summary>
        private uint currentId;

        public IEnumerable<T> Nodes
        {
            get
            {
                foreach (var val in graphIds.Forward.Keys)
                {
                    yield return val;
                }
            }
        }
        
        public bool Add(T node)
        {
            return EnsureItemExists(node, out _);
        }

        /// <summary>
        /// Returns true with a fresh id when the item is new, or false with the existing id, so Add
        /// and Connect share one lookup.
        /// </summary>
        private bool EnsureItemExists(T node, out uint itemId)
        {
            if (graphIds.Forward.TryGetValue(node, out var foundItemId))
            {
                itemId = foundItemId;
                return false;
            }

            itemId = currentId++;
            
            // Ids coming back from the inner graph are turned into items through Reverse, so every
            // id given to graph needs this entry.
            graphIds.Forward[node] = itemId;
            graph.Add(itemId);

            return true;
        }

        /// <summary>
        /// The inner graph drops the node and its edges first, then the item's mapping is
        /// forgotten.
        /// </summary>
        public bool Remove(T node)
        {
            if (graphIds.Forward.Keys.Contains(node) == false)
            {
                return false;
            }

            var id = graphIds.Forward[node];
            graph.Remove(id);
            graphIds.Forward.Keys.Remove(node);

            return true;
        }

        /// <summary>
        /// Unknown endpoints are added first, so the result is false only when the edge already
        /// existed.
        /// </summary>
        public bool Connect(T start, T end)
        {
            EnsureItemExists(start, out var itemIdOne);
            EnsureItemExists(end, out var itemIdTwo);

            return graph.Connect(itemIdOne, itemIdTwo);
        }

        /// <summary>
        /// &amp; rather than &amp;&amp; runs both lookups, so both ids are definitely assigned
        /// before use; an unknown item gives false.
        /// </summary>
        public bool Disconnect(T start, T end)
        {
            var result = graphIds.Forward.TryGetValue(start, out var itemIdZero) &
                         graphIds.Forward.TryGetValue(end, out var itemIdOne);

            if (result == false)
            {
                return false;
            }

            return graph.Disconnect(itemIdZero, itemIdOne);
        }

        /// <summary>
        /// As an iterator, the lookup runs only on enumeration, and an unknown item gives an empty
        /// sequence.
        /// </summary>
        public IEnumerable<T> IncomingConnections(T node)
        {
            if (graphIds.Forward.TryGetValue(node, out var nodeId) == false)
            {
                yield break;
            }

            foreach (var otherNode in graph.IncomingConnections(nodeId))
            {
                yield return graphIds.Reverse[otherNode];
            }
        }

        public IEnumerable<T> OutgoingConnections(T node)
        {
            if (graphIds.Forward.TryGetValue(node, out var nodeId) == false)
            {
                yield break;
            }

            foreach (var otherNode in graph.OutgoingConnections(nodeId))
            {
                yield return graphIds.Reverse[otherNode];
            }
        }

        public bool Contains(T node)
        {
            return graphIds.Forward.Keys.Contains(node);
        }

        public bool ContainsEdge(T start, T end)
        {
            var result = graphIds.Forward.TryGetValue(start, out var itemIdZero) &
                         graphIds.Forward.TryGetValue(end, out var itemIdOne);

            if (result == false)
            {
                return false;
            }

            return graph.ContainsEdge(itemIdZero, itemIdOne);
        }

        /// <summary>
        /// Being an iterator, this does not reach the inner graph, or rebuild its path table, until
        /// enumerated.
        /// </summary>
        public IEnumerable<T> ShortestPath(T start, T end)
        {
            if (graphIds.Forward.TryGetValue(start, out var itemIdZero) == false ||
                graphIds.Forward.TryGetValue(end, out var itemIdOne) == false)
            {
                yield break;
            }

            foreach (var item in graph.ShortestPath(itemIdZero, itemIdOne))
            {
                yield return graphIds.Reverse[item];
            }
        }

        /// <summary>
        /// Maps the id order back to items; on a cycle the list is null and the result false.
        /// </summary>
        public bool TopologicalSort(
            [NotNullWhenTrue]
            out List<T> topologicalOrdering)
        {
            if (graph.TopologicalSort(out var order))
            {
                topologicalOrdering = new List<T>();

                foreach (var item in order)
                {
                    topologicalOrdering.Add(graphIds.Reverse[item]);
                }

                return true;
            }

            topologicalOrdering = null;
            return false;
        }

        /// <inheritdoc />
        public bool ValueEquals(Graph<T> other)
        {
            if (other == null)
            {
                return false;
            }

            // Each side builds its node set with its own comparer. other.OutgoingConnections then
            // looks up this graph's node in other's map.
            var mine = new EquatableSet<T>(Nodes, Comparer);
            var theirs = new EquatableSet<T>(other.Nodes, other.Comparer);

            if (mine.ValueEquals(theirs) == false)
            {
                return false;
            }
            
            var myOpposites = new EquatableSet<T>(Comparer);
            var theirOpposites = new EquatableSet<T>(other.Comparer);

            foreach (var node in mine)
            {
                myOpposites.Clear();
                theirOpposites.Clear();
                
                myOpposites.AddRange(OutgoingConnections(node));
                theirOpposites.AddRange(other.OutgoingConnections(node));

                if (myOpposites.ValueEquals(theirOpposites) == false)
                {
                    return false;
                }
            }

            return true;
        }

        /// <inheritdoc />
        public int GetValueHashCode()
        {
            // XOR makes the result independent of the order nodes and edges are enumerated in.
            // Each edge adds nodeHash plus the target's hash times a constant, so a reversed edge
            // usually hashes differently.
            unchecked
            {
                var result = 739600677;

                var nodes = new EquatableSet<T>(graphIds.Forward.Keys, Comparer);
                result = (result * -1521134295) + nodes.GetValueHashCode();

                foreach (var node in nodes)
                {
                    var nodeHash = Comparer.GetHashCode(node);

                    result ^= nodeHash;

                    foreach (var other in OutgoingConnections(node))
                    {
                        result ^= nodeHash + (Comparer.GetHashCode(other) * -1521134295);
                    }
                }

                return result;
            }
        }
    }
}
