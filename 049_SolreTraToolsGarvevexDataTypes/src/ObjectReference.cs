using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
	/// <summary>
	/// A structure containing various identifying information about an object. It can
	/// contain up to five fields, but it's value is indeterminate until the
	/// <see cref="PopulatedFields"/> property is checked to see which fields are populated.
	/// By convention, at least one of the <see cref="FullyQualifiedReference"/> or
	/// <see cref="ObjectBACoid"/> fields should always be populated.
	/// </summary>
	public class ObjectReference
        : IEquatableDataTypeValue<ObjectReference>,
        IObjectReference
    {
		/// <summary>
		/// All the possible valid field combinations an object reference can contain.
		/// </summary>
		public static readonly IEnumerable<ObjectReferenceFields> ValidFieldCombinations = new[]
			{
				ObjectReferenceFields.None,
				ObjectReferenceFields.FullyQualifiedReference,
				ObjectReferenceFields.FullyQualifiedReference |
					ObjectReferenceFields.ObjectBACoid,
				ObjectReferenceFields.FullyQualifiedReference |
					ObjectReferenceFields.ObjectBACoid |
					ObjectReferenceFields.DeviceBACoid,
				ObjectReferenceFields.FullyQualifiedReference |
					ObjectReferenceFields.ObjectBACoid |
					ObjectReferenceFields.DeviceAddress |
					ObjectReferenceFields.NetworkAddress,
				ObjectReferenceFields.FullyQualifiedReference |
					ObjectReferenceFields.ObjectBACoid |
					ObjectReferenceFields.DeviceBACoid |
					ObjectReferenceFields.DeviceAddress |
					ObjectReferenceFields.NetworkAddress,

				ObjectReferenceFields.ObjectBACoid,
				ObjectReferenceFields.DeviceAndObjectBACoid,
				ObjectReferenceFields.ObjectBACoid |
					ObjectReferenceFields.DeviceAddress |
					ObjectReferenceFields.NetworkAddress,
				ObjectReferenceFields.ObjectBACoid |
					ObjectReferenceFields.DeviceBACoid |
					ObjectReferenceFields.DeviceAddress |
					ObjectReferenceFields.NetworkAddress
			}.Wrap();

		/// <summary>
		/// The fully qualified reference to the object.
		/// </summary>
		public String FullyQualifiedReference { get; }

		/// <summary>
		/// The BACoid of the object.
		/// </summary>
		public BACoid ObjectBACoid { get; }

		/// <summary>
		/// The BACoid of the device that contains the object.
		/// </summary>
		public BACoid DeviceBACoid { get; }

		/// <summary>
		/// The device address of the device.
		/// </summary>
		public OctetString DeviceAddress { get; }

		/// <summary>
		/// The network address of the device.
		/// </summary>
		public OctetString NetworkAddress { get; }

		/// <summary>
		/// Tells that the structure is an object reference.
		/// </summary>
		public DataType Type { get { return DataType.ObjectReference; } }

		/// <summary>
		/// Tells that the object reference is in the traditional object reference format.
		/// </summary>
		public ObjectReferenceFormat Format
		{
			// Always this format, which lets the IObjectReference constructor copy all five fields
			// from another ObjectReference.
			get { return ObjectReferenceFormat.ObjectReference; }
		}

		/// <summary>
		/// A combination of flags that indicate which fields are populated.
		/// </summary>
		public ObjectReferenceFields PopulatedFields
		{
			get
			{
				// Rebuilt on every call from which properties are non-null. Nothing is cached, so
				// the result always matches the stored fields.
				var fields = ObjectReferenceFields.None;

				if ( FullyQualifiedReference.IsNotNull() )
				{
					fields |= ObjectReferenceFields.FullyQualifiedReference;
				}

				if ( this.ObjectBACoid.IsNotNull() )
				{
					fields |= ObjectReferenceFields.ObjectBACoid;
				}

				if ( DeviceBACoid.IsNotNull() )
				{
					fields |= ObjectReferenceFields.DeviceBACoid;
				}

				if ( DeviceAddress.IsNotNull() )
				{
					fields |= ObjectReferenceFields.DeviceAddress;
				}

				if ( NetworkAddress.IsNotNull() )
				{
					fields |= ObjectReferenceFields.NetworkAddress;
				}

				return fields;
			}
		}

	    /// <summary>
	    /// Determines whether the populated fields are valid.
	    /// </summary>
	    public bool IsValid
	    {
	        // The populated set must exactly equal one entry of ValidFieldCombinations. None is in
	        // that list, so a reference with no fields is valid.
	        get { return this.PopulatedFields.IsValid(); }
	    }

		/// <summary>
		/// Initializes an instance of a basic object reference with all null fields.
		/// </summary>
		public ObjectReference( )
			: this( null, null ) {}

		/// <summary>
		/// Initializes an instance of an object reference that only contains a fully
		/// qualified reference.
		/// </summary>
		/// <param name="fullyQualifiedReference"> The fully qualified reference. </param>
		public ObjectReference( string fullyQualifiedReference )
			: this( null, fullyQualifiedReference ) {}

        /// <summary>
        /// Initializes an instance of an object reference that only contains a object BACoid.
        /// </summary>
        /// <param name="objectBACoid"></param>
        /// <param name="fullyQualifiedReference"></param>
        public ObjectReference( BACoid objectBACoid, String fullyQualifiedReference = null )
            : this( null, objectBACoid, null, null, fullyQualifiedReference ) {}

		/// <summary>
		/// Initializes an instance of an object reference that only contains a fully
		/// qualified reference, object BACoid, and device and network addresses.
		/// </summary>
		/// <param name="objectBACoid"> The object BACoid. </param>
        /// <param name="deviceAddress"> The device address. </param>
        /// <param name="networkAddress"> The network address. </param>
        /// <param name="fullyQualifiedReference"> The fully qualified reference. </param>
		public ObjectReference( BACoid objectBACoid,
				OctetString deviceAddress, OctetString networkAddress, String fullyQualifiedReference = null )
			: this( null, objectBACoid, deviceAddress, networkAddress, fullyQualifiedReference ) {}

		/// <summary>
		/// Initializes an instance of an object reference that only contains a fully
		/// qualified reference, and object and device BACoids.
		/// </summary>
		/// <param name="deviceBACoid"> The device BACoid. </param>
		/// <param name="objectBACoid"> The object BACoid. </param>
        /// <param name="fullyQualifiedReference"> The fully qualified reference. </param>
		public ObjectReference( BACoid deviceBACoid,
				BACoid objectBACoid, String fullyQualifiedReference = null )
			: this( deviceBACoid, objectBACoid, null, null, fullyQualifiedReference ) {}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectReference" /> structure.
		/// </summary>
		/// <param name="deviceBACoid">
		/// If not null, the BACoid of the object's device.
		/// </param>
		/// <param name="objectBACoid">
		/// If not null, the BACoid of the object.
		/// </param>
		/// <param name="deviceAddress">
		/// If not null, the device address of the object's device.
		/// </param>
		/// <param name="networkAddress">
		/// If not null, the network address of the object's device.
		/// </param>
        /// <param name="fullyQualifiedReference">
        /// If not null, the fully qualified reference of the device.
        /// </param>
        public ObjectReference( BACoid deviceBACoid, BACoid objectBACoid,
				OctetString deviceAddress, OctetString networkAddress,
				String fullyQualifiedReference = null )
		{
            // An empty string is stored as null, so "" counts as an absent field in
            // PopulatedFields, Merge and ToString.
            this.FullyQualifiedReference = String.IsNullOrEmpty( fullyQualifiedReference )
                ? null
                : fullyQualifiedReference;
			// The other fields are stored as given, and null marks a field as not populated.
			this.DeviceBACoid = deviceBACoid;
			this.ObjectBACoid = objectBACoid;
			this.DeviceAddress = deviceAddress;
			this.NetworkAddress = networkAddress;
		}

        /// <summary>
        /// Initializes an instance of an object reference from the given
        /// IObjectReference, which can be any of the possible object reference types.
        /// </summary>
        /// <param name="reference">The IObjectReference to initialize with.</param>
        public ObjectReference( IObjectReference reference )
        {
            // A null reference throws NullReferenceException here. Fields that the matching case
            // does not set stay null.
            switch( reference.Format )
            {
                case ObjectReferenceFormat.BACoid:
                    // As<T> returns null when the instance is not of that type. A Format that
                    // disagrees with the actual class therefore throws NullReferenceException
                    // rather than ArgumentException.
                    this.ObjectBACoid = reference.As<BACoidReference>().Value;
                    break;

                case ObjectReferenceFormat.ExternalBACoid:
                    var externalBACoidRef =
                        reference.As<ExternalBACoidReference>();
                    this.DeviceBACoid = externalBACoidRef.DeviceBACoid;
                    this.ObjectBACoid = externalBACoidRef.ObjectBACoid;
                    break;

                case ObjectReferenceFormat.FullyQualified:
                    this.FullyQualifiedReference =
                        reference.As<FullyQualifiedReference>().Value;
                    break;

                // Copies all five fields, so passing another ObjectReference clones it.
                case ObjectReferenceFormat.ObjectReference:
                    var objectRef = reference.As<ObjectReference>();
                    this.FullyQualifiedReference = objectRef.FullyQualifiedReference;
                    this.DeviceBACoid = objectRef.DeviceBACoid;
                    this.ObjectBACoid = objectRef.ObjectBACoid;
                    this.DeviceAddress = objectRef.DeviceAddress;
                    this.NetworkAddress = objectRef.NetworkAddress;
                    break;

                default:
                    // Any other Format value is rejected rather than producing an empty reference.
                    throw new ArgumentException(
                        "Parameter reference is not in an expected format (" +
                        reference.Format.ToString() + ").", nameof(reference) );
            }
        }

		/// <summary>
		/// Sets the fully qualified reference of the object.
		/// </summary>
		/// <param name="fullyQualifiedReference">
		/// The value the fully qualified reference should be set to.
		/// </param>
		/// <returns> A new object reference. </returns>
		public ObjectReference SetFullyQualifiedReference( string fullyQualifiedReference )
		{
			// Returns a new instance and leaves this one unchanged. Passing null or "" clears the
			// fully qualified reference.
			return new ObjectReference( this.DeviceBACoid, this.ObjectBACoid, this.DeviceAddress,
				this.NetworkAddress, fullyQualifiedReference );
		}

		/// <summary>
		/// Sets the BACoid of the object.
		/// </summary>
		/// <param name="bacoid">
		/// The value the object BACoid should be set to.
		/// </param>
		/// <returns> A new object reference. </returns>
		public ObjectReference SetObjectBACoid( BACoid bacoid )
		{
			// Passing null clears the object BACoid in the copy.
			return new ObjectReference( this.DeviceBACoid, bacoid, this.DeviceAddress,
				this.NetworkAddress, this.FullyQualifiedReference );
		}

		/// <summary>
		/// Sets the BACoid of the device.
		/// </summary>
		/// <param name="bacoid">
		/// The value the device BACoid should be set to.
		/// </param>
		/// <returns> A new object reference. </returns>
		public ObjectReference SetDeviceBACoid( BACoid bacoid )
		{
			return new ObjectReference( bacoid, this.ObjectBACoid, this.DeviceAddress,
				this.NetworkAddress, this.FullyQualifiedReference );
		}

		/// <summary>
		/// Sets the device and object BACoids.
		/// </summary>
		/// <param name="deviceBACoid">
		/// The value the device BACoid should be set to.
		/// </param>
		/// <param name="objectBACoid">
		/// The value the object BACoid should be set to.
		/// </param>
		/// <returns> A new object reference. </returns>
		public ObjectReference SetDeviceAndObjectBACoids( BACoid deviceBACoid, BACoid objectBACoid )
		{
			return new ObjectReference( deviceBACoid, objectBACoid, this.DeviceAddress,
				this.NetworkAddress, this.FullyQualifiedReference );
		}

		/// <summary>
		/// Sets the device address and network address.
		/// </summary>
		/// <param name="deviceAddress">
		/// The value the device address should be set to.
		/// </param>
		/// <param name="networkAddress">
		/// The value the object network address should be set to.
		/// </param>
		/// <returns> A new object reference. </returns>
		public ObjectReference SetDeviceAndNetworkAddress( OctetString deviceAddress,
			OctetString networkAddress )
		{
			// Both addresses are replaced together, so passing null for both removes them.
			return new ObjectReference( this.DeviceBACoid, this.ObjectBACoid, deviceAddress,
				networkAddress, this.FullyQualifiedReference );
		}

	    /// <summary>
	    /// Builds a new reference that holds only the requested fields. Fields outside the mask are
	    /// dropped even when they are populated here.
	    /// </summary>
	    public ObjectReference ToValidReference( ObjectReferenceFields fields, bool throwExceptionIfFieldsAreNull = true )
	    {
	        // The mask is checked before any field is read. An invalid mask therefore throws
	        // ArgumentException even when throwExceptionIfFieldsAreNull is false.
	        if( !fields.IsValid() )
	        {
	            throw new ArgumentException(
	                $"Parameter {nameof(fields)} is not a valid combination of object reference fields ({fields.ToString()})." );
	        }

	        string fullyQualifiedReference = null;
	        if( fields.HasFlag( ObjectReferenceFields.FullyQualifiedReference ) )
	        {
	            // When throwExceptionIfFieldsAreNull is false, a requested but null field stays
	            // null, so the result's PopulatedFields can be a subset of fields. Asking for
	            // FullyQualifiedReference | ObjectBACoid from a reference holding only
	            // ObjectBACoid yields just ObjectBACoid.
	            if( throwExceptionIfFieldsAreNull && this.FullyQualifiedReference is null )
	            {
	                throw new InvalidOperationException(
	                    $"The field {ObjectReferenceFields.FullyQualifiedReference} is expected to have a non-null value." );
	            }
	            fullyQualifiedReference = this.FullyQualifiedReference;
	        }

	        BACoid objectBACoid = null;
	        if( fields.HasFlag( ObjectReferenceFields.ObjectBACoid ) )
	        {
	            if( throwExceptionIfFieldsAreNull && this.ObjectBACoid == null )
	            {
	                throw new InvalidOperationException(
	                    $"The field {ObjectReferenceFields.ObjectBACoid} is expected to have a non-null value." );
	            }
	            objectBACoid = this.ObjectBACoid;
	        }

	        BACoid deviceBACoid = null;
	        if( fields.HasFlag( ObjectReferenceFields.DeviceBACoid ) )
	        {
	            if( throwExceptionIfFieldsAreNull && this.DeviceBACoid == null )
	            {
	                throw new InvalidOperationException(
	                    $"The field {ObjectReferenceFields.DeviceBACoid} is expected to have a non-null value." );
	            }
	            deviceBACoid = this.DeviceBACoid;
	        }

	        OctetString deviceAddress = null;
	        if( fields.HasFlag( ObjectReferenceFields.DeviceAddress ) )
	        {
	            if( throwExceptionIfFieldsAreNull && this.DeviceAddress == null )
	            {
	                throw new InvalidOperationException(
	                    $"The field {ObjectReferenceFields.DeviceAddress} is expected to have a non-null value." );
	            }
	            deviceAddress = this.DeviceAddress;
	        }

	        OctetString networkAddress = null;
	        if( fields.HasFlag( ObjectReferenceFields.NetworkAddress ) )
	        {
	            if( throwExceptionIfFieldsAreNull && this.NetworkAddress == null )
	            {
	                throw new InvalidOperationException(
	                    $"The field {ObjectReferenceFields.NetworkAddress} is expected to have a non-null value." );
	            }
	            networkAddress = this.NetworkAddress;
	        }

	        return new ObjectReference( deviceBACoid, objectBACoid, deviceAddress, networkAddress,
	            fullyQualifiedReference );
	    }

	    /// <summary>
	    /// Without an object BACoid, this keeps only the fully qualified reference, and an empty
	    /// reference results if that is null too. With an object BACoid, it returns this same
	    /// instance without checking IsValid.
	    /// </summary>
	    public ObjectReference ToValidReference()
	    {
	        if( this.ObjectBACoid == null )
	        {
	            // Passing false makes a missing fully qualified reference give an empty reference
	            // instead of throwing.
	            return this.ToValidReference( ObjectReferenceFields.FullyQualifiedReference,
	                false );
	        }
	        return this;
	    }

        /// <summary>
        /// Merges the current instance with another instance to create a new instance. For each
        /// populated field in newValue, the returned instance will contain that object. Fields
        /// in newValue that are null are ignored and the corresponding field from this instance
        /// is put in the returned instance.
        /// 
        /// Note: The method doesn't modify the existing fields of the current instance. Instead,
        /// it returns a new instance with the merged fields.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">
        /// The <paramref name="newValue"/> parameter, which must not be <see langword="null"/>.
        /// </exception>
        public ObjectReference Merge( ObjectReference newValue )
        {
            if( newValue == null ) throw new ArgumentNullException( nameof(newValue), "Parameter newValue cannot be null." );

            // Each field falls back to this instance's value when newValue's is null, so Merge can
            // add or replace fields but never clear one. If this has "A" and an object BACoid and
            // newValue has only "B", the result has "B" and the original BACoid.
            var fullyQualifiedReference = newValue.FullyQualifiedReference ?? this.FullyQualifiedReference;
            var objectBACoid = newValue.ObjectBACoid ?? this.ObjectBACoid;
            var deviceBACoid = newValue.DeviceBACoid ?? this.DeviceBACoid;
            var deviceAddress = newValue.DeviceAddress ?? this.DeviceAddress;
            var networkAddress = newValue.NetworkAddress ?? this.NetworkAddress;

            return new ObjectReference( deviceBACoid, objectBACoid, deviceAddress, networkAddress,
                fullyQualifiedReference );
        }

        /// <summary>
        /// Returns this object reference as a <see cref="FullyQualifiedReference"/>
        /// instance.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">
        /// This instance doesn't have a <see cref="FullyQualifiedReference"/> to create a
        /// <see cref="FullyQualifiedReference"/> for.
        /// </exception>
        public FullyQualifiedReference ToFullyQualifiedReference()
        {
            if( this.FullyQualifiedReference is null ) throw new InvalidOperationException( "The object reference doesn't have a fully qualified reference to create a reference for." );

            return new FullyQualifiedReference( this.FullyQualifiedReference );
        }

        /// <summary>
        /// Returns this object reference as a <see cref="BACoidReference"/> instance.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">
        /// This instance doesn't have a <see cref="ObjectBACoid"/> to create a
        /// <see cref="BACoidReference"/> for.
        /// </exception>
        public BACoidReference ToBACoidReference()
        {
            if( this.ObjectBACoid == null ) throw new InvalidOperationException( "The object reference doesn't have an object BACoid to create a reference for." );

            return new BACoidReference( this.ObjectBACoid );
        }

        /// <summary>
        /// Returns this object reference as a <see cref="ExternalBACoidReference"/>
        /// instance.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">
        /// This instance doesn't have a <see cref="ObjectBACoid"/> and
        /// <see cref="DeviceBACoid"/> to create a <see cref="ExternalBACoidReference"/> for.
        /// </exception>
        public ExternalBACoidReference ToExternalBACoidReference()
        {
            // Both BACoids are needed, and either one missing throws.
            if( this.ObjectBACoid == null || this.DeviceBACoid == null ) throw new InvalidOperationException( "The object reference doesn't have an object or device BACoid to create a reference for." );

            return new ExternalBACoidReference( this.DeviceBACoid, this.ObjectBACoid );
        }

		/// <summary>
		/// Returns the object reference as a string.
		/// </summary>
		/// <returns> The object reference as a string. </returns>
		public override string ToString( )
		{
			// The layout is "FQR (ObjectBACoid on DeviceBACoid; DeviceAddress:NetworkAddress)".
			// The parentheses appear only when a fully qualified reference exists, and the device
			// parts are written only when an object BACoid exists. A reference with no fields
			// gives "".
			var value = new StringBuilder( );
		    var isFullyQualifiedNull = this.FullyQualifiedReference is null;

		    if ( !isFullyQualifiedNull )
		    {
                value.Append( this.FullyQualifiedReference );
		    }

			if ( this.ObjectBACoid.IsNotNull( ) )
			{
                if ( !isFullyQualifiedNull )
                {
                    value.Append( " (" );
                }

				value.Append( this.ObjectBACoid.ToString( ) );

				if ( this.DeviceBACoid.IsNotNull( ) )
				{
					value.Append( " on " );
					value.Append( this.DeviceBACoid.ToString( ) );
				}

				if ( this.DeviceAddress.IsNotNull( ) )
				{
					value.Append( "; " );
					value.Append( this.DeviceAddress.ToString( ) );
					value.Append( ':' );
					value.Append( this.NetworkAddress.ToString( ) );
				}

                if ( !isFullyQualifiedNull )
                {
                    value.Append( ')' );
                }
            }

			return value.ToString( );
		}

		/// <summary>
		/// Gets the hash code.
		/// </summary>
		/// <returns> The object reference's hash code. </returns>
		public override int GetHashCode( )
		{
			// unchecked lets the multiply-and-add wrap instead of throwing when the build enables
			// overflow checks.
			unchecked
			{
                // Fields are mixed in a fixed order with the same multiplier, and null fields add
                // 0. The five fields must stay the same as those compared in Equals and operator
                // ==, or equal references could hash differently.
                var hashCode = -1932421855;
			    hashCode = hashCode*-1521134295 +
			               (FullyQualifiedReference is not null
			                   ? FullyQualifiedReference.GetHashCode()
			                   : 0);
			    hashCode = hashCode*-1521134295 +
                           ( ObjectBACoid != null
                               ? ObjectBACoid.GetHashCode()
                               : 0 );
                hashCode = hashCode * -1521134295 +
			               ( DeviceBACoid != null
			                   ? DeviceBACoid.GetHashCode( )
			                   : 0 );
			    hashCode = hashCode*-1521134295 +
			               ( DeviceAddress != null
			                   ? DeviceAddress.GetHashCode()
			                   : 0 );
			    hashCode = hashCode*-1521134295 +
                           (NetworkAddress != null
                               ? NetworkAddress.GetHashCode()
                               : 0);
			    return hashCode;
			}
		}

		/// <summary>
		/// Gets whether the object reference is equal to an object.
		/// </summary>
		/// <param name="obj"> The object to compare this object reference to. </param>
		/// <returns> Whether the object reference is equal to the object. </returns>
		public override bool Equals( object obj )
		{
			var reference = obj as ObjectReference;
			return reference != null && this.Equals( reference );
		}

		/// <summary>
		/// Gets whether the object is equal to another object reference
		/// </summary>
		/// <param name="other"> The other object reference. </param>
		/// <returns> Whether the object is equal to the other object reference. </returns>
		public bool Equals( ObjectReference other )
		{
			if ( other is null )
			{
				return false;
			}

			if ( ReferenceEquals( this, other ) )
			{
				return true;
			}

			// The static object.Equals handles null on either side and otherwise calls the field's
			// own Equals, so two null fields count as equal.
			return Equals( this.FullyQualifiedReference, other.FullyQualifiedReference ) &&
				Equals( this.ObjectBACoid, other.ObjectBACoid ) &&
				Equals( this.DeviceBACoid, other.DeviceBACoid ) &&
				Equals( this.DeviceAddress, other.DeviceAddress ) &&
				Equals( this.NetworkAddress, other.NetworkAddress );
		}

		/// <summary>
		/// Gets whether two object references are equal to each other.
		/// </summary>
		/// <param name="a"> The first object reference. </param>
		/// <param name="b"> The second object reference. </param>
		/// <returns> Whether the two object references are equal. </returns>
		public static bool operator ==( ObjectReference a, ObjectReference b )
		{
			// The same instance, or null on both sides, counts as equal.
			if ( ReferenceEquals( a, b ) )
			{
				return true;
			}

			if ( a is null || b is null )
			{
				return false;
			}

			// This repeats the field test of Equals(ObjectReference), so a field added to one must
			// also be added to the other.
			return Equals( a.FullyQualifiedReference, b.FullyQualifiedReference ) &&
				Equals( a.ObjectBACoid, b.ObjectBACoid ) &&
				Equals( a.DeviceBACoid, b.DeviceBACoid ) &&
				Equals( a.DeviceAddress, b.DeviceAddress ) &&
				Equals( a.NetworkAddress, b.NetworkAddress );
		}

		/// <summary>
		/// Gets whether two object references are different from each other.
		/// </summary>
		/// <param name="a"> The first object reference. </param>
		/// <param name="b"> The second object reference. </param>
		/// <returns> Whether the two object references are different. </returns>
		public static bool operator !=( ObjectReference a, ObjectReference b)
	    {
			return !(a == b);
		}

		#region Implementation of IDataTypeVisitable

		/// <summary>
		/// Accepts the specified visitor.
		/// </summary>
		/// <param name="visitor">The visitor.</param>
		public void Accept( IDataTypeVisitor visitor )
		{
			visitor.Visit( this );
		}

		#endregion
	}

    /// <summary>
    /// Provides extensions for <see cref="IObjectReference"/> types.
    /// </summary>
    public static class ObjectReferenceExtensions
    {
        /// <summary>
        /// Casts this reference to the specific object reference type provided.
        /// </summary>
        /// <typeparam name="T">
        /// The type of object reference to cast this instance to.
        /// </typeparam>
        public static T As<T>( this IObjectReference reference ) where T : class, IObjectReference
        {
            // Returns null instead of throwing when the reference is not of type T.
            return reference as T;
        }

        /// <summary>
        /// Determines if this reference is a <see cref="BACoidReference"/>, and if so
        /// returns it as such.
        /// </summary>
        /// <returns>
        /// This instance if it is compatible with the specified type, or <see langword="null"/>
        /// if it is incompatible.
        /// </returns>
        public static BACoidReference AsBACoidReference( this IObjectReference reference )
        {
            return reference as BACoidReference;
        }

        /// <summary>
        /// Determines if this reference is a <see cref="ExternalBACoidReference"/>, and if so
        /// returns it as such.
        /// </summary>
        /// <returns>
        /// This instance if it is compatible with the specified type, or <see langword="null"/>
        /// if it is incompatible.
        /// </returns>
        public static ExternalBACoidReference AsExternalBACoidReference(
            this IObjectReference reference )
        {
            return reference as ExternalBACoidReference;
        }

        /// <summary>
        /// Determines if this reference is a <see cref="FullyQualifiedReference"/>, and if so
        /// returns it as such.
        /// </summary>
        /// <returns>
        /// This instance if it is compatible with the specified type, or <see langword="null"/>
        /// if it is incompatible.
        /// </returns>
        public static FullyQualifiedReference AsFullyQualifiedReference(
            this IObjectReference reference )
        {
            return reference as FullyQualifiedReference;
        }

        /// <summary>
        /// Determines if this reference is a <see cref="ObjectReference"/>, and if so
        /// returns it as such.
        /// </summary>
        /// <returns>
        /// This instance if it is compatible with the specified type, or <see langword="null"/>
        /// if it is incompatible.
        /// </returns>
        public static ObjectReference AsObjectReference( this IObjectReference reference )
        {
            return reference as ObjectReference;
        }

        /// <summary>
        /// The match is exact, so a mask that merely contains a valid combination is still invalid.
        /// The whole list is scanned on every call.
        /// </summary>
        public static bool IsValid( this ObjectReferenceFields fields )
        {
            foreach( var field in ObjectReference.ValidFieldCombinations )
            {
                if( field == fields ) return true;
            }
            return false;
        }
    }
}
