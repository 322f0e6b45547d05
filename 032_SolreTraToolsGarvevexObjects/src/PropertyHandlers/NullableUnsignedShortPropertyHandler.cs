/*
 * Maps a nullable ushort to and from an Elements.UnsignedShort element, with integer handling left
 * to the generic integer base. Values become element text through AsString and are read back with
 * ToUInt16.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
	#region Using Directives

	using Classes.Elements;

	using Elements;

	using Global;

	using Tools.Useful.Extensions;

	#endregion

	public class NullableUnsignedShortPropertyHandler : NullableGenericIntegerPropertyHandler<ushort?, Elements.UnsignedShort>
	{
		public NullableUnsignedShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
			: base(parentHandler, property, indexer, objectValue, _ => null, state) { }

		public NullableUnsignedShortPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
			: base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.UnsignedShort>() is { } element ? element.Content.ToUInt16() : default(ushort?), state) { }

		protected override Elements.UnsignedShort CreateElement(IValueParent parentContainer, ushort? value)
		{
			var	val	= new Elements.UnsignedShort(parentContainer?.AsObjectElement(), this.State);

			// The element is filled from the value before a non-null parent receives it.
			ValueToElementState(value).Restore(val);

			if(parentContainer != null)
				parentContainer.Value	= val;

			return val;
		}
		protected override ElementState ValueToElementState(ushort? value) { return new ElementState(value?.AsString()); }

		/// <summary>
		/// The Null flag wins over content; otherwise ToUInt16 runs with
		/// ParseFailureHandlingOptions.Null, unlike the default path.
		/// </summary>
		protected override ushort? ElementToValue(ObjectElementWithContent content) { return content.Null ? (ushort?)null : content.Content.ToUInt16(ParseFailureHandlingOptions.Null); }

		/// <summary>
		/// Only the Nullable and UnsignedShort flags are combined here, fewer than in the sibling
		/// handlers.
		/// </summary>
		public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.UnsignedShort;
	}
}
