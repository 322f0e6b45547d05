using Microsoft.Extensions.Logging;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
	/// <summary>
	/// Defines a <see cref="Request{TResult}"/> that will write properties to an object(s)
	/// </summary>
	public class WritePropertyMultiple
		: Request<bool>
		, IEnumerable<KeyValuePair<GarvevexReference, IReadOnlyDictionary<uint, IDataTypeValue>>>
	{
		/// <summary>
		/// Gets the properties that will be written based on the object being written to
		/// </summary>
		public IReadOnlyDictionary<GarvevexReference, IReadOnlyDictionary<uint, IDataTypeValue>> Properties => _Properties;

		/// <summary>
		/// The device that we are writing to.
		/// </summary>
		private string Device;

		/// <summary>
		/// Keyed by object reference, so each object appears at most once; every key shares the
		/// device recorded in Device.
		/// </summary>
		private readonly Dictionary<GarvevexReference, IReadOnlyDictionary<uint, IDataTypeValue>> _Properties;
		/// <summary>
		/// Constructs an empty <see cref="WritePropertyMultiple"/>
		/// </summary>
		public WritePropertyMultiple() { _Properties = new Dictionary<GarvevexReference, IReadOnlyDictionary<uint, IDataTypeValue>>(); }

		/// <summary>
		/// Constructs a <see cref="WritePropertyMultiple"/> with a single object being written to
		/// </summary>
		/// <param name="reference">The object to write values to.</param>
		/// <param name="properties">The properties with values that will be written.</param>
		public WritePropertyMultiple(GarvevexReference reference, IDictionary<uint, IDataTypeValue> properties)
		{
			// Capacity of 1 because this constructor adds exactly one object.
			_Properties = new Dictionary<GarvevexReference, IReadOnlyDictionary<uint, IDataTypeValue>>(1);
			// Goes through Add so the null, empty, submitted and device checks apply here too, and
			// the first reference fixes the request's device.
			Add(reference, properties);
		}

		/// <summary>
		/// Constructs a <see cref="WritePropertyMultiple"/> with a single object being written to
		/// </summary>
		/// <param name="reference">The object to write values to.</param>
		/// <param name="properties">The properties with values that will be written.</param>
		public WritePropertyMultiple(GarvevexReference reference, params (uint, IDataTypeValue)[] properties)
			: this(reference, ValueTuplesToDictionary(properties))
		{ }

		/// <summary>
		/// Constructs a <see cref="Dictionary{TKey, TValue}"/> out of the given <see cref="ValueTuple"/> representing a property.
		/// </summary>
		/// <param name="valueTuples">The <see cref="ValueTuple"/>s.</param>
		private static Dictionary<uint, IDataTypeValue> ValueTuplesToDictionary((uint, IDataTypeValue)[] valueTuples)
		{
			// Pre-sized to the tuple count; a repeated property id makes Dictionary.Add throw
			// ArgumentException instead of letting the later value win.
			var props = new Dictionary<uint, IDataTypeValue>(valueTuples.Length);
			// Tuple order is kept only until the dictionary is built; the dictionary decides the
			// final order.
			foreach ((uint propertyId, IDataTypeValue value) in valueTuples)
				props.Add(propertyId, value);
			return props;
		}

		/// <summary>
		/// Adds an object and the properties to write values to
		/// </summary>
		/// <param name="reference">The object to write values to.</param>
		/// <param name="properties">The properties with values that will be written.</param>
		/// <exception cref="ArgumentNullException"><paramref name="reference"/> cannot be <see langword="null"/>.</exception>
		/// <exception cref="ArgumentNullException"><paramref name="properties"/> cannot be <see langword="null"/>.</exception>
		/// <exception cref="ArgumentException">The <paramref name="reference"/> you specify must be on the same device as previous calls for this request.</exception>
		/// <exception cref="InvalidOperationException">The given <paramref name="reference"/> was already included in the request.</exception>
		public void Add(GarvevexReference reference, IDictionary<uint, IDataTypeValue> properties)
		{
			// Checked first so a submitted request rejects every change, even one that would fail
			// the other checks.
			ThrowIfSubmitted();

			if (reference is null) throw new ArgumentNullException(nameof(reference));
			if (properties == null) throw new ArgumentNullException(nameof(properties));
			// Duplicate objects are rejected, not merged, so a second Add for the same reference
			// never extends or replaces its properties.
			if (_Properties.ContainsKey(reference)) throw new InvalidOperationException("The object was already included in the request");
			// An empty property set would write nothing for the object, so it is refused before
			// the device is recorded.
			if (!properties.Any()) throw new ArgumentException("You must specify at least one property", nameof(properties));

			// Device is set only by the first accepted Add, after every other check has passed, so
			// a failed call never fixes the device.
			if (Device != null)
			{
				// Plain string equality, so device references that differ only in case count as
				// different devices.
				if (reference.DeviceReference != Device)
					throw new ArgumentException("You cannot write across different devices", nameof(reference));
			}
			else Device = reference.DeviceReference;

			// Wraps the caller's dictionary rather than copying it, so later changes to that
			// dictionary still show through Properties.
			_Properties.Add(reference, new ReadOnlyDictionary<uint, IDataTypeValue>(properties));
		}

		/// <summary>
		/// Adds an object and the properties to write values to
		/// </summary>
		/// <param name="reference">The object to write values to.</param>
		/// <param name="properties">The properties with values that will be written.</param>
		/// <exception cref="ArgumentNullException"><paramref name="reference"/> cannot be <see langword="null"/>.</exception>
		/// <exception cref="ArgumentNullException"><paramref name="properties"/> cannot be <see langword="null"/>.</exception>
		/// <exception cref="ArgumentException">The <paramref name="reference"/> you specify must be on the same device as previous calls for this request.</exception>
		/// <exception cref="InvalidOperationException">The given <paramref name="reference"/> was already included in the request.</exception>
		public void Add(GarvevexReference reference, params (uint, IDataTypeValue)[] properties)
			=> Add(reference, ValueTuplesToDictionary(properties));

		/// <inheritdoc/>
		public IEnumerator<KeyValuePair<GarvevexReference, IReadOnlyDictionary<uint, IDataTypeValue>>> GetEnumerator() => _Properties.GetEnumerator();

		/// <summary>
		/// Non-generic enumeration forwards to the typed enumerator so both yield the same pairs.
		/// </summary>
		IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

		/// <inheritdoc/>
		public override void Validate(ILogger logger)
		{ if (_Properties.Count <= 0) throw new InvalidOperationException("No writes were included in the request"); }
	}
}
