/*
 * Tests XmlProcessor reading and writing DomNode trees in the core namespace. A read document must
 * write back to an equal tree, keeping the xsi:nil attribute. A child in the inherited namespace
 * takes its parent's namespace and is written without a declaration of its own. A node that
 * already has a parent cannot be added elsewhere, though a copy of it can.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Xml;
using Xunit;

namespace SolreTra.Tools.Useful.Tests
{
    public class XmlProcessorTests
    {
        private const string Caf =
            "<caf xmlns=\"http://solretra.com/GarvevexIII/2002/3/Core\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" version=\"2\">" +
            "<object classid=\"8\" id=\"1\"><property id=\"77\"><long>42</long></property><property id=\"78\"><string xsi:nil=\"true\" /></property></object>" +
            "</caf>";

        private static string Write(DomNode node)
        {
            using (var stream = new MemoryStream())
            {
                // The reversed prefix table lets the writer find a prefix, such as xsi, for each
                // namespace.
                XmlProcessor.Write(node, stream, DomConstants.NamespacePrefixes.Reverse);
                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        [Fact]
        public void ReadThenWriteKeepsTheDocument()
        {
            var root = XmlProcessor.Read(Caf);

            // The default xmlns on the root becomes its namespace.
            Assert.Equal(DomConstants.JalberioNamespace, root.EffectiveNamespace);
            Assert.Equal("2", root.Attributes["version"]);
            // Content can be indexed by qualified name, giving each child with that name.
            var property = root.Content.Single().Content[DomConstants.JalberioNamespace + "property"].First();
            Assert.Equal("42", property.Content.Single().Content.Text);
            // Path: object, its second property, that property's string element, then its xsi:nil
            // attribute.
            Assert.Equal("true", root.Content[0].Content[1].Content[0].Attributes[DomConstants.Nil]);

            var written = Write(root);
            Assert.Contains("xsi:nil=\"true\"", written);
            // Reading the written text gives a tree equal to the first.
            Assert.True(XmlProcessor.Read(written).Equals(root));
        }

        [Fact]
        public void InheritedNamespaceIsWrittenWithoutOwnDeclaration()
        {
            // The child's name uses DomNamespace.Inherit, so it takes the root's namespace.
            var root = new DomNode(DomConstants.JalberioNamespace + "caf", Enumerable.Empty<KeyValuePair<DomName, string>>(),
                new[] { new DomNode(DomNamespace.Inherit.GetName("data"), new[] { new KeyValuePair<DomName, string>(DomName.Get("id"), "5") }, "x") });

            Assert.Equal(DomConstants.JalberioNamespace, root.Content[0].EffectiveNamespace);
            var written = Write(root);
            // The child is written with no xmlns of its own.
            Assert.EndsWith("><data id=\"5\">x</data></caf>", written);
            Assert.True(XmlProcessor.Read(written).Equals(root));
            // Read back, the child has the namespace explicitly; the default comparison still
            // counts the trees equal, but ExactNamespaces does not.
            Assert.False(XmlProcessor.Read(written).Equals(root, DomNodeComparison.ExactNamespaces));
        }

        [Fact]
        public void ANodeWithAParentCannotBeAddedAgain()
        {
            var root = XmlProcessor.Read("<a><b/></a>");
            // b already belongs to a, so adding it to another node throws.
            Assert.Throws<System.ArgumentException>(() => new DomNode(DomName.Get("c")).Content.Add(root.Content[0]));

            // Copying gives a parentless node equal to the original, which can then be added
            // elsewhere.
            var copy = new DomNode(root.Content[0]);
            Assert.Null(copy.Parent);
            Assert.True(copy.Equals(root.Content[0]));
        }
    }
}
