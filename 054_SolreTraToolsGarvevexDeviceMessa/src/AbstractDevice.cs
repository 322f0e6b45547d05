using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// Device communication interface
    /// </summary>
    public abstract class AbstractDevice
    {
        /// <summary>
        /// Network protocol prefix
        /// </summary>
        public abstract String DevicePrefix { get; }
        /// <summary>
        /// Predefined Equals implementation
        /// </summary>
        /// <param name="obj">Device data to compare against</param>
        /// <returns>True if this object matches <paramref name="obj"/>, otherwise false</returns>
        public abstract override Boolean Equals(Object obj);
        /// <summary>
        /// Predefined GetHashCode implementation
        /// </summary>
        /// <returns></returns>
        public abstract override Int32 GetHashCode();
        /// <summary>
        /// Predefined ToString decorator
        /// </summary>
        /// <returns></returns>
        public abstract override String ToString();

        /// <summary>
        /// Predefined match and equality check operator
        /// </summary>
        /// <param name="left">Device configuration to use on left of comparison</param>
        /// <param name="right">Device configuration to use on right of comparison</param>
        /// <returns>If <paramref name="left"/> matches <paramref name="right"/> configuration</returns>
        public static Boolean operator ==(AbstractDevice left, AbstractDevice right)
        {
            // Object.Equals returns true when both are the same reference or both are null, and
            // false when only one is null. Otherwise it calls the derived Equals override. Using
            // == here would call this operator again and recurse without end.
            return Object.Equals(left, right);
        }

        /// <summary>
        /// Predefined match and equality check operator
        /// </summary>
        /// <param name="left">Device configuration to use on left of comparison</param>
        /// <param name="right">Device configuration to use on right of comparison</param>
        /// <returns>If <paramref name="left"/> differs from <paramref name="right"/> configuration</returns>
        public static Boolean operator !=(AbstractDevice left, AbstractDevice right)
        {
            // Defined through == so the two operators can never disagree, including for null
            // operands.
            return !(left == right);
        }
    }
}
