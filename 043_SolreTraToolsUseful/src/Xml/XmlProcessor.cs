/*
 * Converts between XML text and a DomNode tree. Read walks an XmlReader node by node and
 * dispatches each node type to a handler from a rule table. Open elements are kept on a stack of
 * XmlTagData, and each closing tag turns the top entry into a DomNode attached to its parent. The
 * last element closed, which is the root of a complete document, is returned. Write emits the root
 * element, its attributes and its prefix declarations, then recurses through WriteContent and
 * WriteNode.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Encodings;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Useful.Xml
{
    public static class XmlProcessor
    {
        private static readonly DomNamespace XmlnsNamespace = DomNamespace.Get("http://www.w3.org/2000/xmlns/");
        /// <summary>
        /// Compared ordinally with attribute local names and prefixes to drop namespace
        /// declarations when reading, and used as the declaration prefix when writing.
        /// </summary>
        private static readonly string XmlnsPrefix = "xmlns";

        public static DomNode Read(string xml)
        {
            using (var reader = new StringReader(xml))
            {
                return Read(reader);
            }
        }



        public static DomNode Read(Stream stream)
        {
            return Read(stream, TextEncodings.UTF8WithoutByteOrderMark);
        }

        public static DomNode Read(Stream stream, Encoding encoding)
        {
            // Disposing the StreamReader also closes the caller's stream.
            using (var reader = new StreamReader(stream, encoding))
            {
                return Read(reader);
            }
        }

        public static DomNode Read(TextReader reader)
        {
            DomNode lastNode = null;
            // Elements whose end tag has not been read yet, with the innermost on top.
            var nodes = new Stack<XmlTagData>();

            using (var xmt = XmlReader.Create(reader))
            {
                // Whitespace, comments and the XML declaration are skipped. Any node type without
                // an entry here, such as CDATA, ends the read loop, and the method returns
                // whatever was closed so far.
                var rules = new List<Rule>()
                {
                    new Rule(XmlNodeType.Whitespace, () =>
                    {
                        return true;
                    }),

                    new Rule(XmlNodeType.Comment, () =>
                    {
                        return true;
                    }),

                    new Rule(XmlNodeType.XmlDeclaration, () =>
                    {
                        return true;
                    }),

                    new Rule(XmlNodeType.Element, () =>
                    {
                        // The name, namespace and IsEmptyElement are captured before the attribute
                        // loop, because MoveToAttribute moves the reader onto attributes and these
                        // properties then describe the attribute.
                        var localName = xmt.LocalName;
                        var namespaceUri = xmt.NamespaceURI;
                        DomNamespace nameNamespace;

                        if (!string.IsNullOrEmpty(namespaceUri))
                        {
                            nameNamespace = DomNamespace.Get(namespaceUri);
                        }
                        else
                        {
                            nameNamespace = DomNamespace.None;
                        }

                        var attributes = new List<KeyValuePair<DomName, string>>();
                        var isEmpty = xmt.IsEmptyElement;

                        if (xmt.HasAttributes)
                        {
                            for (var i = 0; i < xmt.AttributeCount; i++)
                            {
                                xmt.MoveToAttribute(i);

                                // Drops the default declaration xmlns="..." by its local name. The
                                // prefix check below drops xmlns:p="..." declarations.
                                if (!xmt.LocalName.Equals(XmlnsPrefix, StringComparison.Ordinal))
                                {
                                    DomNamespace namespaceNamespace;

                                    namespaceUri = xmt.NamespaceURI;

                                    if (!string.IsNullOrEmpty(namespaceUri))
                                    {
                                        namespaceNamespace = DomNamespace.Get(namespaceUri);
                                    }
                                    else
                                    {
                                        namespaceNamespace = DomNamespace.None;
                                    }

                                    // Skip the xmlns* global attributes, as they should not be written to the DOM.
                                    if (!xmt.Prefix.Equals(XmlnsPrefix, StringComparison.Ordinal))
                                    {
                                        attributes.Add(new KeyValuePair<DomName, string>(namespaceNamespace.GetName(xmt.LocalName), xmt.Value));
                                    }
                                }
                            }
                        }

                        nodes.Push(new XmlTagData
                        {
                            Name = nameNamespace.GetName(localName),
                            Attributes = new OneToOneOrderedDictionary<DomName, string>(attributes),
                            Children = new List<DomNode>()
                        });

                        // A self-closing element produces no EndElement node, so it is popped and
                        // built here at once. Its fresh entry has neither text nor children.
                        if (isEmpty == true)
                        {
                            var node = nodes.Pop();
                            DomNode domNode = null;

                            if (node.Content == null && node.Children.Count == 0)
                            {
                                // Empty element.
                                domNode = new DomNode(node.Name, node.Attributes);
                            }
                            else if (node.Content == null)
                            {
                                // Children, but no contents.
                                domNode = new DomNode(node.Name, node.Attributes, node.Children);
                            }
                            else
                            {
                                // Contents, but no children (text).
                                domNode = new DomNode(node.Name, node.Attributes, node.Content);
                            }

                            // The root has no parent entry and is kept only through lastNode.
                            if (nodes.Count > 0)
                            {
                                nodes.Peek().Children.Add(domNode);
                            }

                            lastNode = domNode;
                        }

                        return true;
                    }),

                    new Rule(XmlNodeType.EndElement, () =>
                    {
                        var node = nodes.Pop();
                        DomNode domNode = null;

                        // When an element had both text and child elements, the text branch is
                        // taken and the collected children are not passed on.
                        if (node.Content == null && node.Children.Count == 0)
                        {
                            // Empty element.
                            domNode = new DomNode(node.Name, node.Attributes);
                        }
                        else if (node.Content == null)
                        {
                            // Children, but no contents.
                            domNode = new DomNode(node.Name, node.Attributes, node.Children);
                        }
                        else
                        {
                            // Contents, but no children (text).
                            domNode = new DomNode(node.Name, node.Attributes, node.Content);
                        }

                        if (nodes.Count > 0)
                        {
                            nodes.Peek().Children.Add(domNode);
                        }

                        // Overwritten on every close, so after the root closes it holds the root.
                        lastNode = domNode;

                        return true;
                    }),

                    new Rule(XmlNodeType.Text, () =>
                    {
                        // Each text node replaces the element's earlier text, so text split by a
                        // comment keeps only its last part.
                        nodes.Peek().Content = xmt.Value;
                        return true;
                    })
                };

                while (xmt.Read())
                {
                    // A linear lookup over the rule table. A handler that returned false would
                    // also end the loop.
                    var rule = rules.Where(t => t.NodeType == xmt.NodeType).FirstOrDefault();

                    if (rule == null || rule.Handler() == false)
                    {
                        break;
                    }
                }
            }

            return lastNode;
        }

        public static void Write(DomNode node, Stream stream, IOneToOneDictionary<DomNamespace, string> namespacePrefixes, bool prettyPrint = false)
        {
            // Leaves the stream open, writes UTF-8 without a byte order mark, omits the XML
            // declaration, and indents with three spaces only when prettyPrint is set.
            var settings = new XmlWriterSettings()
            {
                CloseOutput = false,
                Encoding = TextEncodings.UTF8WithoutByteOrderMark,
                Indent = prettyPrint,
                IndentChars = prettyPrint == true ? "   " : string.Empty,
                OmitXmlDeclaration = true
            };

            Write(node, stream, namespacePrefixes, settings);
        }

        public static void Write(DomNode node, Stream stream, IOneToOneDictionary<DomNamespace, string> namespacePrefixes, XmlWriterSettings settings)
        {
            var localName = node.Name;
            var effectiveNamespace = node.EffectiveNamespace;

            using (var xmt = XmlWriter.Create(stream, settings))
            {
                if (effectiveNamespace != DomNamespace.None)
                {
                    xmt.WriteStartElement(localName, effectiveNamespace.Name);
                }
                else
                {
                    xmt.WriteStartElement(localName);
                }

                WriteAttributes(xmt, node.Attributes, namespacePrefixes);

                // Each prefixed namespace is declared on the root, so descendants in that
                // namespace can reuse the prefix. Entries whose prefix IsEmpty reports are
                // skipped. Attributes and declarations must come before WriteContent, because
                // XmlWriter accepts attributes only before content.
                foreach (var pair in namespacePrefixes)
                {
                    var prefix = pair.Value;

                    if (prefix.IsEmpty() == false)
                    {
                        xmt.WriteAttributeString(XmlnsPrefix, prefix, null, pair.Key.Name);
                    }
                }

                WriteContent(xmt, node.Content, namespacePrefixes);

                // Disposing the writer when the using block ends flushes the output to the stream.
                xmt.WriteEndElement();
            }
        }



        /// <summary>
        /// Namespaced attributes use the mapped prefix when there is one. Otherwise XmlWriter finds
        /// or generates a prefix for the namespace. Attributes without a namespace get no prefix.
        /// </summary>
        private static void WriteAttributes(XmlWriter xmlWriter, DomNodeAttributesCollection attributes, IOneToOneDictionary<DomNamespace, string> namespacePrefixes)
        {
            foreach (var pair in attributes)
            {
                string prefix;

                if (pair.Key.HasNamespace == true)
                {
                    if (namespacePrefixes.TryGetValue(pair.Key.Namespace, out prefix))
                    {
                        xmlWriter.WriteAttributeString(prefix, pair.Key.LocalName, pair.Key.Namespace.Name, pair.Value);
                    }
                    else
                    {
                        xmlWriter.WriteAttributeString(pair.Key.LocalName, pair.Key.Namespace.Name, pair.Value);
                    }
                }
                else
                {
                    xmlWriter.WriteAttributeString(pair.Key.LocalName, null, pair.Value);
                }
            }
        }

        private static void WriteContent(XmlWriter xmlWriter, DomNodeContent content, IOneToOneDictionary<DomNamespace, string> namespacePrefixes)
        {
            // Child nodes take precedence over text, so text is written only when there are no
            // children. WriteString escapes markup characters.
            if (content.Count > 0)
            {
                foreach (var node in content)
                {
                    WriteNode(xmlWriter, node, namespacePrefixes);
                }
            }
            else if (content.Text != null)
            {
                xmlWriter.WriteString(content.Text);
            }
        }

        /// <summary>
        /// Writes one element and recurses back through WriteContent, so the recursion depth
        /// follows the tree depth.
        /// </summary>
        private static void WriteNode(XmlWriter xmlWriter, DomNode node, IOneToOneDictionary<DomNamespace, string> namespacePrefixes)
        {
            if (node.DomName.HasNamespace == true)
            {
                if (node.DomName.Namespace == DomNamespace.Inherit)
                {
                    // With no namespace argument, XmlWriter places the element in the default
                    // namespace currently in scope.
                    xmlWriter.WriteStartElement(node.Name);
                }
                else
                {
                    xmlWriter.WriteStartElement(node.Name, node.DomName.Namespace.Name);
                }
            }
            else
            {
                // An empty namespace puts the element in no namespace, and XmlWriter undeclares a
                // default namespace if one is in scope.
                xmlWriter.WriteStartElement(string.Empty, node.Name, string.Empty);
            }

            WriteAttributes(xmlWriter, node.Attributes, namespacePrefixes);
            WriteContent(xmlWriter, node.Content, namespacePrefixes);

            xmlWriter.WriteEndElement();
        }



        /// <summary>
        /// Mutable state for an element between its start and end tags. Content holds its last text
        /// node, and Children holds the DomNodes closed inside it.
        /// </summary>
        private class XmlTagData
        {
            public DomName Name { get; set; }
            public OneToOneOrderedDictionary<DomName, string> Attributes { get; set; }
            public List<DomNode> Children { get; set; }
            public string Content { get; set; }
        }

        /// <summary>
        /// Pairs a node type with the handler that the read loop runs for it. A false return stops
        /// reading.
        /// </summary>
        private class Rule
        {
            public XmlNodeType NodeType { get; }
            public Func<bool> Handler { get; }

            public Rule(XmlNodeType nodeType, Func<bool> handler)
            {
                this.NodeType = nodeType;
                this.Handler = handler;
            }
        }
    }
}
