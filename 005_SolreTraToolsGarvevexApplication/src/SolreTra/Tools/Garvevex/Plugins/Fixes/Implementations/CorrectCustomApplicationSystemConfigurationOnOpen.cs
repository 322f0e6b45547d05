/*
 * Removes the property with id 3899 from the first top-level object whose classid is 575, but only
 * when that object's property 3900 holds 2205 or 2225. In every other case the tree is left
 * unchanged.
 */
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Useful.DataStructures;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class CorrectCustomApplicationSystemConfigurationOnOpen : IOnOpenFixPlugin
    {
        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            var System_CA = cafRootNode.Content.Where(node => node.Name == "object" && node.Attributes["classid"] == "575").FirstOrDefault();

            var confSystemNode = System_CA.Content.Where(n => (n.Name == "property" && n.Attributes["id"] == "3899")).FirstOrDefault();
            var customSystemNode = System_CA.Content.Where(n => (n.Name == "property" && n.Attributes["id"] == "3900")).FirstOrDefault();

            if (confSystemNode != null)
            {
                // The value is the text two levels below property 3900, in its first child's first
                // child.
                string value = customSystemNode.Content[0].Content[0].Content.Text;
                if (value == "2205" || value == "2225")
                {
                    System_CA.Content.Delete(confSystemNode);
                }
            }
        }
    }
}
