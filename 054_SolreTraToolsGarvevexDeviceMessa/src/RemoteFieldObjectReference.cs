using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.DataTypes;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// A reference to an object in a field controller
    /// </summary>
    public class RemoteFieldObjectReference : GarvevexReference
    {
        /// <summary>
        /// Gets the Remote Field Device this object is in
        /// </summary>
        public RemoteFieldDevice Device { get; }

        /// <summary>
        /// Gets the BACnet object identifier of this object
        /// </summary>
        public BACoid Object { get; }

        /// <summary>
        /// <b>Read-only.</b> Gets the full stringified reference to this object
        /// </summary>
        public override string FullReference
        {
            get
            {
                // The device's reference comes first, then a colon, then ObjectReference. For
                // class 2 and instance 1234 the result ends in ":2:1234".
                var builder = Device.CreateReferenceBuilder();
                builder.Append(":");
                builder.Append(ObjectReference);
                return builder.ToString();
            }
        }

        /// <summary>
        /// <b>Read-only.</b> Gets a string that represents just the reference to the device this object is in
        /// </summary>
        public override string DeviceReference => Device.ToString();

        /// <summary>
        /// <b>Read-only.</b> Gets a string that represents this object's reference into the containing
        /// field controller's object database (i.e., "2:1234")
        /// </summary>
        public override string ObjectReference
        {
            get
            {
                // The class comes before the instance, joined by a colon. Class 2 with instance
                // 1234 gives "2:1234".
                return $"{Object.Class:D}:{Object.Instance}";
            }
        }

        /// <summary>
        /// Initializes a new instance of <see cref="RemoteFieldObjectReference"/>.
        /// </summary>
        /// <param name="device">The Remote Field Device</param>
        /// <param name="objectBacoid">The BACnet object identifier of the object in the field
        /// controller's object database</param>
        /// <exception cref="System.ArgumentNullException">
        /// <para><paramref name="device"/></para> 
        /// -or-
        /// <para><paramref name="objectBacoid"/></para>
        /// </exception> 
        public RemoteFieldObjectReference(RemoteFieldDevice device, BACoid objectBacoid)
        {
            // Both members are required here so FullReference, Equals and GetHashCode never see a
            // null Device or Object.
            Device = device ?? throw new ArgumentNullException(nameof(device));
            Object = objectBacoid ?? throw new ArgumentNullException(nameof(objectBacoid));
        }

        /// <summary>
        /// <b>Static method</b> Parses <paramref name="referenceString"/> and returns a
        /// <see cref="RemoteFieldObjectReference"/> instance.
        /// <para>
        /// <paramref name="referenceString" /> should be in the form of
        /// <c>[reference to supervisor]/$MSTP:[trunk number]:[string representation of Remote Field Device]:[Object Database Class Notation]:[Object Database Instance Notation]</c>.
        /// </para>
        /// <para>
        /// <paramref name="referenceString" /> should include a reference to the supervisor unless you intend this object to be on
        /// the default supervisor (local host).
        /// </para>
        /// </summary>
        /// <param name="referenceString">The reference string</param>
        /// <returns>The parsed instance</returns>
        /// <exception cref="ArgumentException">
        /// When parsing fails
        /// </exception>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="referenceString"/> </para>
        /// was null.
        /// </exception>
        public static RemoteFieldObjectReference Parse(string referenceString)
        {
            // This is a local factory, so every format failure throws a new exception with the
            // same message.
            Exception MyException() => new ArgumentException(
                "Incorrect format, must be one of: [valid supervisor reference or nothing]/$MSTP:[int]:[valid device string]:[int]:[int]");

            // The string must have exactly one slash: the supervisor part (which may be empty) and
            // the "$MSTP..." part. "/$MSTP:..." splits into "" and the rest, so a string with no
            // supervisor still passes.
            var splitSlashes = referenceString.Split('/');
            if (splitSlashes.Length != 2)
            {
                throw MyException();
            }

            // A second part that doesn't start with "$MSTP" gets its own message, not the generic
            // format error.
            if (!splitSlashes[1].StartsWith("$MSTP"))
            {
                throw new ArgumentException("This might be a GarvevexObjectReference, try that instead.");
            }

            // The last colon comes before the final number. It can't be the first or last
            // character, so text must sit on both sides of it.
            var bacoidSep = referenceString.LastIndexOf(':');
            if (bacoidSep <= 0 || bacoidSep == referenceString.Length - 1)
            {
                throw MyException();
            }

            // The second-to-last colon ends the device string. Everything after it holds the two
            // object numbers.
            var deviceSep = referenceString.LastIndexOf(':', bacoidSep - 1);
            if (deviceSep <= 0)
            {
                throw MyException();
            }

            // The device part is handed to RemoteFieldDevice.Parse, which applies its own format
            // rules and failures.
            var device = RemoteFieldDevice.Parse(referenceString.Substring(0, deviceSep));
            var objectString = referenceString.Substring(deviceSep + 1);

            var objectComponents = objectString.Split(':');
            var instanceString = objectComponents[0];
            var classString = objectComponents[1];

            if (!uint.TryParse(instanceString, out var instance)
                || !int.TryParse(classString, out var cls))
            {
                throw MyException();
            }

            return new RemoteFieldObjectReference(device, new BACoid((ClassId) instance, cls));
        }

        /// <summary>
        /// Creates a new instance of this object with a different <see cref="RemoteFieldDevice"/>.
        /// </summary>
        /// <param name="device">The new device we should use.</param>
        /// <returns>A copy of <c>this</c> with <see cref="Device">Device</see> storing <paramref name="device"/>.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="device"/> was null.
        /// </exception>
        public RemoteFieldObjectReference WithDevice(RemoteFieldDevice device) =>
            new RemoteFieldObjectReference(device, Object);

        /// <summary>
        /// Creates a new instance of this object with a different <see cref="BACoid"/> identifying
        /// the target object within the Remote Field Device.
        /// </summary>
        /// <param name="objectBacoid">The new value.</param>
        /// <returns>A copy of <c>this</c> with <see cref="Object">Object</see> storing <paramref name="objectBacoid"/></returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="objectBacoid"/> was null.
        /// </exception>
        public RemoteFieldObjectReference WithObject(BACoid objectBacoid) =>
            new RemoteFieldObjectReference(Device, objectBacoid);

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            // Two references are equal when both the device and the object are equal, so
            // separately parsed references to the same object match.
            return obj is RemoteFieldObjectReference reference &&
                   EqualityComparer<RemoteFieldDevice>.Default.Equals(Device, reference.Device) &&
                   EqualityComparer<BACoid>.Default.Equals(Object, reference.Object);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            // The hash combines the same two members Equals compares, so equal references always
            // hash alike.
            var hashCode = -1668161476;
            hashCode = hashCode * -1521134295 + EqualityComparer<RemoteFieldDevice>.Default.GetHashCode(Device);
            hashCode = hashCode * -1521134295 + EqualityComparer<BACoid>.Default.GetHashCode(Object);
            return hashCode;
        }
    }
}
