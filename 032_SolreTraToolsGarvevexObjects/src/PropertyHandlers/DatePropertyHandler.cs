/*
 * Maps a property's value between Date values and Date elements, and checks that value against the
 * property's rules. A value goes into an element as an ElementState holding Date.ToString() text
 * and comes back out through Date.Parse, so those two calls must agree on the text format.
 * ValidateDataType first reports parts that are missing but not allowed to be, then reports parts
 * outside fixed ranges. Each failure carries one suggestion that, when applied, rewrites only that
 * part of Value with today's matching component.
 */
using System;
using System.Collections.Generic;

using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Validations;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;


namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
	public class DatePropertyHandler : GenericPropertyHandler<Date, Elements.Date, DateProperty>
	{
		/// <summary>
		/// The default for slot i is the Date parsed from the content of the default element for
		/// that slot; if that element is not a Classes.Elements.Date, the default is default(Date).
		/// </summary>
		public DatePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue,
			Func<int, IValue> defaultElementFunc, State state)
			: base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.Date>() is Classes.Elements.Date element ? Date.Parse(element.Content).Value : default, state)
		{}

		/// <summary>
		/// With no default-element source, every slot defaults to default(Date).
		/// </summary>
		public DatePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue,
			State state)
			: base(parentHandler, property, indexer, objectValue, i => default, state)
		{}

		protected override Elements.Date CreateElement(IValueParent parentContainer, Date value)
		{
			// Without a parent container, the element is built with a null object element and is
			// left unattached.
			var result = new Elements.Date(parentContainer?.AsObjectElement(), State);
			// The element's content is filled from the value's text form, the same text that
			// ElementToValue later parses.
			ValueToElementState(value).Restore(result);
			if(parentContainer != null)
				parentContainer.Value = result;

			return result;
		}

		protected override ElementState ValueToElementState(Date value)
		{
			return new ElementState(value.ToString());
		}
		protected override Date ElementToValue(ObjectElementWithContent content)
		{
			return Date.Parse(content.Content).Value;
		}

		protected override List<Failure> ValidateDataType()
		{
			var result = new List<Failure>();

			// When Property is null, year, month and day-of-month are required, but day-of-week
			// stays optional because its fallback is true.
			var allowNoYear = Property?.AllowNoYear ?? false;
			var allowNoMonth = Property?.AllowNoMonth ?? false;
			var allowNoDayMonth = Property?.AllowNoDayMonth ?? false;
			var allowNoDayWeek = Property?.AllowNoDayWeek ?? true;

			if(!allowNoYear && !Value.Year.HasValue)
			{
				var failure = new Failure("failure.date.year.missing.value", Severity.Error, State.Strings, this, Value);
				var year = DateTime.Now.Year;
				// The year is read from the clock now, but Value is read when the suggestion runs,
				// so the other parts come from whatever Value holds at that time.
				failure.AddSuggestions( new Suggestion("suggestion.date.year.replace", State.Strings, () => Value = new Date((ushort)year, Value.Month, Value.Day, Value.DayOfWeek), year));
				result.Add(failure);
			}
			if(!allowNoMonth && !Value.Month.HasValue)
			{
				var failure = new Failure("failure.date.month.missing.value", Severity.Error, State.Strings, this, Value);
				var month = DateTime.Now.Month;
				failure.AddSuggestions( new Suggestion("suggestion.date.month.replace", State.Strings, () => Value = new Date(Value.Year, (byte)month, Value.Day, Value.DayOfWeek), month));
				result.Add(failure);
			}
			if(!allowNoDayMonth && !Value.Day.HasValue)
			{
				var failure = new Failure("failure.date.day.missing.value", Severity.Error, State.Strings, this, Value);
				var day = DateTime.Now.Day;
				failure.AddSuggestions( new Suggestion("suggestion.date.day.replace", State.Strings, () => Value = new Date(Value.Year, Value.Month, (byte)day, Value.DayOfWeek), day));
				result.Add(failure);
			}
			if(!allowNoDayWeek && !Value.DayOfWeek.HasValue)
			{
				var failure = new Failure("failure.date.day.of.week.missing.value", Severity.Error, State.Strings, this, Value);
				// DateTime.DayOfWeek numbers Sunday as 0, so Sunday becomes 7; this gives Monday=1
				// through Sunday=7, the same span that the range check further down accepts.
				var dayOfWeek = (int)DateTime.Now.DayOfWeek;
				if(dayOfWeek == 0)
					dayOfWeek = 7;
				failure.AddSuggestions( new Suggestion("suggestion.date.day.of.week.replace", State.Strings, () => Value = new Date(Value.Year, Value.Month, Value.Day, (byte)dayOfWeek), dayOfWeek));
				result.Add(failure);
			}

			// The range checks apply only to parts that are present, so a missing part never
			// raises an out-of-range failure. For example, year 1899 or 2156 fails here, while
			// 1900 and 2155 pass.
			if(Value.Year != null && (Value.Year < 1900 || Value.Year > 2155))
			{
				var failure = new Failure("failure.date.year.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
				var year = DateTime.Now.Year;
				failure.AddSuggestions( new Suggestion("suggestion.date.year.replace", State.Strings, () => Value = new Date((ushort)year, Value.Month, Value.Day, Value.DayOfWeek), year));
				result.Add(failure);
			}
			if(Value.Month != null && (Value.Month < 1 || Value.Month > 14))
			{
				var failure = new Failure("failure.date.month.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
				// The failure is added before its suggestion is attached; the list holds the same
				// object, so the suggestion still ends up on the listed failure.
				result.Add(failure);
				var month = DateTime.Now.Month;
				failure.AddSuggestions( new Suggestion("suggestion.date.month.replace", State.Strings, () => Value = new Date(Value.Year, (byte)month, Value.Day, Value.DayOfWeek), month));
			}
			if(Value.Day != null && (Value.Day < 1 || Value.Day > 32))
			{
				var failure = new Failure("failure.date.day.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
				result.Add(failure);
				var day = DateTime.Now.Day;
				failure.AddSuggestions( new Suggestion("suggestion.date.day.replace", State.Strings, () => Value = new Date(Value.Year, Value.Month, (byte)day, Value.DayOfWeek), day));
			}
			if(Value.DayOfWeek != null && (Value.DayOfWeek < 1 || Value.DayOfWeek > 7))
			{
				var failure = new Failure("failure.date.day.of.week.out.of.range", Severity.Error, State.Strings, this, Value.ToString());
				result.Add(failure);
				var dayOfWeek = (int)DateTime.Now.DayOfWeek;
				if(dayOfWeek == 0)
					dayOfWeek = 7;
				failure.AddSuggestions( new Suggestion("suggestion.date.day.of.week.replace", State.Strings, () => Value = new Date(Value.Year, Value.Month, Value.Day, (byte)dayOfWeek), dayOfWeek));
			}

			// An empty list means no rule was broken; several failures can come back for a single
			// value.
			return result;
		}

		public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Date;
	}
}
