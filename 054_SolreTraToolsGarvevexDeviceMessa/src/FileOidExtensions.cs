namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;
    using DataTypes;

    /// <summary>
    /// Provide extensions for working with the <see cref="FileOid"/> enum.
    /// </summary>
    public static class FileOidExtensions
    {
        /// <summary>
        /// Convert an oid file identifier into a network-level BACoid object identifier.
        /// </summary>
        /// <param name="file">An object identifier for a file or part of a file that has already completed at least one read or write operation.</param>
        /// <returns>A network-level BACoid identifying the same resource(s).</returns>
        public static BACoid ToBACoid(this FileOid file)
        {
            // The double cast reinterprets the bits, so a value above Int32.MaxValue becomes
            // negative instead of failing. Class 10 is the BACnet File object type.
            return new BACoid((ClassId)10, (Int32) (UInt32) file);
        }
    }
}
