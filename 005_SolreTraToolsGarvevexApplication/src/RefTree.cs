namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// A class that builds a tree based on the folder part of the references of the
    /// blocks in an application.
    /// </summary>
    internal class RefTree
    {
        #region Fields

        /// <summary>
        /// The graph that holds the tree
        /// </summary>
        private Graph<string> graph = new Graph<string>(null);

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="RefTree"/> class.
        /// </summary>
        public RefTree()
        {
            // The root is the empty string, so a reference whose segment is also empty would
            // collapse onto the root.
            this.graph.Add(this.Root);
        }

        /// <summary>
        /// The base of the tree
        /// </summary>
        private string Root { get; } = "";

        /// <summary>
        /// Gets the root references of the controller.
        /// </summary>
        public IEnumerable<string> RootReferences
        {
            get { return this.graph.OutgoingConnections(this.Root); }
        }

        /// <summary>
        /// Adds a new reference to the tree, which creates folders as needed
        /// </summary>
        /// <param name="reference">The new reference</param>
        public void Add(string reference)
        {
            string[] referenceSegments = Ref.Split(reference);
            // Each segment is a node keyed by its own text, so two folders sharing a segment name
            // across different paths become one node.
            this.graph.Connect(this.Root, referenceSegments[0]);
            for (int i = 1; i < referenceSegments.Length; i++)
            {
                this.graph.Connect(referenceSegments[i - 1], referenceSegments[i]);
            }
        }

        /// <summary>
        /// Moves a reference in the tree
        /// </summary>
        /// <param name="oldReference">The old reference</param>
        /// <param name="newReference">The new reference</param>
        public void Move(string oldReference, string newReference)
        {
            if (oldReference == newReference)
            {
                return;
            }

            string[] referenceSegmentsOld = Ref.Split(oldReference);
            string[] referenceSegmentsNew = Ref.Split(newReference);

            string newFinal = referenceSegmentsNew.Last();
            string oldFinal = referenceSegmentsOld.Last();

            // if the end point is different than it creates a switch point
            // this is in the case of a copy or rename since we don't actually move the folder
            if (oldFinal != newFinal)
            {
                // Since nodes are keyed by segment text, a new final segment that already exists
                // anywhere in the tree is refused.
                if (this.graph.Contains(newFinal))
                {
                    throw new ArgumentException("The destination reference's final segment already exists.", nameof(newReference));
                }
                else
                {
                    // A rename is done by copying every edge of the old node to a new node and
                    // then deleting the old one, so the children follow the rename.
                    this.graph.Add(newFinal);
                    foreach (string parent in this.graph.IncomingConnections(oldFinal))
                    {
                        this.graph.Connect(parent, newFinal);
                    }
                    foreach (string child in this.graph.OutgoingConnections(oldFinal))
                    {
                        this.graph.Connect(newFinal, child);
                    }

                    this.graph.Remove(oldFinal);
                }
            }

            var oldParentFolder = referenceSegmentsOld.Length > 1 ? referenceSegmentsOld[referenceSegmentsOld.Length - 2] : this.Root;
            var newParentFolder = referenceSegmentsNew.Length > 1 ? referenceSegmentsNew[referenceSegmentsNew.Length - 2] : this.Root;

            // After a rename, the edge from the old parent now points at newFinal, which is why
            // newFinal is disconnected and not oldFinal.
            if (!this.graph.Disconnect(oldParentFolder, newFinal))
            {
                throw new ArgumentException("Parameter oldReference is not a valid reference.", nameof(oldReference));
            }

            this.graph.Connect(newParentFolder, newFinal);
        }

        /// <summary>
        /// Gets the immediate children of a folder given a reference segment.
        /// </summary>
        /// <param name="referenceSegment">The reference segment to check</param>
        /// <returns>The immediate children found</returns>
        public IEnumerable<string> GetChildrenReferenceSegments(string referenceSegment)
        {
            return this.graph.OutgoingConnections(referenceSegment);
        }

        /// <summary>
        /// Gets the immediate children of a folder given a reference.
        /// </summary>
        /// <param name="reference">The reference to check</param>
        /// <returns>The immediate children found</returns>
        public IEnumerable<string> GetChildren(string reference)
        {
            return this.GetChildrenReferenceSegments(Ref.GetObjectReferenceSegment(reference)).Select(s => this.GetReferenceFromSegment(s));
        }

        /// <summary>
        /// Reconstructs a reference from the final reference segment by working backwards.
        /// </summary>
        /// <param name="segment">The reference segment</param>
        /// <returns>The resulting reference</returns>
        private string GetReferenceFromSegment(string segment)
        {
            Stack<string> refStack = new Stack<string>();
            string currSegment = segment;
            // Walks up through the first parent each time, assuming every node below the root has
            // exactly one parent.
            while (currSegment != this.Root)
            {
                refStack.Push(currSegment);
                currSegment = this.graph.IncomingConnections(currSegment).First();
            }

            // The stack is read from the top, which is the root-most segment, so the array comes
            // out in root-to-leaf order.
            return Ref.ReferenceFromSegments(refStack.ToArray());
        }

        /// <summary>
        /// Recursively retrieves all descendant references segments
        /// </summary>
        /// <param name="currentSegment">The current segment passed in to traverse</param>
        /// <param name="segments">The cummulative list of reference segment descendants</param>
        private void GetDescendantSegments(string currentSegment, List<string> segments)
        {
            foreach (string child in this.graph.OutgoingConnections(currentSegment))
            {
                segments.Add(child);
                // The depth of recursion equals the depth of the folder tree.
                GetDescendantSegments(child, segments);
            }
        }

        /// <summary>
        /// Gets all descendants of a reference folder.
        /// </summary>
        /// <param name="reference">The reference</param>
        /// <returns>A list containing all descendants</returns>
        public IEnumerable<string> GetDescendants(string reference)
        {
            string currSegment = Ref.GetObjectReferenceSegment(reference);
            List<string> segments = new List<string>();
            this.GetDescendantSegments(currSegment, segments);

            return segments.Select(s => this.GetReferenceFromSegment(s)).ToArray();
        }

        /// <summary>
        /// Removes a file from the reference tree
        /// </summary>
        /// <param name="reference">The file's reference to delete</param>
        public void Remove(string reference)
        {
            string refSegment = Ref.GetObjectReferenceSegment(reference);
            List<string> segmentsToRemove = new List<string>();
            // The segment itself is removed with all of its descendants, so removing a folder
            // removes everything under it.
            segmentsToRemove.Add(refSegment);

            this.GetDescendantSegments(refSegment, segmentsToRemove);

            foreach (string segment in segmentsToRemove)
            {
                this.graph.Remove(segment);
            }
        }

        public bool Contains(string reference)
        {
            string[] refSegments = Ref.Split(reference);
            // The first segment has to hang directly off the root, so a segment that exists only
            // deeper in the tree does not count as contained.
            if (!this.graph.ContainsEdge(Root, refSegments[0]))
            {
                return false;
            }

            for (int i = 0; i < (refSegments.Length - 1); i++)
            {
                if (!this.graph.ContainsEdge(refSegments[i], refSegments[i + 1]))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
