using System.Globalization;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// Point object identifier.
    /// </summary>
    public struct OId
    {
        /// <summary>
        /// Instance.
        /// </summary>
        public ushort Instance { get; private set; }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="instance">Instance.</param>
        public OId(ushort instance)
        {
            // Instance is a ushort, so the instance is limited to the range 0 to 65535.
            Instance = instance;
        }

        /// <summary>
        /// Equals.
        /// </summary>
        /// <param name="a">A.</param>
        /// <param name="b">B.</param>
        /// <returns>Equals state.</returns>
        public static bool operator ==(OId a, OId b)
            => a.Instance == b.Instance;

        /// <summary>
        /// Not equals.
        /// </summary>
        /// <param name="a">A.</param>
        /// <param name="b">B.</param>
        /// <returns>Differs state.</returns>
        public static bool operator !=(OId a, OId b)
            => !(a == b);

        /// <summary>
        /// Equals.
        /// </summary>
        /// <param name="obj">The obj.</param>
        /// <returns>Equals state.</returns>
        public override bool Equals(object obj)
        {
            // Boxed values of any other type, including other identifier structs, are never equal
            // to an OId.
            if (obj == null || !(obj is OId))
            {
                return false;
            }
            var casted = (OId)obj;
            return Instance == casted.Instance;
        }

        /// <summary>
        /// Get hash code.
        /// </summary>
        /// <returns>Hash code.</returns>
        public override int GetHashCode()
            => Instance.GetHashCode();

        /// <summary>
        /// Get string description.
        /// </summary>
        /// <returns>Simple string description.</returns>
        public override string ToString()
            => "OId: " + Instance.ToString(CultureInfo.InvariantCulture);
    }
}
