/*
 * Runs on open and converts the read-only flag of each remote display input point to an
 * unsignedByte value. It does nothing unless the class data defines the input-list editor
 * property. It then looks at the first object with classid "640" and its property with id "1062",
 * and walks pages, then each page's point list, then each point. A read-only value stored under
 * any other element name is replaced by an unsignedByte carrying "1" or "0" for booleans and the
 * original text otherwise.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Applications.Controllers;
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Plugins.Fixes;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Plugins.Fixes.Implementations
{
    internal class ReadOnlyBitDataTypeFix : IOnOpenFixPlugin
    {
        private static readonly DomName UnsignedByteName = DomNamespace.Inherit.GetName("unsignedByte");
        private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");
        private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");

        public void Fix(DomNode cafRootNode, Classes.Classes classData)
        {
            // The fix depends on class data: without this property definition the document is left
            // as is.
            var readOnlyBitProperty = classData.GetProperty(ClassSet.RemoteDisplayDevice640, AttributeSet.RemoteDisplayDevice640InputListEditor);
            if (readOnlyBitProperty == null)
            {
                return;
            }

            // Only the first matching object is handled; further objects of this class are not
            // touched.
            var remoteDisplayDeviceNode = cafRootNode.Content.FirstOrDefault(node =>
                node.Name == "object" && node.Attributes[ClassIdAttributeName] == "640");
            if(remoteDisplayDeviceNode == null)
            {
                return;
            }

            var inputsListNode = remoteDisplayDeviceNode.Content.FirstOrDefault(n =>
                n.Name == "property" && n.Attributes[IdAttributeName] == "1062");
            if (inputsListNode == null)
            {
                return;
            }

            // The pages are reached through property > first child > first child.
            foreach (var pagesSequenceNode in inputsListNode.Content.First().Content.First().Content)
            {
                // Content is indexed by the point-list key to pick that entry of the page.
                var pointsNode = pagesSequenceNode.Content[ComplexAttributes.RemoteDisplayDevice.InputList.Page.PointList].Content;
                foreach (var pointSequenceNode in pointsNode.First().Content)
                {
                    var readOnlyDataNode = pointSequenceNode.Content[ComplexAttributes.RemoteDisplayDevice.InputList.Page.Point.ReadOnly].Content.First();
                    // Values already stored as unsignedByte are left alone, so running the fix
                    // again changes nothing.
                    if (readOnlyDataNode.Name != "unsignedByte")
                    {
                        // The text is lowercased before parsing, e.g. "True" becomes "1"; text
                        // that is not a boolean, such as "5", is kept in its lowercased form.
                        var value = readOnlyDataNode.Content.Text.ToLowerInvariant();
                        if (value.TryToBoolean(out var b))
                        {
                            value = b ? "1" : "0";
                        }
                        var newReadOnlyDataNode = new DomNode(UnsignedByteName, Enumerable.Empty<KeyValuePair<DomName, string>>(), value);
                        // The old node is removed before the new one is added, so the ReadOnly
                        // entry ends with the unsignedByte as its last child.
                        pointSequenceNode.Content[ComplexAttributes.RemoteDisplayDevice.InputList.Page.Point.ReadOnly].Content.Delete(readOnlyDataNode);
                        pointSequenceNode.Content[ComplexAttributes.RemoteDisplayDevice.InputList.Page.Point.ReadOnly].Content.Add(newReadOnlyDataNode);
                    }
                }
            }
        }
    }
}
