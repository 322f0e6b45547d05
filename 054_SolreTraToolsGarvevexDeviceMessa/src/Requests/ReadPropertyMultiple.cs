using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Read multiple object properties from within a remote field controller
    /// </summary>
    public class ReadPropertyMultiple : Request<ObjectDataContainer>, IEnumerable<KeyValuePair<GarvevexReference, IReadOnlyCollection<uint>>>
    {
        /// <summary>
        /// This stays null until the first Add. After that, every added reference must have this
        /// same DeviceReference.
        /// </summary>
        private string Device; // device reference shared by every object in the request
        private readonly Dictionary<GarvevexReference, IReadOnlyCollection<uint>> _Properties;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadPropertyMultiple"/> class.
        /// </summary>
        public ReadPropertyMultiple()
        {
            _Properties = new Dictionary<GarvevexReference, IReadOnlyCollection<uint>>();
        }

        /// <summary>
        /// Creates a new <see cref="ReadPropertyMultiple"/> instance and adds the specified <paramref name="reference"/> and <paramref name="properties"/>
        /// to <see cref="Properties"/> by calling <see cref="Add(GarvevexReference, IEnumerable{uint})"/>
        /// </summary>
        /// <param name="reference">The reference to the object</param>
        /// <param name="properties">An array of property IDs to read</param>
        /// <exception cref="InvalidOperationException">When the request was already submitted</exception>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para> 
        /// -or-
        /// <para><paramref name="properties"/></para>
        /// was <c>null</c>
        /// </exception>
        /// <exception cref="ArgumentException">
        /// <c><paramref name="properties"/> is empty</c>
        /// </exception>
        public ReadPropertyMultiple(GarvevexReference reference, params uint[] properties) : this(reference, (IEnumerable<uint>)properties)
        {
        }

        /// <summary>
        /// Gets or sets the mapping of <see cref="GarvevexReference"/> keys to <see cref="IReadOnlyCollection{uint}"/> values
        /// <para>Setting a value adds a record to <see cref="Properties"/></para>
        /// </summary>
        /// <exception cref="InvalidOperationException">
        /// When you attempt to modify this and this object has already been submitted
        /// </exception>
        public IReadOnlyCollection<uint> this[GarvevexReference reference]
        {
            get
            {
                // This throws KeyNotFoundException for a reference that isn't in the request.
                return _Properties[reference];
            }
            set
            {
                // Setting goes through Add, so it can only insert. Assigning to a reference that
                // is already present throws instead of replacing its list.
                Add(reference, value);
            }
        }

        /// <summary>
        /// Adds the specified <paramref name="reference"/> and <paramref name="properties"/>
        /// to <see cref="Properties"/>
        /// <para>This methods will throw if the requests is submitted</para>
        /// <para>It will throw when <paramref name="reference"/> is already
        /// <c>in</c> the request (e.g., it cannot read different object property lists from the same object)</para>
        /// </summary>
        /// <param name="reference">The reference to the object</param>
        /// <param name="properties">An array of property IDs to read</param>
        /// <exception cref="InvalidOperationException">
        /// <para>When the request was already submitted</para>
        /// -or-
        /// <para><paramref name="reference"/> was already in <see cref="Properties"/> request (e.g., you can't read different property lists from the same object)</para>
        /// </exception>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para> 
        /// -or-
        /// <para><paramref name="properties"/></para>
        /// was <c>null</c>
        /// </exception>
        /// <exception cref="ArgumentException">
        /// <para><paramref name="reference"/></para> 
        /// has a different device path than <see cref="GarvevexReference.DeviceReference"/> than what was given in other calls
        /// -or-
        /// <c><paramref name="properties"/> is empty</c>
        /// </exception>
        public void Add(GarvevexReference reference, IEnumerable<uint> properties)
        {
            ThrowIfSubmitted();

            if (reference == null)
            {
                throw new ArgumentNullException(nameof(reference));
            }
            if (properties == null) 
            {
                throw new ArgumentNullException(nameof(properties));
            }
            // Each object appears at most once. Two property lists for the same reference are
            // refused rather than merged.
            if (_Properties.ContainsKey(reference))
            {
                throw new InvalidOperationException($"The object was already included in the request");
            }
            // Any() runs before the snapshot below, so the sequence is enumerated twice. An empty
            // list is rejected.
            if (!properties.Any()) 
            {
                throw new ArgumentException($"You must specify at least one property", nameof(reference));
            }

            // The first reference added fixes the device. Any later reference on a different
            // device is refused.
            if (Device != null)
            {
                // We have already set a target device which must be the same
                if (reference.DeviceReference != Device)
                {
                    throw new ArgumentException($"You cannot read across different devices", nameof(reference));
                }
            }
            else
            {
                Device = reference.DeviceReference;
            }

            // ToArray stores a snapshot, so later changes to the caller's sequence don't affect
            // the request.
            _Properties.Add(reference, properties.ToArray());
        }

        /// <summary>
        /// Adds the specified <paramref name="reference"/> and <paramref name="properties"/>
        /// to <see cref="Properties"/> by calling <see cref="Add(GarvevexReference, IEnumerable{uint})"/>
        /// </summary>
        /// <param name="reference">The reference to the object</param>
        /// <param name="properties">An array of property IDs to read</param>
        /// <exception cref="InvalidOperationException">When the request was already submitted</exception>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="reference"/></para> 
        /// -or-
        /// <para><paramref name="properties"/></para>
        /// was <c>null</c>
        /// </exception>
        /// <exception cref="ArgumentException">
        /// <c><paramref name="properties"/> is empty</c>
        /// </exception>
        public void Add(GarvevexReference reference, params uint[] properties)
            => Add(reference, (IEnumerable<uint>)properties);

        /// <summary>
        /// <b>Read-only.</b> Gets the sequence of references being read and the properties being read from each
        /// </summary>
        public IReadOnlyDictionary<GarvevexReference, IReadOnlyCollection<uint>> Properties { get { return _Properties; } }

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadPropertyMultiple"/> class.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="properties">The properties.</param>
        public ReadPropertyMultiple(GarvevexReference reference, IEnumerable<uint> properties)
        {
            // Capacity 1 fits the single entry this constructor adds.
            _Properties = new Dictionary<GarvevexReference, IReadOnlyCollection<uint>>(1);
            // The list copy is taken before Add, so Add's checks and snapshot work on that copy.
            Add(reference, new List<uint>(properties));
        }

        /// <summary>
        /// Create the LINQ enumerator
        /// </summary>
        /// <returns>The LINQ enumerator for the mapping.</returns>
        public IEnumerator<KeyValuePair<GarvevexReference, IReadOnlyCollection<uint>>> GetEnumerator()
        {
            return _Properties.GetEnumerator();
        }

        /// <inheritdoc />
        public override void Validate(ILogger logger)
        {
            // A request made with the parameterless constructor and never filled fails here,
            // before it is sent.
            if (_Properties.Count <= 0)
            {
                throw new InvalidOperationException("No objects were included in the request");
            }
        }

        System.Collections.IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
