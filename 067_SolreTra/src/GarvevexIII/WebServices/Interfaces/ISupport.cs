using System.Xml;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Backed by short, and the sign gives direction: negative slows down, zero holds, positive
    /// speeds up.
    /// </summary>
    public enum ThrottleStatus : short
    {
        SlowDown = -1,
        HoldSteady = 0,
        OkToSpeedUp = 1
    }

    public interface ISupport
    {
        /// <summary>
        /// Needs only a set ID, with no reference, unlike most calls here.
        /// </summary>
        XmlNode GetEnumSet(int setID);

        XmlNode GetCommandView(string reference);

        /// <summary>
        /// Get a config view for a given class and version
        /// </summary>
        XmlNode GetConfigView(string reference, int classID, string classVersion);

        /// <summary>
        /// Get properties supported by the class in the requested
        /// machine accessible format.  
        /// </summary>
        XmlNode GetPropertyList(string reference, int classID, string classVersion, int filter);

        /// <summary>
        /// Get class information for the application stack.
        /// </summary>
        XmlNode GetClassInfo(int classID, string classVersion, int filter);
    }
}
