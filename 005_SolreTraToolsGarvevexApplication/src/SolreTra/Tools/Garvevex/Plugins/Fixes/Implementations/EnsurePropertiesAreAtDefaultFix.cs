/*
 * Runs on save and fills in properties that certain object classes are expected to carry but lack.
 * The static table lists the required attributes for each class; its integer keys are used to pick
 * matching top-level objects from the root node. For each such object, any listed attribute with
 * no property child is looked up in the class data. A new property is then appended, holding a
 * data node whose value is the class-data default, or a typed zero or empty value when there is no
 * default.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class EnsurePropertiesAreAtDefaultFix : IOnSaveFixPlugin
    {
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");
        private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");
        private static readonly DomName SetAttributeName = DomNamespace.None.GetName("set");
        private static readonly DomName DataNodeName = DomNamespace.Inherit.GetName("data");
        private static readonly DomName PropertyNodeName = DomNamespace.Inherit.GetName("property");

        /// <summary>
        /// Maps each class to the attributes its objects must contain; the static constructor fills
        /// it and it is read-only afterwards.
        /// </summary>
        private static readonly OneToManyDictionary<ClassSet, AttributeSet> ExpectedAttributes = new OneToManyDictionary<ClassSet, AttributeSet>();
        /// <summary>
        /// Integer form of the table's keys, so objects can be filtered on the parsed classid
        /// before it is converted to the enum.
        /// </summary>
        private static readonly HashSet<int> ExpectedClasses;

        static EnsurePropertiesAreAtDefaultFix()
        {
            ExpectedAttributes.Add(ClassSet.Controller240, AttributeSet.Controller2401293);
            ExpectedAttributes.Add(ClassSet.Controller240, AttributeSet.Controller2401294);
            ExpectedAttributes.Add(ClassSet.Controller240, AttributeSet.Controller2401295);
            ExpectedAttributes.Add(ClassSet.Controller240, AttributeSet.Controller2401296);
            ExpectedAttributes.Add(ClassSet.Controller240, AttributeSet.Controller2403407);
            ExpectedAttributes.Add(ClassSet.Controller556, AttributeSet.Description);
            ExpectedAttributes.Add(ClassSet.Controller556, AttributeSet.Controller3670);
            ExpectedAttributes.Add(ClassSet.Controller555, AttributeSet.Description);
            ExpectedAttributes.Add(ClassSet.Controller555, AttributeSet.Controller3670);

            // Must come after every Add above, because it copies the key set as it stands at this
            // point.
            ExpectedClasses = new HashSet<int>(ExpectedAttributes.Keys.Select(id => (int)id));
        }

        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            // An unparsable classid becomes the parse default and is kept only if that value
            // happens to be a listed class; the list is built once, before any children are added.
            var objectEntries = cafRootNode.Content
                .Where(objectNode => objectNode.Name == "object" &&
                    ExpectedClasses.Contains(FormattingExtensions.ToInt32(objectNode.Attributes[ClassIdAttributeName], ParseFailureHandlingOptions.ReturnDefault)))
                .Select(objectNode => new
                {
                    Node = objectNode,
                    ClassId = ConstantsExtensions.AsEnum<ClassSet>(objectNode.Attributes[ClassIdAttributeName])
                })
                .ToList();

            foreach (var objectEntry in objectEntries)
            {
                // Lazy query; Except reads it into a set when enumeration starts, so properties
                // appended in the loop below do not change which attributes count as missing.
                var presentAttributes = objectEntry.Node.Content
                    .Where(propertyNode => propertyNode.Name == "property")
                    .Select(propertyNode => ConstantsExtensions.AsEnum<AttributeSet>(propertyNode.Attributes[IdAttributeName]));

                // Example: a Controller556 object that already has a Description property yields
                // only Controller3670 here; duplicates in the expected list are removed by Except.
                foreach (var attributeId in ExpectedAttributes[objectEntry.ClassId].Except(presentAttributes))
                {
                    // Attributes the class data does not define are skipped, and no property is
                    // added for them.
                    var property = classData.GetProperty(objectEntry.ClassId, attributeId);
                    if (property == null)
                    {
                        continue;
                    }

                    DomNode valueNode;
                    if (property.DefaultValue is ClassDataElementWithContent elementWithContent)
                    {
                        valueNode = elementWithContent.ToNode();
                    }
                    else if (property.DefaultValue is ClassDataElement element)
                    {
                        valueNode = element.ToNode();
                    }
                    else if (property.DefaultValue != null)
                    {
                        // A default of any other kind cannot be turned into a node, so the
                        // attribute is left missing.
                        continue;
                    }
                    else
                    {
                        // With no default, a zero or empty value is built from the property's type
                        // name.
                        var attributes = new List<KeyValuePair<DomName, string>>();
                        string value;
                        switch (property.Type)
                        {
                            case "enum":
                                value = "0";
                                // Enumeration values also record their set name in a "set"
                                // attribute, but only when the property is an EnumerationProperty
                                // with a set.
                                var enumerationProperty = property.UniqueProperty.Property as EnumerationProperty;
                                var set = enumerationProperty?.Set?.AsString();
                                if (set != null)
                                {
                                    attributes.Add(new KeyValuePair<DomName, string>(SetAttributeName, set));
                                }
                                break;
                            case "string":
                                value = "";
                                break;
                            case "float":
                                value = "0";
                                break;
                            default:
                                // Inside the switch this continues the outer foreach, so
                                // properties of any other type are not added.
                                continue;
                        }

                        // The value element is named after the type in the inherited namespace,
                        // e.g. type "float" gives a float element with text "0".
                        valueNode = new DomNode(DomNamespace.Inherit + property.Type, attributes, value);
                    }

                    // The added structure is property(id) > data > value, appended at the end of
                    // the object's content.
                    var dataNode = new DomNode(DataNodeName);
                    dataNode.Content.Add(valueNode);
                    var newPropertyNode = new DomNode(PropertyNodeName, new[]
                    {
                        new KeyValuePair<DomName, string>(IdAttributeName, ConstantsExtensions.AsString(attributeId))
                    });
                    newPropertyNode.Content.Add(dataNode);
                    objectEntry.Node.Content.Add(newPropertyNode);
                }
            }
        }
    }
}
