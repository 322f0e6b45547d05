/*
 * XmlSerializer mappings for the core namespace's object list, object views and object references.
 * An objectView nests groups, subgroups and property elements, and GetAttributeCollection walks
 * that tree to collect each property's ClassAttr; objects wraps its object array with an indexer.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using Constants = SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <summary>The &lt;objects&gt; document: a list of objects.</summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot(Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = false)]
    public class objects
    {
        [XmlElement("object")]
        public @object[] @object;

        public objects()
        {
        }

        /// <summary>
        /// Slots start as null until they are filled through the indexer.
        /// </summary>
        public objects(int size)
        {
            @object = new @object[size];
        }

        /// <summary>
        /// Goes straight to the array: an index outside 0..Length-1 throws, and on an instance made
        /// by the parameterless constructor the null array throws too.
        /// </summary>
        public @object this[int index]
        {
            get { return @object[index]; }
            set { @object[index] = value; }
        }
    }

    /// <summary>A view of an object: its groups of properties.</summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    public class objectView
    {
        [XmlElement("group")]
        public objectViewGroup[] group;

        [XmlAttribute(DataType = "integer")]
        public string id;

        /// <summary>The attributes of every property in the view's groups and subgroups.</summary>
        public IList<Constants.ClassAttr> GetAttributeCollection()
        {
            var attributes = new List<Constants.ClassAttr>();
            // A missing group, subgroup or property array counts as empty, and attributes come out
            // in document order. Each ClassAttr parses the property's id, so an absent or
            // non-numeric id throws here.
            foreach (objectViewGroup g in group ?? new objectViewGroup[0])
                foreach (objectViewGroupSubgroup sub in g.subgroup ?? new objectViewGroupSubgroup[0])
                    foreach (property prop in sub.property ?? new property[0])
                        attributes.Add(prop.ClassAttr);
            return attributes;
        }
    }

    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    public class objectViewGroup
    {
        [XmlElement("subgroup")]
        public objectViewGroupSubgroup[] subgroup;

        [XmlAttribute(DataType = "integer")]
        public string id;
    }

    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    public class objectViewGroupSubgroup
    {
        [XmlElement("property")]
        public property[] property;

        [XmlAttribute(DataType = "integer")]
        public string id;
    }

    /// <summary>A reference to an object: &lt;objref itemName="name"&gt;reference&lt;/objref&gt;.</summary>
    [XmlType(Namespace = Namespaces.GarvevexIII.CoreV3)]
    [XmlRoot(Namespace = Namespaces.GarvevexIII.CoreV3, IsNullable = true)]
    public class objref
    {
        [XmlAttribute]
        public string itemName;

        [XmlText]
        public string Value;

        [XmlIgnore]
        public string Reference
        {
            // An objref element with no text gives an empty string rather than null.
            get { return Value ?? string.Empty; }
        }
    }
}
