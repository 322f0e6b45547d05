/*
 * Handles a property whose value points at an object's attribute: the target is given by name, by
 * BACoid, or by a device BACoid plus an object BACoid, together with an attribute id.
 * ElementToValue and ValueToElementState convert in opposite directions between the element's
 * content and attributes and that value, and CreateElement uses the second to fill a new element.
 * Validation looks up the target among the objects next to the containing object to learn its
 * class. It then checks that class against the allowed classes and the attribute's internal flag,
 * plus the type, writeable and priority rules selected by a propertyFilter level. Value changes
 * and unregistration are reported to State, and the IReferenceProperty members read or replace
 * only the target.
 */
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using AttributeReference = SolreTra.Tools.Garvevex.Objects.AttributeReference;
using AttributeReferenceElement = SolreTra.Tools.Garvevex.Objects.Elements.AttributeReference;
using IValue = SolreTra.Tools.Garvevex.Classes.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers {
	public class AttributeReferencePropertyHandler : GenericPropertyHandler<AttributeReference, AttributeReferenceElement, ObjectReferenceProperty>, IReferenceProperty {
		#region PrivateData
		/// <summary>
		/// Property type names that pass the numeric-type check in ValidateDataType.
		/// </summary>
		private static readonly List<string> AllowedNumericTypes = new() { "unsignedByte", "unsignedShort", "short", "long", "unsignedLong", "boolean", "enum", "float", "double" };
		private static readonly DomName DeviceBacOidAttributeName = DomNamespace.None.GetName("devBACoid");
		private static readonly DomName BacOidAttributeName = DomNamespace.None.GetName("BACoid");
		private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");
		/// <summary>
		/// These filter levels are compared with &gt;= in ValidateDataType rather than tested as
		/// bits. Level 1 requires a numeric type, level 2 and above also require a writeable
		/// attribute, and level 3 and above also require priority on write.
		/// </summary>
		private const int NUMERIC_PROPERTY_LIST = (1 << 0);
		private const int WRITEABLE_NUMERIC_PROPERTY_LIST = (1 << 1);
		private const int PRIORITIZED_NUMERIC_PROPERTY = 3;
		#endregion

		#region Constructors
		/// <summary>
		/// Each new value defaults to a reference with an empty name and attribute 0.
		/// </summary>
		public AttributeReferencePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, Func<int, IValue> defaultElementFunc, State state) : base(parentHandler, property, indexer, valueContainer, (_) => new AttributeReference("", 0), state) { }

		public AttributeReferencePropertyHandler(PropertyHandler parentHandler, IProperty property, int indexer, IValueContainer valueContainer, State state) : base(parentHandler, property, indexer, valueContainer, (_) =>  new AttributeReference("", 0), state) { }

		
		#endregion

		#region ProtectedOverrides
		protected override AttributeReferenceElement CreateElement(IValueParent parentContainer, AttributeReference value)
		{
			AttributeReferenceElement element = new AttributeReferenceElement(parentContainer?.AsObjectElement(), State);
			// Copies the content and attributes into the element before it is attached to the
			// parent.
			ValueToElementState(value).Restore(element);
			if (parentContainer is not null)
				parentContainer.Value = element;
			return element;
		}

		/// <summary>
		/// Picks the format from the attributes. BACoid together with devBACoid gives an external
		/// reference, BACoid alone gives a local BACoid reference, and otherwise the element's text
		/// content is taken as the object name. In every case the id attribute is parsed to an int
		/// and cast through ushort to AttributeSet.
		/// </summary>
		protected override AttributeReference ElementToValue(ObjectElementWithContent content) {
			if (content.Attributes.TryGetValue(BacOidAttributeName, out string onlyRefString))
				if (content.Attributes.TryGetValue(DeviceBacOidAttributeName, out string deviceRefString))
					return new AttributeReference(BACoid.ParseColonSeparatedBACoid(deviceRefString), BACoid.ParseColonSeparatedBACoid(onlyRefString), (AttributeSet)(ushort)(content.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ReturnDefaultType)));
				else
					return new AttributeReference(BACoid.ParseColonSeparatedBACoid(onlyRefString), (AttributeSet)(ushort)(content.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ReturnDefaultType)));
			else
				return new AttributeReference(content.Content, (AttributeSet)(ushort)(content.Attributes[IdAttributeName].ToInt32(ParseFailureHandlingOptions.ReturnDefaultType)));
		}

		/// <summary>
		/// Inverse of ElementToValue. A name becomes the element content with an id attribute,
		/// while BACoid forms have no content and write their BACoids as "type:instance" with a
		/// numeric type; for example, type 2 instance 5 becomes "2:5". Any other format throws.
		/// </summary>
		protected override ElementState ValueToElementState(AttributeReference value) {
			if (value.Reference.Format == ReferenceFormat.FullyQualified)
			{
				string refName = value.Reference.AsFullyQualifiedReference().Value;
				return new ElementState(refName, new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Attribute).AsString()));
			}
			else if (value.Reference.Format == ReferenceFormat.BACoid)
			{
				BACoid refBACoid = value.Reference.AsBACoidReference().Value;
				return new ElementState(null, new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Attribute).AsString()), new KeyValuePair<DomName, string>(BacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)refBACoid.Id, refBACoid.Instance)));
			}
			else if (value.Reference.Format == ReferenceFormat.ExternalBACoid)
			{
				BACoid deviceBACoid = value.Reference.AsExternalBACoidReference().Device;
				BACoid refBACoid = value.Reference.AsExternalBACoidReference().Object;
				return new ElementState(null, new KeyValuePair<DomName, string>(IdAttributeName, ((int)value.Attribute).AsString()), new KeyValuePair<DomName, string>(DeviceBacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)deviceBACoid.Id, deviceBACoid.Instance)), new KeyValuePair<DomName, string>(BacOidAttributeName, string.Format(CultureInfo.InvariantCulture, "{0}:{1}", (int)refBACoid.Id, refBACoid.Instance)));
			}
			else throw new Exception("Unknown reference format.");
		}

		protected override List<Failure> ValidateDataType() {
			List<Failure> failures = new List<Failure>();
			ObjectReferenceProperty structure = Property;
			// Level 1 applies unless the property description carries a propertyFilter attribute.
			int propertyValidationSetting = NUMERIC_PROPERTY_LIST;
			if (structure is not null)
				if (structure.Attributes.TryGetValue("propertyFilter", out string settingMask))
					propertyValidationSetting = settingMask.ToInt32(ParseFailureHandlingOptions.ReturnDefaultType);
			Object containingObject = GetParentObject();

			// Obtain the class id from the linked attribute reference.
			ClassSet? classId = null;
			string refString = "";
			if (Value.Reference.Format == ReferenceFormat.FullyQualified)
			{
				string refer = Value.Reference.AsFullyQualifiedReference().Value;
				// An empty object name ends validation with no failures.
				if (string.IsNullOrEmpty(refer)) return failures;
				// Searches the items of the containing object's parent Objects element for one
				// whose OBJECT_NAME string content equals the reference, then takes the classid
				// attribute of the first match.
				string targetClass = (containingObject.Element.Parent as Elements.Objects).Items.Where(o => ((o.Contains(AttributeSet.OBJECT_NAME)) ? (o[AttributeSet.OBJECT_NAME] as SolreTra.Tools.Garvevex.Objects.Elements.String).Content : null) == refer).FirstOrDefault()?.Attributes["classid"];
				if (targetClass is not null)
					classId = (ClassSet)(ushort)targetClass.ToInt32(ParseFailureHandlingOptions.ReturnDefaultType);
				refString = refer;
			}
			else if (Value.Reference.Format == ReferenceFormat.BACoid)
			{
				BACoid refer = Value.Reference.AsBACoidReference().Value;
				// Same lookup by BACoid: for each object that has an OBJECT_IDENTIFIER, builds a
				// BACoid from its type and its content parsed as the instance, then compares it
				// with the reference.
				string targetClass = (containingObject.Element.Parent as Elements.Objects).Items.Where(o => ((BACoid?)((o.Contains(AttributeSet.OBJECT_IDENTIFIER)) ? new BACoid(((o[AttributeSet.OBJECT_IDENTIFIER] as SolreTra.Tools.Garvevex.Objects.Elements.BACoid).Id.Value), ((o[AttributeSet.OBJECT_IDENTIFIER] as SolreTra.Tools.Garvevex.Objects.Elements.BACoid).Content).ToInt32(ParseFailureHandlingOptions.ReturnDefaultType)) : null)) == refer).FirstOrDefault()?.Attributes["classid"];
				if (targetClass is not null)
					classId = (ClassSet)(ushort)targetClass.ToInt32(ParseFailureHandlingOptions.ReturnDefaultType);
				refString = refer.ToString();
			}
			else if (Value.Reference.Format == ReferenceFormat.ExternalBACoid)
			{
				// External references get no checks here and produce no failures.
				return failures;
			}

			// No object matched, or the match had no classid attribute; the failure reports the
			// reference text.
			if (classId is null)
			{
				Failure notFoundFailure = new Failure(
					"failure.attrref.ref.not.found", Severity.NonBlockingError, State.Strings, this, refString
				);
				failures.Add(notFoundFailure);
			}
			else
			{
				// The class check applies only when the property description lists classes.
				if (structure?.Classes is not null && structure.Classes.FirstOrDefault(c => c.Id == classId) is null)
				{
					Failure notFoundFailure = new Failure(
						"failure.attrref.objref.not.in.list", Severity.NonBlockingError, State.Strings, this, classId
					);
					failures.Add(notFoundFailure);
				}

				// Class data supplies the description of the referenced attribute for the resolved
				// class. An internal failure is raised only when the flag is present and true.
				Classes.Elements.Property details = State.ClassData.GetProperty(classId.Value, Value.Attribute);
				if (details.Internal.HasValue)
				{
					if (details.Internal.Value)
					{
						Failure isInternal = new Failure(
							"failure.attrref.internal.not.allowed", Severity.NonBlockingError, State.Strings, this, Value.Attribute
						);
						failures.Add(isInternal);
					}
				}

				// With the levels above, a filter of 3 raises all three checks, while 0 or a
				// negative value raises none.
				if (propertyValidationSetting >= NUMERIC_PROPERTY_LIST)
				{
					string propertyType = details.Attributes["type"];
					if (!AllowedNumericTypes.Contains(propertyType))
					{
						Failure isInternal = new Failure(
							"failure.attrref.non.numeric.type.not.allowed", Severity.NonBlockingError, State.Strings, this, propertyType, Value.Attribute
						);
						failures.Add(isInternal);
					}
				}
				if (propertyValidationSetting >= WRITEABLE_NUMERIC_PROPERTY_LIST)
				{
					// A missing Writeable flag counts the same as false; the priority check below
					// treats its flag the same way.
					if (!details.Writeable.HasValue || !details.Writeable.Value)
					{
						Failure isInternal = new Failure(
							"failure.attrref.non.writable.not.allowed", Severity.NonBlockingError, State.Strings, this, Value.Attribute
						);
						failures.Add(isInternal);
					}
				}
				if (propertyValidationSetting >= PRIORITIZED_NUMERIC_PROPERTY)
				{
					if (!details.PriorityAllowedOnWrite.HasValue || !details.PriorityAllowedOnWrite.Value)
					{
						Failure isInternal = new Failure(
							"failure.attrref.non.prioritized.not.allowed", Severity.NonBlockingError, State.Strings, this, Value.Attribute
						);
						failures.Add(isInternal);
					}
				}

			}

			return failures;
		}
		#endregion

		#region PublicOverrides
		public override PropertyHandlerTypes HandlerType { get { return PropertyHandlerTypes.AttributeReference; } }
		#endregion

		#region ProtectedOverrides
		/// <summary>
		/// Reports the change to State together with the reference held before the change.
		/// </summary>
		protected override void NotifyReferenceChanged(AttributeReference previousValue) {
			State.NotifyReferencePropertyHandlerValueChanged(this, previousValue.Reference);
		}
		#endregion

		#region InternalOverrides
		/// <summary>
		/// Runs the base unregistration first, then asks State to unregister this handler along
		/// with its current reference.
		/// </summary>
		protected internal override void Unregister() {
			base.Unregister();
			State.UnregisterPropertyHandler(this, Value.Reference);
		}
		#endregion

		#region Reference Stuff

		public Reference GetReferenceValue()
		{
			return Value.Reference;
		}

		/// <summary>
		/// Keeps the current attribute id and replaces only the target, going through the Value
		/// setter.
		/// </summary>
		public void UpdateReference(Reference value)
		{
			Value = new AttributeReference(value, Value.Attribute);
		}
		#endregion

	}
}
