using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
    /// <summary>
    /// Maps ParmDataTypes to .NET types and vice versa
    /// </summary>
    public class DataValidator
    {
        /// <summary>
        /// Built by reflection from the [XmlElement] attributes on data.Value, so it stays in step
        /// with that list automatically.
        /// </summary>
        private readonly Dictionary<ParmDataType, Type> typeMappings;
        private readonly List<ParmDataType> nullableParmDataTypes;

        public DataValidator()
        {
            // If a new element name is added to data.Value without a matching ParmDataType member,
            // Enum.Parse throws here. A duplicate name makes Dictionary.Add throw.
            Object[] xmlAttributes = typeof(data).GetField("Value", BindingFlags.Public | BindingFlags.Instance).GetCustomAttributes(typeof(XmlElementAttribute), false);
            this.typeMappings = new Dictionary<ParmDataType, Type>();
            this.nullableParmDataTypes = new List<ParmDataType>();

            foreach (Object xmlAttribute in xmlAttributes)
            {
                if (xmlAttribute is XmlElementAttribute)
                {
                    XmlElementAttribute element = (XmlElementAttribute)xmlAttribute;
                    ParmDataType parmDataType = (ParmDataType)Enum.Parse(typeof(ParmDataType), element.ElementName);
                    this.typeMappings.Add(parmDataType, element.Type);
                    if (element.IsNullable)
                    {
                        this.nullableParmDataTypes.Add(parmDataType);
                    }
                }
            }
        }

        public bool IsNullable(ParmDataType parmDataType)
        {
            return this.nullableParmDataTypes.Contains(parmDataType);
        }

        /// <summary>
        /// Determines if the type of the specified value is a valid .NET 
        /// type to represent the specified ParmDataType.
        /// </summary>
        /// <param name="value"></param>
        /// <param name="parmDataType"></param>
        /// <param name="expectedType">The .NET type expected by the specified ParmDataType.</param>
        /// <returns>True if the type of the specified value is a valid type.</returns>
        public bool IsValidType(Object value, ParmDataType parmDataType, out Type expectedType)
        {
            if (value == null)
                throw new ArgumentNullException("value");
            // Throws KeyNotFoundException for a ParmDataType that has no attribute on data.Value.
            expectedType = this.typeMappings[parmDataType];
            // Derived types pass. A mapping of typeof(object), used for numeric and none, accepts
            // any value.
            return expectedType.IsAssignableFrom(value.GetType());
        }

        /// <summary>
        /// Determines if the type of the specified value is a valid .NET 
        /// type to represent the specified ParmDataType.
        /// </summary>
        /// <param name="value"></param>
        /// <param name="parmDataType"></param>
        /// <returns>True if the type of the specified value is a valid type.</returns>
        public bool IsValidType(Object value, ParmDataType parmDataType)
        {
            Type expectedType;
            return IsValidType(value, parmDataType, out expectedType);
        }
    }
}
