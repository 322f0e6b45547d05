using System.Collections.Generic;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex
{
    /// <summary>
    /// Contains Site Information such as Site Name, SiteDirectorHostName and Devices.
    /// </summary>
    public interface ISiteInformation
    {
        /// <summary>
        /// Returns the Site Name
        /// </summary>
        string SiteName { get; }
        /// <summary>
        /// Returns the SiteDirectorHostname 
        /// </summary>
        string SiteDirectorHostName { get; }
        /// <summary>
        /// Returns whether this SiteInformation is valid or not
        /// </summary>
        bool IsValid { get; }
        /// <summary>
        /// Returns true if this Site supports Active Directory otherwise false
        /// </summary>
        bool IsActiveDirectorySupported { get; }
        /// <summary>
        /// Returns the collection of Devices that belong to this site
        /// </summary>
        ICollection<node> Devices { get; }
    }

    /// <summary>
    /// Contains Site Information such as Site Name, SiteDirectorHostName and Devices.  Supports the setting of the
    /// individual members.
    /// </summary>
    public interface ISiteInformationSetter : ISiteInformation
    {
        /// <summary>
        /// Gets/Sets the Site Name
        /// </summary>
        new string SiteName { get; set; }
        /// <summary>
        /// Gets/Sets the SiteDirectorHostmname
        /// </summary>
        new string SiteDirectorHostName { get; set; }
        /// <summary>
        /// Gets/Sets whether this SiteInformation is valid or not
        /// </summary>
        new bool IsValid { get; set; }
        /// <summary>
        /// Gets/Sets true if this Site supports Active Directory or not
        /// </summary>
        new bool IsActiveDirectorySupported { get; set; }
        /// <summary>
        /// Gets/Sets the collection of Devices that belong to this site
        /// </summary>
        new ICollection<node> Devices { get; set; }
    }

    /// <summary>
    /// Numeric codes for navigation node types; they start at 1, so 0 is not a valid type.
    /// </summary>
    public enum NavigationNodeType
    {
        @object = 1,
        device = 2,
        integration = 3,
        controller = 4,
        point = 5,
        site = 6,
        navList = 7,
        extension = 8,
        folder = 9,
        reference = 10,
        server = 11,
        archive = 12
    }
}
