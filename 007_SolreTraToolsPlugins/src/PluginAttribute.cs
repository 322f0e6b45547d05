using System;

namespace SolreTra.Tools.Plugins
{
    /// <summary>
    /// Attribute to mark class as plugin
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = true)]
    public class PluginAttribute : Attribute
    {
        /// <summary>
        /// Name of the plugin. Human readable name
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Version of the plugin
        /// </summary>
        public string Version { get; private set; }

        /// <summary>
        /// Type of the plugin
        /// </summary>
        public PluginType Type { get; private set; }

        /// <summary>
        /// Constructs <see cref="PluginAttribute"/>
        /// </summary>
        /// <param name="name">Human readable name</param>
        /// <param name="version">Version of the plugin</param>
        /// <param name="pluginType">Type of the plugin</param>
        public PluginAttribute(string name, string version, PluginType pluginType)
        {
            // Stored exactly as passed: name and version are not checked for null or empty, and
            // pluginType is not checked against the defined values, so a cast integer such as 0 or
            // 4 is kept as is.
            Name = name;
            Type = pluginType;
            Version = version;
        }
    }
}
