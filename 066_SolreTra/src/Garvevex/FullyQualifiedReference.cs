/*
 * Splits a reference of the form site:device/item into three strings and rebuilds it in ToString.
 * Equals and GetHashCode compare that rebuilt text without regard to case. The string constructor
 * and TryParse both go through Split: the constructor throws FormatException on failure, while
 * TryParse returns false and a null result. GetParent parses a reference and drops the last dotted
 * segment of its item. Save and Restore write and read the three parts in the same order.
 */
using System;
using System.IO;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// A fully qualified reference "site:device/item.path" (e.g. "ZB:ZB/Zigbee DL.DownloadManager"),
    /// or "site:device" for a device.
    /// </summary>
    public class FullyQualifiedReference
    {
        /// <summary>
        /// None of the three parts is ever null: this constructor's callers and Split assign empty
        /// text, and the three-argument constructor maps null to empty.
        /// </summary>
        internal string site = string.Empty;
        internal string device = string.Empty;
        internal string item = string.Empty;

        public FullyQualifiedReference()
        {
        }

        /// <summary>Parses the reference; throws FormatException when it is not fully qualified.</summary>
        public FullyQualifiedReference(string reference)
        {
            // Split is called without trimming, so surrounding spaces stay in the parts.
            if (!Split(reference, false, out site, out device, out item))
            {
                throw new FormatException("Not a fully qualified reference: " + reference);
            }
        }

        public FullyQualifiedReference(string siteServerHostName, string deviceHostName, string itemPath)
        {
            site = siteServerHostName ?? string.Empty;
            device = deviceHostName ?? string.Empty;
            item = itemPath ?? string.Empty;
        }

        public string SiteServerHostName
        {
            get { return site; }
        }

        public string DeviceHostname
        {
            get { return device; }
        }

        /// <summary>The reference of the site object, "site:site".</summary>
        public string SiteReference
        {
            get { return site + ":" + site; }
        }

        /// <summary>The text after the last '.' of the item path (the device name for a device).</summary>
        public string LastItemFragment
        {
            get
            {
                // For "ZB:ZB/Zigbee DL.DownloadManager" this gives "DownloadManager". A path with
                // no dot gives LastIndexOf -1 and a start of 0, which returns the whole path.
                string path = item.Length == 0 ? device : item;
                return path.Substring(path.LastIndexOf('.') + 1);
            }
        }

        public static FullyQualifiedReference Parse(string reference)
        {
            return new FullyQualifiedReference(reference);
        }

        public static bool TryParse(string reference, out FullyQualifiedReference result)
        {
            result = new FullyQualifiedReference();
            // The out arguments are the new instance's own fields, so a successful split fills the
            // result directly.
            if (Split(reference, false, out result.site, out result.device, out result.item))
            {
                return true;
            }
            result = null;
            return false;
        }

        /// <summary>The reference without its site: "device/item.path".</summary>
        public static string GetFunctionalName(string reference)
        {
            int colon = reference.IndexOf(':');
            // For "ZB:ZB/Zigbee DL" this gives "ZB/Zigbee DL". Text with no colon is returned
            // unchanged.
            return colon < 0 ? reference : reference.Substring(colon + 1);
        }

        /// <summary>The reference of the parent: the item path up to its last '.', or the device for a top item.</summary>
        public static string GetParent(string reference)
        {
            var fqr = new FullyQualifiedReference(reference);
            int dot = fqr.item.LastIndexOf('.');
            // For "S:D/A.B" the item becomes "A" and the result is "S:D/A". For "S:D/A" the item
            // becomes empty and the result is "S:D".
            fqr.item = dot < 0 ? string.Empty : fqr.item.Substring(0, dot);
            return fqr.ToString();
        }

        public void Save(BinaryWriter writer)
        {
            writer.Write(site);
            writer.Write(device);
            writer.Write(item);
        }

        public void Restore(BinaryReader reader)
        {
            site = reader.ReadString();
            device = reader.ReadString();
            item = reader.ReadString();
        }

        public override string ToString()
        {
            // An empty item leaves out the slash, so a device reference reads "site:device".
            return item.Length == 0 ? site + ":" + device : site + ":" + device + "/" + item;
        }

        public override bool Equals(object obj)
        {
            var other = obj as FullyQualifiedReference;
            // Because the rebuilt texts are compared, "zb:zb" equals "ZB:ZB".
            return other != null && string.Equals(ToString(), other.ToString(), StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            return StringComparer.OrdinalIgnoreCase.GetHashCode(ToString());
        }

        internal static bool Split(string reference, bool trim, out string site, out string device, out string item)
        {
            // Clears all three outputs up front, so a failed split leaves them empty rather than
            // unset.
            site = device = item = string.Empty;
            if (reference == null)
            {
                return false;
            }

            int colon = reference.IndexOf(':');
            // Rejects text with no colon (-1) as well as text that starts with a colon, which
            // would leave the site empty.
            if (colon <= 0)
            {
                return false;
            }

            // Only the first slash after the colon separates device from item; for "S:D/a/b" the
            // item is "a/b".
            int slash = reference.IndexOf('/', colon + 1);
            site = reference.Substring(0, colon);
            device = slash < 0 ? reference.Substring(colon + 1) : reference.Substring(colon + 1, slash - colon - 1);
            item = slash < 0 ? string.Empty : reference.Substring(slash + 1);
            if (trim)
            {
                site = site.Trim();
                device = device.Trim();
                item = item.Trim();
            }
            // "S:" fails because its device is empty, while "S:D/" succeeds with an empty item.
            // With trim on, "S: " fails.
            return site.Length != 0 && device.Length != 0;
        }
    }
}
