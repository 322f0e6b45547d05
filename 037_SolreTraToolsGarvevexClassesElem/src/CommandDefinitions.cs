/*
 * Holds a list of commands, parsed from a node's children or copied from a given sequence, and
 * writes them back as child nodes in list order.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Classes.Helpers;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    [ElementName("commandDefns", false)]
    public class CommandDefinitions : ClassDataElement
    {
        public List<Command> Commands { get; private set; }

        public CommandDefinitions(out Future<ClassDataElement> parentFuture, IEnumerable<Command> commands) : base(out parentFuture)
        {
            // The sequence is copied into a new list, so later changes to the passed sequence
            // don't reach Commands; a null sequence throws.
            this.Commands = new List<Command>(commands);
        }

        public CommandDefinitions(ClassDataElement parent, DomNode node) : base(parent, node)
        {
            var commands = new List<Command>();
            foreach (var command in node.Content)
            {
                // Children whose registered type isn't exactly Command come back null and are
                // dropped; unknown names throw.
                var commandInstance = ClassDataElementFactory.Create<Command>(this, command);
                if (commandInstance != null)
                {
                    commands.Add(commandInstance);
                }
            }
            this.Commands = commands;
        }

        public override DomNode ToNode()
        {
            return new DomNode(DomConstants.JalberioNamespace + this.ElementName, this.Attributes, this.Commands.Select(c => c.ToNode()));
        }
    }
}
