/*
 * Converts between a string and its String object element, whose content is the string itself, and
 * checks the value against the class property. The default is the content of the class-side
 * default String element, or an empty string. A null value is written as empty text. Validation
 * reports a null value first and stops there; otherwise it checks the length against the
 * property's Size, and each failure carries a suggestion that can repair the value.
 */
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class StringPropertyHandler : GenericPropertyHandler<string, Elements.String, Classes.Elements.StringProperty>
    {
        /// <summary>
        /// If the default element for index i is not a String element, or its content is null, the
        /// default becomes "".
        /// </summary>
        public StringPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.String>()?.Content ?? "", state)
        {
        }

        public StringPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) : base(parentHandler, property, indexer, objectValue, _ => "", state)
        {
        }

        protected override Elements.String CreateElement(IValueParent parentContainer, string value)
        {
            var e = new Elements.String(parentContainer?.AsObjectElement(), State);

            this.ValueToElementState(value).Restore(e);

            if (parentContainer != null)
            {
                parentContainer.Value = e;
            }

            return e;
        }

        protected override ElementState ValueToElementState(string value)
        {
            // Mapping null to "" keeps element content non-null, so a value set to null reads back
            // as "" rather than null.
            if (value == null)
            {
                return new ElementState("");
            }

            return new ElementState(value);
        }

        protected override string ElementToValue(ObjectElementWithContent content)
        {
            return content.Content;
        }

        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();

            var stringProp = Property;

            // A missing property is treated as broken class data and throws, not as a validation
            // failure.
            if (stringProp == null) { throw new System.Exception("Missing expected stringProp element in class data."); }

            if (Value == null)
            {
                var failure = new Failure("failure.null.in.nonnullable", Severity.Error, State.Strings, this);
                failure.AddSuggestions(new Suggestion("suggestion.set.empty.string", State.Strings, () => Value = ""));
                failures.Add(failure);
                // The early return keeps the size check below from reading Length on a null value.
                return failures;
            }


            if (Value != null)
            {
                // A null Size means no length limit. For example, with Size 5 and Value "abcdefg"
                // the failure gets 5 and 7, and the suggestion offers "abcde".
                if (stringProp.Size != null && stringProp.Size < Value.Length)
                {
                    var failure = new Failure("failure.size.exceeded", Severity.Error, State.Strings, this, stringProp.Size, Value.Length);
                    // The truncated text passed for display is computed now, but the action takes
                    // Substring of Value again when it is applied.
                    failure.AddSuggestions(new Suggestion("suggestion.size.truncate", State.Strings, () => Value = Value.Substring(0, stringProp.Size.Value), stringProp.Size, Value.Substring(0, stringProp.Size.Value)));
                    failures.Add(failure);
                }
            }

            return failures;
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.String;
    }
}
