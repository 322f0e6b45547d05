/*
 * One attribute/value pair of a command request, converted to and from a two-item BACnet list of
 * the form [attribute enumeration, value]. FromBACnetValue and ToBACnetValue convert in opposite
 * directions, and CommandRequestValueElementList calls them for each element of a request.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.ObjectInterface
{
    public sealed class CommandRequestValueElement : IEquatable<CommandRequestValueElement>
    {
        private readonly ClassAttr classAttr;
        private readonly BACnetValue value;

        public CommandRequestValueElement(ClassAttr classAttr, BACnetValue value)
        {
            // Null is rejected so that ToBACnetValue and GetHashCode can use the value without
            // checks.
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            this.classAttr = classAttr;
            this.value = value;
        }
        public ClassAttr ClassAttr
        {
            get { return classAttr; }
        }

        public BACnetValue Value
        {
            get { return value; }
        }

        public static CommandRequestValueElement FromBACnetValue(BACnetValue element)
        {
            // Only a list with exactly two items is accepted; for example, a three-item list fails
            // the count check below.
            if (!element.IsList)
            {
                throw new ArgumentException("Expected a BACnet list", "element");
            }
            IList<BACnetValue> list = element.ToList();
            if (list.Count != 2)
            {
                throw new ArgumentException("Expected a BACnet list with two elements", "element");
            }
            // The first item must be an enumeration; its number is narrowed to ushort and taken as
            // the ClassAttr, while the second item is kept as it is.
            var classAttr = (ClassAttr)(ushort)list[0].ToEnum();
            BACnetValue bacnetValue = list[1];

            return new CommandRequestValueElement(classAttr, bacnetValue);
        }

        public BACnetValue ToBACnetValue()
        {
            // Writes the attribute's underlying number as a BACnet enumeration, which
            // FromBACnetValue reads back from the first item.
            return BACnetValue.FromList(new List<BACnetValue>
            {
                BACnetValue.FromEnum(Convert.ToUInt32(classAttr)),
                value
            });
        }

        public bool Equals(CommandRequestValueElement obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            return classAttr == obj.classAttr && value == obj.value;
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
            if (obj.GetType() != typeof(CommandRequestValueElement))
            {
                return false;
            }
            return Equals((CommandRequestValueElement)obj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                // Uses the same multiply-by-397-and-XOR pattern as the other types; the value is
                // never null here because the constructor forbids it.
                return (classAttr.GetHashCode() * 397) ^ value.GetHashCode();
            }
        }
    }
}
