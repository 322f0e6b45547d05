/*
 * Holds the results read for one object, mapping each property number to a DataWrapper that holds
 * either an IDataTypeValue or an error code or exception. The Add overloads record each property
 * once. The Try and GetValueOrDefault methods read only successful values. WrapAsType converts a
 * stored value to a requested type and turns a missing, failed or unconvertible property into an
 * error wrapper. ObjectDataContainer holds one of these per reference and calls its WrapAsType.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public class PropertyValueContainer
    {
        /// <summary>
        /// Keyed by property number; a second Add for the same number throws from Dictionary.Add.
        /// </summary>
        private readonly Dictionary<uint, DataWrapper<IDataTypeValue>> PropertyData = new Dictionary<uint, DataWrapper<IDataTypeValue>>();

        /// <summary>
        /// A reference string that does not parse throws UnexpectedDataException from
        /// ReceiveReference.
        /// </summary>
        public PropertyValueContainer(string referenceString)
            : this(ObjectDataContainer.ReceiveReference(referenceString))
        { }

        public PropertyValueContainer(GarvevexReference reference)
        {
            Reference = reference ?? throw new ArgumentNullException(nameof(reference));
        }

        public GarvevexReference Reference { get; }

        /// <summary>
        /// Gets the value of this property if it exists.
        /// Throws if the property doesn't exist, has an error or has not been requested.
        /// </summary>
        public IDataTypeValue this[uint property]
        {
            get
            {
                if (!PropertyData.TryGetValue(property, out var wrapper))
                    throw new NoDataException(default(Exception), Reference, property);

                return wrapper.Value;
            }
        }

        public IDataTypeValue GetValueOrDefault(uint property, IDataTypeValue defaultValue = null)
        {
            // A missing property and a failed one both yield defaultValue, which is null unless
            // the caller passes one.
            if (!TryGetValue(property, out var value))
                return defaultValue;

            return value;
        }

        public bool TryGetValue(uint property, out IDataTypeValue value)
        {
            if (PropertyData.TryGetValue(property, out var wrapper)
                && wrapper.HasValue)
            {
                value = wrapper.Value;
                return true;
            }

            value = null;
            return false;
        }

        /// <summary>
        /// Attempts to get a propertyValueWrapper for the property, if available.
        /// </summary>
        public bool TryGetWrapper(uint property, out DataWrapper<IDataTypeValue> value)
        {
            return PropertyData.TryGetValue(property, out value);
        }

        public DataWrapper<IDataTypeValue> GetWrapper(uint property)
        {
            if (TryGetWrapper(property, out var wrapper))
                return wrapper;

            // A missing property becomes an error wrapper, so WrapAsType can treat absence the
            // same way as a stored error.
            return new DataWrapper<IDataTypeValue>(new NoDataException(Reference, property), null);
        }

        public DataWrapper<T> WrapAsType<T>(uint property)
        {
            var wrapper = GetWrapper(property);
            if (!wrapper.HasValue)
                return wrapper.RewrapError<T>();

            T value;
            try
            {
                // Converts with the Garvevex DataTypes Convert, not System.Convert; the full name
                // is needed because the System namespace is also imported.
                value = (T)SolreTra.Tools.Garvevex.DataTypes.Convert.ChangeType(wrapper.Value, typeof(T));
            }
            catch (Exception ex)
            {
                // A failed conversion is returned as an error wrapper that holds the exception and
                // no factory, so callers see it like any other per-property error.
                return new DataWrapper<T>(ex, null);
            }
            return new DataWrapper<T>(value);
        }

        public void Add(uint property, IDataTypeValue value)
        {
            PropertyData.Add(property, new DataWrapper<IDataTypeValue>(value));
        }
        public void Add(uint property, uint errorCode)
        {
            // Each error wrapper gets a lambda that builds NoDataException with the reference and
            // the property number.
            PropertyData.Add(property, new DataWrapper<IDataTypeValue>(errorCode,
                () => new NoDataException(errorCode, Reference, property)));
        }
        public void Add(uint property, Exception exception)
        {
            PropertyData.Add(property, new DataWrapper<IDataTypeValue>(exception,
                () => new NoDataException(exception, Reference, property)));
        }

        public ICollection<uint> Properties { get => PropertyData.Keys; }
        public bool HasProperty(uint property) => PropertyData.ContainsKey(property);

        public override string ToString()
        {
            var str = new StringBuilder("{");
            foreach (var property in PropertyData)
            {
                // Length 1 means only the opening brace so far, so a comma goes before every entry
                // except the first, as in {85=..., 77=...}.
                if (str.Length > 1)
                    str.Append(", ");

                str.Append(property.Key);
                str.Append("=");
                str.Append(property.Value);
            }
            str.Append("}");
            return str.ToString();
        }

        public override bool Equals(object obj)
        {
            // Properties are sorted by number before comparing, so two containers filled in
            // different orders can still be equal.
            if (!(obj is PropertyValueContainer container))
                return false;
            
            // References are compared with ==, which is reference equality unless GarvevexReference
            // overloads it.
            if (Reference == container.Reference
                && PropertyData.OrderBy(kvp => kvp.Key)
                    .SequenceEqual(container.PropertyData.OrderBy(kvp => kvp.Key)))
            {
                return true;
            }

            return false;
        }

        public override int GetHashCode()
        {
            var hashCode = -1246950630;
            hashCode = hashCode * -1521134295 + EqualityComparer<GarvevexReference>.Default.GetHashCode(Reference);
            // Hashes the property numbers, which equal containers always share.
            hashCode = hashCode * -1521134295 + PropertyData.Keys.GetEnumerableHashCode(EqualityComparer<uint>.Default, orderIndependent: true);
            return hashCode;
        }
    }
}
