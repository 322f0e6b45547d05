using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.Security
{
    /// <summary>
    /// Describes what types of banner that the user wants to show.  Note the Xml Representation enums
    /// are intended to match exactly the same enums defined as sdBannerType in systemSecurityService.wsdl.
    /// </summary>
    public enum BannerType
    {
        /// <summary>
        /// The Banner will be None and therefore represents the default type.
        /// </summary>
        [XmlEnum(Name = "0")]
        None = 0,

        /// <summary>
        /// The Banner will be of the type DOD.
        /// </summary>
        [XmlEnum(Name = "1")]
        DOD = 1,

        /// <summary>
        /// The Banner will be of the type GSA.
        /// </summary>
        [XmlEnum(Name = "2")]
        GSA = 2,

        /// <summary>
        /// The Banner will be of the type FAA.
        /// </summary>
        [XmlEnum(Name = "3")]
        FAA = 3,
    }

    /// <summary>
    /// A clone of the sdBanner which represents banner information by specifying everything about security banners
    /// for the front end display.
    /// Use this class to determine Banner information for User Logon by consuming the Banner singleton.
    /// </summary>
    public interface IBannerInfo
    {
        /// <summary>
        /// Represents whether or not the banner should be shown.  By default, the banner should not be shown.
        /// 0 is do not show, 1 is show.
        /// </summary>
        int Show { get; set; }

        /// <summary>
        /// The markup of the banner in HTML.
        /// </summary>
        string Markup { get; set; }

        /// <summary>
        /// The number of seconds the banner is shown.
        /// </summary>
        int TimeoutSeconds { get; set; }

        /// <summary>
        /// The type of banner to be shown.
        /// </summary>
        BannerType BannerType { get; set; }
    }
}
