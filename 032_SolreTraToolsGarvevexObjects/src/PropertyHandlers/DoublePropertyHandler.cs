using System;

using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions;


namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
	public class DoublePropertyHandler : GenericFloatingPropertyHandler<double, Elements.Double>
	{
		/// <summary>
		/// Supplies the precision figure that the GenericFloatingPropertyHandler base asks for.
		/// </summary>
		protected override int DigitsOfPrecision => 13;

		public DoublePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue,
		                             State state) : base(parentHandler, property, indexer,
		                                                           objectValue, i => 0d, state)
		{}

		/// <summary>
		/// A slot's default is the parsed content of its default element. If that element is not a
		/// Classes.Elements.Double, As gives null and the default falls back to 0.
		/// </summary>
		public DoublePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer,
		                                                           objectValue, i => defaultElementFunc(i).As<Classes.Elements.Double>()?.Content.ToDouble() ?? 0d, state)
		{}

		protected override Elements.Double CreateElement(IValueParent parentContainer, double value)
		{
			// With a null parent, the element has no object element and is not attached to
			// anything.
			var result = new Elements.Double(parentContainer?.AsObjectElement(), State);
			ValueToElementState(value).Restore(result);
			if(parentContainer != null)
				parentContainer.Value = result;

			return result;
		}

		protected override ElementState ValueToElementState(double value)
		{
			return new ElementState(value.ToRoundtripableString());
		}
		protected override double ElementToValue(ObjectElementWithContent content)
		{
			return content.Content.ToDouble();
		}

		public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Double;
	}
}
