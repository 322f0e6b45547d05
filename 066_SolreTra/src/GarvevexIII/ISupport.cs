using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Support services for object classes and commands.
    /// </summary>
    public interface ISupport
    {
        /// <summary>
        /// Gets the command view of an object.
        /// </summary>
        /// <param name="reference">Fully qualified reference</param>
        /// <returns>The command view</returns>
        XmlCommandView GetCommandView(string reference);

        /// <summary>
        /// Gets information on a class.
        /// </summary>
        string GetClassInfo(int classId, string classVersion, int classFilter, bool useDictionary);

        /// <summary>
        /// Gets the property list of an object or class.
        /// </summary>
        string GetPropertyList(string reference, int classId, string classVersion, int filter, bool useDictionary);
    }
}
