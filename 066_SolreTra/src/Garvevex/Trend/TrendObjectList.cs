using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Trend
{
    /// <summary>
    /// Represents a list of BACnet trend objects contained within a trend log ASW object
    /// </summary>
    public sealed class TrendObjectList : IEquatable<TrendObjectList>, IBACnetEncodable<TrendObjectList>
    {
        private const byte TagObject = 0;

        private readonly uint samplesLost;
        private readonly uint bufferPercentFull;
        private readonly ReadOnlyCollection<TrendObject> trendObjects;

        /// <summary>
        /// Initializes a new instance of the <see cref="TrendObjectList"/> class.
        /// </summary>
        /// <param name="samplesLost">The samples lost.</param>
        /// <param name="bufferPercentFull">The buffer percent full.</param>
        /// <param name="trendObjects">The trend objects.</param>
        /// <exception cref="System.ArgumentNullException">trendObjects</exception>
        public TrendObjectList(uint samplesLost, uint bufferPercentFull, IList<TrendObject> trendObjects)
        {
            if (trendObjects == null)
            {
                throw new ArgumentNullException("trendObjects");
            }
            this.samplesLost = samplesLost;
            this.bufferPercentFull = bufferPercentFull;
            // ReadOnlyCollection wraps the caller's list without copying it, so later changes to
            // that list show through this instance.
            this.trendObjects = new ReadOnlyCollection<TrendObject>(trendObjects);
        }

        /// <summary>
        /// Gets the samples lost.
        /// </summary>
        /// <value>
        /// The samples lost.
        /// </value>
        public uint SamplesLost
        {
            get { return this.samplesLost; }
        }

        /// <summary>
        /// Gets the buffer percent full.
        /// </summary>
        /// <value>
        /// The buffer percent full.
        /// </value>
        public uint BufferPercentFull
        {
            get { return this.bufferPercentFull; }
        }

        /// <summary>
        /// Gets the sample count.  This is the number of samples across all {TrendObject}
        /// </summary>
        /// <value>
        /// The sample count.
        /// </value>
        public int SampleCount
        {
            get
            {
                int totalSampleCount = 0;
                foreach (var trendObject in this.trendObjects)
                {
                    // For example, objects with 3, 0 and 5 samples give a total of 8. This walks
                    // every object on each call.
                    totalSampleCount += trendObject.SampleCount;
                }
                return totalSampleCount;
            }
        }

        /// <summary>
        /// Gets the trend objects.
        /// </summary>
        /// <value>
        /// The trend objects.
        /// </value>
        public IList<TrendObject> TrendObjects
        {
            get { return this.trendObjects; }
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns></returns>
        public IBACnetEncoder<TrendObjectList> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Encodes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteUnsignedAP(this.samplesLost);
            writer.WriteUnsignedAP(this.bufferPercentFull);
            // This writes the total sample count across all objects, computed fresh on each
            // encode. Decode reads it and discards it, because the list rebuilds counts from the
            // nested objects.
            writer.WriteUnsignedAP(this.SampleCount);
            writer.WriteOpenCS(TagObject);
            foreach (TrendObject to in this.trendObjects)
            {
                to.Encode(writer);
            }
            writer.WriteCloseCS(TagObject);
        }

        /// <summary>
        /// Encodes this instance.
        /// </summary>
        /// <returns></returns>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            this.Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Decodes this instance.
        /// </summary>
        /// <returns></returns>
        public static TrendObjectList Decode(BACnetReader reader)
        {
            var samplesLost = reader.ReadUnsignedAP();
            var bufferPercentFull = reader.ReadUnsignedAP();
            // This is the aggregate sample count written by Encode. It is skipped because
            // SampleCount is derived from the decoded objects and cannot disagree with them.
            reader.ReadUnsignedAP();

            var trendObjects = new List<TrendObject>();
            reader.ReadOpenTag(TagObject);
            // Objects repeat until close tag 0. Each TrendObject.Decode must consume its own
            // nested sample-list tags so that this peek lines up.
            while (!reader.PeekForCloseCS(TagObject))
            {
                trendObjects.Add(TrendObject.Decode(reader));
            }
            reader.ReadCloseTag(TagObject);

            return new TrendObjectList(samplesLost, bufferPercentFull, trendObjects);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns></returns>
        public static TrendObjectList Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// True of the two trend objects are the same values
        /// </summary>
        public bool Equals(TrendObjectList other)
        {
            if (other == null)
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            return samplesLost == other.samplesLost &&
                   bufferPercentFull == other.bufferPercentFull &&
                   EnumerableHelper.Equals(trendObjects, other.trendObjects);
        }

        /// <summary>
        /// True if the object is the same value
        /// </summary>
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
            // An exact type check is used, which is equivalent to `is` here because the class is
            // sealed.
            if (obj.GetType() != typeof(TrendObjectList))
            {
                return false;
            }
            return Equals((TrendObjectList) obj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                int hashCode = samplesLost.GetHashCode();
                hashCode = (hashCode * 397) ^ bufferPercentFull.GetHashCode();
                // This hashes the collection's contents, so lists that compare equal by Equals
                // hash the same.
                hashCode = (hashCode * 397) ^ EnumerableHelper.GetHashCode(trendObjects);
                return hashCode;
            }
        }


        /// <summary>
        /// Encoder for {TrendObjectList}
        /// </summary>
        private class Encoder : IBACnetEncoder<TrendObjectList>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <returns></returns>
            public byte[] Encode(TrendObjectList data)
            {
                return data.Encode();
            }

            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public void Encode(TrendObjectList data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified payload.
            /// </summary>
            /// <param name="payload">The payload.</param>
            /// <returns></returns>
            public TrendObjectList Decode(byte[] payload)
            {
                var reader = new BACnetReader(payload);
                return this.Decode(reader);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns></returns>
            public TrendObjectList Decode(BACnetReader reader)
            {
                return TrendObjectList.Decode(reader);
            }
        }
    }
}
