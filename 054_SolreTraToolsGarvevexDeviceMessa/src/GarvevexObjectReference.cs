/*
 * Identifies an object on a supervising device by a dot-separated path such as a.b.c, held as an
 * immutable pair of supervisor and path string. WithObject, WithSupervisor and Parent build new
 * references instead of changing this one, and return the same instance when nothing would change.
 * Equals and GetHashCode both use the supervisor and the exact path string, so equal references
 * hash alike. Parse reads the text form and hands the device part to GarvevexDevice.Parse.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public class GarvevexObjectReference : GarvevexReference
    {
        private readonly string ObjectString;

        public GarvevexObjectReference(GarvevexDevice supervisor, string objectString)
        {
            Supervisor = supervisor ?? throw new ArgumentNullException(nameof(supervisor));
            if (objectString == null)
                throw new ArgumentNullException(nameof(objectString));
            // An empty string gets past the null check; Parent and FullReference use it as the
            // reference that has no object path.
            if (InvalidObjectReferenceCharacters.IsMatch(objectString))
                throw new ArgumentException("Invalid object string");

            this.ObjectString = objectString;
        }

        public GarvevexDevice Supervisor { get; }

        public int Depth
        {
            get
            {
                // Counts path segments: "" gives 0, "a" gives 1 and "a.b.c" gives 3. The empty
                // case needs its own branch because splitting "" returns one segment.
                return ObjectReference.Length == 0
                    ? 0
                    : ObjectReference.Split('.').Length;
            }
        }

        /// <summary>
        /// Cache for Parent, filled only when the path contains a dot.
        /// </summary>
        GarvevexObjectReference _Parent;
        public GarvevexObjectReference Parent
        {
            get
            {
                // The empty path is the top of the chain, so walking Parent from a.b gives a, then
                // the empty path, then null.
                if (ObjectReference == "")
                    return null;

                if (_Parent != null)
                    return _Parent;

                var lastDot = ObjectString.LastIndexOf('.');
                // A single-segment path has the empty path as its parent; this result is built
                // again on each call and is not cached.
                if (lastDot < 0)
                    return WithObject("");
                
                _Parent = WithObject(ObjectString.Substring(0, lastDot));
                return _Parent;
            }
        }

        public override string FullReference
        {
            get
            {
                // An empty path yields only the device text; otherwise the device and the path are
                // joined by a slash.
                if (String.IsNullOrEmpty(ObjectString))
                    return Supervisor.ToString();

                return Supervisor + "/" + ObjectString;
            }
        }

        public override string DeviceReference
        {
            get
            {
                return Supervisor.ToString();
            }
        }

        public override string ObjectReference
        {
            get
            {
                if (String.IsNullOrEmpty(ObjectString))
                    return "";

                return ObjectString;
            }
        }

        public GarvevexObjectReference WithSupervisor(GarvevexDevice supervisor)
        {
            // Uses ==, so an equal but separate device instance still produces a new reference
            // unless GarvevexDevice overloads the operator.
            if (supervisor == this.Supervisor)
                return this;

            return new GarvevexObjectReference(supervisor, ObjectReference);
        }

        public GarvevexObjectReference WithObject(string objectString)
        {
            if (objectString == this.ObjectString)
                return this;

            return new GarvevexObjectReference(Supervisor, objectString);
        }

        public override bool Equals(object obj)
        {
            var rf = obj as GarvevexObjectReference;
            if (rf == null)
                return false;

            // Supervisors are compared with their own Equals, and paths by ordinal string
            // equality.
            return EqualityComparer<GarvevexDevice>.Default.Equals(Supervisor, rf.Supervisor)
                && ObjectString == rf.ObjectString;
        }

        public override int GetHashCode()
        {
            var hashCode = -408303710;
            hashCode = hashCode * -1521134295 + EqualityComparer<GarvevexDevice>.Default.GetHashCode(Supervisor);
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(ObjectString);
            return hashCode;
        }

        public static GarvevexObjectReference Parse(string referenceString)
        {
            if (referenceString == null)
                throw new ArgumentNullException(nameof(referenceString));

            // Only a string with exactly one slash is accepted here; a/b/c falls through to the
            // format exception. A string with a colon and no slash is parsed as a device on its
            // own and yields that device's DeviceObject.
            if (referenceString.Contains("/"))
            {
                var parts = referenceString.Split('/');
                if (parts.Length == 2)
                {
                    // A path starting with $MSTP is refused, and the message points the caller to
                    // the remote-field reference type.
                    if (parts[1].StartsWith("$MSTP"))
                        throw new ArgumentException("This appears to be a RemoteFieldObjectReference, try that instead.");
                    else
                        return new GarvevexObjectReference(GarvevexDevice.Parse(parts[0]), parts[1]);
                }
            }
            else if (referenceString.Contains(":"))
                return GarvevexDevice.Parse(referenceString).DeviceObject;

            throw new ArgumentException("Incorrect format, must be of the form sitedirector:device, sitedirector:device/object, device/object, or device");
        }
    }
}
