using System;
using System.Linq;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	/// <summary>
	/// A control point primitive block
	/// </summary>
	[PrimitiveBlock(Constants.ClassSet.ControlPointPrimitive)]
	public class ControlPointPrimitiveBlock : Block
	{
		/// <summary>
		/// Translation set read when the hardware point's States Text uses the DiscCyc enum set,
		/// mapping a states-text value to the value stored on the hardware point.
		/// </summary>
		private const int DiscCycTranslationSetId = 2565;

		#region Initialization

		internal ControlPointPrimitiveBlock(Diagram diagram, Object blockObject) : base(diagram, blockObject)
		{
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>
		/// The name.
		/// </value>
		public string Name
		{
			get
			{
				return Object.Properties[Constants.AttributeSet.PrimitiveControlPointName].AsString().Value;
			}
			set
			{
				// A miscellaneous point keeps its own name; any other point writes the name to the
				// mapped hardware point, so a block with no mapping reference fails here with a
				// null HardwarePoint.
				if (IsMiscellaneousControlPoint)
				{
					Object.Properties[Constants.AttributeSet.PrimitiveControlPointName].AsString().Value = value;
				}
				else
				{
					HardwarePoint.Name = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the description.
		/// </summary>
		/// <value>
		/// The description.
		/// </value>
		public string Description
		{
			get
			{
				return Object.Description;
			}
			set
			{
				// Like Name, the description is only written locally for miscellaneous points, yet
				// the getter always reads the block's own description.
				if (IsMiscellaneousControlPoint)
				{
					Object.Description = value;
				}
				else
				{
					HardwarePoint.Description = value;
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance has display precision.
		/// </summary>
		/// <value>
		///   <c>true</c> if this instance has display precision; otherwise, <c>false</c>.
		/// </value>
		public bool HasDisplayPrecision
		{
			get
			{
				// First() throws when the block has no I1 port; the property counts as present
				// only when the I1 port's object carries it.
				return Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).First().Object.Properties[Constants.AttributeSet.DisplayPrecision] != null;
			}
		}

		/// <summary>
		/// Gets or sets the display precision.
		/// </summary>
		/// <value>
		/// The display precision.
		/// </value>
		/// <exception cref="Exception"></exception>
		public Constants.DisplayPrecisionSet? DisplayPrecision
		{
			get
			{
				if (!HasDisplayPrecision)
				{
					// A missing display precision reads as null rather than throwing.
					return default;
				}
				return (Constants.DisplayPrecisionSet)Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).First().Object.Properties[Constants.AttributeSet.DisplayPrecision].AsEnum().Value.Member;
			}
			set
			{
				if (IsMiscellaneousControlPoint)
				{
					// Only miscellaneous points write to the I1 port, so only they need the
					// property check; passing null here fails at value.Value.
					if (!HasDisplayPrecision)
					{
						throw new Exception("Cannot set the display precision on the I1 port of this control point.  The I1 port does not have a display precision property.");
					}
					Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).First().Object.Properties[Constants.AttributeSet.DisplayPrecision].AsEnum().Value = new Garvevex.Objects.Enum((ushort)value.Value);
				}
				else
				{
					HardwarePoint.DisplayPrecision = value;
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance has units.
		/// </summary>
		/// <value>
		///   <c>true</c> if this instance has units; otherwise, <c>false</c>.
		/// </value>
		public bool HasUnits
		{
			get
			{
				return Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).First().Object.Properties[Constants.AttributeSet.UnitsType] != null;
			}
		}

		/// <summary>
		/// Gets or sets the units.
		/// </summary>
		/// <value>
		/// The units.
		/// </value>
		/// <exception cref="Exception"></exception>
		public Constants.UnitSet? Units
		{
			get
			{
				if (!HasUnits)
				{
					return default;
				}
				return (Constants.UnitSet)Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).First().Object.Properties[Constants.AttributeSet.UnitsType].AsEnum().Value.Member;
			}
			set
			{
				if (IsMiscellaneousControlPoint)
				{
					// Same rule as DisplayPrecision: the I1 port must already carry the units
					// property, because it is never created here.
					if (!HasUnits)
					{
						throw new Exception("Cannot set the units on the I1 port of this control point.  The I1 port does not have a units property.");
					}
					Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).First().Object.Properties[Constants.AttributeSet.UnitsType].AsEnum().Value = new Garvevex.Objects.Enum((ushort)value.Value);
				}
				else
				{
					HardwarePoint.Units = value;
				}
			}
		}

		/// <summary>
		/// Gets the I1 port.
		/// </summary>
		/// <value>
		/// The I1 port.
		/// </value>
		public Port I1
		{
			get
			{
				// Unlike the other I1 lookups, this returns null when no I1 port exists, so
				// StatesText then fails on I1.Object.
				return Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).FirstOrDefault();
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance can set states text.
		/// </summary>
		/// <value>
		///   <c>true</c> if this instance can set states text; otherwise, <c>false</c>.
		/// </value>
		public bool CanSetStatesText
		{
			get
			{
				// Each step walks from the hardware point's destination attribute to the
				// enumeration's set property; any missing link means states text cannot be
				// written.
				var hardwarePoint = HardwarePoint;
				var hardwarePointClassData = hardwarePoint.Object.Objects.Caf.ClassData;
				var destinationProperty = hardwarePointClassData.GetProperty(hardwarePoint.Object.ClassId, DestinationAttribute);
				if (destinationProperty == null)
				{
					return false;
				}
				var uniqueProperty = destinationProperty.UniqueProperty;
				if (uniqueProperty == null)
				{
					return false;
				}
				if (!(uniqueProperty.Property is Classes.Elements.EnumerationProperty enumeration))
				{
					return false;
				}
				var setPropertyId = enumeration.SetPropertyId;
				if (!setPropertyId.HasValue)
				{
					return false;
				}
				var hardwarePointDestinationSetProperty = hardwarePointClassData.GetProperty(hardwarePoint.Object.ClassId, setPropertyId.Value);
				if (hardwarePointDestinationSetProperty == null)
				{
					return false;
				}
				// Configurable is compared with true because a null flag also has to count as not
				// writable.
				return hardwarePointDestinationSetProperty.Configurable == true;
			}
		}

		/// <summary>
		/// Gets or sets the states text.
		/// </summary>
		/// <value>
		/// The states text.
		/// </value>
		public Constants.EnumSet? StatesText
		{
			get
			{
				var controlPointObject = I1.Object;
				if (controlPointObject.Properties[Constants.AttributeSet.StatesText] == null)
				{
					return default;
				}
				return (Constants.EnumSet)controlPointObject.Properties[Constants.AttributeSet.StatesText].AsEnum().Value.Member;
			}
			set
			{
				// Checked before the null check, so a point whose hardware cannot take states text
				// throws this message even for a null value.
				CanSetStatesText.ThrowOnFalse(() => new Exception("The States Text attribute on this block cannot be written because the Destination Attribute does not reference (via setPropId) a property that is configurable."));
				if (value == null)
				{
					throw new Exception("Cannot set the States Text to null.");
				}
				// The locale of the first control sequence is used, so First() throws if the file
				// has none.
				var locale = Object.Objects.Caf.ControlSequences.First().Locale;
				var translations = Object.Objects.Caf.GetTranslation(locale);
				var hardwarePointObj = HardwarePoint.Object;
				Helpers.UpdateStatesText(I1.Object, value.Value);
				var hardwarePointClassData = hardwarePointObj.Objects.Caf.ClassData;
				var hardwarePointDestinationUniqueProperty = hardwarePointClassData.GetProperty(hardwarePointObj.ClassId, DestinationAttribute).UniqueProperty;
				var hardwarePointDestinationUniqueEnumerationProperty = hardwarePointDestinationUniqueProperty.Property as Classes.Elements.EnumerationProperty;
				var hardwarePointDestinationEnumSetProperty = hardwarePointDestinationUniqueEnumerationProperty.SetPropertyId;
				// When the destination enumeration takes its set from States Text, the hardware
				// point's States Text is written directly; otherwise the set property named by the
				// class data is written.
				if (hardwarePointDestinationEnumSetProperty == Constants.AttributeSet.StatesText)
				{
					var enumSetValueToSet = value.Value;
					// DiscCyc hardware points store a translated value: the set item for the
					// chosen value is parsed as a number, and a value missing from the set falls
					// back to Other.
					if ((Constants.EnumSetSet)(hardwarePointObj.Properties[Constants.AttributeSet.StatesText].AsEnum().EnumSet) == Constants.EnumSetSet.DiscCycEnumSet)
					{
						var discCycItems = translations.GetSet(DiscCycTranslationSetId);
						if (discCycItems.Contains((int)value.Value))
						{
							enumSetValueToSet = (Constants.EnumSet)(ushort)int.Parse(discCycItems[(int)value.Value]);
						}
						else
						{
							enumSetValueToSet = Constants.EnumSet.Other;
						}
					}
					Helpers.UpdateStatesText(hardwarePointObj, enumSetValueToSet);
				}
				else
				{
					UpdateHardwarePointEnumeration(hardwarePointObj, value.Value);
				}
				// Sensors and control points mapped to the same attribute of this hardware point
				// are kept in step; sensors also refresh their max values from the new set.
				foreach (var sensor in HardwarePoint.MappedSensors)
				{
					if (sensor.SourceAttribute == DestinationAttribute)
					{
						Helpers.UpdateStatesText(sensor.O1.Object, value.Value);
						sensor.UpdateSourceMaxValues();
					}
				}
				foreach (var otherControlPoint in HardwarePoint.MappedControlPoints)
				{
					if (otherControlPoint.DestinationAttribute == DestinationAttribute)
					{
						Helpers.UpdateStatesText(otherControlPoint.I1.Object, value.Value);
					}
				}
			}
		}

		/// <summary>
		/// Gets the hardware point.
		/// </summary>
		/// <value>
		/// The hardware point.
		/// </value>
		public HardwarePoint HardwarePoint
		{
			get
			{
				// An empty mapping reference array means the block is unmapped, and the result is
				// null. Only the first reference is used.
				if (Object.Properties[Constants.AttributeSet.PrimitiveControlPointMappingReference].AsArray().Items.Count == 0)
				{
					return null;
				}
				var attributeRefence = Object.Properties[Constants.AttributeSet.PrimitiveControlPointMappingReference].AsArray().Items[0].AsAttributeReference().Value;
				// A reference to an object that does not exist also gives null instead of
				// throwing.
				var referenceObject = Object.Objects[attributeRefence.Reference];
				if (referenceObject == null)
				{
					return null;
				}
				// A new wrapper is built on every read, so callers that need it several times keep
				// a local copy.
				return new HardwarePoint(referenceObject);
			}
		}

		/// <summary>
		/// Gets or sets the signal.
		/// </summary>
		/// <value>
		/// The signal.
		/// </value>
		/// <exception cref="Exception">
		/// The given signal is not valid for the existing hardware point class.
		/// or
		/// The given signal cannot be used for control point primitives.
		/// or
		/// The given signal is not valid for the existing control point primitive I1 port.
		/// or
		/// The coupled signal must be un-mapped before changing the signal.
		/// or
		/// The given signal is not supported.
		/// </exception>
		public Signal Signal
		{
			get
			{
				var hardwarePoint = HardwarePoint;
				if (hardwarePoint == null)
				{
					return null;
				}
				if (Object.Properties[Constants.AttributeSet.PointSignalType].AsArray().Items.Count == 0)
				{
					return null;
				}
				var signalId = (Constants.SignalSet)Object.Properties[Constants.AttributeSet.PointSignalType].AsArray().Items[0].AsUnsignedShort().Value;
				// A signal matches only on both the hardware point's class and the signal id; null
				// if the catalogue has no such pair.
				return Diagram.Caf.Signals.Where(s => s.ClassId == hardwarePoint.Object.ClassId && s.SignalId == signalId).FirstOrDefault();
			}
			set
			{
				// A null value or an unmapped block throws a NullReferenceException here, before
				// the checks with messages.
				var hardwarePoint = HardwarePoint;
				(value.ClassId == hardwarePoint.Object.ClassId).ThrowOnFalse(() => new Exception("The given signal is not valid for the existing hardware point class."));
				var port = Ports.Where(p => p.GetAttribute(PortDirection.Typical) == (Constants.AttributeSet)Constants.PortClassSet.ControlPointI1).First();
				(value.ControlPointPortClass != null).ThrowOnFalse(() => new Exception("The given signal cannot be used for control point primitives."));
				(value.ControlPointPortClass == port.Object.ClassId).ThrowOnFalse(() => new Exception("The given signal is not valid for the existing control point primitive I1 port."));
				(!value.Coupling && hardwarePoint.IsMapped && Signal.Coupling).ThrowOnTrue(() => new Exception("The coupled signal must be un-mapped before changing the signal."));
				// The check is skipped when the port or its signal list is absent; it rejects only
				// a list that lacks the signal.
				if (HardwarePoint.PhysicalPortA?.PortModel.Signals?.Contains(value.SignalId) == false)
				{
					throw new Exception("The given signal is not supported. The package data for the port doesn't list the given signal.");
				}
				// The signal id goes into slot 0, added when the array is empty, and is then
				// written to the hardware point's properties.
				if (Object.Properties[Constants.AttributeSet.PointSignalType].AsArray().Items.Count == 0)
				{
					Object.Properties[Constants.AttributeSet.PointSignalType].AsArray().Items.Add((ushort)value.SignalId);
				}
				else
				{
					Object.Properties[Constants.AttributeSet.PointSignalType].AsArray().Items[0].AsUnsignedShort().Value = (ushort)value.SignalId;
				}
				value.WriteProperties(hardwarePoint.Object);
			}
		}

		/// <summary>
		/// Gets the destination attribute.
		/// </summary>
		/// <value>
		/// The destination attribute.
		/// </value>
		public Constants.AttributeSet DestinationAttribute
		{
			get
			{
				// Throws when the mapping reference array is empty, so only mapped blocks can use
				// this.
				return Object.Properties[Constants.AttributeSet.PrimitiveControlPointMappingReference].AsArray().Items[0].AsAttributeReference().Value.Attribute;
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance is miscellaneous control point.
		/// </summary>
		/// <value>
		///   <c>true</c> if this instance is miscellanous control point; otherwise, <c>false</c>.
		/// </value>
		public bool IsMiscellaneousControlPoint
		{
			get
			{
				// Also throws on an empty signal array; the reserved I61 signal marks a point that
				// is not tied to hardware.
				return Object.Properties[Constants.AttributeSet.PointSignalType].AsArray().Items[0].AsUnsignedShort().Value == (ushort)Constants.SignalSet.I61_Reserved;
			}
		}

		/// <summary>
		/// Called when the block is prepared to be deleted.
		/// </summary>
		protected override void PrepareForDeletion()
		{
			if (IsMiscellaneousControlPoint == false)
			{
				var hardwarePoint = HardwarePoint;
				if (hardwarePoint != null)
				{
					// The hardware point is deleted only when this block is its last
					// non-miscellaneous user; a count of 1 means only this block remains.
					var otherBlocksCount =
							hardwarePoint.MappedControlPoints.Where(cp => !cp.IsMiscellaneousControlPoint).Count() +
							hardwarePoint.MappedSensors.Where(s => !s.IsMiscellaneousSensor).Count();
					if (otherBlocksCount == 1)
					{
						hardwarePoint.Delete();
					}
				}
			}
		}

		private void UpdateHardwarePointEnumeration(Object hardwarePointObj, Constants.EnumSet set)
		{
			var hardwarePointClassData = hardwarePointObj.Objects.Caf.ClassData;
			var hardwarePointDestinationUniqueProperty = hardwarePointClassData.GetProperty(hardwarePointObj.ClassId, DestinationAttribute).UniqueProperty;
			var hardwarePointDestinationUniqueEnumerationProperty = hardwarePointDestinationUniqueProperty.Property as Classes.Elements.EnumerationProperty;
			var hardwarePointDestinationEnumSetProperty = hardwarePointDestinationUniqueEnumerationProperty.SetPropertyId;
			// The set property may be stored as a plain or a nullable enum; whichever form is
			// present gets the new value.
			if (hardwarePointObj.Properties[hardwarePointDestinationEnumSetProperty.Value].AsEnum() != null)
			{
				hardwarePointObj.Properties[hardwarePointDestinationEnumSetProperty.Value].AsEnum().Value = new Garvevex.Objects.Enum((ushort)set);
			}
			else
			{
				hardwarePointObj.Properties[hardwarePointDestinationEnumSetProperty.Value].AsNullableEnum().Value = new Garvevex.Objects.Enum((ushort)set);
			}
		}

		#endregion
	}
}
