/*
 * Represents a command sent to a device or to its site, made of a numeric command id, a
 * destination and a list of attribute/value elements, and converts it to and from BACnet data. On
 * the wire the command id and destination are application-tagged enumerations, and the element
 * list is one BACnet list under context tag 0. The list's own conversion to and from BACnetValue
 * is done by CommandRequestValueElementList. GetAttributes turns the elements into an Attributes
 * set addressed either at the device itself or at its site. The private Encoder only forwards to
 * the instance and static Encode and Decode methods.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.Item;

namespace SolreTra.Garvevex.ObjectInterface
{
    public sealed class CommandRequest : IEquatable<CommandRequest>, IBACnetEncodable<CommandRequest>, IEnumerable<CommandRequestValueElement>
    {
        private const byte TagValue = 0;
        private readonly uint commandId;
        private readonly DestinationObject destinationObject;
        private readonly CommandRequestValueElementList valueList;

        /// <summary>
        /// Used by Decode: the value must be a BACnet list of [attribute, value] pairs, otherwise
        /// FromBACnetValue throws ArgumentException.
        /// </summary>
        public CommandRequest(uint commandId, DestinationObject destinationObject, BACnetValue value)
        {
            this.commandId = commandId;
            this.destinationObject = destinationObject;
            valueList = CommandRequestValueElementList.FromBACnetValue(value);
        }

        /// <summary>
        /// The elements are copied into the list, so changing the array afterwards does not change
        /// the request; a null array makes the list constructor throw ArgumentNullException.
        /// </summary>
        public CommandRequest(uint commandId, DestinationObject destinationObject, params CommandRequestValueElement[] elements)
        {
            this.commandId = commandId;
            this.destinationObject = destinationObject;
            valueList = new CommandRequestValueElementList(elements);
        }

        public uint CommandId
        {
            get { return commandId; }
        }
        public DestinationObject DestinationObject
        {
            get { return destinationObject; }
        }

        public Attributes GetAttributes(FullyQualifiedReference deviceReference)
        {
            // Only DestinationObject.Device addresses the device's full reference; any other
            // destination is applied to the site reference instead.
            string reference =
                destinationObject == DestinationObject.Device
                    ? deviceReference.ToString()
                    : deviceReference.SiteReference;
            // Element order is kept, so the attributes appear in the same order as in the request.
            var attrValuePairs = new List<AttributeValue>();
            foreach (var element in valueList)
            {
                attrValuePairs.Add(new AttributeValue(element.ClassAttr, element.Value));
            }

            return new Attributes(reference, attrValuePairs);
        }

        public IBACnetEncoder<CommandRequest> GetEncoder()
        {
            // A fresh encoder is returned on each call; it has no fields, so any instance behaves
            // the same.
            return new Encoder();
        }

        public void Encode(BACnetWriter writer)
        {
            // The field order must match Decode: command id, destination, then the element list
            // under context tag 0.
            writer.WriteEnumAP(commandId);
            writer.WriteEnumAP(destinationObject);
            writer.WriteAnyCS(valueList.ToBACnetValue(), TagValue);
        }

        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public static CommandRequest Decode(BACnetReader reader)
        {
            uint commandId = reader.ReadEnumAP();
            // The enumeration is cast through int to DestinationObject; numbers that match no
            // defined member are not rejected here.
            var destinationObject = (DestinationObject)(int)reader.ReadEnumAP();
            BACnetValue value = reader.ReadAnyCS(TagValue);

            return new CommandRequest(commandId, destinationObject, value);
        }

        public static CommandRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public bool Equals(CommandRequest request)
        {
            if (request == null)
            {
                return false;
            }
            if (ReferenceEquals(this, request))
            {
                return true;
            }
            // Equality needs the same command id, the same destination and equal element lists.
            return request.commandId.Equals(commandId)
                && Equals(request.destinationObject, destinationObject)
                && Equals(request.valueList, valueList);
        }

        public override bool Equals(object obj)
        {
            var realObj = obj as CommandRequest;
            // A null argument, or one that is not a CommandRequest, becomes null through as, and
            // the typed Equals turns that into false.
            return Equals(realObj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                int result = commandId.GetHashCode();
                result = (result * 397) ^ destinationObject.GetHashCode();
                result = (result * 397) ^ (valueList != null ? valueList.GetHashCode() : 0);
                return result;
            }
        }

        /// <summary>
        /// Exposes the elements by yielding them one by one rather than handing out the list
        /// itself.
        /// </summary>
        public IEnumerator<CommandRequestValueElement> GetEnumerator()
        {
            foreach (CommandRequestValueElement element in valueList)
            {
                yield return element;
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #region Nested type: Encoder

        private class Encoder : IBACnetEncoder<CommandRequest>
        {
            public byte[] Encode(CommandRequest data)
            {
                return data.Encode();
            }

            public void Encode(CommandRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public CommandRequest Decode(byte[] payload)
            {
                return CommandRequest.Decode(payload);
            }

            public CommandRequest Decode(BACnetReader reader)
            {
                return CommandRequest.Decode(reader);
            }
        }

        #endregion
    }
}
