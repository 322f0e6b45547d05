/*
 * Collects read results for many objects. For each reference it holds a DataWrapper that carries
 * either a PropertyValueContainer or an error, given as a code or an exception. Callers fill it
 * through the Add overloads, which parse string references first. They read it back through the
 * indexer, the Try methods, or WrapAsType, which goes on to one property of the object and
 * converts it to a requested type. Errors that cannot be tied to a reference are kept in a
 * separate list. Each reference can be added only once, because every Add ends in Dictionary.Add.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public class ObjectDataContainer
    {
        /// <summary>
        /// Keyed by reference, so lookups rely on GarvevexReference equality and hashing; adding a
        /// duplicate key makes Dictionary.Add throw ArgumentException.
        /// </summary>
        private readonly Dictionary<GarvevexReference, DataWrapper<PropertyValueContainer>> ObjectData = new Dictionary<GarvevexReference, DataWrapper<PropertyValueContainer>>();
        /// <summary>
        /// Errors with no reference. Equals compares them in order, and GetHashCode uses only their
        /// count.
        /// </summary>
        private readonly List<DataWrapper<PropertyValueContainer>> _OtherErrors = new List<DataWrapper<PropertyValueContainer>>(0);

        /// <summary>
        /// Gets the value of this Reference if it exists.
        /// Throws if data for the Reference doesn't exist, has an error or has not been requested.
        /// </summary>
        public PropertyValueContainer this[GarvevexReference reference]
        {
            get
            {
                // A reference that was never added throws NoDataException here; one stored as an
                // error is handed to wrapper.Value.
                if (!ObjectData.TryGetValue(reference, out var wrapper))
                    throw new NoDataException(reference);

                return wrapper.Value;
            }
        }
        public bool TryGetProperties(GarvevexReference reference, out PropertyValueContainer value)
        {
            // Returns false both for a missing reference and for one stored as an error;
            // TryGetWrapper tells these two cases apart.
            if (ObjectData.TryGetValue(reference, out var wrapper)
                && wrapper.HasValue)
            {
                value = wrapper.Value;
                return true;
            }

            value = null;
            return false;
        }

        /// <summary>
        /// Attempts to get PropertyValueContainer wrapper for the reference, if available.
        /// </summary>
        public bool TryGetWrapper(GarvevexReference reference, out DataWrapper<PropertyValueContainer> wrapper)
        {
            return ObjectData.TryGetValue(reference, out wrapper);
        }

        /// <summary>
        /// Gets the data for an object represented in its DataWrapper.
        /// </summary>
        public DataWrapper<PropertyValueContainer> GetWrapper(GarvevexReference reference)
        {
            if (TryGetWrapper(reference, out var wrapper))
                return wrapper;

            // A missing reference becomes an error wrapper that holds NoDataException, so
            // WrapAsType and other callers always get a wrapper back and never null.
            return new DataWrapper<PropertyValueContainer>(new NoDataException(reference), null);
        }

        public PropertyValueContainer Add(string reference)
        {
            if (reference == null) throw new ArgumentNullException(nameof(reference));

            return Add(ReceiveReference(reference));
        }
        public PropertyValueContainer Add(GarvevexReference reference)
        {
            if (reference == null) throw new ArgumentNullException(nameof(reference));

            // The new empty container is stored under its reference and also returned, so the
            // caller can fill in properties after it is registered.
            var container = new PropertyValueContainer(reference);
            Add(container);
            return container;
        }
        public void Add(PropertyValueContainer container)
        {
            if (container == null) throw new ArgumentNullException(nameof(container));

            ObjectData.Add(container.Reference, new DataWrapper<PropertyValueContainer>(container));
        }
        public void Add(string reference, uint errorCode)
        {
            if (reference == null) throw new ArgumentNullException(nameof(reference));

            Add(ReceiveReference(reference), errorCode);
        }
        public void Add(GarvevexReference reference, uint errorCode)
        {
            if (reference == null) throw new ArgumentNullException(nameof(reference));

            // The lambda that builds a NoDataException tying this code to its reference is handed
            // to the wrapper rather than called here.
            ObjectData.Add(reference, new DataWrapper<PropertyValueContainer>(errorCode,
                () => new NoDataException(errorCode, reference)));
        }
        public void Add(string referenceString, Exception exception)
        {
            if (referenceString == null) throw new ArgumentNullException(nameof(referenceString));
            if (exception == null) throw new ArgumentNullException(nameof(exception));

            var reference = ReceiveReference(referenceString);
            Add(reference, exception);
        }
        public void Add(GarvevexReference reference, Exception exception)
        {
            if (reference == null) throw new ArgumentNullException(nameof(reference));
            if (exception == null) throw new ArgumentNullException(nameof(exception));

            ObjectData.Add(reference, new DataWrapper<PropertyValueContainer>(exception,
                () => new NoDataException(exception, reference)));
        }

        /// <summary>
        /// These errors have no reference, so no exception factory is given.
        /// </summary>
        public void AddUnknownReferenceError(uint errorCode)
            => _OtherErrors.Add(new DataWrapper<PropertyValueContainer>(errorCode, null));
        public void AddUnknownReferenceError(Exception exception)
            => _OtherErrors.Add(new DataWrapper<PropertyValueContainer>(exception, null));

        /// <summary>
        /// Any parse failure, whatever its exception type, is rethrown as UnexpectedDataException
        /// with the text and the inner exception. The string Add overloads and
        /// PropertyValueContainer's string constructor therefore report bad references the same
        /// way.
        /// </summary>
        internal static GarvevexReference ReceiveReference(string reference)
        {
            try
            {
                return GarvevexReference.Parse(reference);
            }
            catch (Exception ex)
            {
                throw new UnexpectedDataException(reference, ex);
            }
        }

        public IEnumerable<GarvevexReference> References { get => ObjectData.Keys; }
        public bool HasObject(GarvevexReference reference)
            => ObjectData.ContainsKey(reference);

        /// <summary>
        /// Wraps the value of this reference's data as a DataWrapper of some sort.
        /// </summary>
        public DataWrapper<T> WrapAsType<T>(GarvevexReference reference, uint property)
            => WrapAsType<T>(reference, property, out var _);
        
        /// <summary>
        /// Wraps the value of this reference's data as a DataWrapper of some sort, returning the object properties container if it exists.
        /// </summary>
        public DataWrapper<T> WrapAsType<T>(GarvevexReference reference, uint property, out PropertyValueContainer properties)
        {
            // A missing or failed reference returns its error rewrapped as DataWrapper<T>, with
            // properties set to null. Otherwise properties is the stored container, and the result
            // comes from that container's WrapAsType for the given property.
            var wrapper = GetWrapper(reference);
            if (!wrapper.HasValue)
            {
                properties = null;
                return wrapper.RewrapError<T>();
            }

            properties = wrapper.Value;
            return properties.WrapAsType<T>(property);
        }

        public IReadOnlyCollection<DataWrapper<PropertyValueContainer>> OtherErrors => _OtherErrors;

        public override string ToString()
        {
            var str = new StringBuilder("ObjectData:(");
            foreach (var object_ in ObjectData)
            {
                // Once anything follows the prefix, a separator goes before each entry, so every
                // entry except the first gets one.
                if (str.Length > "ObjectData:(".Length)
                    str.Append(", ");

                str.Append(object_.Key);
                str.Append(object_.Value);
            }
            str.Append(")");
            return str.ToString();
        }

        public override bool Equals(object obj)
        {
            if (!(obj is ObjectDataContainer container))
                return false;

            // Other errors must match in order. Object entries are sorted by reference with the
            // default comparer first, so insertion order does not matter, and each pair compares
            // reference and wrapper.
            if (_OtherErrors.SequenceEqual(container._OtherErrors)
                && ObjectData.OrderBy(kvp => kvp.Key)
                    .SequenceEqual(container.ObjectData.OrderBy(kvp => kvp.Key)))
            {
                return true;
            }

            return false;
        }

        public override int GetHashCode()
        {
            var hashCode = -162580667;
            // Hashes the references and the count of other errors, which equal containers always share.
            hashCode = hashCode * -1521134295 + ObjectData.Keys.GetEnumerableHashCode(EqualityComparer<GarvevexReference>.Default, orderIndependent: true);
            hashCode = hashCode * -1521134295 + _OtherErrors.Count;
            return hashCode;
        }
    }
}
