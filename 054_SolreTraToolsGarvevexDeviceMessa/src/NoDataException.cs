namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Some property of an object was required or requested, but the data could not be provided due to a handled error.
    /// </summary>
    public class NoDataException : Exception
    {
        /// <summary>
        /// The object whose data (or some property thereof) could not be accessed
        /// </summary>
        public GarvevexReference Reference { get; private set; }

        /// <summary>
        /// The particular property requested that could not be provided
        /// </summary>
        public uint? Property { get; private set; }

        /// <summary>
        /// An error indicating why the information could not be obtained
        /// </summary>
        public uint? Error { get; private set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="reference">The object to whom the property belongs</param>
        public NoDataException(GarvevexReference reference) : base(string.Format("No object data available for {0} (and no specific error reported)", reference))
        {
            // Message reports no specific error; Property and Error stay null.
            this.Reference = reference;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="error">The error code indicating why the object could not be accessed</param>
        /// <param name="reference">The object that is not available</param>
        public NoDataException(uint error, GarvevexReference reference) : base(string.Format("No object data available for {0} (error {1})", reference, error))
        {
            this.Reference = reference;
            this.Error = error;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="reference">The object to whom the property belongs</param>
        /// <param name="property">The property value that is not available</param>
        public NoDataException(GarvevexReference reference, uint property) : base(string.Format("No object data available for property {0} on {1} (and no specific error reported)", property, reference))
        {
            this.Reference = reference;
            this.Property = property;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="inner">The exception that was caught as an error</param>
        /// <param name="reference">The object to whom the property belongs</param>
        public NoDataException(Exception inner, GarvevexReference reference) : base(string.Format("Could not read object data for {0}", reference), inner)
        {
            this.Reference = reference;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="error">The error code indicating why the information could not be accessed</param>
        /// <param name="reference">The object to whom the property belongs</param>
        /// <param name="property">The property value that is not available</param>
        public NoDataException(uint error, GarvevexReference reference, uint property) : base(string.Format("No value available for property {0} on {1} (error {2}", property, reference, error))
        {
            this.Reference = reference;
            this.Property = property;
            // All three identifying values are kept, so callers can tell this case from the ones
            // without an error code.
            this.Error = error;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="inner">The exception that was caught as an error</param>
        /// <param name="reference">The object to whom the property belongs</param>
        /// <param name="property">The property value that is not available</param>
        public NoDataException(Exception inner, GarvevexReference reference, uint property) : base(string.Format("Could not read property {0} on {1}", property, reference), inner)
        {
            this.Reference = reference;
            // Error stays null here; the cause is carried by the inner exception instead.
            this.Property = property;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is NoDataException other)) return false;
            // The message takes part in equality, so the same reference and property built by
            // different constructors are unequal; inner exceptions are not compared.
            return this.Message == other.Message && 
                   EqualityComparer<GarvevexReference>.Default.Equals(this.Reference, other.Reference) &&
                   this.Property == other.Property && this.Error == other.Error;
        }

        public override int GetHashCode()
        {
            var hashCode = 1011883351;
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(this.Message);
            hashCode = hashCode * -1521134295 + EqualityComparer<GarvevexReference>.Default.GetHashCode(this.Reference);
            // Nullable hashes give 0 for a missing property or error.
            hashCode = hashCode * -1521134295 + this.Property.GetHashCode();
            hashCode = hashCode * -1521134295 + this.Error.GetHashCode();
            return hashCode;
        }
    }
}
