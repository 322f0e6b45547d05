using System;
using System.ComponentModel;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Retrieve a list of all the views
    /// </summary>
    public class GetViewListInput
    {
        /// <summary>
        /// If true, attributes marked private should be included in the output
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool editMode;

        /// <summary>
        /// If true, the View Id should be interpretted as a dictionary key insetad of a BACnet
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool useDictionary;

        /// <summary>
        /// True to return active views only (in Point Admin this is the same as useDictionary)
        /// </summary>
        [XmlAttribute]
        [DefaultValue(true)]
        public bool activeViewsOnly = true;

        /// <summary>
        /// True to return the one view that is the default, even if it is not active or currently enabled
        /// </summary>
        [XmlAttribute]
        [DefaultValue(true)]
        public bool returnDefaultView = true;
    }

    /// <summary>
    /// Retrieve the entire contents of a particular View.
    /// </summary>
    public class GetViewInput
    {
        /// <summary>
        /// If true, attributes marked private should be included in the output
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool editMode = false;

        /// <summary>
        /// If true, the View Id should be interpretted as a dictionary key insetad of a BACnet
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool useDictionary = false;

        /// <summary>
        /// The View Id of the View requested
        /// </summary>
        [XmlAttribute]
        [DefaultValue((int)Views.Home)]
        public int viewId = (int)Views.Home;
    }

    /// <summary>
    /// Same as Views.GetViewList except this will only return the "view level" of the structure for important properties
    /// </summary>
    public class GetNavViewInput
    {
        /// <summary>
        /// Type of navigation view
        /// </summary>
        [XmlAttribute]
        [DefaultValue(NavigationViewType.Hardware)]
        public NavigationViewType viewType;

        /// <summary>
        /// Whether or not to include the extensions in the view list
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool includeExtensions;

        /// <summary>
        /// The view id to reteveve
        /// </summary>
        [XmlAttribute]
        [DefaultValue((ushort)Views.Hardware)]
        public ushort viewId = (ushort)Views.Hardware;

        /// <summary>
        /// If > 0 then include the given number of nested levels in the output
        /// </summary>
        [XmlAttribute]
        [DefaultValue(1)]
        public int recursiveDepth = 1;

        /// <summary>
        /// The integer object class of the view
        /// </summary>
        [XmlAttribute]
        [DefaultValue(-1)]
        public int classId = -1; // -1 indicates an invalid value

        /// <summary>
        /// The class ID version number (could represent a combination of Major and Minor)
        /// </summary>
        [XmlAttribute]
        [DefaultValue("")]
        public string classVersion = ""; // invalid value

        /// <summary>
        /// Keeps the initializers: Hardware view id, depth 1, classId -1 and classVersion "". The
        /// last two are the invalid markers.
        /// </summary>
        public GetNavViewInput()
        {
        }

        /// <summary>
        /// Every field is overwritten. To keep the unset markers, callers must pass -1 for classId
        /// and "" for classVersion.
        /// </summary>
        public GetNavViewInput(NavigationViewType viewType, ushort viewId, int recursiveDepth, bool includeExtensions, int classId, string classVersion)
        {
            this.viewType = viewType;
            // A value equal to Views.Hardware matches DefaultValue, so the attribute is omitted
            // from the XML.
            this.viewId = viewId;
            // Per the field's rule, only a value above 0 adds nested levels.
            this.recursiveDepth = recursiveDepth;
            this.includeExtensions = includeExtensions;
            this.classId = classId;
            // An empty string is the DefaultValue, so it is omitted from the XML and still reads
            // as the invalid marker.
            this.classVersion = classVersion;
        }
    }
}
