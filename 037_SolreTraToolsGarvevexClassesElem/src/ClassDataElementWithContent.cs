/*
 * Base for elements that carry a text payload, read from the node's content when parsed or passed
 * in directly when built in code together with a parent future.
 */
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Useful.DataStructures;
namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    public abstract class ClassDataElementWithContent : ClassDataElement
    {
        public string Content { get; set; }

        public ClassDataElementWithContent(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            this.Content = node.Content.Text;
        }

        public ClassDataElementWithContent(out Future<ClassDataElement> parentFuture, string content) : base(out parentFuture)
        {
            this.Content = content;
        }
    }
}
