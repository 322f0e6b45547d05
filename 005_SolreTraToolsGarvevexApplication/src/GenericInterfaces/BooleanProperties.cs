/*
 * Two property holders, one for boolean types and one for enumeration types, each keep a raw set
 * reference and a nullable default and expose them in derived form. Update from a full element
 * replaces both the set reference and the default, while Update from an override element only
 * replaces the default, so an override keeps the set of the element it overrides. Set strips a
 * leading "MSEA:set" marker, Dictionary picks the inherited GarvevexDictionary for missing or
 * "MSEA:"-prefixed references, and GetCustomSetValues resolves Set against the enumeration sets
 * defined on the document root.
 */
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    internal class BooleanProperties : TypeProperties
    {
        private string SetString
        {
            get; set;
        }
        public bool? Default { get; private set; }

        public string Dictionary
        {
            get
            {
                // A null reference and any "MSEA:" prefix both fall back to GarvevexDictionary;
                // any other reference yields null.
                if (SetString == null || SetString.StartsWith("MSEA:"))
                    return GarvevexDictionary;
                return null;
            }
        }
        /// <summary>
        /// The 8 characters of "MSEA:set" are cut off, so "MSEA:setAbc" gives "Abc"; any other
        /// value, including other "MSEA:" prefixes, is returned whole.
        /// </summary>
        public string Set
        {
            get
            {
                if (SetString == null)
                    return null;
                else
                    return SetString.StartsWith("MSEA:set") ? SetString.Substring(8) : SetString;
            }
        }

        public IEnumerable<(ushort Value, string DisplayText)> GetCustomSetValues(Elements.GenericInterfaceElement anyElement)
        {
            // Takes the first EnumerationSetElement in the root interface's definitions whose Id
            // equals Set; the projection of its entries is deferred until the result is
            // enumerated.
            EnumerationSetElement enumSET = anyElement.Root.As<InterfaceElement>().Definitions.Definitions.OfType<EnumerationSetElement>()
                .Where(es => es.Id == Set).FirstOrDefault();
            if (enumSET == null)
                throw new System.Exception("No enumeration set is defined for a set with id: '" + (Set ?? "null") + "'.");

            return enumSET.Entries.Select(ese => (ese.Value, ese.DisplayText));
        }

        public BooleanProperties() { }
        /// <summary>
        /// Copies both fields, so Copy gives an independent holder with the same set reference and
        /// default.
        /// </summary>
        public BooleanProperties(BooleanProperties booleanProperties)
        {
            SetString = booleanProperties.SetString;
            Default = booleanProperties.Default;
        }

        internal void Update(Elements.BooleanElement booleanElement)
        {
            SetString = booleanElement.Set;
            Default = booleanElement.Default;
        }

        internal void Update(Elements.BooleanOverrideElement booleanOverrideElement)
        {
            // Leaves SetString untouched, so the override only changes the default.
            Default = booleanOverrideElement.Default;
        }

        public override TypeProperties Copy() => new BooleanProperties(this);
    }

    internal class EnumProperties : TypeProperties
    {
        private string SetString
        {
            get; set;
        }
        public ushort? Default { get; private set; }

        public string Dictionary
        {
            get
            {
                // Same rule as the boolean holder: null or "MSEA:" references use
                // GarvevexDictionary, others give null.
                if (SetString == null || SetString.StartsWith("MSEA:"))
                    return GarvevexDictionary;
                return null;
            }
        }
        public string Set
        {
            get
            {
                if (SetString == null)
                    return null;
                else
                    return SetString.StartsWith("MSEA:set") ? SetString.Substring(8) : SetString;
            }
        }

        public IEnumerable<(ushort Value, string DisplayText)> GetCustomSetValues(Elements.GenericInterfaceElement anyElement)
        {
            // Looks up the set the same way as the boolean holder and throws when no definition
            // has a matching Id.
            EnumerationSetElement enumSET = anyElement.Root.As<InterfaceElement>().Definitions.Definitions.OfType<EnumerationSetElement>()
                .Where(es => es.Id == Set).FirstOrDefault();
            if (enumSET == null)
                throw new System.Exception("No enumeration set is defined for a set with id: '" + Set + "'.");

            return enumSET.Entries.Select(ese => (ese.Value, ese.DisplayText));
        }

        public EnumProperties() { }
        public EnumProperties(EnumProperties enumProperties)
        {
            SetString = enumProperties.SetString;
            Default = enumProperties.Default;
        }

        internal void Update(Elements.EnumElement enumElement)
        {
            SetString = enumElement.Set;
            Default = enumElement.Default;
        }

        /// <summary>
        /// Like the boolean override, only the default changes and the set reference stays.
        /// </summary>
        internal void Update(Elements.EnumOverrideElement enumOverrideElement)
        {
            Default = enumOverrideElement.Default;
        }

        public override TypeProperties Copy() => new EnumProperties(this);
    }
}
