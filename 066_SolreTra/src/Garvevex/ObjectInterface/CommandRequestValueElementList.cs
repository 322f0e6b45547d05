/*
 * An ordered list of command request elements that cannot change after construction; a command
 * request holds its attribute/value pairs in it. FromBACnetValue builds the list from a BACnet
 * list of two-item lists, and ToBACnetValue produces that same shape. Equality and hashing are
 * based on the elements.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.ObjectInterface
{
    public sealed class CommandRequestValueElementList : IEquatable<CommandRequestValueElementList>, IEnumerable<CommandRequestValueElement>
    {
        private readonly ReadOnlyCollection<CommandRequestValueElement> elements;

        /// <summary>
        /// Lets callers pass elements inline; the array is handed on as an ordinary sequence.
        /// </summary>
        public CommandRequestValueElementList(params CommandRequestValueElement[] elements)
            : this((IEnumerable<CommandRequestValueElement>)elements)
        {
        }

        public CommandRequestValueElementList(IEnumerable<CommandRequestValueElement> elements)
        {
            if (elements == null)
            {
                throw new ArgumentNullException("elements");
            }
            // The input is copied into a new list before being wrapped read-only, so later changes
            // to the caller's collection do not reach this list.
            var newEl = new List<CommandRequestValueElement>(elements);
            this.elements = newEl.AsReadOnly();
        }
        public static CommandRequestValueElementList FromBACnetValue(BACnetValue value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            if (!value.IsList)
            {
                throw new ArgumentException("Expected a BACnet list", "value");
            }
            IList<BACnetValue> list = value.ToList();
            var elements = new List<CommandRequestValueElement>();
            // An exception from parsing any single element is rethrown as one ArgumentException
            // with the original as the inner exception, so a bad payload always surfaces as
            // ArgumentException.
            try
            {
                foreach (BACnetValue bacnetValue in list)
                {
                    CommandRequestValueElement element = CommandRequestValueElement.FromBACnetValue(bacnetValue);
                    elements.Add(element);
                }
            }
            catch (Exception e)
            {
                throw new ArgumentException("Expected a BACnet list of lists following CommandRequest schema", e);
            }

            return new CommandRequestValueElementList(elements);
        }
        public BACnetValue ToBACnetValue()
        {
            // Each element becomes its own two-item list, giving a list of lists; an empty element
            // list gives an empty BACnet list.
            var elements = new List<BACnetValue>();
            foreach (CommandRequestValueElement element in this.elements)
            {
                elements.Add(element.ToBACnetValue());
            }
            return BACnetValue.FromList(elements);
        }
        public bool Equals(CommandRequestValueElementList obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            return EnumerableHelper.Equals(obj.elements, elements);
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            if (obj.GetType() != typeof(CommandRequestValueElementList))
            {
                return false;
            }
            return Equals((CommandRequestValueElementList)obj);
        }

        public override int GetHashCode()
        {
            // Adds 17 times each element's hash to a start of 7, so the result does not depend on
            // element order; for element hashes 1 and 2 it is 7 + 17 + 34 = 58 in either order.
            int hash = 7;
            foreach (CommandRequestValueElement element in this)
            {
                hash += 17 * element.GetHashCode();
            }
            return hash;
        }

        public IEnumerator<CommandRequestValueElement> GetEnumerator()
        {
            // Yields from the read-only copy, so enumeration cannot be used to change the stored
            // elements.
            foreach (CommandRequestValueElement element in elements)
            {
                yield return element;
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
