/*
 * Splits a reference at its first slash into a device part and an item part. ToString rebuilds the
 * text from those parts, and equality and hashing both use that rebuilt text, so two references
 * are equal exactly when they print the same.
 */
using System;

using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;

namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>
    /// A reference naming the site, the device and the item in it: "site:device/item".
    /// </summary>
    public class FullyQualifiedReference : DataReference
    {
        public FullyQualifiedReference(string reference)
        {
            if (reference == null)
                throw new ArgumentNullException("reference");
            // Only the first slash splits: "Site:Dev/A/B" gives device "Site:Dev" and item "A/B".
            // With no slash, the whole text is the device and the item is empty.
            int slash = reference.IndexOf('/');
            DeviceReference = slash < 0 ? reference : reference.Substring(0, slash);
            ItemReference = slash < 0 ? string.Empty : reference.Substring(slash + 1);
        }

        /// <summary>"site:device"</summary>
        public string DeviceReference { get; set; }

        /// <summary>The item path below the device.</summary>
        public string ItemReference { get; set; }

        public static FullyQualifiedReference Parse(string reference)
        {
            return new FullyQualifiedReference(reference);
        }

        public override string ToString()
        {
            // An empty item prints as the device alone, so "Site:Dev/" parses and prints as
            // "Site:Dev".
            return string.IsNullOrEmpty(ItemReference) ? DeviceReference : DeviceReference + "/" + ItemReference;
        }

        public override bool Equals(object obj)
        {
            // Comparing the printed text keeps Equals consistent with GetHashCode. The comparison
            // is case-sensitive.
            return obj is FullyQualifiedReference && obj.ToString() == ToString();
        }

        public override int GetHashCode()
        {
            return ToString().GetHashCode();
        }
    }
}
