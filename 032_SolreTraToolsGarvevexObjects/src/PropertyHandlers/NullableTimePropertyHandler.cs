/*
 * Maps a nullable Time value to and from its Elements.Time element and checks the value for
 * missing or out-of-range parts. The base handler supplies Value, State and Property and calls the
 * conversions defined here. A value goes to an element as its ToString text inside an
 * ElementState, and comes back through Time.Parse unless the element is marked Null. Validation
 * returns failures, each with a suggestion that rewrites Value when applied.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
	#region Using Directives

	using System;
	using System.Collections.Generic;

	using Classes.Elements;

	using Elements;

	using Global;

	using Text;

	using Validations;
	using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

	using Time = SolreTra.Tools.Garvevex.Objects.Time;

	#endregion

	public class NullableTimePropertyHandler : NullableGenericPropertyHandler<Time?, Elements.Time, TimeProperty>
	{
		/// <summary>
		/// The default for index i is built by converting that index's element to the classes-level
		/// Time and parsing its content.
		/// </summary>
		public NullableTimePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer,
		                                   IValueContainer objectValue, Func<int, IValue> defaultElementFunc, State state)
			: base(parentHandler, property, indexer, objectValue,
				   i =>
			       {
				       Classes.Elements.Time e = defaultElementFunc(i).As<Classes.Elements.Time>();

				       // A null result from As gives a null default instead of a parse of absent
				       // content.
				       return e == null ? (Time?)null : Time.Parse(e.Content);
			       }, state) { }

		public NullableTimePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
			: base(parentHandler, property, indexer, objectValue, _ => null, state) { }

		/// <summary>
		/// parentContainer may be null; the element then has no owning object element and is
		/// returned without being attached.
		/// </summary>
		protected override Elements.Time CreateElement(IValueParent parentContainer, Time? value)
		{
			var	val	= new Elements.Time(parentContainer?.AsObjectElement(), this.State);

			// The element is filled from the value's text before the parent is given it, so the
			// parent receives a populated element; a null value restores null text.
			ValueToElementState(value).Restore(val);

			if(parentContainer != null)
				parentContainer.Value	= val;

			return val;
		}
		protected override ElementState ValueToElementState(Time? value) { return new ElementState(value?.ToString()); }

		/// <summary>
		/// The Null flag wins over any content; otherwise the content text goes to Time.Parse
		/// unchanged.
		/// </summary>
		protected override Time? ElementToValue(ObjectElementWithContent content) { return content.Null ? (Time?)null : Time.Parse(content.Content); }

		/// <summary>
		/// All checks run in turn without stopping at the first, so one value can yield several
		/// failures, such as a missing minute together with an out-of-range hour.
		/// </summary>
		protected override List<Failure> ValidateDataType()
		{
			var	failures	= new List<Failure>();

			// A null value is never a data-type failure here; the empty list is returned.
			if(Value == null)
				return failures;

			// With no Property, hours, minutes and seconds are required but hundredths are
			// optional, because only the hundredths flag defaults to true.
			var	allowNoHour		= Property?.AllowNoHour ?? false;
			var	allowNoMinute	= Property?.AllowNoMinute ?? false;
			var	allowNoSecond	= Property?.AllowNoSecond ?? false;

			var	allowNoHundredthsOfASecond	= Property?.AllowNoHundredthsOfASecond ?? true;

			if(!allowNoHour && !Value.Value.Hours.HasValue)
			{
				var o	= new Failure("failure.time.hour.missing.value", Severity.Failure, State.Strings, this, Value.ToString());

				// The hour is read from the clock when validation runs, not when the suggestion is
				// applied; validating at 09:05 offers hour 9 even if it is applied later.
				var hr	= DateTime.Now.Hour;

				// The lambda reads Value again when applied, so it keeps the minutes, seconds and
				// hundredths held at that moment and replaces only the hour.
				o.AddSuggestions(new Suggestion("suggestion.time.hour.replace", State.Strings, () => Value = new Time((byte?)hr, Value.Value.Minutes, Value.Value.Seconds, Value.Value.Hundredths), hr));

				failures.Add(o);
			}

			if(!allowNoMinute && !Value.Value.Minutes.HasValue)
			{
				var o	= new Failure("failure.time.minute.missing.value", Severity.Failure, State.Strings, this, Value.ToString());

				var	min	= DateTime.Now.Minute;

				o.AddSuggestions(new Suggestion("suggestion.time.minute.replace", State.Strings, () => Value = new Time(Value.Value.Hours, (byte?)min, Value.Value.Seconds, Value.Value.Hundredths), min));

				failures.Add(o);
			}

			if(!allowNoSecond && !Value.Value.Seconds.HasValue)
			{
				var o	= new Failure("failure.time.seconds.missing.value", Severity.Failure, State.Strings, this, Value.ToString());

				var	s	= DateTime.Now.Second;

				o.AddSuggestions(new Suggestion("suggestion.time.second.replace", State.Strings, () => Value = new Time(Value.Value.Hours, Value.Value.Minutes, (byte?)s, Value.Value.Hundredths), s));

				failures.Add(o);
			}

			if(!allowNoHundredthsOfASecond && !Value.Value.Hundredths.HasValue)
			{
				var o	= new Failure("failure.time.hundredths.missing.value", Severity.Failure, State.Strings, this, Value.ToString());

				// Missing hundredths are filled with 0 rather than taken from the clock.
				o.AddSuggestions(new Suggestion("suggestion.time.hundredths.replace", State.Strings, () => Value = new Time(Value.Value.Hours, Value.Value.Minutes, Value.Value.Seconds, (byte?)0), 0));

				failures.Add(o);
			}

			// Range checks cover only parts that are present: hours 0 to 23, minutes and seconds 0
			// to 59, hundredths 0 to 99; an hour of 24 is reported here.
			if(Value.Value.Hours.HasValue && ((Value.Value.Hours < 0) || (Value.Value.Hours >= 24)))
			{
				var o = new Failure("failure.time.hour.out.of.range", Severity.Failure, State.Strings, this, Value.ToString());

				var hr = DateTime.Now.Hour;

				o.AddSuggestions(new Suggestion("suggestion.time.hour.replace", State.Strings, () => Value = new Time((byte?) hr, Value.Value.Minutes, Value.Value.Seconds, Value.Value.Hundredths), hr));

				failures.Add(o);
			}

			if(Value.Value.Minutes.HasValue && ((Value.Value.Minutes < 0) || (Value.Value.Minutes > 59)))
			{
				var o	= new Failure("failure.time.minute.out.of.range", Severity.Failure, State.Strings, this, Value.ToString());

				var min	= DateTime.Now.Minute;

				o.AddSuggestions(new Suggestion("suggestion.time.minute.replace", State.Strings, () => Value = new Time(Value.Value.Hours, (byte?)min, Value.Value.Seconds, Value.Value.Hundredths), min));

				failures.Add(o);
			}

			if(Value.Value.Seconds.HasValue && ((Value.Value.Seconds < 0) || (Value.Value.Seconds > 59)))
			{
				var o	= new Failure("failure.time.second.out.of.range", Severity.Failure, State.Strings, this, Value.ToString());

				var	s	= DateTime.Now.Second;

				o.AddSuggestions(new Suggestion("suggestion.time.second.replace", State.Strings, () => Value = new Time(Value.Value.Hours, Value.Value.Minutes, (byte?)s, Value.Value.Hundredths), s));

				failures.Add(o);
			}

			if(Value.Value.Hundredths.HasValue && ((Value.Value.Hundredths < 0) || (Value.Value.Hundredths > 99)))
			{
				var	o	= new Failure("failure.time.hundredths.out.of.range", Severity.Failure, State.Strings, this, Value.ToString());

				o.AddSuggestions(new Suggestion("suggestion.time.hundreths.replace", State.Strings, () => Value = new Time(Value.Value.Hours, Value.Value.Minutes, Value.Value.Seconds, (byte?)0), 0));

				failures.Add(o);
			}

			return failures;
		}

		public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.Date | PropertyHandlerTypes.ListOf;
	}
}
