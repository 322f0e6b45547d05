using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// Base of every reference a request is addressed to (field device, FDB item, file, NAE).
    /// </summary>
    public abstract class DataReference
    {
        /// <summary>
        /// "/$MSTP:" references name a field device; any other text stays a partially qualified reference.
        /// </summary>
        public static DataReference Parse(string referenceString)
        {
            if (referenceString == null)
                throw new ArgumentNullException("referenceString");
            if (referenceString.Contains("/$MSTP:"))
                return new MstpReference(referenceString);
            return new PartiallyQualifiedReference(referenceString);
        }
    }
}
