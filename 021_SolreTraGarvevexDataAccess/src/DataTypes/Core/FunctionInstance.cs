/*
 * Describes transaction requests and two value kinds that write themselves as Garvevex XML. A
 * TransactionContainer holds child nodes, and a FunctionInstance writes a Function element whose
 * parameters go through CustomSerializableObject.SerializeGarvevexValue and are read back through
 * ReadChildren. GarvevexUniqueProp and GarvevexBACoid carry the GarvevexSerializableValue
 * attribute, so DeserializeGarvevexValue finds their static Deserialize methods by element name.
 * GarvevexBACoid also converts between the packed 32-bit form, the text "class:instance" and its
 * two separate fields.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
    /// <summary>A node of a transaction: a function or a container of functions.</summary>
    [Serializable]
    public abstract class TransactionNode
    {
        /// <summary>The status of the whole node after it ran.</summary>
        public StatusResult StatusRollup { get; set; }
    }

    /// <summary>A transaction holding several functions that run in order.</summary>
    [Serializable]
    public class TransactionContainer : TransactionNode
    {
        /// <summary>
        /// Starts empty rather than null, so callers can enumerate children without a null check.
        /// </summary>
        public TransactionNode[] Children { get; set; } = new TransactionNode[0];
    }

    /// <summary>
    /// One requested function: &lt;Function Id="n" Ref="reference"&gt;parameter values&lt;/Function&gt;.
    /// </summary>
    [Serializable]
    public class FunctionInstance : TransactionNode
    {
        public FunctionId Id { get; set; }

        public string Ref { get; set; }

        /// <summary>
        /// Starts empty; each entry is written as its own value element in order.
        /// </summary>
        public object[] Parameters { get; set; } = new object[0];

        public void Serialize(XmlWriter wrtr)
        {
            wrtr.WriteStartElement("Function");
            // The id is written as its numeric value, which Deserialize parses back as a ushort.
            wrtr.WriteAttributeString("Id", ((ushort)Id).ToString(CultureInfo.InvariantCulture));
            // A null Ref is written as an empty attribute so the attribute is always present.
            wrtr.WriteAttributeString("Ref", Ref ?? string.Empty);
            if (Parameters != null)
                foreach (object parameter in Parameters)
                    CustomSerializableObject.SerializeGarvevexValue(parameter, wrtr);
            wrtr.WriteEndElement();
        }

        /// <summary>Reads the Function element the reader stands on and leaves the reader after it.</summary>
        public static FunctionInstance Deserialize(XmlReader rdr)
        {
            rdr.MoveToContent();
            if (!rdr.IsStartElement("Function"))
                throw new XmlException("The element is expected to be <Function>.");
            // Attributes are read while the reader still stands on the start element, because
            // ReadChildren below moves past it.
            string id = rdr.GetAttribute("Id");
            if (id == null)
                throw new XmlException("A Function element has no Id attribute.");
            var function = new FunctionInstance
            {
                Id = (FunctionId)ushort.Parse(id, CultureInfo.InvariantCulture),
                Ref = rdr.GetAttribute("Ref")
            };
            // Parameters are direct child value elements with no wrapper; an empty <Function/>
            // gives an empty array.
            List<object> parameters = CustomSerializableObject.ReadChildren(rdr, null);
            function.Parameters = parameters.ToArray();
            return function;
        }
    }

    /// <summary>The unique property of an attribute value: &lt;uniqueProp id="n"&gt;name&lt;/uniqueProp&gt;.</summary>
    [Serializable]
    [GarvevexSerializableValue("uniqueProp")]
    public class GarvevexUniqueProp : ICustomSerializable
    {
        public ushort Id { get; set; }

        public string Name { get; set; }

        public void Serialize(XmlWriter wrtr)
        {
            wrtr.WriteStartElement("uniqueProp");
            // The id goes in an attribute and the name becomes the element text.
            wrtr.WriteAttributeString("id", Id.ToString(CultureInfo.InvariantCulture));
            wrtr.WriteString(Name ?? string.Empty);
            wrtr.WriteEndElement();
        }

        public static GarvevexUniqueProp Deserialize(XmlReader rdr)
        {
            rdr.MoveToContent();
            // A missing id attribute reads as 0. The attribute is read before
            // ReadElementContentAsString moves the reader off the element.
            var prop = new GarvevexUniqueProp { Id = ushort.Parse(rdr.GetAttribute("id") ?? "0", CultureInfo.InvariantCulture) };
            prop.Name = rdr.ReadElementContentAsString();
            return prop;
        }
    }

    /// <summary>A BACnet object id: &lt;BACoid id="class"&gt;instance&lt;/BACoid&gt;, text "class:instance".</summary>
    [Serializable]
    [GarvevexSerializableValue("BACoid")]
    public class GarvevexBACoid : ICustomSerializable
    {
        public GarvevexBACoid() { }

        public GarvevexBACoid(ClassId classId, uint instance)
        {
            ClassNumber = (ushort)classId;
            Instance = instance;
        }

        /// <summary>From the 32-bit BACnet form: class in the top 10 bits, instance in the low 22.</summary>
        public GarvevexBACoid(uint encoded)
        {
            // The top 10 bits are the class and the low 22 the instance: 0x00C00005 gives class 3,
            // instance 5.
            ClassNumber = (ushort)(encoded >> 22);
            Instance = encoded & 0x3FFFFF;
        }

        /// <summary>From the text "class:instance".</summary>
        public GarvevexBACoid(string text)
        {
            // The first part is the class and the last the instance, so "8:1001", "8.1001" and
            // "8-1001" all give class 8, instance 1001.
            string[] parts = text.Split(':', '.', '-');
            ClassNumber = ushort.Parse(parts[0], CultureInfo.InvariantCulture);
            Instance = uint.Parse(parts[parts.Length - 1], CultureInfo.InvariantCulture);
        }

        public ushort ClassNumber { get; set; }

        public uint Instance { get; set; }

        public ClassId ClassId { get { return (ClassId)ClassNumber; } }

        /// <summary>The 32-bit BACnet form: class in the top 10 bits, instance in the low 22.</summary>
        public uint FullNumber
        {
            // Packs the fields back into the 32-bit form; the instance is masked to 22 bits, so
            // class 3, instance 5 gives 0x00C00005.
            get { return ((uint)ClassNumber << 22) | (Instance & 0x3FFFFF); }
            set
            {
                ClassNumber = (ushort)(value >> 22);
                Instance = value & 0x3FFFFF;
            }
        }

        public void Serialize(XmlWriter wrtr)
        {
            wrtr.WriteStartElement("BACoid");
            wrtr.WriteAttributeString("id", ClassNumber.ToString(CultureInfo.InvariantCulture));
            wrtr.WriteString(Instance.ToString(CultureInfo.InvariantCulture));
            wrtr.WriteEndElement();
        }

        public static GarvevexBACoid Deserialize(XmlReader rdr)
        {
            rdr.MoveToContent();
            string id = rdr.GetAttribute("id");
            string text = rdr.ReadElementContentAsString();
            // With an id attribute the text holds only the instance and the two are joined;
            // without it the text must carry "class:instance" itself.
            return id == null ? new GarvevexBACoid(text) : new GarvevexBACoid(id + ":" + text);
        }

        public override bool Equals(object obj)
        {
            var other = obj as GarvevexBACoid;
            // Two ids are equal when both class and instance match, whatever the instance.
            return other != null && other.ClassNumber == ClassNumber && other.Instance == Instance;
        }

        public override int GetHashCode()
        {
            // Combines the same two fields Equals compares, so equal ids hash alike.
            return (ClassNumber << 22) ^ (int)Instance;
        }

        public override string ToString()
        {
            // Gives the same "class:instance" text the string constructor accepts.
            return ClassNumber.ToString(CultureInfo.InvariantCulture) + ":" + Instance.ToString(CultureInfo.InvariantCulture);
        }
    }
}
