/*
 * Wraps a single Status value as an audit error that can be compared by value and serialized to
 * and from BACnet bytes. The instance Encode methods and the static Decode overloads all go
 * through one shared private Encoder, whose byte-array overloads come from the BACnetEncoder base
 * class. On the wire the error is only the status, written as an enum.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.AuditTrails
{
    public class AuditError : IEquatable<AuditError>, IBACnetEncodable<AuditError>
    {
        private readonly Status status;

        /// <summary>
        /// A default-constructed error carries Status.Success, so it equals new
        /// AuditError(Status.Success).
        /// </summary>
        public AuditError()
        {
            status = Status.Success;
        }

        public AuditError(Status status)
        {
            this.status = status;
        }

        public Status Status => status;

        #region IEquatable<AuditError>

        /// <summary>
        /// Two errors are equal when their status values match; the reference check only
        /// short-circuits that comparison.
        /// </summary>
        public bool Equals(AuditError other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            return Equals(other.status, status);
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // The exact type test keeps a derived instance from equaling an AuditError, even when
            // both hold the same status.
            if (obj.GetType() != typeof(AuditError))
            {
                return false;
            }

            return Equals((AuditError) obj);
        }

        /// <summary>
        /// Hashes the status alone, so equal errors always produce equal hash codes.
        /// </summary>
        public override int GetHashCode()
        {
            return status.GetHashCode();
        }

        #endregion

        #region Object

        public override string ToString()
        {
            return $"Status: {status}";
        }

        #endregion


        #region IBACnetEncodable<AuditError>

        public IBACnetEncoder<AuditError> GetEncoder()
        {
            return Encoder.Instance;
        }

        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        public static AuditError Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        public static AuditError Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        private sealed class Encoder : BACnetEncoder<AuditError>
        {
            public static readonly Encoder Instance = new Encoder();

            public override void Encode(AuditError data, BACnetWriter writer)
            {
                // The status is cast to int for writing; Decode reads it back with ReadEnum16AP
                // and casts it through int to Status.
                writer.WriteEnumAP((int) data.status);
            }

            public override AuditError Decode(BACnetReader reader)
            {
                return new AuditError((Status) (int) reader.ReadEnum16AP());
            }
        }

        #endregion
    }
}
