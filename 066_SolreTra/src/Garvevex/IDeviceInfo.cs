namespace SolreTra.Garvevex
{
    /// <summary>
    /// This interface contains the methods and properties that are expected to be
    /// implemented by any object that can be the reply source information in the
    /// architecture.  This interface is a positive 'is a' representation in that any
    /// object that can actually be a reply source should implement this interface
    /// when defining it's structure and inheritance.
    /// </summary>
    public interface IDeviceInfo
    {
        /// <summary>
        /// String representation of the device name.
        /// </summary>
        string ReferenceString { get; }
    }
}
