/*
 * Maps a nullable attribute reference to and from a DOM element, and validates it. The reference
 * points at an object, given as a fully qualified name, a local BACoid or a device-plus-object
 * BACoid, together with an attribute id. ElementToValue and ValueToElementState mirror each other:
 * the reference form decides whether the target goes into element content or into BACoid/devBACoid
 * attributes, and a non-null value always writes its attribute id to the id attribute.
 * ValidateDataType resolves the target among sibling objects to learn its class, then checks the
 * attribute against that class's data at the level the property's propertyFilter asks for. The
 * IReferenceProperty members let State read, rewrite and track the reference.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{  
   
  public class NullableAttributeReferencePropertyHandler : NullableGenericPropertyHandler<AttributeReference?, Elements.AttributeReference, Classes.Elements.ObjectReferenceProperty>, IReferenceProperty
  {
    /// <summary>
    /// Type names accepted when the numeric check runs; any other type yields the non.numeric
    /// failure.
    /// </summary>
    private static readonly List<string> AllowedNumericTypes = new List<string>
    {
      "unsignedByte", "unsignedShort", "short", "long", "unsignedLong", "boolean", "enum", "float", "double"
    };


    /// <summary>
    /// propertyFilter levels are cumulative because ValidateDataType compares with &gt;=, so a
    /// level also runs every lower check; for example 2 checks the numeric type and writeability
    /// but not priority.
    /// </summary>
    private const int NUMERIC_PROPERTY_LIST = 1;
    private const int WRITEABLE_NUMERIC_PROPERTY_LIST = 2;
    private const int PRIORITIZED_NUMERIC_PROPERTY = 3;
    private static readonly DomName DeviceBacOidAttributeName = DomNamespace.None.GetName("devBACoid");
    private static readonly DomName BacOidAttributeName = DomNamespace.None.GetName("BACoid");
    private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");

    /// <summary>
    /// The base receives a default function that always yields null, so this handler has no default
    /// value.
    /// </summary>
    public NullableAttributeReferencePropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property, int propertyId, IValueContainer objectValue, Func<int, Classes.Elements.IValue> defaultElementFunc, Global.State state) :
      base(parentHandler, property, propertyId, objectValue, _ => null, state)
    {
    }

    public NullableAttributeReferencePropertyHandler(PropertyHandler parentHandler, Classes.Elements.IProperty property, int propertyId, IValueContainer objectValue, Global.State state) :
      base(parentHandler, property, propertyId, objectValue, _ => null, state)
    {
    }

    /// <summary>
    /// Builds a new element bound to the parent's object element, fills its content and attributes
    /// from the value, then attaches it to the parent; with no parent the element is returned
    /// unattached.
    /// </summary>
    protected override Elements.AttributeReference CreateElement(IValueParent parentContainer, AttributeReference? value)
    {
      var id = new Elements.AttributeReference(parentContainer?.AsObjectElement(), State);

      ValueToElementState(value).Restore(id);

      if (parentContainer != null)
        parentContainer.Value = id;

      return id;
    }

    protected override AttributeReference? ElementToValue(ObjectElementWithContent content)
    {
      // A BACoid attribute marks a BACoid form, and an added devBACoid makes it a reference to an
      // object on another device. Every non-null branch needs a numeric id attribute, otherwise
      // parsing throws.
      if (content.Attributes.TryGetValue(BacOidAttributeName, out var bacOid))
        if (content.Attributes.TryGetValue(DeviceBacOidAttributeName, out var deviceOid))
          return new AttributeReference(BACoid.ParseColonSeparatedBACoid(deviceOid), BACoid.ParseColonSeparatedBACoid(bacOid), (Constants.AttributeSet)(ushort)content.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ThrowNewException));
        else
          return new AttributeReference(BACoid.ParseColonSeparatedBACoid(bacOid), (Constants.AttributeSet)(ushort)content.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ThrowNewException));

      // Without BACoid attributes, non-null content is taken as the fully qualified name.
      if (!content.Null)
        return new AttributeReference(content.Content, (Constants.AttributeSet)(ushort)content.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ThrowNewException));

      return null;
    }

    protected override Elements.ElementState ValueToElementState(AttributeReference? value)
    {
      // The fully qualified form stores the name as element content plus the id attribute.
      if (value?.Reference.Format == ReferenceFormat.FullyQualified)
        return new Elements.ElementState(
          value?.Reference.AsFullyQualifiedReference().Value,
          new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Value.Attribute).AsString())
        );

      if (value?.Reference.Format == ReferenceFormat.BACoid)
      {
        var bacOid = value.Value.Reference.AsBACoidReference().Value;

        // BACoid forms leave content null and write type and instance with invariant culture, e.g.
        // type 2 instance 15 becomes "2:15", the colon-separated form that ElementToValue parses
        // back.
        return new Elements.ElementState(null,
          new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Value.Attribute).AsString()),
          new KeyValuePair<DomName, string>(BacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)bacOid.Id, bacOid.Instance))
        );
      }

      if (value?.Reference.Format == ReferenceFormat.ExternalBACoid)
      {
        var deviceBacOid = value.Value.Reference.AsExternalBACoidReference().Device;
        var bacOid = value.Value.Reference.AsExternalBACoidReference().Object;

        return new Elements.ElementState(null,
          new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Value.Attribute).AsString()),
          new KeyValuePair<DomName, string>(DeviceBacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)deviceBacOid.Id, deviceBacOid.Instance)),
          new KeyValuePair<DomName, string>(BacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)bacOid.Id, bacOid.Instance))
        );
      }

      // A null value yields an element with null content and no attributes.
      return new Elements.ElementState((string)null);
    }

    /// <summary>
    /// Only a non-null value is checked. Failures are collected in the list, but malformed numeric
    /// attributes still throw during parsing.
    /// </summary>
    protected override List<Failure> ValidateDataType()
    {
      var failures = new List<Failure>();

      if (Value.HasValue)
      {
        Constants.ClassSet? classId; 

        var property = Property;

        // Defaults to the numeric-list level, so the numeric type check runs when the property has
        // no propertyFilter.
        var propertyKind = NUMERIC_PROPERTY_LIST;

        if (property != null && property.Attributes.TryGetValue("propertyFilter", out var value))
          propertyKind = value.ToInt32(ParseFailureHandlingOptions.ThrowNewException);

        var parentObject = GetParentObject();

        classId = null;
        var refer = "";

        if (Value.Value.Reference.Format == ReferenceFormat.FullyQualified)
        {
          var valueAsString = Value.Value.Reference.AsFullyQualifiedReference().Value;

          // An empty name counts as unset and passes validation.
          if (string.IsNullOrEmpty(valueAsString))
            return failures;

          // Takes the first sibling in the parent Objects collection whose fully qualified name
          // equals the reference, and reads that sibling's classid.
          var classIdAsString = (parentObject.Element.Parent as Elements.Objects).Items
            .Where(o => o.Contains(Constants.AttributeSet.DDDFullyQualifiedReferenceName) && (o[Constants.AttributeSet.DDDFullyQualifiedReferenceName] as Elements.String).Content == valueAsString)
            .FirstOrDefault()?.Attributes["classid"];

          if (classIdAsString != null)
            classId = (Constants.ClassSet?)(ushort)classIdAsString.ToInt32(ParseFailureHandlingOptions.ThrowNewException);

          refer = valueAsString;
        }
        else if (Value.Value.Reference.Format == ReferenceFormat.BACoid)
        {
          var valueAsBacOid = Value.Value.Reference.AsBACoidReference().Value;

          // Matches siblings by rebuilding each one's BACoid from its id and content and comparing
          // it with the referenced one.
          var classIdAsString = (parentObject.Element.Parent as Elements.Objects).Items
            .Where(o => o.Contains(Constants.AttributeSet.BACoid) && new BACoid((o[Constants.AttributeSet.BACoid] as Elements.BACoid).Id.Value, (o[Constants.AttributeSet.BACoid] as Elements.BACoid).Content.ToInt32(ParseFailureHandlingOptions.ThrowNewException)) == valueAsBacOid)
            .FirstOrDefault()?.Attributes["classid"];

          if (classIdAsString != null)
            classId = (Constants.ClassSet?)(ushort)classIdAsString.ToInt32(ParseFailureHandlingOptions.ThrowNewException);

          refer = valueAsBacOid.ToString();
        }
        else if (Value.Value.Reference.Format == ReferenceFormat.ExternalBACoid)
        {
          // External references point outside this collection, so they are neither resolved nor
          // checked.
          return failures;
        }

        // With no matching sibling the class is unknown, so only the not-found failure is
        // reported, citing the reference text.
        if (!classId.HasValue)
        {
          var fail = new Failure("failure.attrref.ref.not.found", Severity.Error, State.Strings, this, refer);

          failures.Add(fail);
        }
        else
        {
          // A null Classes list allows any class.
          if (property?.Classes != null && property.Classes.Where(c => c.Id == classId).FirstOrDefault() == null)
          {
            var fail = new Failure("failure.attrref.objref.not.in.list", Severity.Error, State.Strings, this, classId.Value);

            failures.Add(fail);
          }

          // The target class's metadata for the referenced attribute drives the remaining checks.
          var attribute = State.ClassData.GetProperty(classId.Value, Value.Value.Attribute);

          // These nullable flags fail only when explicitly set; an unset Internal, Writeable or
          // PriorityAllowedOnWrite passes.
          if (attribute.Internal.HasValue)
            if (attribute.Internal.Value)
            {
              var fail = new Failure("failure.attrref.internal.not.allowed", Severity.Error, State.Strings, this);

              failures.Add(fail);
            }

          if (propertyKind >= NUMERIC_PROPERTY_LIST)
          {
            var type = attribute.Attributes["type"];

            if (!AllowedNumericTypes.Contains(type))
            {
              var fail = new Failure("failure.attrref.non.numeric.type.not.allowed", Severity.Error, State.Strings, this, type);

              failures.Add(fail);
            }
          }

          if (propertyKind >= WRITEABLE_NUMERIC_PROPERTY_LIST)
            if (attribute.Writeable.HasValue)
              if (!attribute.Writeable.Value)
              {
                var fail = new Failure("failure.attrref.non.writable.not.allowed", Severity.Error, State.Strings, this);

                failures.Add(fail);
              }

          if (propertyKind >= PRIORITIZED_NUMERIC_PROPERTY)
            if (attribute.PriorityAllowedOnWrite.HasValue)
              if (!attribute.PriorityAllowedOnWrite.Value)
              {
                var fail = new Failure("failure.attrref.non.prioritized.not.allowed", Severity.Error, State.Strings, this);

                failures.Add(fail);
              }
        }
      }

      return failures;
    }


    public Reference GetReferenceValue()
    {
      return Value?.Reference;
    }

    /// <summary>
    /// Replaces the target and keeps the current attribute id; null clears the whole value.
    /// </summary>
    public void UpdateReference(Reference value)
    {
      if (value != null)
        Value = new AttributeReference(value, Value.Value.Attribute);
      else
        Value = null;
    }


    /// <summary>
    /// Passes the old reference to State so it can update what it tracks for this handler.
    /// </summary>
    protected override void NotifyReferenceChanged(AttributeReference? previousValue)
    {
      State.NotifyReferencePropertyHandlerValueChanged(this, previousValue?.Reference);
    }

    public override PropertyHandlerTypes HandlerType => PropertyHandlerTypes.Nullable | PropertyHandlerTypes.Custom | PropertyHandlerTypes.Array | PropertyHandlerTypes.UnsignedShort;

    /// <summary>
    /// Base cleanup runs first, then State drops the handler under its current reference.
    /// </summary>
    protected internal override void Unregister()
    {
      base.Unregister();

      State.UnregisterPropertyHandler(this, Value?.Reference);
    }
  }
}
