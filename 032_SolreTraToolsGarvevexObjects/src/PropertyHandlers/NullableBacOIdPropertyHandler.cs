/*
 * Stores a nullable BACoid, an object type id plus an instance number, as a DOM element whose
 * content is the instance and whose id attribute is the type. ValueToElementState and
 * ElementToValue mirror each other. The IReferenceProperty members wrap or unwrap a
 * BACoidReference so that State can track value changes and unregistration. No data-type
 * validation is performed.
 */
using System;
using System.Collections.Generic;

using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
  public class NullableBACoidPropertyHandler : NullableGenericPropertyHandler<BACoid?, Elements.BACoid, VoidProperty>, IReferenceProperty
  {
    private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");

    /// <summary>
    /// The default function turns a class-data BacOId default into a BACoid built from its id and
    /// numeric content, or into null when the default is not a BacOId.
    /// </summary>
    public NullableBACoidPropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property, int indexer, IValueContainer objectValue, Func<int, Classes.Elements.IValue> defaultElementFunc, Global.State state) :
      base(parentHandler, null, indexer, objectValue, i => (Classes.Elements.IValueExtensions.As<Classes.Elements.BacOId>(defaultElementFunc(i)) is Classes.Elements.BacOId bacOID) ? new BACoid(bacOID.Id.Value, ((Classes.Elements.ClassDataElementWithContent)bacOID).Content.ToInt32(ParseFailureHandlingOptions.ThrowNewException)) : (BACoid?)null, state)
    {
      // The property argument must be null, and the base always receives null in its place.
      property.ThrowOnNotNull(() => new ArgumentException("Argument property must be null.", nameof(property)));
    }

    public NullableBACoidPropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property, int indexer, IValueContainer objectValue, Global.State state) :
            base(parentHandler, null, indexer, objectValue, _ => null, state)
    {
      property.ThrowOnNotNull(() => new ArgumentException("Argument property must be null.", nameof(property)));
    }

    protected override Elements.BACoid CreateElement(IValueParent parentContainer, BACoid? value)
    {
      var bacOID = new Elements.BACoid(parentContainer?.AsObjectElement(), State);

      ValueToElementState(value).Restore(bacOID);

      if (parentContainer != null)
        parentContainer.Value = bacOID;

      return bacOID;
    }

    protected override Elements.ElementState ValueToElementState(BACoid? value)
    {
      // For example type 8 instance 100 gives content "100" with id "8".
      if (value.HasValue)
        return new Elements.ElementState(content: value.Value.Instance.AsString(),
          new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Value.Id).AsString())
        );

      return new Elements.ElementState((string)null);
    }

    protected override BACoid? ElementToValue(ObjectElementWithContent content)
    {
      // Both the id attribute and the content must parse as integers, otherwise this throws.
      if (!content.Null)
        return new BACoid(content.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ThrowNewException), content.Content.ToInt32(ParseFailureHandlingOptions.ThrowNewException));

      return null;
    }

    /// <summary>
    /// Any BACoid value is accepted, so the list is always empty.
    /// </summary>
    protected override List<Failure> ValidateDataType()
    {
      return new List<Failure>(0);
    }

    public Reference GetReferenceValue()
    {
      return Value.HasValue ? new BACoidReference(Value.Value) : null;
    }

    public void UpdateReference(Reference value)
    {
      // A non-null reference must be in BACoid form; null clears the value.
      Value = value?.AsBACoidReference().Value;
    }
    public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Date | PropertyHandlerTypes.UnsignedShort;

    protected override void NotifyReferenceChanged(BACoid? previousValue)
    {
      State.NotifyReferencePropertyHandlerValueChanged(this, previousValue.HasValue ? new BACoidReference(previousValue.Value) : null);
    }

    protected internal override void Unregister()
    {
      base.Unregister();

      // Wraps the current value the same way GetReferenceValue does, so State receives a matching
      // reference form.
      Reference value = Value.HasValue ? new BACoidReference(Value.Value) : null;
      State.UnregisterPropertyHandler(this, value);
    }
  }
}
