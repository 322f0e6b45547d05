/*
 * Decides whether a setup prerequisite message applies by having the engine evaluate a condition
 * string, and renders that message as WPF flow blocks. RunCheck must run before IsApplicable,
 * which returns only the stored result. GetHtmlToXamlMessageBlocks fills placeholders in the
 * message from a replacement string, then converts the HTML to XAML.
 */
using System;
using System.Linq;
using System.Windows.Documents;
using System.Windows.Markup;
using JALBERIO.Setup.Stick.Helpers;

namespace JALBERIO.Setup.Stick.PrerequisiteConditions
{
    public class ConditionalMessage : IPrerequisite
    {
        private readonly ILog log;
        private readonly IEngine engine;
        private readonly string condition;
        private string message;
        private readonly string messageReplacementDictionary;
        private readonly bool messageContainsHtml;

        /// <summary>
        /// Result of the last RunCheck; false until RunCheck has been called.
        /// </summary>
        private bool isApplicable;

        public ConditionalMessage(ILog log, IEngine engine, string condition, string message, string messageReplacementDictionary = null, bool messageContainsHtml = false)
        {
            this.log = log;
            this.engine = engine;
            this.condition = condition;
            this.message = message;
            this.messageReplacementDictionary = messageReplacementDictionary;
            this.messageContainsHtml = messageContainsHtml;
        }

        public void RunCheck()
        {
            this.log.LogMessage($"Evaluating condition: {this.condition}");
            this.isApplicable = this.engine.EvaluateCondition(this.condition);
        }

        public bool IsApplicable()
        {
            return this.isApplicable;
        }

        public bool ContainsHtml()
        {
            return this.messageContainsHtml;
        }

        public Block[] GetMessageBlocks()
        {
            return new[] { PrerequisiteConstants.StandardParagraph(this.message) };
        }

        public BlockCollection GetHtmlToXamlMessageBlocks()
        {
            // Entries are separated by '_', each written as key=value, e.g. "ver=ProductVersion".
            foreach (var dictionary in this.messageReplacementDictionary.Split('_'))
            {
                var valuePair = dictionary.Split('=');
                // If the value names an engine string variable, that variable's content is used
                // instead.
                if (this.engine.StringVariables.Contains(valuePair[1]))
                    valuePair[1] = this.engine.StringVariables[valuePair[1]];

                if (Version.TryParse(valuePair[1], out var version))
                {
                    valuePair[1] = $"{version.Major}.{version.Minor}";
                }

                // Replaces "{key}" and overwrites the field, so a later call starts from the
                // already substituted text.
                this.message = this.message.Replace($"{{{valuePair[0]}}}", valuePair[1]); 
            }
            var blocks = ((FlowDocument)XamlReader.Parse(
                    HtmlToXamlConverter.ConvertHtmlToXaml(this.message, true))).Blocks;

           
            return blocks;
        }
    }
}
