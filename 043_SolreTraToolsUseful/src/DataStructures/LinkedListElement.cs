/*
 * Intrusive doubly linked list: a derived type T passes itself as the type argument, and each
 * element carries Next and Previous links that only these methods set. An element with both links
 * null is detached. Single-item inserts require a detached item, and the list methods require the
 * head of a chain. Methods splice single elements or whole chains before, after or in place of the
 * current element. Enumeration runs forward from the current element, not from the head.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.DataStructures
{
    public abstract class LinkedListElement<T> : IEnumerable<T> where T : LinkedListElement<T>
    {
        public T Next { get; private set; }
        public T Previous { get; private set; }

        /// <summary>
        /// Unlinks item from its own chain, joining its old neighbours, then puts it in this
        /// element's place and leaves this element detached. Returns item; passing this element
        /// changes nothing.
        /// </summary>
        public T ReplaceElement(T item)
        {
            if (ReferenceEquals(this, item))
            {
                return item;
            }

            //
            // Fix the chain loose ends
            //
            if (item.Previous.IsNotNull())
            {
                item.Previous.Next = item.Next;
            }

            if (item.Next.IsNotNull())
            {
                item.Next.Previous = item.Previous;
            }

            //
            // Fix the item's neighbors to the current item
            item.Previous = Previous;

            if (Previous.IsNotNull())
            {
                Previous.Next = item;
            }

            item.Next = Next;

            if (Next.IsNotNull())
            {
                Next.Previous = item;
            }

            Previous = null;
            Next = null;

            return item;
        }
        
        /// <summary>
        /// Links the detached item between this element and its old Next, and returns item so calls
        /// can chain.
        /// </summary>
        public T InsertAfter(T item)
        {
            if (ReferenceEquals(this, item))
            {
                throw new ArgumentException("The given item cannot be the same item as the current item.", nameof(item));
            }

            item.ThrowOnNull(() => new ArgumentNullException(nameof(item)));
            item.Previous.ThrowOnNotNull(() => new ArgumentException($"{item}.{nameof(item.Previous)} must be null.", nameof(item)));
            item.Next.ThrowOnNotNull(() => new ArgumentException($"{item}.{nameof(item.Next)} must be null.", nameof(item)));

            var copy = (T)this;

            item.Previous = copy;
            item.Next = copy.Next;
            copy.Next = item;

            if (item.Next.IsNotNull())
            {
                item.Next.Previous = item;
            }

            return item;
        }

        /// <summary>
        /// Each item goes after the one inserted before it, so a.InsertAfter(x, y) gives a, x, y.
        /// Returns the last item inserted, or this element when there are none.
        /// </summary>
        public T InsertAfter(params T[] items)
        {
            T result = this as T;

            foreach (var item in items)
            {
                result = result.InsertAfter(item);
            }

            return result;
        }


        /// <summary>
        /// Splices the whole chain starting at list in front of this element: the old Previous now
        /// leads to list, and the chain's tail leads to this element.
        /// </summary>
        public void InsertListBefore(T list)
        {
            list.ThrowOnNull(() => new ArgumentNullException(nameof(list)));
            list.Previous.ThrowOnNotNull(() => new ArgumentException("The given linked list element is not the beginning of a linked list chain.", nameof(list)));

            var lastElement = list.GetLastElement();

            if (Previous.IsNotNull())
            {
                Previous.Next = list;
            }

            list.Previous = Previous;
            lastElement.Next = (T)this;
            Previous = lastElement;
        }

        /// <summary>
        /// Splices the chain starting at list right after this element, so the old Next now follows
        /// the chain's tail.
        /// </summary>
        public void InsertListAfter(T list)
        {
            list.ThrowOnNull(() => new ArgumentNullException(nameof(list)));
            list.Previous.ThrowOnNotNull(() => new ArgumentException("The given linked list element is not the beginning of a linked list chain.", nameof(list)));

            var lastElement = list.GetLastElement();

            if (Next.IsNotNull())
            {
                Next.Previous = lastElement;
            }

            lastElement.Next = Next;
            Next = list;
            list.Previous = (T)this;
        }

        /// <summary>
        /// The chain takes this element's place, and this element ends detached.
        /// </summary>
        public void ReplaceWithList(T list)
        {
            if (ReferenceEquals(this, list))
            {
                throw new ArgumentException("The given list cannot be the same item as the current item.", nameof(list));
            }

            InsertListBefore(list);
            RemoveElement();
        }

        public void ReplaceWithList(T ending, T list)
        {
            ReplaceWithList(ending, list, list.GetLastElement());
        }

        /// <summary>
        /// Replaces the run from this element through ending with the chain from list to
        /// endingOfList. ending is expected to be this element or one after it. The cut run keeps
        /// its inner links but loses its outer ones, leaving it as a standalone chain.
        /// </summary>
        public void ReplaceWithList(T ending, T list, T endingOfList)
        {
            list.Previous.ThrowOnNotNull(() => new ArgumentException($"Parameter '{nameof(list)}' must be the beginning of a list.", nameof(list)));
            endingOfList.Next.ThrowOnNotNull(() => new ArgumentException($"Parameter '{nameof(endingOfList)}' must be the end of the list.", nameof(endingOfList)));

            if (Previous.IsNotNull())
            {
                Previous.Next = list;
            }

            list.Previous = Previous;

            if (ending.Next.IsNotNull())
            {
                ending.Next.Previous = endingOfList;
            }

            endingOfList.Next = ending.Next;

            Previous = null;
            ending.Next = null;
        }

        /// <summary>
        /// Links the detached item between this element and its old Previous, and returns item.
        /// </summary>
        public T InsertBefore(T item)
        {
            if (ReferenceEquals(this, item))
            {
                throw new ArgumentException("The given item cannot be the same item as the current item.", nameof(item));
            }

            item.ThrowOnNull(() => new ArgumentNullException("item cannot be null."));
            item.Previous.ThrowOnNotNull(() => new ArgumentException($"{item}.{nameof(item.Previous)} must be null.", nameof(item)));
            item.Next.ThrowOnNotNull(() => new ArgumentException($"{item}.{nameof(item.Next)} must be null.", nameof(item)));

            var copy = (T)this;

            item.Previous = copy.Previous;
            item.Next = copy;
            copy.Previous = item;

            if (item.Previous.IsNotNull())
            {
                item.Previous.Next = item;
            }

            return item;
        }

        /// <summary>
        /// Reversed so the items keep argument order: a.InsertBefore(x, y) inserts y before a, then
        /// x before y, giving x, y, a. Returns the first item, or this element when none are given.
        /// </summary>
        public T InsertBefore(params T[] items)
        {
            T result = this as T;

            foreach (var item in items.Reverse())
            {
                result = result.InsertBefore(item);
            }

            return result;
        }

        public T GetFirstElement()
        {
            var copy = (T)this;

            while (copy.Previous.IsNotNull())
            {
                copy = copy.Previous;
            }

            return copy;
        }

        public T GetLastElement()
        {
            var copy = (T)this;

            while (copy.Next.IsNotNull())
            {
                copy = copy.Next;
            }

            return copy;
        }

        /// <summary>
        /// Detaches this element, joins its neighbours to each other, and returns the former Next,
        /// which is null when this was the tail.
        /// </summary>
        public T RemoveElement()
        {
            var copy = (T)this;
            var backward = copy.Previous;
            var forward = copy.Next;

            //
            // Remove dependency chains.
            //
            copy.Previous = null;
            copy.Next = null;

            // Fix linkages.
            if (backward.IsNotNull())
            {
                backward.Next = forward;
            }

            if (forward.IsNotNull())
            {
                forward.Previous = backward;
            }

            return forward;
        }

        /// <summary>
        /// Removes this element through item, inclusive. The result is taken before removal: the
        /// element before this one, or the element after item when this is the head.
        /// </summary>
        public T RemoveTo(T item)
        {
            T result = Previous;

            if (result == null)
            {
                result = item.Next;
            }
            
            // To is copied to an array first because RemoveElement clears the Next links it
            // follows.
            To(item).ToArray().ForEach((i) => i.RemoveElement());
            
            return result;
        }

        /// <summary>
        /// Yields this element and each following one up to and including ending; if ending is
        /// never met, it runs to the tail.
        /// </summary>
        public IEnumerable<T> To(T ending)
        {
            LinkedListElement<T> ptr = this;

            while (ptr.IsNotNull() && ReferenceEquals(ptr, ending) == false)
            {
                yield return (T)ptr;
                ptr = ptr.Next;
            }

            // ptr is non-null here only when the loop stopped at ending.
            if (ptr.IsNotNull())
            {
                yield return (T)ptr;
            }
        }

        public IEnumerator<T> GetEnumerator()
        {
            var ptr = (T)this;

            while (ptr.IsNotNull())
            {
                yield return ptr;
                ptr = ptr.Next;
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        /// <summary>
        /// Links detached elements in sequence order and returns the first, or null for an empty
        /// sequence. A linked or repeated element throws ArgumentException, through these checks or
        /// InsertAfter's same-item check, and elements already linked stay linked.
        /// </summary>
        public static T Chain(IEnumerable<T> independentElements)
        {
            var firstLoop = true;
            var returnValue = default(T);
            var previous = default(T);

            foreach (var element in independentElements)
            {
                element.Previous.ThrowOnNotNull(() => new ArgumentException("Not all of the elements in independentElements are independent.", nameof(independentElements)));
                element.Next.ThrowOnNotNull(() => new ArgumentException("Not all of the elements in independentElements are independent.", nameof(independentElements)));

                if (firstLoop)
                {
                    returnValue = element;
                    firstLoop = false;
                    previous = element;
                    continue;
                }

                previous.InsertAfter(element);
                previous = element;
            }

            return returnValue;
        }
    }
}
