/*
 * Prepares a CAF document tree for download by editing it in place. It removes the jobInfo node,
 * strips property 64019 from logic objects and strips property 6056 from IP network and IP network
 * manager objects. Then, if any device object's property 4129 holds 50 or more, it moves a fixed
 * set of properties out of every logic object into one new object node appended to the root. Class
 * membership is always decided by parsing each object's classid and asking classData.InheritsFrom.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.Fixes {
    internal class PrepareForDownloadFix : IOnDownloadFixPlugin {
        /// <summary>
        /// The element names use DomNamespace.Inherit, while the attribute names use
        /// DomNamespace.None. All six are used only when TuckLogicDisplayAttrs builds its new
        /// object node.
        /// </summary>
        private static readonly DomName ObjectNodeName = DomNamespace.Inherit.GetName("object");
        private static readonly DomName PropertyNodeName = DomNamespace.Inherit.GetName("property");
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");
        private static readonly DomName RefAttributeName = DomNamespace.None.GetName("ref");
        private static readonly DomName ClassVersionAttributeName = DomNamespace.None.GetName("classVersion");
        private static readonly DomName ObjectIdAttributeName = DomNamespace.None.GetName("objectid");

        /// <summary>
        /// The three deletions run on every call, before and independent of the device scan. The
        /// scan stops at the first qualifying device, so TuckLogicDisplayAttrs runs at most once
        /// per call.
        /// </summary>
        public void Fix(DomNode cafRootNode, Classes.Classes classData) {
            DeleteJobInfo(cafRootNode);
            DeleteBreakConditions(cafRootNode, classData);
            DeleteControllerNumber(cafRootNode, classData);

            var controllerFound = false;
            foreach (var objectNode in cafRootNode.Content.Where(node => node.Name == "object")) {
                // classid is parsed as an Int32 and narrowed to the UInt16 ClassSet value. Text
                // that is not numeric makes Int32.Parse throw FormatException, which escapes Fix.
                if (!classData.InheritsFrom((ClassSet)(UInt16)Int32.Parse(objectNode.Attributes["classid"]), ClassSet.Device))
                    continue;

                // Every device object is expected to carry property 4129. If it is absent, the
                // device is skipped.
                var nfcModeProp = objectNode.Content.FirstOrDefault(n => n.Name == "property" && n.Attributes["id"] == "4129");
                if (nfcModeProp == null)
                    continue;
                // The value is read from the text of the first child of the property's first
                // child. Example: with two devices holding 12 and 60, the second sets
                // controllerFound; a lone device holding 49 leaves it false, and nothing is moved.
                var controlFlavor = Int32.Parse(nfcModeProp.Content[0].Content[0].Content.Text);
                if (controlFlavor >= 50) {
                    controllerFound = true;
                    break;
                }
            }

            if (controllerFound)
                TuckLogicDisplayAttrs(cafRootNode, classData);
        }

        private void DeleteJobInfo(DomNode cafRootNode) {
            // Only the first jobInfo child is found and deleted; any later ones stay in the
            // document.
            var jobInfo = cafRootNode.Content.Where(node => node.Name == "jobInfo").FirstOrDefault();

            cafRootNode.Content.Delete(jobInfo);
        }

        private void DeleteBreakConditions(DomNode cafRootNode, Classes.Classes classData) {
            foreach (var objectNode in cafRootNode.Content.Where(node => node.Name == "object")) {
                if (!classData.InheritsFrom((ClassSet)(UInt16)Int32.Parse(objectNode.Attributes["classid"]), ClassSet.Logic))
                    continue;

                // Removes only the first matching property in each logic object.
                var breakConditionsNode = objectNode.Content.FirstOrDefault(n => n.Name == "property" && n.Attributes["id"] == "64019");
                if (breakConditionsNode != null)
                    objectNode.Content.Delete(breakConditionsNode);
            }
        }

        private void DeleteControllerNumber(DomNode cafRootNode, Classes.Classes classData) {
            foreach (var objectNode in cafRootNode.Content.Where(node => node.Name == "object")) {
                // classid is parsed once for each class check; an object descending from either
                // set qualifies.
                if (!(classData.InheritsFrom((ClassSet)(UInt16)Int32.Parse(objectNode.Attributes["classid"]), ClassSet.IpNetwork)
                    || classData.InheritsFrom((ClassSet)(UInt16)Int32.Parse(objectNode.Attributes["classid"]), ClassSet.IpNetworkManager)))
                    continue;

                var controllerNumber = objectNode.Content.FirstOrDefault(n => n.Name == "property" && n.Attributes["id"] == "6056");
                if (controllerNumber != null)
                    objectNode.Content.Delete(controllerNumber);
            }
        }

        private void TuckLogicDisplayAttrs(DomNode cafRootNode, Classes.Classes classData) {
            // Ids are compared as text against the id attribute, so they must match exactly, with
            // no leading zeros or spaces.
            String[] PropsToTuck = new[] { "3894", "3926", "3927", "6001", "3383", "3384" };
            // This is a lazy query over the root's content. The new node is added only after the
            // loop ends, so the content is not changed while the query reads it.
            var objectNodes = cafRootNode.Content.Where(node => node.Name == "object");

            var logicObjectData = new List<DomNode>();
            foreach (var objectNode in objectNodes) {
                if (classData.InheritsFrom((ClassSet)(UInt16)Int32.Parse(objectNode.Attributes["classid"]), ClassSet.Logic)) {
                    var props = objectNode.Content.Where(n => n.Name == "property" && PropsToTuck.Contains(n.Attributes["id"]));
                    foreach (var propNode in props) {
                        // Matching properties are gathered in document order, object by object,
                        // before the originals are removed.
                        logicObjectData.Add(new DomNode(propNode));
                    }

                    // ToArray takes a snapshot first, because deleting from objectNode.Content
                    // while enumerating the lazy props query would change the content that query
                    // is reading.
                    foreach (var propNode in props.ToArray())
                        objectNode.Content.Delete(propNode);
                }
            }

            // The node is built and appended even when no logic object held any listed property;
            // in that case it has no children. Its four attribute values are fixed.
            var topLevelObjectNode = new DomNode(ObjectNodeName, new[] {
                new KeyValuePair<DomName, String>(ClassIdAttributeName, "127"),
                new KeyValuePair<DomName, String>(RefAttributeName, "8-1/127_1"),
                new KeyValuePair<DomName, String>(ClassVersionAttributeName, "1.0"),
                new KeyValuePair<DomName, String>(ObjectIdAttributeName, "1"),
            }, logicObjectData);

            // Appended after all existing children of the root.
            cafRootNode.Content.Add(topLevelObjectNode);
        }
    }
}
