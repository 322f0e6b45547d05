/*
 * Declares the navigation view kinds, a throttled multi-read result, and the contract for a
 * monitoring service. Every operation in that contract takes an item reference first and exchanges
 * XML nodes, strings or numbers.
 */
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Members take implicit values 0 to 6 in declared order, so reordering or inserting changes
    /// their numbers.
    /// </summary>
    public enum NavigationViewType
    {
        Hardware, 
        UserDefined,
        UnlicensedItems,
        nonMVE,
        Spaces,
        Equipment,
        Hierarchy
    }

    /// <summary>
    /// As a struct it is copied by value, and its fields start at their default values, so items
    /// stays null until assigned.
    /// </summary>
    public struct ReadPropertyMultipleResult
    {
        public ThrottleStatus throttle;
        /// <summary>
        /// With XmlArrayItem, each node in items is serialized inside an element named item instead
        /// of the default name.
        /// </summary>
        [XmlArrayItem("item")]
        public XmlNode[] items;
    }

    /// <summary>
    /// File reads and writes are keyed by a ushort property, and the write methods answer with a
    /// ushort.
    /// </summary>
    public interface IMonitoringAndCommanding
    {
        XmlNode GetNavView(string reference, NavigationViewType viewType, ushort viewId, int recursiveDepth, bool includeExtensions, int classId, string classVersion);

        XmlNode GetViewList(string reference, bool activeViewsOnly, bool returnDefaultView, bool editMode, bool useDictionary);

        XmlNode GetView(string reference, int viewId, bool editMode, bool useDictionary);

        XmlNode SendCommand(string reference, XmlNode commandRequest);

        WritePropertyMultipleResult WritePropertyMultiple(string reference, XmlNode writeRequest);

        ReadPropertyMultipleResult ReadPropertyMultiple(string reference, ReadPropertyInput readRequest);

        string ReadFileString(string reference, ushort property);

        ushort WriteFileString(string reference, ushort property, string fileContent);

        XmlNode ReadFileXml(string reference, ushort property);

        ushort WriteFileXml(string reference, ushort property, XmlNode fileContent);
    }
}
