/*
 * Range-checks a nullable floating-point property value and returns failures with fix-up
 * suggestions. ValidateDataType prefers the current values of sibling properties on the parent
 * object that the range names as limits, and falls back to the range's fixed limits. It then
 * reports a value above the high limit, below the low limit, or zero where zero is forbidden.
 * Limit comparisons use AreEqual, so a value past a limit by less than the DigitsOfPrecision
 * tolerance is not reported.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
  using Constants;
  using Elements;
  using Global;
  using System;
  using System.Collections.Generic;
  using Useful;
  using Validations;
  public abstract class NullableGenericFloatingPropertyHandler<T, TObjectElementValue> : NullableGenericPropertyHandler<T, TObjectElementValue, Classes.Elements.NumericProperty>
                                                                                        where TObjectElementValue : ObjectElement, IValue
  {
    /// <summary>
    /// Count of significant decimal digits that AreEqual treats as meaningful.
    /// </summary>
    protected abstract int DigitsOfPrecision { get; }

    #region Constructors/Destructors.

    public NullableGenericFloatingPropertyHandler(
      PropertyHandler parentHandler,
      Classes.Elements.IProperty property,
      int indexer,
      IValueContainer valueContainer,
      Func<int, T> defaultValueFunc,
      State state)
      : base(
        parentHandler,
        property,
        indexer,
        valueContainer,
        defaultValueFunc,
        state)
    { }

    #endregion

    #region Other Functions.

    /// <summary>
    /// Returns an empty list when no range is defined; more than one failure can apply to the same
    /// value.
    /// </summary>
    protected override List<Failure> ValidateDataType()
    {
      List<Failure> retVal = new List<Failure>();
      if (Property?.Range != null)
      {
        AttributeSet? highPropId = Property.Range.HighLimitPropertyId;
        AttributeSet? lowPropId = Property.Range.LowLimitPropertyId;
        bool? zeroAllowed = Property.Range.ZeroAllowed;
        var parentObj = GetParentObject();
        // A sibling property whose value is null counts as no limit here, so the fixed range limit
        // below is used instead.
        dynamic hLimit = highPropId.HasValue ? parentObj.Properties[highPropId.Value].Value : null;
        dynamic lLimit = lowPropId.HasValue ? parentObj.Properties[lowPropId.Value].Value : null;
        if (hLimit == null)
        {
          hLimit = Property.Range.HighLimit.AsDynamic;
        }
        if (lLimit == null)
        {
          lLimit = Property.Range.LowLimit.AsDynamic;
        }

        // The tolerance check stops rounding noise from flagging a value that matches the limit:
        // with three digits, limit 100 and value 100.05 give a tolerance of 0.10005, so there is
        // no failure.
        if (hLimit != null
            && Value != null
            && hLimit < Value
            && !AreEqual(hLimit, Convert.ToDouble(Value)))
        {
          Failure highLimitFailure = new Failure(
                "failure.numeric.range.high.limit.exceeded",
                Severity.Error,
                State.Strings,
                this,
                hLimit);
          // The fix converts the limit to the value's own runtime type before assigning it.
          highLimitFailure.AddSuggestions(new Suggestion("suggestion.numeric.range.set.value.to.high.limit", State.Strings, new Action(() => Value = Convert.ChangeType(hLimit, Value.GetType())), hLimit));
          retVal.Add(highLimitFailure);
        }
        if (lLimit != null
            && Value != null
            && lLimit > Value
            && !AreEqual(lLimit, Convert.ToDouble(Value)))
        {
          Failure lowLimitFailure = new Failure(
            "failure.numeric.range.low.limit.exceeded",
            Severity.Error,
            State.Strings,
            this,
            lLimit);
          lowLimitFailure.AddSuggestions(new Suggestion(
                                "suggestion.numeric.range.set.value.to.low.limit",
                                State.Strings,
                                new Action(() => Value = Convert.ChangeType(lLimit, Value.GetType())),
                                lLimit)
                             );
          retVal.Add(lowLimitFailure);
        }
        // Against zero, the tolerance is the value's magnitude times 10^-digits, which a positive
        // DigitsOfPrecision lets only exact zero meet.
        if (zeroAllowed.HasValue && !zeroAllowed.Value
                                 && Value != null && AreEqual(0, Convert.ToDouble(Value)))
        {
          Failure zeroFailure = new Failure(
              "failure.numeric.range.zero.not.allowed",
              Severity.Error,
              State.Strings,
              this);
          // Without a resolved low limit, this failure carries no suggestion.
          if (lLimit != null)
          {
            zeroFailure.AddSuggestions(new Suggestion(
                                "suggestion.numeric.range.set.value.to.low.limit",
                                State.Strings,
                                new Action(() => Value = Convert.ChangeType(lLimit, Value.GetType())),
                                lLimit)
                              );
          }
          retVal.Add(zeroFailure);
        }
      }
      return retVal;

    }

    #endregion

    #region Private Functions.

    private bool AreEqual(double d1, double d2)
    {
      // The tolerance is scaled by the larger magnitude, so closeness is judged in significant
      // digits rather than absolute units.
      var maxValue = Math.Max(Math.Abs(d1), Math.Abs(d2)) * Math.Pow(10, (double)-DigitsOfPrecision);
      return Math.Abs(d1 - d2) <= maxValue;
    }

    #endregion
  }
}
