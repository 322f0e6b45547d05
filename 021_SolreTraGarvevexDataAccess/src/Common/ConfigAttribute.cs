using System;

namespace SolreTra.Garvevex.DataAccess.Common
{
    /// <summary>
    /// Marks a configuration property with its parameter name, default value and whether it must
    /// be given; the instance then holds the current value.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false)]
    public class ConfigAttribute : Attribute
    {
        public ConfigAttribute(string name, string value, bool isRequired)
        {
            Name = name;
            Value = value ?? string.Empty;
            this.isRequired = isRequired;
        }

        public string Name { get; private set; }

        public string Value { get; set; }

        public bool isRequired;
    }
}
