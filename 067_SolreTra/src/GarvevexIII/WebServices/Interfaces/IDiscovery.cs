using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Retrieve the View List
    /// </summary>
    public class GetNavViewListInputWrapper
    {
        /// <summary>
        /// The input object
        /// </summary>
        [XmlElement]
        public GetNavViewListInput input;
    }

    /// <summary>
    /// Used in the GetViewList web service to define the input
    /// </summary>
    public class GetNavViewListInput
    {
        /// <summary>
        /// true if the spaces tree should be included in the output
        /// </summary>
        [XmlElement]
        [DefaultValue(false)]
        public bool includeSpacesTree;

        /// <summary>
        /// true if the equipment tree should be included on the output
        /// </summary>
        [XmlElement]
        [DefaultValue(false)]
        public bool includeEquipmentTree;
        
        /// <summary>
        /// Whether or not to include the spec-defined defaults in the returned Nav View list
        /// </summary>
        [XmlElement]
        [DefaultValue(true)]
        public bool returnDefaultNavView = true;

        /// <summary>
        /// If > 0 then include the given number of nested levels in the output
        /// </summary>
        [XmlElement]
        [DefaultValue(1)]
        public int recursiveDepth = 1;
    }

    /// <summary>
    /// Details about views
    /// </summary>
    public class NavigationView
    {
        /// <summary>
        /// Type of navigation view
        /// </summary>
        [XmlAttribute]
        public NavigationViewType type;

        /// <summary>
        /// The view id
        /// </summary>
        [XmlAttribute]
        public ushort id;

        /// <summary>
        /// The Reference of the view, may be empty
        /// </summary>
        [XmlAttribute]
        public string reference;

        /// <summary>
        /// The View Title
        /// </summary>
        [XmlAttribute]
        public string label;

        /// <summary>
        /// Whether the navigation view is the current default view
        /// </summary>
        [XmlAttribute("default")]
        [DefaultValue(false)]
        public bool defaultFlag;

        /// <summary>
        /// The category of the navigation view
        /// </summary>
        [XmlAttribute("categoryId")]
        public ushort Category;

        /// <summary>
        /// The View Class Id, only appicable to custom views
        /// </summary>
        [XmlIgnore]
        public int classId;

        /// <summary>
        /// The Class Version, only appicable to custom views
        /// </summary>
        [XmlIgnore]
        public string classVersion;

        /// <summary>
        /// The optional navView object if the client requested
        /// </summary>
        [XmlElement]
        public navView defaultNavView;

        /// <summary>
        /// true if the navigation veiw is user defined
        /// </summary>
        [XmlIgnore]
        public bool IsUserView {
            // This is derived from type and marked XmlIgnore, so it never appears in the XML.
            get {return type == NavigationViewType.UserDefined;}
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public NavigationView()
        {
            // A new view starts as the hardware view. Category and classId stay 0, and
            // classVersion stays null.
            type = NavigationViewType.Hardware;
            // The id is the Views.Hardware value cast to ushort, which keeps it consistent with
            // type.
            id = (ushort)Views.Hardware;
            // This matches DefaultValue(false), so XmlSerializer leaves the "default" attribute
            // out.
            defaultFlag = false;
            // A null element is not written at all. It is filled only when the client asks for it.
            defaultNavView = null;
        }
    }
}
