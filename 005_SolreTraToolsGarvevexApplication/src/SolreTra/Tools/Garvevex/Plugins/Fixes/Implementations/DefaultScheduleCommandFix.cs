/*
 * Rewrites the enum value of each default schedule command property on schedule objects when that
 * value carries both a non-blank set attribute and a nil attribute of "1" or "true". The
 * replacement enum node keeps the set value, writes nil as "1" and has no content. Ids and class
 * ids are matched as decimal strings built once from the enum constants.
 */
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class DefaultScheduleCommandFix : IOnOpenFixPlugin
    {
        static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");
        static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");
        static readonly DomName EnumNodeName = DomNamespace.Inherit.GetName("enum");
        static readonly DomName SetName = DomNamespace.None.GetName("set");
        static readonly DomNamespace xmlns_xsi = DomNamespace.Get("http://www.w3.org/2001/XMLSchema-instance");
        /// <summary>
        /// The "D" format gives the enum's numeric value as text, which is the form the attributes
        /// hold.
        /// </summary>
        static readonly string DefaultScheduleCommand = AttributeSet.JalberioDefaultScheduleCommand.ToString("D");
        static readonly string JalberioSchedule = ClassSet.JalberioSchedule.ToString("D");

        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            var objectNodes = cafRootNode.Content.Where(n => n.Name == "object" && n.Attributes[ClassIdAttributeName] == JalberioSchedule);

            if(objectNodes == null)
            {
                return;
            }

            foreach (var objectNode in objectNodes)
            {
                // Every matching property on an object is processed, not just the first.
                var dataProperties = objectNode.Content.Where(n => n.Name == "property" && n.Attributes[IdAttributeName] == DefaultScheduleCommand);

                if (dataProperties != null)
                {
                    foreach (var property in dataProperties)
                    {
                        var enumNode = property.Content[0].Content[0];

                        // Only nodes with exactly two attributes are considered. Both attributes
                        // are found by local name, and a missing one yields a default pair whose
                        // null Value fails the blank check.
                        if (enumNode.Attributes.Count == 2)
                        {
                            var hasSet = enumNode.Attributes.Where(a => a.Key.LocalName == "set").FirstOrDefault();
                            var setValue = hasSet.Value;
                            var hasNil = enumNode.Attributes.Where(a => a.Key.LocalName == "nil").FirstOrDefault();
                            var nilValue = hasNil.Value;

                            //If there is "nil" and "set" attributes that populate, then fix.
                            if (!string.IsNullOrWhiteSpace(setValue) && !string.IsNullOrWhiteSpace(nilValue))
                            {
                                //1 = true, 0 = false
                                if (nilValue.Equals("1") || nilValue.Equals("true"))
                                {
                                    FixNode(enumNode, setValue);
                                }
                            }
                        }

                    }
                }
            }
        }

        private void FixNode(DomNode node, string setValue)
        {
            var setAttrList = new List<KeyValuePair<DomName, string>>();
                setAttrList.Add( new KeyValuePair<DomName, string>(SetName, setValue));
                setAttrList.Add(new KeyValuePair<DomName, string>(DomConstants.Nil, "1"));

            // Text or children of the old enum node are not copied, and a nil of "true" becomes
            // "1".
            var newNode = new DomNode(EnumNodeName, setAttrList);
            var parentNode = node.Parent;

            // Deleting and then adding moves the enum to the end of its parent's content instead
            // of keeping its old position.
            parentNode.Content.Delete(node);
            parentNode.Content.Add(newNode);
        }
    }
}
