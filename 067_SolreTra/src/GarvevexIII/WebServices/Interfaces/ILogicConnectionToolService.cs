using System.Xml;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Writes take a base64 string and return JSON, while reads return XML, so callers handle two
    /// formats.
    /// </summary>
    public interface ILogicConnectionToolService
    {
        /// <summary>
        /// Writes and parses the .TS file
        /// </summary>
        /// <param name="lctFile">.TS file to parse as a base64-encoded string.</param>
        /// <returns>>Results of proccessing the .TS file.</returns>
        /// <remarks>
        /// The resulting string is standard JSON for consumption by the caller
        /// </remarks>
        string WriteTSFile(string reference, string lctFile, bool parseFile);

        /// <summary>
        /// Read TS file part of LCT file serialization.  Deserializes the network, database,
        /// controller, application information possible for the controller.
        /// </summary>
        XmlNode ReadTSFile(string reference);
    }
}
