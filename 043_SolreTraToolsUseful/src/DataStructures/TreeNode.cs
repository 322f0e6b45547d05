using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SolreTra.Tools.Useful.DataStructures
{
    /// <summary>
    /// A general tree structure where nodes have a list of children.
    /// </summary>
    public class TreeNode<T> : IEnumerable<TreeNode<T>>
    {
        private TreeNode<T> parent;

        /// <summary>
        /// The node's associated data.
        /// </summary>
        public T Value { get; set; }

        /// <summary>
        /// The node's parent.
        /// </summary>
        public TreeNode<T> Parent
        {
            get
            {
                return this.parent;
            }
            // The parent link and the parent's child list are kept in step: the node leaves its
            // old parent's list before joining the new one.
            set
            {
                if (this.parent != null)
                {
                    this.parent.Children.Remove(this);
                }
                if (value != null)
                {
                    // Setting the same parent again removes and re-adds the node, which moves it
                    // to the end of the child list.
                    value.Children.Add(this);
                }
                this.parent = value;
            }
        }

        private List<TreeNode<T>> Children { get; set; }

        /// <summary>
        /// Construct a tree node.
        /// </summary>
        /// <param name="value">The node's value</param>
        public TreeNode(T value)
        {
            this.Children = new List<TreeNode<T>>();
            this.Value = value;
            // Children must exist before this line, since the setter reads the old parent; with a
            // null parent it only stores null.
            this.Parent = null;
        }

        /// <summary>
        /// Add a child to the node.
        /// </summary>
        /// <param name="child"></param>
        public void AddChild(TreeNode<T> child)
        {
            child.Parent = this;
        }

        /// <summary>
        /// Remove a child from the node.
        /// </summary>
        /// <param name="child"></param>
        public void RemoveChild(TreeNode<T> child)
        {
            child.Parent = null;
        }

        /// <summary>
        /// Removes the node its parent.
        /// </summary>
        public void Delete()
        {
            this.Parent = null;
        }

        /// <summary>
        /// The number of children contained in the node.
        /// </summary>
        public int Count
        {
            get { return this.Children.Count; }
        }

        /// <summary>
        /// The node at the requested index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The TreeNode at the specifed index.</returns>
        public TreeNode<T> this[int index]
        {
            get
            {
                return this.Children[index];
            }
        }

        /// <summary>
        /// Find tree nodes that satisfy the requested test.
        /// </summary>
        /// <param name="test">The test requested.</param>
        /// <returns>An IEnumerable containing all nodes satisfying the requested test.</returns>
        public IEnumerable<TreeNode<T>> Find(Func<TreeNode<T>, bool> test)
        {
            // The search is lazy and includes this node itself, walking in pre-order.
            return this.GetDepthFirstEnumerable().Where(c => test(c));
        }

        /// <summary>
        /// Text representation of the object.
        /// </summary>
        public override string ToString()
        {
            // Value.ToString throws when Value is null.
            return "<" + this.Value.ToString() + ">(" + this.Children.Count.ToString(CultureInfo.InvariantCulture) + ")";
        }

        /// <summary>
        /// Enumerator.
        /// </summary>
        public IEnumerator<TreeNode<T>> GetEnumerator()
        {
            return this.Children.GetEnumerator();
        }

        /// <summary>
        /// Enumerator.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.Children.GetEnumerator();
        }

        /// <summary>
        /// Returns an Enumerable of the tree in a recursive descent.
        /// </summary>
        /// <param name="includeSelf">Whether the enumerable will include the root node.</param>
        /// <param name="levels">The levels of depth to include in the enumerable's repsonse. The default is int.MaxValue.</param>
        /// <returns></returns>
        public IEnumerable<TreeNode<T>> GetDepthFirstEnumerable(bool includeSelf = true, int levels = Int32.MaxValue)
        {
            // The check runs on the first MoveNext, not when the method is called, because this is
            // an iterator.
            if (levels < 0)
            {
                throw new ArgumentOutOfRangeException("levels", string.Format("{0} must be non-negative", levels));
            }

            if (includeSelf)
            {
                yield return this;
            }

            // levels counts edges below this node; zero yields at most the node itself.
            if (levels == 0)
            {
                yield break;
            }
 
            foreach (var child in this.Children)
            {
                // Each child is yielded here and its own call passes includeSelf false, so no node
                // appears twice.
                yield return child;

                // Recursion depth equals tree depth, and each level wraps another iterator, so
                // very deep trees are slow and can overflow the stack.
                foreach (var c in child.GetDepthFirstEnumerable(false, levels - 1))
                {
                    yield return c;
                }
            }
        }

        /// <summary>
        /// Returns an Enumerable of the tree in a breadth first traversal.
        /// </summary>
        /// <param name="includeSelf">Whether the enumerable will include the root node.</param>
        public IEnumerable<TreeNode<T>> GetBreadthFirstEnumerable(bool includeSelf = true)
        {
            if (includeSelf)
            {
                yield return this;
            }
            // Only the children are queued; this node was yielded above or skipped, and is never
            // enqueued.
            Queue<TreeNode<T>> queue = new Queue<TreeNode<T>>();
            foreach (var child in this.Children)
            {
                queue.Enqueue(child);
            }

            while (queue.Count > 0)
            {
                var child = queue.Dequeue();
                yield return child;

                // Enumerating a node yields its direct children, so this queues the next level.
                foreach (var newChild in child)
                {
                    queue.Enqueue(newChild);
                }
            }
        }

        /// <summary>
        /// Returns a copy of the node, its value, its children and its childrens' values, but not it parent.
        /// </summary>
        /// <returns>The copy of the node.</returns>
        /// <remarks>
        /// Please note this method copies the value by reference for each child node, it does not copy the value object itself.
        /// </remarks>
        public TreeNode<T> Copy()
        {
            TreeNode<T> newNode = new TreeNode<T>(this.Value);
            foreach (var child in this.Children)
            {
                // AddChild sets the copy's parent, so the copied subtree hangs from newNode and
                // the source tree is untouched.
                newNode.AddChild(child.Copy());
            }

            return newNode;
        }

    }
}
