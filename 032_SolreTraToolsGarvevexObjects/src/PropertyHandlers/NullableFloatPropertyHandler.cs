/*
 * Maps nullable single-precision values to and from Float object elements whose content is text.
 * When a default function is supplied, defaults are taken from class-level Float elements. The
 * floating base handler is given 7 digits of precision.
 */
namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
  #region Using Directives

  using Global;
  using SolreTra.Tools.Garvevex.Classes.Elements;
  using SolreTra.Tools.Garvevex.Objects.Elements;
  using SolreTra.Tools.Useful.Extensions;
  using System;
  #endregion
  public class NullableFloatPropertyHandler
    : NullableGenericFloatingPropertyHandler<Nullable<Single>, Elements.Float>
  {
    #region Properties
    /// <summary>
    /// Seven significant decimal digits is roughly what a single-precision float can hold.
    /// </summary>
    protected override Int32 DigitsOfPrecision => 7;

    #endregion

    #region Constructor
    public NullableFloatPropertyHandler
      (
        PropertyHandler parentHandler,
        IProperty property,
        Int32 indexer,
        IValueContainer objectValue,
        State state
      )
      : base(parentHandler, property, indexer, objectValue, _ => null, state)
    { }

    public NullableFloatPropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer objectValue, System.Func<int, Classes.Elements.IValue> defaultElementFunc, State state)
      : base(parentHandler, property, indexer, objectValue, i => defaultElementFunc(i).As<Classes.Elements.Float>() is { } element ? element.Content.ToFloat() : default(float?), state)
    { }

    #endregion

    #region Methods

    protected override Elements.Float CreateElement
      (
        IValueParent parentContainer,
        Nullable<Single> value
      )
    {
      var newEl = new Elements.Float(parentContainer?.AsObjectElement(), this.State);
      this.ValueToElementState(value).Restore(newEl);
      if (parentContainer != null)
        parentContainer.Value = newEl;
      return newEl;
    }

    protected override ElementState ValueToElementState(Nullable<Single> value)
    {
      // A null value gives null content; otherwise the text comes from AsString.
      return new ElementState(value?.AsString());
    }

    protected override Nullable<Single> ElementToValue(ObjectElementWithContent content)
    {
      // A null element reads back as null; otherwise the content text is parsed with ToFloat.
      return content.Null ? (Single?)null : content.Content.ToFloat();
    }
    #endregion

    #region Other Properties
    public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Array | PropertyHandlerTypes.Date;
    #endregion
  }
}
