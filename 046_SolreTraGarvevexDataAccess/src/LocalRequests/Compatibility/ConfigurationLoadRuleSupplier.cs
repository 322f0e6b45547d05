namespace SolreTra.Garvevex.DataAccess.LocalRequests.Compatibility
{
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Xml;
    using System.Xml.Serialization;
    using SolreTra.Garvevex.DataAccess.DataTypes;
    using Synchronization.Common;

    /// <summary>
    /// Supplies load rules that are defined within configuration settings.
    /// </summary>
    public class ConfigurationLoadRuleSupplier : ILoadRuleSupplier
    {
        /// <summary>
        /// Returns all load rules contained in the configuration file.
        /// </summary>
        /// <returns>Returns a collection of load rules</returns>
        public LoadRuleCollection LoadRules()
        {
            string filePath = Configuration.LoadRuleFilePath;
            // A missing or unset file gives an empty collection rather than an error, so no rules
            // and no file look the same to callers.
            if (string.IsNullOrEmpty(filePath) || !File.Exists(filePath))
            {
                return new LoadRuleCollection();
            }
           
            XmlSerializer serializer = new XmlSerializer(typeof(LoadRuleCollection));
            using (FileStream reader = new FileStream(filePath, FileMode.Open, FileAccess.Read))
            using (XmlReader xmlReader = XmlReader.Create(reader, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
            {
                // Malformed XML makes Deserialize throw InvalidOperationException, which is not
                // caught here.
                return (LoadRuleCollection)serializer.Deserialize(xmlReader);
            }
        }
    }
}
