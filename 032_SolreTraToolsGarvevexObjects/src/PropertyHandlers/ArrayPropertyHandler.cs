/*
 * Handles a fixed-size array property: each constructor rejects any property description that is
 * not an ArrayProperty, Array elements serve as the list container, and ExpectedSize reports the
 * declared size. Validation compares the number of items with that size. When there are too many
 * items it attaches a suggestion that truncates the list, and it then validates each item in turn.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers {
	public class ArrayPropertyHandler : GenericListPropertyHandler {
		#region PublicOverrides
		public override int? ExpectedSize { get { return (Property as ArrayProperty).Size; } }
		#endregion

		#region Constructors
		public ArrayPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer, valueContainer, defaultElementFunc, state) {
			// This check runs only after the base constructor has already been called with the
			// property.
			if (!(property is ArrayProperty))
				throw new Exception("Missing expected arrayProp element in class data.");
		}

		/// <summary>
		/// Uses a default-element function that returns null for every index.
		/// </summary>
		public ArrayPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, State state) : base(parentHandler, property, indexer, valueContainer, (_) => null, state) {
			if (!(property is ArrayProperty))
				throw new Exception("Missing expected arrayProp element in class data.");
		}
		#endregion

		#region PublicOverrides
		public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.Array; } }
		public override IValue CreateListType(IValueParent valueParent) {
			return new Elements.Array(valueParent?.AsObjectElement(), State);
		}
		#endregion

		#region ProtectedOverrides
		protected override List<Failure> ValidateDataType() {
			List<Failure> failures = new List<Failure>();
			ArrayProperty arrayProperty = (Property as ArrayProperty);
			// Reading Size with .Value needs the size to be set. A declared size of 0 returns at
			// once, which skips the item validation below as well.
			int expectedSize = arrayProperty.Size.Value;
			if (expectedSize == 0) return failures;
			int itemsCount = Count();
			if (itemsCount < expectedSize) {
				Failure failure = new Failure(
					"failure.array.less.than.size", Severity.NonBlockingError, State.Strings, this,
					arrayProperty.Size,
					itemsCount
				);
				failures.Add(failure);
			}
			else if (itemsCount > expectedSize) {
				Failure failure = new Failure(
					"failure.array.greater.than.size", Severity.NonBlockingError, State.Strings, this,
					arrayProperty.Size,
					itemsCount
				);
				failure.AddSuggestions(
					new Suggestion(
						"suggestion.size.truncate",
						State.Strings,
						() => {
							// The truncate action removes items from the end until the count
							// equals the size captured here, and it re-reads Count() on each pass.
							// For example, with size 3 and 5 items it removes index 4 and then
							// index 3.
							while (expectedSize < Count())
							{
								Items.RemoveAt(Count() - 1);
							}
						},
						arrayProperty.Size, itemsCount
					)
				);
				failures.Add(failure);
			}
			// Uses the count taken before the size checks, so every item is validated whether or
			// not the count matches the size.
			for (int i = 0; i < itemsCount; i++) {
				failures.AddRange(this[i].Validate());
			}
			return failures;
		}
		#endregion
	}
}
