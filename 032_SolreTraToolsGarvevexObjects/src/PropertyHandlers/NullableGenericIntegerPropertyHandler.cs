/*
 * Validates a nullable integer property against a numeric range and returns the problems as a list
 * of error failures instead of throwing. Each limit comes from a sibling property of the parent
 * object named by the range, or else from the range's own fixed limit. A value above the high
 * limit, below the low limit, or equal to zero where zero is forbidden adds one failure each. Any
 * failure tied to a known limit carries a suggestion whose action writes that limit back into
 * Value.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// defines the <see cref="NullableGenericIntegerPropertyHandler{T, TObjectElementValue}" />.
    /// </summary>
    /// <typeparam name="T"> .</typeparam>
    /// <typeparam name="TObjectElementValue"> .</typeparam>
    public abstract class NullableGenericIntegerPropertyHandler<T, TObjectElementValue> : NullableGenericPropertyHandler<T, TObjectElementValue, SolreTra.Tools.Garvevex.Classes.Elements.NumericProperty> where TObjectElementValue : SolreTra.Tools.Garvevex.Objects.Elements.ObjectElement, SolreTra.Tools.Garvevex.Objects.Elements.IValue
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NullableGenericIntegerPropertyHandler{T, TObjectElementValue}" /> class.
        /// </summary>
        /// <param name="parentHandler"> .</param>
        /// <param name="property"> .</param>
        /// <param name="indexer"> .</param>
        /// <param name="valueContainer"> .</param>
        /// <param name="defaultValueFunc"> .</param>
        /// <param name="state"> .</param>
        public NullableGenericIntegerPropertyHandler(PropertyHandler parentHandler, SolreTra.Tools.Garvevex.Classes.Elements.IProperty property, int indexer, SolreTra.Tools.Garvevex.Objects.Elements.IValueContainer valueContainer, System.Func<int, T> defaultValueFunc, SolreTra.Tools.Garvevex.Objects.Global.State state) : base(parentHandler, property, indexer, valueContainer, defaultValueFunc, state)
        {
        }
        /// <summary>
        /// The ValidateDataType.
        /// </summary>
        /// <returns>The <see cref="System.Collections.Generic.List{SolreTra.Tools.Validations.Failure}" />.</returns>
        protected override System.Collections.Generic.List<SolreTra.Tools.Validations.Failure> ValidateDataType()
        {
            // An empty list means the value passed; when the property has no Range, no checks run
            // and the list is returned empty.
            var fResult = new System.Collections.Generic.List<SolreTra.Tools.Validations.Failure>();
            var fProperty = this.Property;
            if (fProperty?.Range != null)
            {
                var fHLimitPropId = fProperty.Range.HighLimitPropertyId;
                var fLLimitPropId = fProperty.Range.LowLimitPropertyId;
                var fZeroAllowed = fProperty.Range.ZeroAllowed;
                var fParentObject = this.GetParentObject();
                // A limit property id takes precedence, so the limit tracks the current value of
                // another property of the parent object; dynamic lets the comparisons below work
                // with whichever numeric type the limit and T hold.
                dynamic fHLimit = fHLimitPropId.HasValue ? fParentObject.Properties[fHLimitPropId.Value].Value : null;
                dynamic fLLimit = fLLimitPropId.HasValue ? fParentObject.Properties[fLLimitPropId.Value].Value : null;
                // A null from the linked property, or no linked id at all, falls back to the fixed
                // limit from the range definition.
                if (fHLimit == null) fHLimit = fProperty.Range.HighLimit.AsDynamic;
                if (fLLimit == null) fLLimit = fProperty.Range.LowLimit.AsDynamic;
                // The comparison is strict, so a value equal to the limit passes: with a high
                // limit of 10, a value of 12 fails and 10 does not. A null value or a null limit
                // skips the check.
                if (fHLimit != null && this.Value != null && fHLimit < this.Value)
                {
                    var fHighFailure = new SolreTra.Tools.Validations.Failure("failure.numeric.range.high.limit.exceeded", SolreTra.Tools.Validations.Severity.Error, State.Strings, this, fHLimit);
                    // The action captures the limit as evaluated now and converts it with
                    // Convert.ChangeType to the value's runtime type before the cast to T, since
                    // the dynamic limit may be a different numeric type.
                    fHighFailure.AddSuggestions(new SolreTra.Tools.Validations.Suggestion[] { new SolreTra.Tools.Validations.Suggestion("suggestion.numeric.range.set.value.to.high.limit", State.Strings, new System.Action(() => this.Value = (T)System.Convert.ChangeType(fHLimit, this.Value.GetType())), fHLimit) });
                    fResult.Add(fHighFailure);
                }
                // This mirrors the high check: with a low limit of 5, a value of 3 fails and 5
                // passes.
                if (fLLimit != null && this.Value != null && fLLimit > this.Value)
                {
                    var fLowFailure = new SolreTra.Tools.Validations.Failure("failure.numeric.range.low.limit.exceeded", SolreTra.Tools.Validations.Severity.Error, State.Strings, this, fLLimit);
                    fLowFailure.AddSuggestions(new SolreTra.Tools.Validations.Suggestion[] { new SolreTra.Tools.Validations.Suggestion("suggestion.numeric.range.set.value.to.low.limit", State.Strings, new System.Action(() => this.Value = (T)System.Convert.ChangeType(fLLimit, this.Value.GetType())), fLLimit) });
                    fResult.Add(fLowFailure);
                }
                // A null value is empty, not zero, so it is not reported when zero is forbidden.
                if (fZeroAllowed.HasValue && !fZeroAllowed.Value && this.Value != null && System.Convert.ToInt64(this.Value) == 0)
                {
                    // This is reached only when ZeroAllowed is explicitly false, since a null
                    // ZeroAllowed sets no rule; Convert.ToInt64 lets the zero test work for any
                    // integer type.
                    var fFailure = new SolreTra.Tools.Validations.Failure("failure.numeric.range.zero.not.allowed", SolreTra.Tools.Validations.Severity.Error, State.Strings, this);
                    // The only fix offered is moving to the low limit, so without a known low
                    // limit this failure has no suggestion.
                    if (fLLimit != null)
                    {
                        // When Value is null as the action runs, the conversion target falls back
                        // to the underlying type of a nullable T, or to T itself.
                        fFailure.AddSuggestions(new SolreTra.Tools.Validations.Suggestion[] { new SolreTra.Tools.Validations.Suggestion("suggestion.numeric.range.set.value.to.low.limit", State.Strings, new System.Action(() => this.Value = (T)System.Convert.ChangeType(fLLimit, this.Value?.GetType() ?? System.Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T))), fLLimit) });
                    }
                    fResult.Add(fFailure);
                }
            }
            return fResult;
        }
    }
}
