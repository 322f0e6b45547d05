namespace SolreTra.Tools.Plugins
{
    /// <summary>
    /// Type of the plugin
    /// </summary>
    public enum PluginType
    {
        /// <summary>
        /// Translation plugin
        /// </summary>
        Translation = 1,

        /// <summary>
        /// Validation plugin
        /// </summary>
        Validation = 2,

        /// <summary>
        /// Fix plugin. Validation type plugin should implement corresponding fix plugin to be able to fix errors
        /// </summary>
        Fix = 3,

        /// <summary>
        /// Plugin kept as one instance for its host
        /// </summary>
        Singleton = 4
    }
}
