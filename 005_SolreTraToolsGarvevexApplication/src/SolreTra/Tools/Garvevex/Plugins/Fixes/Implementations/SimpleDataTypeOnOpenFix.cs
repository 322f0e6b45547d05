/*
 * On-open fix for properties whose stored value is a single simple-typed node while the class data
 * declares a list type for that property. It scans the document tree for matching object,
 * property, data and value nodes. Each matching value node is wrapped in a new node named after
 * the declared list type.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Plugins;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class SimpleDataTypeOnOpenFix : IOnOpenFixPlugin
    {
        private static readonly HashSet<string> SimpleDataTypes = new HashSet<string> {"bool", "byte", "int", "uint", "float", "string", "time", "timeofday", "date"};
        private static readonly HashSet<string> IgnoredPropertyIds = new HashSet<string> {"5", "80"};
        private static readonly HashSet<string> ListDataTypes = new HashSet<string>{"string_array", "byte_array", "int_array", "uint_array", "bool_array", "float_array", "date_array"};

        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            // Value nodes are taken from three levels below each top-level object, with the
            // ignored property ids skipped. ToList collects all matches first, because the loop
            // body deletes and adds nodes in the collections being enumerated.
            foreach ((ClassSet ClassId, AttributeSet PropertyId, DomNode DataNode) in (from objectNode in cafRootNode.Content
                    from propertyNode in objectNode.Content
                    from dataNode in propertyNode.Content
                    from firstLevelDataTypeNode in dataNode.Content
                    where objectNode.Name == "object" && propertyNode.Name == "property" && !IgnoredPropertyIds.Contains(propertyNode.Attributes["id"]) && SimpleDataTypes.Contains(firstLevelDataTypeNode.Name)
                    select (objectNode.Attributes["classid"].AsEnum<ClassSet>(), propertyNode.Attributes["id"].AsEnum<AttributeSet>(), firstLevelDataTypeNode))
                    .ToList()
            )
            {
                var property = classData.GetProperty(ClassId, PropertyId);
                if (property != null && ListDataTypes.Contains(property.Type))
                {
                    DomNode parentNode = DataNode.Parent;
                    // For example, an int node under a property declared as int_array becomes the
                    // only child of a new int_array node. That new node is appended at the end of
                    // the parent's content rather than at the old position.
                    DomNode newNode = new DomNode(DomNamespace.Inherit + property.Type, new List<KeyValuePair<DomName, string>>(), new[] { DataNode });
                    parentNode.Content.Delete(DataNode);
                    parentNode.Content.Add(newNode);
                }
            }
        }
    }
}
