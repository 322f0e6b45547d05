/*
 * Maps a nullable uint to and from an Elements.UnsignedLong element, with integer handling left to
 * the generic integer base. Values become element text through AsString and are read back with
 * ToUInt32.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
	#region Using Directives

	using Classes.Elements;

	using Elements;

	using Global;

	using Tools.Useful.Extensions;

	#endregion

	public class NullableUnsignedLongPropertyHandler : NullableGenericIntegerPropertyHandler<uint?, Elements.UnsignedLong>
	{
		public NullableUnsignedLongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
			: base(parentHandler, property, indexer, objectValue, _ => null, state) { }

		public NullableUnsignedLongPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
			: base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.UnsignedLong>() is { } element ? element.Content.ToUInt32() : default(uint?), state) { }

		protected override Elements.UnsignedLong CreateElement(IValueParent parentContainer, uint? value)
		{
			var	val	= new Elements.UnsignedLong(parentContainer?.AsObjectElement(), this.State);

			// The element is filled from the value before a non-null parent receives it, so the
			// parent is never given an empty element.
			ValueToElementState(value).Restore(val);

			if(parentContainer != null)
				parentContainer.Value	= val;

			return val;
		}
		protected override ElementState ValueToElementState(uint? value) { return new ElementState(value?.AsString()); }

		/// <summary>
		/// The Null flag wins over content; otherwise ToUInt32 runs with
		/// ParseFailureHandlingOptions.Null, unlike the default-element path.
		/// </summary>
		protected override uint? ElementToValue(ObjectElementWithContent content) { return content.Null ? (uint?)null : content.Content.ToUInt32(ParseFailureHandlingOptions.Null); }

		public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.Array | PropertyHandlerTypes.Date | PropertyHandlerTypes.ListOf;
	}
}
