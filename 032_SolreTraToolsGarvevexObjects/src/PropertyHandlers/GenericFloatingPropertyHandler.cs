/*
 * Checks a floating-point property's value against its numeric range and reports each breach as an
 * informational failure. Limits come from sibling properties of the parent object, or else from
 * the range's fixed limits. A limit counts as broken only when the approximate comparison in
 * AreEqual also says the two values differ. Each breach suggests setting the value to that limit.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
	public abstract class GenericFloatingPropertyHandler<T, TObjectElementValue> : GenericPropertyHandler<T, TObjectElementValue, NumericProperty> where TObjectElementValue : ObjectElement, IValue
	{
		/// <summary>
		/// Number of decimal digits that scales the relative tolerance in AreEqual.
		/// </summary>
		protected abstract int DigitsOfPrecision { get; }

		public GenericFloatingPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, Func<int, T> defaultValueFunc, State state) : base(parentHandler, property, indexer, valueContainer, defaultValueFunc, state) { }

		protected override List<Failure> ValidateDataType()
		{
			List<Failure> failures = new List<Failure>();

			NumericProperty property = Property;
			if (property?.Range != null)
			{
				var highLimitPropertyId = property.Range.HighLimitPropertyId;
				var lowLimitPropertyId = property.Range.LowLimitPropertyId;
				var zeroAllowed = property.Range.ZeroAllowed;

				var parent = GetParentObject();

				// A limit held by a sibling property wins over the fixed one. The fixed limit
				// below is used when the sibling id is unset or its value is null.
				dynamic hLimit = highLimitPropertyId != null ? parent.Properties[highLimitPropertyId.Value].Value : null;
				dynamic lLimit = lowLimitPropertyId != null ? parent.Properties[lowLimitPropertyId.Value].Value : null;

				if (hLimit == null) hLimit = property.Range.HighLimit.AsDynamic;
				if (lLimit == null) lLimit = property.Range.LowLimit.AsDynamic;

				// Values just past the limit pass. For example, with limit 10, value 10.00001 and
				// 4 digits, the tolerance is about 0.001, so no failure is added.
				if (hLimit != null && hLimit < Value && !AreEqual(hLimit, Convert.ToDouble(Value)))
				{
					Failure failure = new Failure("failure.numeric.range.high.limit.exceeded", Severity.Info, State.Strings, this, hLimit);
					// The limit is converted to the value's runtime type, so the stored value
					// keeps its numeric type.
					failure.AddSuggestions(new Suggestion("suggestion.numeric.range.set.value.to.high.limit", State.Strings, new Action(() => Value = Convert.ChangeType(hLimit, Value.GetType())), hLimit));
					failures.Add(failure);
				}

				if (lLimit != null && lLimit > Value && !AreEqual(lLimit, Convert.ToDouble(Value)))
				{
					Failure failure = new Failure("failure.numeric.range.low.limit.exceeded", Severity.Info, State.Strings, this, lLimit);
					failure.AddSuggestions(new Suggestion("suggestion.numeric.range.set.value.to.low.limit", State.Strings, new Action(() => Value = Convert.ChangeType(lLimit, Value.GetType())), lLimit));
					failures.Add(failure);
				}

				// The tolerance scales with the larger magnitude, so with positive precision only
				// an exact zero matches 0.
				if (zeroAllowed.HasValue && !zeroAllowed.Value && AreEqual(0, Convert.ToDouble(Value)))
				{
					Failure failure = new Failure("failure.numeric.range.zero.not.allowed", Severity.Info, State.Strings, this);
					if (lLimit != null)
					{
						failure.AddSuggestions(new Suggestion("suggestion.numeric.range.set.value.to.low.limit", State.Strings, new Action(() => Value = Convert.ChangeType(lLimit, Value.GetType())), lLimit));
					}
					failures.Add(failure);
				}
			}

			return failures;
		}

		bool AreEqual(double d1, double d2)
		{
			double epslion = Math.Max(Math.Abs(d1), Math.Abs(d2)) * Math.Pow(10, -DigitsOfPrecision);
			return Math.Abs(d1 - d2) <= epslion;
		}
	}
}
