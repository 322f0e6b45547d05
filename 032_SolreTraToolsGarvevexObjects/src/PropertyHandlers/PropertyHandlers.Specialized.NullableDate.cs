namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    using Classes.Elements;
    using Objects.Elements;
    using Validations;
    using System;
    using System.Collections.Generic;
    using Date = SolreTra.Tools.Garvevex.Objects.Date;

    /// <summary>
    /// This class is for handling Garvevex nullable Date values.
    /// </summary>
    public class NullableDatePropertyHandler : NullableGenericPropertyHandler<Date?, Elements.Date, DateProperty>
    {
        /// <summary>
        /// Instantiates a new instance of the <see cref="NullableDatePropertyHandler"/> class.
        /// </summary>
        /// <param name="parentHandler">The parent <see cref="PropertyHandler"/>.</param>
        /// <param name="property">The handled property.</param>
        /// <param name="indexer">The property indexer.</param>
        /// <param name="objectValue">The default value supplied by the class that this handler is being used to represent.</param>
        /// <param name="defaultElementFunc">The default element function.</param>
        /// <param name="state">The object state.</param>
        public NullableDatePropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property, int indexer, IValueContainer objectValue, System.Func<int, SolreTra.Tools.Garvevex.Classes.Elements.IValue> defaultElementFunc, SolreTra.Tools.Garvevex.Objects.Global.State state) : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<SolreTra.Tools.Garvevex.Classes.Elements.Date>() is SolreTra.Tools.Garvevex.Classes.Elements.Date element ? Date.Parse(element.Content) : (Date?)null, state)
        {
        }

        /// <summary>
        /// Instantiates a new instance of the <see cref="NullableDatePropertyHandler"/> class.
        /// </summary>
        /// <param name="parentHandler">The parent <see cref="PropertyHandler"/>.</param>
        /// <param name="property">The handled property.</param>
        /// <param name="indexer">The property indexer.</param>
        /// <param name="objectValue">The default value supplied by the class that this handler is being used to represent.</param>
        /// <param name="state">The object state.</param>
        public NullableDatePropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property, int indexer, IValueContainer objectValue, SolreTra.Tools.Garvevex.Objects.Global.State state) : base(parentHandler, property, indexer, objectValue, _ => default, state)
        {
        }

        /// <summary>
        /// Creates the <see cref="Elements.Date"/> from the value specified.
        /// </summary>
        /// <param name="parentContainer">The <see cref="IValueParent"/> which holds the element.</param>
        /// <param name="value">The value.</param>
        /// <returns>The <see cref="Elements.Date"/> value equivalent of the value passed in.</returns>
        protected override Elements.Date CreateElement(IValueParent parentContainer, Date? value)
        {
            // With no parent container the element is created detached, and the caller gets it
            // back without it being attached anywhere.
            var element = new Elements.Date(parentContainer?.AsObjectElement(), State);

            // The state is restored before the element is attached, so the parent never holds an
            // element without its content. A null value restores a null content string.
            this.ValueToElementState(value).Restore(element);

            if (parentContainer != null)
            {
                parentContainer.Value = element;
            }

            return element;
        }

        /// <summary>
        /// Converts a value to an <see cref="ElementState" />.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The created <see cref="ElementState" /> from the value specified.</returns>
        protected override SolreTra.Tools.Garvevex.Objects.Elements.ElementState ValueToElementState(Date? value) => new SolreTra.Tools.Garvevex.Objects.Elements.ElementState(value?.ToString());

        /// <summary>
        /// Converts an element to its appropriate value.
        /// </summary>
        /// <param name="content">The element content.</param>
        /// <returns>The value from the supplied element.</returns>
        protected override Date? ElementToValue(SolreTra.Tools.Garvevex.Objects.Elements.ObjectElementWithContent content) => content.Null ? (Date?)null : Date.Parse(content.Content);

        /// <summary>
        /// Validates the data type.
        /// </summary>
        /// <returns>A list of <see cref="Failure"/> objects to display that indicate what isn't appropriate for the data type.</returns>
        protected override List<Failure> ValidateDataType()
        {
            // Every check below only adds failures and never returns early, so one date can report
            // several missing and out-of-range parts at once.
            var failures = new List<Failure>();

            // if the value is null, so no need to validate based on type
            if (!Value.HasValue)
            {
                // A null date is a permitted value for this handler, so it is never flagged.
                return failures;
            }

            // make sure that a value isn't missing
            var showYear = !this.Property?.AllowNoYear ?? true;
            var showMonth = !this.Property?.AllowNoMonth ?? true;
            var showDay = !this.Property?.AllowNoDayMonth ?? true;
            // The parentheses differ from the three lines above. With no property, the year, month
            // and day are required, but the day of week is not required.
            var showDayOfWeek = !(this.Property?.AllowNoDayWeek ?? true);

            // A missing year is a warning only. The suggestion keeps the stored month, day and day
            // of week.
            if (showYear && !this.Value.Value.Year.HasValue)
            {
                var failure = new Failure("failure.date.year.missing.value", Severity.Warning, State.Strings, this, this.Value);

                // The replacement is captured when validation runs. The other parts are read from
                // Value only when the suggestion is applied, so any edits made in between are
                // kept.
                var yearToUse = DateTime.Now.Year;

                failure.AddSuggestions(new Suggestion("suggestion.date.year.replace", State.Strings, () => this.Value = new Date((ushort)yearToUse, this.Value.Value.Month, this.Value.Value.Day, this.Value.Value.DayOfWeek), yearToUse));

                failures.Add(failure);
            }

            if (showMonth && !this.Value.Value.Month.HasValue)
            {
                var failure = new Failure("failure.date.month.missing.value", Severity.Warning, State.Strings, this, this.Value);

                var monthToUse = DateTime.Now.Month;

                failure.AddSuggestions(new Suggestion("suggestion.date.month.replace", State.Strings, () => this.Value = new Date(this.Value.Value.Year, (byte)monthToUse, this.Value.Value.Day, this.Value.Value.DayOfWeek), monthToUse));

                failures.Add(failure);
            }

            if (showDay && !this.Value.Value.Day.HasValue)
            {
                var failure = new Failure("failure.date.day.missing.value", Severity.Warning, State.Strings, this, this.Value);

                // The suggested day is today's day of the month. It is not checked against the
                // stored month, so a day of 31 can be offered for a 30-day month.
                var dayToUse = DateTime.Now.Day;

                failure.AddSuggestions(new Suggestion("suggestion.date.day.replace", State.Strings, () => this.Value = new Date(this.Value.Value.Year, this.Value.Value.Month, (byte)dayToUse, this.Value.Value.DayOfWeek), dayToUse));

                failures.Add(failure);
            }

            if (showDayOfWeek && !this.Value.Value.DayOfWeek.HasValue)
            {
                var failure = new Failure("failure.date.day.of.week.missing.value", Severity.Warning, State.Strings, this, this.Value);

                // DateTime numbers Sunday as 0 through Saturday as 6, but this property expects 1
                // to 7. Sunday is moved to 7, so Monday stays 1 and Sunday becomes 7.
                var dayOfWeekToUse = (int)DateTime.Now.DayOfWeek;
                if (dayOfWeekToUse == 0)
                {
                    dayOfWeekToUse = 7;
                }

                failure.AddSuggestions(new Suggestion("suggestion.date.day.of.week.replace", State.Strings, () => this.Value = new Date(this.Value.Value.Year, this.Value.Value.Month, this.Value.Value.Day, (byte)dayOfWeekToUse), dayOfWeekToUse));

                failures.Add(failure);
            }

            // make sure each value is within the permissible range
            if (this.Value.Value.Year.HasValue && (this.Value.Value.Year < 1900 || this.Value.Value.Year > 2155))
            {
                // Year is checked only when present; a missing year was already reported above.
                // The accepted range is 1900 to 2155 inclusive, so the suggested current year
                // always passes.
                var failure = new Failure("failure.date.year.out.of.range", Severity.Warning, State.Strings, this, this.Value.ToString());

                var yearToUse = DateTime.Now.Year;

                failure.AddSuggestions(new Suggestion("suggestion.date.year.replace", State.Strings, () => this.Value = new Date((ushort)yearToUse, this.Value.Value.Month, this.Value.Value.Day, this.Value.Value.DayOfWeek), yearToUse));

                failures.Add(failure);
            }

            // The accepted month range is 1 to 14, not 1 to 12, so 13 and 14 pass this check.
            if (this.Value.Value.Month.HasValue && (this.Value.Value.Month < 1 || this.Value.Value.Month > 14))
            {
                // The failure is added to the list before its suggestion is attached. The list
                // holds a reference, so the suggestion still shows.
                var failure = new Failure("failure.date.month.out.of.range", Severity.Warning, State.Strings, this, this.Value.ToString());
                failures.Add(failure);

                var monthToUse = DateTime.Now.Month;

                failure.AddSuggestions(new Suggestion("suggestion.date.month.replace", State.Strings, () => this.Value = new Date(this.Value.Value.Year, (byte)monthToUse, this.Value.Value.Day, this.Value.Value.DayOfWeek), monthToUse));
            }

            // The accepted day range is 1 to 32, so a stored 32 does not raise a warning.
            if (this.Value.Value.Day.HasValue && (this.Value.Value.Day < 1 || this.Value.Value.Day > 32))
            {
                var failure = new Failure("failure.date.day.out.of.range", Severity.Warning, State.Strings, this, this.Value.ToString());
                failures.Add(failure);

                var dayToUse = DateTime.Now.Day;

                failure.AddSuggestions(new Suggestion("suggestion.date.day.replace", State.Strings, () => this.Value = new Date(this.Value.Value.Year, this.Value.Value.Month, (byte)dayToUse, this.Value.Value.DayOfWeek), dayToUse));
            }

            // The valid range 1 to 7 matches the Monday=1, Sunday=7 mapping used for the
            // suggestion below.
            if (this.Value.Value.DayOfWeek.HasValue && (this.Value.Value.DayOfWeek < 1 || this.Value.Value.DayOfWeek > 7))
            {
                var failure = new Failure("failure.date.day.of.week.out.of.range", Severity.Warning, State.Strings, this, this.Value.ToString());
                failures.Add(failure);

                var dayOfWeekToUse = (int)DateTime.Now.DayOfWeek;
                if (dayOfWeekToUse == 0)
                {
                    dayOfWeekToUse = 7;
                }

                failure.AddSuggestions(new Suggestion("suggestion.date.day.of.week.replace", State.Strings, () => this.Value = new Date(this.Value.Value.Year, this.Value.Value.Month, this.Value.Value.Day, (byte)dayOfWeekToUse), dayOfWeekToUse));
            }

            return failures;
        }

        public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Date | PropertyHandlerTypes.Nullable;
    }
}
