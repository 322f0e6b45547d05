namespace SolreTra.Tools.Garvevex.DeviceMessaging.Xml
{
    using System.Xml.Linq;

    /// <summary>
    /// Static definitions of Garvevex <see cref="XNamespace"/> members.
    /// </summary>
    public static class GarvevexNamespaces
    {
        /// <summary>
        /// The namespace where Garvevex Core elements reside.
        /// </summary>
        public static readonly XNamespace Core = (XNamespace)@"http://solretra.com/GarvevexIII/2002/3/Core";

        /// <summary>
        /// The namespace where Garvevex Monitoring And Commanding elements reside.
        /// </summary>
        public static readonly XNamespace MonitoringAndCommanding = (XNamespace)@"http://solretra.com/GarvevexIII/WebServices/Item/MonitoringAndCommanding";
    }
}
