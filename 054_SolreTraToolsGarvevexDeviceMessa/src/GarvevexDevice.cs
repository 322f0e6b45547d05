/*
 * Identifies a device by a site director name and a device name, both validated at construction,
 * and renders them as "siteDirector:device". Instances are immutable, and Parse, the one-argument
 * constructor and the With methods all go through the two-argument constructor, so every instance
 * passes the same checks. Equality, hashing and the operators compare both names.
 */
using System;
using System.Collections.Generic;
using System.Threading;

namespace SolreTra.Tools.Garvevex.DeviceMessaging {
    public class GarvevexDevice : AbstractDevice {
        public string SiteDirector { get; }
        public string Device { get; }
        private GarvevexObjectReference _DeviceObject;
        /// <summary>
        /// Built on first read and then reused; the object reference points back at this device
        /// with an empty object part.
        /// </summary>
        public GarvevexObjectReference DeviceObject => LazyInitializer.EnsureInitialized(ref _DeviceObject, () => new GarvevexObjectReference(this, ""));
        /// <summary>
        /// Device is checked before siteDirector, so when both are bad the device error wins; null,
        /// blank, or names containing ':' or '/' are rejected.
        /// </summary>
        public GarvevexDevice(string siteDirector, string device) {
            if (device == null)
            {
                throw new ArgumentNullException(nameof(device));
            }
            if (string.IsNullOrWhiteSpace(device) || GarvevexReference.InvalidObjectReferenceCharacters.IsMatch(device))
            {
                throw new ArgumentException("Invalid device name", nameof(device));
            }
            Device = device;
            if (siteDirector == null) {
                throw new ArgumentNullException(nameof(siteDirector));
            }
            if (string.IsNullOrWhiteSpace(siteDirector) || GarvevexReference.InvalidObjectReferenceCharacters.IsMatch(siteDirector)) {
                throw new ArgumentException("Invalid site director name");
            }
            SiteDirector = siteDirector;
        }
        /// <summary>
        /// Uses the device name as its own site director, so "AHU1" becomes "AHU1:AHU1".
        /// </summary>
        public GarvevexDevice(string device) : this(device, device) {
        }
        public static GarvevexDevice Parse(string referenceString) {
            if (referenceString == null) {
                throw new ArgumentNullException(nameof(referenceString));
            }
            // "SD1:AHU1" splits into two parts, "AHU1" into one, and "a:b:c" into three, which
            // reaches the exception; an empty string gives one empty part that the constructor
            // rejects.
            var splitted = referenceString.Split(':');
            if (splitted.Length == 2) {
                return new GarvevexDevice(splitted[0], splitted[1]);
            } else if (splitted.Length == 1) {
                return new GarvevexDevice(splitted[0]);
            }
            throw new ArgumentException("Incorrect format, must be of the form siteDirector:device or device");
        }
        public GarvevexDevice WithSiteDirector(string siteDirector) {
            return new GarvevexDevice(siteDirector, this.Device);
        }
        public GarvevexDevice WithDevice(string device) {
            return new GarvevexDevice(this.SiteDirector, device);
        }
        public override string DevicePrefix => ToString();
        public override string ToString() {
            if (SiteDirector == null) {
                return Device;
            } else {
                return SiteDirector + ":" + Device;
            }
        }
        public override bool Equals(object obj) {
            return obj is GarvevexDevice device &&
                   SiteDirector == device.SiteDirector &&
                   Device == device.Device;
        }
        public override int GetHashCode() {
            var hashCode = -97657103;
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(SiteDirector);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Device);
            return hashCode;
        }

        /// <summary>
        /// Object.Equals treats two nulls as equal and one null as unequal before calling Equals,
        /// so comparing against null does not throw.
        /// </summary>
        public static bool operator ==(GarvevexDevice left, GarvevexDevice right) {
            return Object.Equals(left, right);
        }

        public static bool operator !=(GarvevexDevice left, GarvevexDevice right) {
            return !(left == right);
        }
    }
}
