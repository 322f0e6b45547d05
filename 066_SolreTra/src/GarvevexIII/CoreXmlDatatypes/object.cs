/*
 * Models an object element whose PropertiesOrViews mixes property items with objectView items,
 * which nest properties in groups and subgroups. GetProperties flattens both kinds into a
 * Hashtable keyed by integer id, and FindProperty rebuilds that table on each lookup. ReadXml
 * fills the object by hand from a reader and keeps only property children. The collection getters
 * return either the properties or their class attributes, with views contributing through
 * objectView.GetAttributeCollection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using Constants = SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <remarks/>
    [XmlTypeAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    [XmlRootAttribute(Namespace = "http://solretra.com/GarvevexIII/2002/3/Core", IsNullable = false)]
    public class @object
    {
        /// <remarks/>
        [XmlElementAttribute("view", typeof(objectView))]
        [XmlElementAttribute("property", typeof(property))]
        public object[] PropertiesOrViews;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string @ref;

        /// <remarks/>
        [XmlAttributeAttribute(DataType = "integer")]
        public string classid;

        /// <remarks/>
        [XmlAttributeAttribute()]
        public string classVersion;

        public @object() 
        {
        }

        public @object(string Ref)
        {
            this.@ref = Ref;
        }

        public @object(string reference, ICollection<property> props)
        {
            this.@ref = reference;
            PropertiesOrViews = new object[props.Count];
            var tempPropertyArray = new property[props.Count];
            // The properties go first into a typed array and then into the object array, because
            // ICollection<property>.CopyTo cannot target an object[]. A null props throws on
            // Count.
            props.CopyTo(tempPropertyArray, 0);
            System.Array.Copy(tempPropertyArray, PropertiesOrViews, props.Count);
        }

        public @object(string reference, property prop)
        {
            this.@ref = reference;
            PropertiesOrViews = new object[] { prop };
        }

        /// <summary>
        /// The array is stored as passed, not copied, so later changes by the caller show through.
        /// classid becomes the decimal text of the enum's ushort value; for example, a member with
        /// value 300 gives "300".
        /// </summary>
        public @object(string reference, object[] propsOrViews, Constants.ClassId classId, string classVersion)
        {
            this.@ref = reference;
            PropertiesOrViews = propsOrViews;
            classid = ((ushort)classId).ToString();
            this.classVersion = classVersion;
        }

        public Hashtable GetProperties()
        {
            Hashtable hashProps = new Hashtable(PropertiesOrViews != null ? PropertiesOrViews.Length : 0);
            if (PropertiesOrViews != null)
            {
                foreach (object item in PropertiesOrViews)
                {
                    if (item is objectView)
                    {
                        objectView view = (objectView)item;
                        if (view.group != null)
                        {
                            foreach (objectViewGroup group in view.group)
                            {
                                if (group.subgroup != null)
                                {
                                    foreach (objectViewGroupSubgroup subgrp in group.subgroup)
                                    {
                                        if (subgrp.property != null)
                                        {
                                            foreach (property prop in subgrp.property)
                                            {
                                                // Keys are the ids converted to Int32, and an id
                                                // already present is not added again, so the first
                                                // occurrence wins. A view holding id 5 that comes
                                                // before a top-level property with id 5 keeps the
                                                // view's entry.
                                                if (!hashProps.Contains(Convert.ToInt32(prop.id)))
                                                {
                                                    hashProps.Add(Convert.ToInt32(prop.id), prop);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // Anything that is not a view is cast to property, so an item of any other
                        // type would throw here.
                        property prop = (property)item;
                        if (!hashProps.Contains(Convert.ToInt32(prop.id)))
                        {
                            hashProps.Add(Convert.ToInt32(prop.id), prop);
                        }
                    }
                }
            }

            return hashProps;
        }

        public property FindProperty(int propertyId)
        {
            Hashtable hashtable = GetProperties();
            // The int key is boxed and matched by value. An id with no entry makes the Hashtable
            // return null.
            return (property)hashtable[propertyId];
        }

        public void ReadXml(XmlReader reader)
        {
            reader.MoveToContent();
            // Attributes are read while the reader is still on the start tag, because
            // ReadStartElement moves past it.
            classid = reader.GetAttribute("classid");
            classVersion = reader.GetAttribute("classVersion");
            @ref = reader.GetAttribute("ref");

            // read in a list of property objects
            ArrayList listProperties = new ArrayList();
            // This is captured before ReadStartElement because an empty element has no end tag, so
            // ReadEndElement must be skipped for it.
            bool isEmpty = reader.IsEmptyElement;

            reader.ReadStartElement("object");

            if (!isEmpty)
            {
                while (reader.IsStartElement())
                {
                    if (reader.IsStartElement("property"))
                    {
                        property pl = new property();
                        // The loop relies on property.ReadXml moving the reader past its element;
                        // otherwise IsStartElement would keep seeing the same property.
                        pl.ReadXml(reader);
                        listProperties.Add(pl);
                    }
                    else if (reader.IsStartElement("view"))
                    {
                        // Views are skipped, so after ReadXml PropertiesOrViews holds only
                        // properties and GetProperties finds no nested ones.
                        reader.Skip();
                    }
                    else
                    {
                        reader.Skip();
                    }
                }
                reader.ReadEndElement();
            }
            // This replaces whatever was there before. An empty object element gives a zero-length
            // array, not null.
            PropertiesOrViews = new object[listProperties.Count];
            listProperties.CopyTo(PropertiesOrViews);
        }

        [XmlIgnore]
        public string Reference
        {
            get { return @ref ?? string.Empty; }
        }

        [XmlIgnore]
        public bool HasProperties
        {
            // Only the first item is checked, so [view, property] reports false even though a
            // property is present.
            get { return PropertiesOrViews != null && PropertiesOrViews.Length > 0 && PropertiesOrViews[0] is property; }
        }

        /// <summary>
        /// Gets the collection of properties present in this object.
        /// </summary>
        /// <returns>
        /// A collection of all the properties in this object.
        /// </returns>
        public IList<property> GetPropertyCollection()
        {
            var propertyList = new List<property>();
            if (PropertiesOrViews != null)
                foreach (var item in PropertiesOrViews)
                    if (item is property)
                        propertyList.Add((property)item);

            return propertyList;
        }

        /// <summary>
        /// Gets the collection of attributes present in this object.
        /// </summary>
        /// <returns>
        /// A collection of all the attributes in this object.
        /// </returns>
        public IList<Constants.ClassAttr> GetAttributeCollection()
        {
            var attributeList = new List<Constants.ClassAttr>();
            if (PropertiesOrViews != null)
                foreach (var item in PropertiesOrViews)

                    if (item is property)
                        attributeList.Add(((property)item).ClassAttr);

                    else if (item is objectView)
                    {
                        var view = (objectView)item;
                        attributeList.AddRange(view.GetAttributeCollection());
                    }

            return attributeList;
        }

    }
}
