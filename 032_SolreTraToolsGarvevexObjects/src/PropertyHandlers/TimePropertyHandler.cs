/*
 * Converts between a Time value and its Time object element, storing the text from Time.ToString
 * and reading it back with Time.Parse(...).Value. The default is the parsed content of the
 * class-side default Time element, or Time.Zero. Validation makes two passes. The first reports
 * segments that are null when the property requires them. The second reports segments that are set
 * but out of range. Each failure offers a suggestion that rebuilds the Time with only that segment
 * replaced: the current clock hour, minute or second, or 0 for hundredths.
 */
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    public class TimePropertyHandler : GenericPropertyHandler<Time, Elements.Time, TimeProperty>
    {
        public TimePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer, objectValue, i =>
        {
            // When the default element for index i is not a Time element, As yields null and the
            // default is Time.Zero.
            var t = defaultElementFunc(i).As<Classes.Elements.Time>();
            if (t == null) { return Time.Zero; }

            // The default element's content goes through the same Parse(...).Value path used by
            // ElementToValue.
            return Time.Parse(t.Content).Value;
        }, state)
        {
        }

        public TimePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state) : base(parentHandler, property, indexer, objectValue, _ => Time.Zero, state)
        {
        }

        protected override Elements.Time CreateElement(IValueParent parentContainer, Time value)
        {
            // As in the other handlers, a null parentContainer yields an element that is not
            // attached to anything.
            var e = new Elements.Time(parentContainer?.AsObjectElement(), State);

            this.ValueToElementState(value).Restore(e);

            if (parentContainer != null)
            {
                parentContainer.Value = e;
            }

            return e;
        }

        protected override ElementState ValueToElementState(Time value)
        {
            // This text must round-trip, since ElementToValue rebuilds the value with Time.Parse
            // on it.
            return new ElementState(value.ToString());
        }

        protected override Time ElementToValue(ObjectElementWithContent content)
        {
            return Time.Parse(content.Content).Value;
        }

        protected override List<Failure> ValidateDataType()
        {
            var failures = new List<Failure>();
            var timeProperty = Property;

            // A null property makes every segment optional, so the missing-segment checks below
            // raise nothing.
            var allowNoHour = timeProperty?.AllowNoHour ?? true;
            var allowNoMinute = timeProperty?.AllowNoMinute ?? true;
            var allowNoSecond = timeProperty?.AllowNoSecond ?? true;
            var allowNoHundredthsOfASecond = timeProperty?.AllowNoHundredthsOfASecond ?? true;

            // Checking for missing segments only if they are required
            if (!allowNoHour && Value.Hours == null)
            {
                var failure = new Failure("failure.time.hour.missing.value", Severity.Error, State.Strings, this, Value.ToString());
                // The hour is captured when validation runs, not when the suggestion is applied,
                // so the displayed value and the applied value are the same number.
                var hour = System.DateTime.Now.Hour;
                // The action reads Value when it runs, so the other segments are kept as they are
                // at that moment and only Hours changes.
                failure.AddSuggestions(new Suggestion("suggestion.time.hour.replace", State.Strings, () => { Value = new Time((byte?)hour, Value.Minutes, Value.Seconds, Value.Hundredths); }, hour));
                failures.Add(failure);
            }
            if (!allowNoMinute && Value.Minutes == null)
            {
                var failure = new Failure("failure.time.minute.missing.value", Severity.Error, State.Strings, this, Value.ToString());
                var minute = System.DateTime.Now.Minute;
                // Same pattern as the hour case: the minute is read from the clock now and reused
                // when the suggestion is applied.
                failure.AddSuggestions(new Suggestion("suggestion.time.minute.replace", State.Strings, () => { Value = new Time(Value.Hours, (byte?)minute, Value.Seconds, Value.Hundredths); }, minute));
                failures.Add(failure);
            }
            if (!allowNoSecond && Value.Seconds == null)
            {
                var failure = new Failure("failure.time.seconds.missing.value", Severity.Error, State.Strings, this, Value.ToString());
                var second = System.DateTime.Now.Second;
                // The second is likewise captured at validation time and both shown and applied by
                // the suggestion.
                failure.AddSuggestions(new Suggestion("suggestion.time.second.replace", State.Strings, () => { Value = new Time(Value.Hours, Value.Minutes, (byte?)second, Value.Hundredths); }, second));
                failures.Add(failure);
            }
            if (!allowNoHundredthsOfASecond && Value.Hundredths == null)
            {
                var failure = new Failure("failure.time.hundredths.missing.value", Severity.Error, State.Strings, this, Value.ToString());
                // Hundredths are filled with a fixed 0, not with a clock reading.
                failure.AddSuggestions(new Suggestion("suggestion.time.hundredths.replace", State.Strings, () => { Value = new Time(Value.Hours, Value.Minutes, Value.Seconds, (byte?)0); }, 0));
                failures.Add(failure);
            }

            // checking for specified segments execeeding the allowed ranges.  Normally this would not be checked here.  .Net does a good job for working with a Time as part of DateTime.
            // However we don't have a DateTime, and the values can be null (those cases are covered in the blocks above).  These aren't caused by the property format but it can't hurt...
            if (Value.Hours != null && ((int?)Value.Hours < 0 || (int?)Value.Hours >= 24))
            {
                // Range is 0 to 23: an hour of 24 is reported, 23 passes.
                var failure = new Failure("failure.time.hour.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
                var hour = System.DateTime.Now.Hour;
                failure.AddSuggestions(new Suggestion("suggestion.time.hour.replace", State.Strings, () => { Value = new Time((byte?)hour, Value.Minutes, Value.Seconds, Value.Hundredths); }, hour));
                failures.Add(failure);
            }
            // Minutes must lie between 0 and 59, so 60 is reported.
            if (Value.Minutes != null && ((int?)Value.Minutes < 0 || (int?)Value.Minutes > 59))
            {
                var failure = new Failure("failure.time.minute.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
                var minute = System.DateTime.Now.Minute;
                failure.AddSuggestions(new Suggestion("suggestion.time.minute.replace", State.Strings, () => { Value = new Time(Value.Hours, (byte?)minute, Value.Seconds, Value.Hundredths); }, minute));
                failures.Add(failure);
            }
            // Seconds follow the same 0 to 59 range as minutes.
            if (Value.Seconds != null && ((int?)Value.Seconds < 0 || (int?)Value.Seconds > 59))
            {
                var failure = new Failure("failure.time.second.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
                var second = System.DateTime.Now.Second;
                failure.AddSuggestions(new Suggestion("suggestion.time.second.replace", State.Strings, () => { Value = new Time(Value.Hours, Value.Minutes, (byte?)second, Value.Hundredths); }, second));
                failures.Add(failure);
            }
            // Hundredths must lie between 0 and 99; the suggestion resets them to 0.
            if (Value.Hundredths != null && ((int?)Value.Hundredths < 0 || (int?)Value.Hundredths > 99))
            {
                var failure = new Failure("failure.time.hundredths.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
                failure.AddSuggestions(new Suggestion("suggestion.time.hundreths.replace", State.Strings, () => { Value = new Time(Value.Hours, Value.Minutes, Value.Seconds, (byte?)0); }));
                failures.Add(failure);
            }

            // A segment can produce a missing-segment failure or a range failure, never both,
            // because each range check skips null segments.
            return failures;
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Time;
    }
}
