/*
 * Immutable key that pairs a model name with a version number. Equals, GetHashCode and the == and
 * != operators all compare both parts, so two separately built instances with the same pair act as
 * the same dictionary or set key.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
    public class DeviceIdentifier : IEquatable<DeviceIdentifier>
    {
        public DeviceIdentifier(string modelName, uint deviceVersion)
        {
            ModelName = modelName;
            DeviceVersion = deviceVersion;
        }

        public string ModelName { get; }
        public uint DeviceVersion { get; }

        /// <summary>
        /// Returns a new instance instead of changing this one, so existing hash keys stay stable.
        /// </summary>
        public DeviceIdentifier WithVersion(uint deviceVersion)
        {
            return new DeviceIdentifier(ModelName, deviceVersion);
        }

        public override string ToString()
        {
            // A name "X" with version 3 formats as "X:3".
            return $"{ModelName}:{DeviceVersion}";
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as DeviceIdentifier);
        }

        public bool Equals(DeviceIdentifier other)
        {
            // Names compare ordinally and case-sensitively. A null other fails through the
            // overloaded != without recursing.
            return other != null &&
                   ModelName == other.ModelName &&
                   DeviceVersion == other.DeviceVersion;
        }

        public override int GetHashCode()
        {
            var hashCode = -1112319159;
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(ModelName);
            hashCode = hashCode * -1521134295 + DeviceVersion.GetHashCode();
            return hashCode;
        }

        public static bool operator ==(DeviceIdentifier left, DeviceIdentifier right)
        {
            return EqualityComparer<DeviceIdentifier>.Default.Equals(left, right);
        }

        public static bool operator !=(DeviceIdentifier left, DeviceIdentifier right)
        {
            return !(left == right);
        }
    }
}
