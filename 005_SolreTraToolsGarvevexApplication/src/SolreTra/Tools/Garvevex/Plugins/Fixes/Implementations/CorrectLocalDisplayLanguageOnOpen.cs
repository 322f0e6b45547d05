/*
 * Adds a local display language property to the first unitary controller object when it has none,
 * and takes the value from the system configuration. Nothing happens unless the class data defines
 * that attribute for both the unitary controller and the system configuration classes, and the
 * document holds a unitary controller object. An existing controller property is never
 * overwritten. The new property is built as property, data and enum nodes and is appended at the
 * end of the controller's content.
 */
using System.Collections.Generic;
using System.Linq;

using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class CorrectLocalDisplayLanguageOnOpen : IOnOpenFixPlugin
    {
        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            if (classData.GetProperty(ClassSet.JalberioUnitaryController, AttributeSet.JalberioLocalDisplayLanguage) == null ||
                classData.GetProperty(ClassSet.JalberioSystemConfiguration, AttributeSet.JalberioLocalDisplayLanguage) == null)
            {
                return;
            }

            var unitaryControllerObject = cafRootNode.Content.Where(node => node.Name == "object" && node.Attributes[ClassIdAttributeName] == ((int)ClassSet.JalberioUnitaryController).ToString()).FirstOrDefault();

            if (unitaryControllerObject == null)
            {
                return;
            }

            if (unitaryControllerObject.Content.Where(n => n.Name == PropertyNodeName.LocalName && n.Attributes[IdAttributeName] == ((int)AttributeSet.JalberioLocalDisplayLanguage).ToString()).FirstOrDefault() == null)
            {
                // Looks for the same attribute on the first system configuration object; null here
                // means the value has to come from the class data instead.
                var systemConfigurationProperty = cafRootNode.Content.Where(node => node.Name == "object" && node.Attributes[ClassIdAttributeName] == ((int)ClassSet.JalberioSystemConfiguration).ToString()).FirstOrDefault().Content.Where(n => n.Name == PropertyNodeName.LocalName && n.Attributes[IdAttributeName] == ((int)AttributeSet.JalberioLocalDisplayLanguage).ToString()).FirstOrDefault();

                // The value is taken in this order: the existing system configuration text, then
                // the attribute's DefaultValue when it is an Enum (its Content), then English. For
                // example, with no system configuration property and a non-Enum default, the new
                // property holds English as a string.
                var systemConfigurationPropertyValue = systemConfigurationProperty != null ? systemConfigurationProperty.Content.First().Content.First().Content.Text : (classData.GetProperty(ClassSet.JalberioSystemConfiguration, AttributeSet.JalberioLocalDisplayLanguage)?.DefaultValue is Enum defaultEnum ? defaultEnum.Content : InternationalizationLanguagesSet.English.AsString());

                var newProperty = new DomNode(PropertyNodeName, new[] 
                {
                    new KeyValuePair<DomName, string>(IdAttributeName, ((int)AttributeSet.JalberioLocalDisplayLanguage).ToString())
                }, 
                new[] 
                {
                    new DomNode(DataNodeName, Enumerable.Empty<KeyValuePair<DomName, string>>(), new[] 
                    {
                        new DomNode(EnumNodeName, Enumerable.Empty<KeyValuePair<DomName, string>>(), systemConfigurationPropertyValue)
                    })
                });

                unitaryControllerObject.Content.Add(newProperty);
            }
        }

        /// <summary>
        /// Element names are created in DomNamespace.Inherit, while attribute names below use
        /// DomNamespace.None.
        /// </summary>
        private static readonly DomName PropertyNodeName = DomNamespace.Inherit.GetName("property");
        private static readonly DomName DataNodeName = DomNamespace.Inherit.GetName("data");
        private static readonly DomName EnumNodeName = DomNamespace.Inherit.GetName("enum");
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");
        private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");
    }
}
