using System.Collections.Specialized;
using System.Configuration;

namespace SolreTra.Garvevex
{
    /// <summary>The appSettings of the program's configuration file.</summary>
    public static class ConfigurationSettings
    {
        public static NameValueCollection AppSettings
        {
            get { return ConfigurationManager.AppSettings; }
        }
    }
}
