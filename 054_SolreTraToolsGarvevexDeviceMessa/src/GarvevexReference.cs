/*
 * Base for references to devices and objects, parsing text into the matching concrete reference
 * type and giving all of them ordering and value equality.
 */
using System;
using System.Text.RegularExpressions;

namespace SolreTra.Tools.Garvevex.DeviceMessaging {
    public abstract class GarvevexReference : IComparable<GarvevexReference> {
        /// <summary>
        /// Matches the separators ':' and '/', which therefore may not appear inside a site
        /// director or device name.
        /// </summary>
        internal readonly static Regex InvalidObjectReferenceCharacters = new Regex("[:/]");
        public abstract string FullReference { get; }
        public abstract string DeviceReference { get; }
        public abstract string ObjectReference { get; }
        public abstract override bool Equals(object obj);
        public abstract override int GetHashCode();
        public static GarvevexReference Parse(string referenceString) {
            if (referenceString == null) {
                throw new ArgumentNullException(nameof(referenceString));
            }
            // One segment is accepted only when it holds a ':' (sitedirector:device); with two
            // segments, an object part starting with "$MSTP" selects the field-object parser;
            // plain "AHU1" or "a/b/c" reach the exception.
            var splitted = referenceString.Split('/');
            if (splitted.Length == 1) {
                if (referenceString.Contains(":")) {
                    return GarvevexObjectReference.Parse(referenceString);
                }
            } else if (splitted.Length == 2) {
                if (splitted[1].StartsWith("$MSTP"))
                {
                    return RemoteFieldObjectReference.Parse(referenceString);
                }
                return GarvevexObjectReference.Parse(referenceString);
            } 
            throw new ArgumentException("Incorrect format, must be device/object, sitedirector:device/object, or sitedirector:device");
        }
        public override string ToString() {
            return FullReference;
        }
        public int CompareTo(GarvevexReference other) {
            // Ordering follows string.CompareTo on the full reference text, which is
            // culture-sensitive.
            return FullReference.CompareTo(other.FullReference);
        }
        public static bool operator ==(GarvevexReference left, GarvevexReference right) {
            return Object.Equals(left, right);
        }

        public static bool operator !=(GarvevexReference left, GarvevexReference right) {
            return !(left == right);
        }
    }
}
