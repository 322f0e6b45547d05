/*
 * Builds a Graph<T> from added nodes and edges and returns the ordering produced by the graph's
 * own TopologicalSort, throwing a plain Exception when that method reports failure.
 */
using System;
using System.Collections.Generic;

using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Useful.Algorithms {
    public class TopologicalSort<T> where T : IEquatable<T> {
        Graph<T> graph = new Graph<T>(null);

        public void DependedOnBy(T source, T destination) {
            graph.Connect(source, destination);
        }

        /// <summary>
        /// The arguments are swapped, so DependsOn(a, b) adds the same edge as DependedOnBy(b, a),
        /// namely graph.Connect(b, a).
        /// </summary>
        public void DependsOn(T source, T destination) {
            DependedOnBy(destination, source);
        }

        public void AddNode(T node) {
            graph.Add(node);
        }

        public IEnumerable<T> Sort() {
            List<T> list = null;
            if(!graph.TopologicalSort(out list))
                throw new Exception("There is no valid topological sorting.");
            return list.Wrap();
        }
    }
}
