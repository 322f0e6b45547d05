/*
 * Maps a nullable byte to and from an Elements.UnsignedByte element, with the integer handling
 * left to the generic integer base. Values become element text through AsString and are read back
 * with ToByte.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
	#region Using Directives

	using Classes.Elements;

	using Elements;

	using Global;

	using Tools.Useful.Extensions;

	#endregion

	public class NullableUnsignedBytePropertyHandler : NullableGenericIntegerPropertyHandler<byte?, Elements.UnsignedByte>
	{
		public NullableUnsignedBytePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, State state)
			: base(parentHandler, property, indexer, objectValue, _ => null, state) { }

		public NullableUnsignedBytePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
			: base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.UnsignedByte>() is { } element ? element.Content.ToByte() : default(byte?), state) { }

		protected override Elements.UnsignedByte CreateElement(IValueParent parentContainer, byte? value)
		{
			var	val	= new Elements.UnsignedByte(parentContainer?.AsObjectElement(), this.State);

			// The element is populated from the value before a non-null parent receives it.
			ValueToElementState(value).Restore(val);

			if(parentContainer != null)
				parentContainer.Value	= val;

			return val;
		}
		protected override ElementState ValueToElementState(byte? value) { return new ElementState(value?.AsString()); }

		/// <summary>
		/// A Null element gives null; otherwise the content goes through ToByte with
		/// ParseFailureHandlingOptions.Null, an option the default-element path does not pass.
		/// </summary>
		protected override byte? ElementToValue(ObjectElementWithContent content) { return content.Null ? (byte?)null : content.Content.ToByte(ParseFailureHandlingOptions.Null); }

		public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Array | PropertyHandlerTypes.Date | PropertyHandlerTypes.ListOf;
	}
}
