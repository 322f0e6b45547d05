/*
 * Runs on open and rewrites the two delay properties of every global sequencer object. For each
 * top-level object whose classid matches, it finds the rotate-now and instant-shutdown delay
 * properties. Any unsignedShort value under them is replaced by a float element in the Jalberio
 * namespace that keeps the same text.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class GlobalSequencerDataTypesFix : IOnOpenFixPlugin
    {
        private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");

        /// <summary>
        /// The "D" format gives the enum's numeric value as a string, so it can be compared
        /// directly with attribute text.
        /// </summary>
        private static readonly string GlobalSequencer = ClassSet.GlobalSequencer798.ToString("D");
        private static readonly string InstantShutdownDelay = AttributeSet.GlobalSequencer64742InstantShutdownDelay.ToString("D");
        private static readonly string RotateNowDelay = AttributeSet.GlobalSequencer64741RotateNowDelay.ToString("D");

        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            var sequencerNodes = cafRootNode.Content.Where(n =>
                n.Name == "object" && n.Attributes[ClassIdAttributeName] == GlobalSequencer);
            if (sequencerNodes == null)
            {
                return;
            }

            foreach (var sequencerNode in sequencerNodes)
            {
                var delayNodes = sequencerNode.Content.Where(n => n.Name == "property" &&
                    (n.Attributes[IdAttributeName] == RotateNowDelay ||
                        n.Attributes[IdAttributeName] == InstantShutdownDelay));
                if (delayNodes == null)
                {
                    return;
                }

                foreach (var delayNode in delayNodes)
                {
                    // Only the children of the property's first child node are searched, and only
                    // the first unsignedShort there is converted.
                    var childNode = delayNode.Content[0].Content.FirstOrDefault(n => n.Name == "unsignedShort");
                    if (childNode != null)
                    {
                        var text = childNode.Content.Text;
                        // The text is copied unchanged, e.g. "30" stays "30" as a float.
                        var floatNode = new DomNode(
                            DomConstants.JalberioNamespace + "float",
                            Enumerable.Empty<KeyValuePair<DomName, string>>(),
                            text);
                        // The float element is appended to the end of that parent's content rather
                        // than put back in the old element's position.
                        var parent = childNode.Parent;
                        parent.Content.Delete(childNode);
                        parent.Content.Add(floatNode);
                    }
                }
            }
        }
    }
}
