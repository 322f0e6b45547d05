/*
 * Makes each top-level object's ref attribute agree with its structured ID property (id 75) and
 * carries renames down to child objects. The last ref segment is read as type_instance and
 * compared with the ID node's id attribute and text; on a mismatch the segment is rebuilt from the
 * ID. A dictionary of old to new refs lets later objects whose parent ref was renamed take the new
 * prefix, which works only when parents come before their children in document order. Property
 * 32527, when present, gets the same new ref text.
 */
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class CorrectMismatchingItemReferenceAndObjectInstanceOnOpen : IOnOpenFixPlugin
    {
        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            var fixApplied = new Dictionary<string, string>();
            var objectNodes = cafRootNode.Content.Where(node => node.Name == "object");

            foreach (var objectNode in objectNodes)
            {
                var objectReference = objectNode.Attributes["ref"];
                // The segment starts after the last '.', or after the last '/' when there is no
                // '.'; refs with neither separator are left alone.
                int index = objectReference.LastIndexOf('.');
                if (index == -1)
                {
                    index = objectReference.LastIndexOf('/');
                }

                if (index != -1)
                {
                    var reference = objectReference.Substring(index + 1);
                    var referenceSplit = reference.Split('_');

                    var reference_type = referenceSplit[0];
                    var reference_instance = referenceSplit[1];
                    var objId = objectNode.Content.Where(n => n.Name == "property" && n.Attributes["id"] == "75").FirstOrDefault();

                    //Verify CAF file has Structured ID node
                    if (objId != null)
                    {
                        //Compare the CAF file with the ID value
                        var objIdValue = objId.Content[0].Content[0];
                        var id_type = objIdValue.Attributes["id"];
                        var id_instance = objIdValue.Content.Text;
                        // For example, ref "A.B.3_5" with ID type "3" and text "9" becomes
                        // "A.B.3_9", and "A.B.3_5" is recorded as renamed.
                        if (reference_type != id_type || reference_instance != id_instance)
                        {
                            var refBlock = objectReference.Substring(0, index + 1);
                            // The parent key is the prefix without its trailing separator. If that
                            // parent was renamed, newParent is joined with '.'; otherwise the
                            // original prefix, separator included, is kept.
                            fixApplied.TryGetValue(refBlock.Substring(0, refBlock.Length - 1), out string newParent);
                            var newRef = string.Format(CultureInfo.InvariantCulture, "{0}{1}_{2}", newParent != null ? newParent + "." : refBlock, id_type, id_instance);

                            fixApplied[objectReference] = newRef;
                            objectNode.Attributes["ref"] = newRef;

                            var itemRef = objectNode.Content.Where(n => n.Name == "property" && n.Attributes["id"] == "32527").FirstOrDefault();
                            if (itemRef != null)
                            {
                                itemRef.Content[0].Content[0].Content.Text = newRef;
                            }
                        }
                        else
                        {
                            // A renamed parent is applied even when the ID matches: after the
                            // example above, child "A.B.3_5.2_1" becomes "A.B.3_9.2_1".
                            var refBlock = objectReference.Substring(0, index);
                            fixApplied.TryGetValue(refBlock, out string newParent);
                            if (newParent != null)
                            {
                                var newRef = string.Format(CultureInfo.InvariantCulture, "{0}{1}_{2}", newParent + ".", id_type, id_instance);

                                fixApplied[objectReference] = newRef;
                                objectNode.Attributes["ref"] = newRef;

                                var itemRef = objectNode.Content.Where(n => n.Name == "property" && n.Attributes["id"] == "32527").FirstOrDefault();
                                if (itemRef != null)
                                {
                                    itemRef.Content[0].Content[0].Content.Text = newRef;
                                }
                            }
                        }
                    }
                }
            }
        }
    }
}
