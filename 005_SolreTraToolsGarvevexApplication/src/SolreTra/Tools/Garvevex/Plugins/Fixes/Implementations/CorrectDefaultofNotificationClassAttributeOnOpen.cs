/*
 * Walks the top-level object nodes and, for each one whose classid the class data reports as
 * inheriting from the binary, analog or multi-state object classes, changes a property 17 value of
 * "0" to "1". Objects of other classes are left as they are, and so are matching objects without
 * property 17.
 */
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Useful.DataStructures;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class CorrectDefaultofNotificationClassAttributeOnOpen : IOnOpenFixPlugin
    {
        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            var objectNodes = cafRootNode.Content.Where(node => node.Name == "object");

            foreach (var objectNode in objectNodes)
            {
                //Check if Object inherits from JalberioBinaryObject, JalberioAnalogObject, or JalberioMultiStateObject
                if (classData.InheritsFrom((ClassSet)int.Parse(objectNode.Attributes["classid"]), ClassSet.JalberioBinaryObject) ||
                    classData.InheritsFrom((ClassSet)int.Parse(objectNode.Attributes["classid"]), ClassSet.JalberioAnalogObject) ||
                    classData.InheritsFrom((ClassSet)int.Parse(objectNode.Attributes["classid"]), ClassSet.JalberioMultiStateObject))
                {
                    //If attribute exists, verify value of Default Notification Class is not set to 0
                    var defaultNotificationClass = objectNode.Content.Where(n => (n.Name == "property" && n.Attributes["id"] == "17")).FirstOrDefault();

                    if(defaultNotificationClass != null)
                    {
                        // The value text sits two levels below the property node, in its first
                        // child's first child.
                        var value = defaultNotificationClass.Content[0].Content[0].Content;
                        if(value.Text == "0")
                        {
                            // Only an exact "0" is replaced, so "00" or an empty value stays
                            // unchanged.
                            value.Text = "1";
                        }
                    }
                }
            }
        }
    }
}
