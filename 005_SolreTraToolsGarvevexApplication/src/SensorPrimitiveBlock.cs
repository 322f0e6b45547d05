/*
 * Represents a sensor block in a diagram. Its name, description, display precision, units, states
 * text and signal are read from the block's own object or its O1 port. Writes go either there or
 * to a linked hardware point. The first entry of the block's Signals array decides which: the
 * Miscellaneous signal keeps writes on the block, and any other signal sends them to the
 * HardwarePoint resolved from the first HardwareReference entry. Setting StatesText pushes the
 * chosen enumeration set to the O1 port, the hardware point, and the sensors and control points
 * that use the same attribute, then recomputes SourceMaxValues. Deleting a non-miscellaneous block
 * can also delete its hardware point.
 */
using System;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    [PrimitiveBlock(ClassSet.SensorPrimitive)]
    public class SensorPrimitiveBlock : Block
    {
        internal SensorPrimitiveBlock(Diagram diagram, Object blockObject) : base(diagram, blockObject) { }

        #region Properties

        /// <summary>
        /// Reads always come from the block object's Name property. Writes follow
        /// IsMiscellaneousSensor, so for hardware-backed sensors the new name is stored on the
        /// hardware point instead.
        /// </summary>
        public string Name
        {
            get { return this.Object.Properties[AttributeSet.Name].AsString().Value; }
            set
            {
                if (this.IsMiscellaneousSensor)
                {
                    this.Object.Properties[AttributeSet.Name].AsString().Value = value;
                }
                else
                {
                    // Requires a resolvable hardware point. HardwarePoint returns null when the
                    // reference array is empty or the referenced object is missing.
                    this.HardwarePoint.Name = value;
                }
            }
        }

        public string Description
        {
            get { return this.Object.Description; }
            set
            {
                if (this.IsMiscellaneousSensor)
                {
                    this.Object.Description = value;
                }
                else
                {
                    this.HardwarePoint.Description = value;
                }
            }
        }

        /// <summary>
        /// The O1 port is the first port whose Typical-direction attribute is PresentValue. First
        /// throws InvalidOperationException when no port matches, unlike the O1 property, which
        /// uses FirstOrDefault.
        /// </summary>
        public bool HasDisplayPrecision
        {
            get { return this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First().Object.Properties[AttributeSet.DisplayPrecision] != null; }
        }

        public DisplayPrecisionSet? DisplayPrecision
        {
            get
            {
                if (!this.HasDisplayPrecision) { return null; }
                // The stored enumeration member is cast straight to DisplayPrecisionSet.
                return (DisplayPrecisionSet)this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First().Object.Properties[AttributeSet.DisplayPrecision].AsEnum().Value.Member;
            }
            set
            {
                if (this.IsMiscellaneousSensor)
                {
                    if (!this.HasDisplayPrecision)
                    {
                        throw new Exception("Cannot set the display precision on the O1 port of this sensor.  The O1 port does not have a display precision property.");
                    }
                    // Assigning null here reaches value.Value, which throws
                    // InvalidOperationException for an empty nullable.
                    this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First().Object.Properties[AttributeSet.DisplayPrecision].AsEnum().Value = new SolreTra.Tools.Garvevex.Objects.Enum((ushort)value.Value);
                }
                else
                {
                    // The nullable value, including null, is passed through unchanged to the
                    // hardware point.
                    this.HardwarePoint.DisplayPrecision = value;
                }
            }
        }

        public bool HasUnits
        {
            get { return this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First().Object.Properties[AttributeSet.Units] != null; }
        }

        public UnitSet? Units
        {
            get
            {
                if (!this.HasUnits) { return null; }
                return (UnitSet)this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First().Object.Properties[AttributeSet.Units].AsEnum().Value.Member;
            }
            set
            {
                if (this.IsMiscellaneousSensor)
                {
                    if (!this.HasUnits)
                    {
                        throw new Exception("Cannot set the units on the O1 port of this sensor.  The O1 port does not have a units property.");
                    }
                    // The same rules as DisplayPrecision apply: the property must exist on O1, and
                    // a null value throws when its Value is read.
                    this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First().Object.Properties[AttributeSet.Units].AsEnum().Value = new SolreTra.Tools.Garvevex.Objects.Enum((ushort)value.Value);
                }
                else
                {
                    this.HardwarePoint.Units = value;
                }
            }
        }

        public Port O1
        {
            get
            {
                // Returns null when no port matches. The other members repeat the same lookup with
                // First and throw in that case.
                return this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).FirstOrDefault();
            }
        }

        /// <summary>
        /// Walks a chain of class metadata. It looks up the hardware point class's property for
        /// SourceAttribute, takes its unique property as an EnumerationProperty, takes that
        /// property's SetPropertyId, and looks up the property with that id. The result is true
        /// only if that last property is Configurable. A missing link anywhere, or a null
        /// Configurable, gives false. It needs a non-null HardwarePoint.
        /// </summary>
        public bool CanSetStatesText
        {
            get
            {
                var hardwarePoint = this.HardwarePoint;
                var sourceProperty = hardwarePoint.Object.Objects.Caf.ClassData.GetProperty(hardwarePoint.Object.ClassId, this.SourceAttribute);
                if (sourceProperty == null) { return false; }

                var uniqueProperty = sourceProperty.UniqueProperty;
                if (uniqueProperty == null) { return false; }

                var enumProperty = uniqueProperty.Property as EnumerationProperty;
                if (enumProperty == null) { return false; }

                var setPropId = enumProperty.SetPropertyId;
                if (!setPropId.HasValue) { return false; }

                var settableProperty = hardwarePoint.Object.Objects.Caf.ClassData.GetProperty(hardwarePoint.Object.ClassId, setPropId.Value);
                if (settableProperty == null) { return false; }

                return settableProperty.Configurable ?? false;
            }
        }


        public EnumSet? StatesText
        {
            get
            {
                var o1Object = this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First().Object;
                // Returns null when the O1 port has no DisplayUnitsRedirect property. Otherwise
                // the stored member is cast to EnumSet.
                if (o1Object.Properties[AttributeSet.DisplayUnitsRedirect] == null) { return null; }
                return (EnumSet)o1Object.Properties[AttributeSet.DisplayUnitsRedirect].AsEnum().Value.Member;
            }
            set
            {
                // Configurability is checked before the null check, so a null value on a
                // non-configurable block reports the configurability error.
                this.CanSetStatesText.ThrowOnFalse(() => new Exception("The States Text attribute on this block cannot be written because the Source Attribute does not reference (via setPropId) a property that is configurable."));
                if(!value.HasValue) { throw new Exception("Cannot set the States Text to null."); }

                // The locale comes from the first control sequence. First throws if there are
                // none.
                LocaleSet locale = this.Object.Objects.Caf.ControlSequences.First().Locale;
                var translation = this.Object.Objects.Caf.GetTranslation(locale);

                // Repeats the CanSetStatesText metadata lookup on the given object and writes the
                // set id to its set property. It uses the plain enum accessor when that returns
                // non-null and the nullable accessor otherwise.
                Action<Object, EnumSet> updateHardwarePointStatesText = (hardwarePointObj, set) =>
                {
                    var setAttr = hardwarePointObj.Objects.Caf.ClassData.GetProperty(hardwarePointObj.ClassId, this.SourceAttribute).UniqueProperty.Property as EnumerationProperty;
                    var attr = setAttr.SetPropertyId.Value;

                    if (hardwarePointObj.Properties[attr].AsEnum() != null)
                    {
                        hardwarePointObj.Properties[attr].AsEnum().Value = new SolreTra.Tools.Garvevex.Objects.Enum((ushort)set);
                    }
                    else
                    {
                        hardwarePointObj.Properties[attr].AsNullableEnum().Value = new SolreTra.Tools.Garvevex.Objects.Enum((ushort)set);
                    }
                };

                var hardwarePointObject = this.HardwarePoint.Object;
                // The O1 port receives the untranslated set before the hardware point is touched.
                Helpers.UpdateStatesText(this.O1.Object, value.Value);
                var setEnumProp = hardwarePointObject.Objects.Caf.ClassData.GetProperty(hardwarePointObject.ClassId, this.SourceAttribute).UniqueProperty.Property as EnumerationProperty;
                // Only when the set property is DisplayUnitsRedirect itself can the value be
                // translated before it is written to the hardware point.
                if (setEnumProp.SetPropertyId == AttributeSet.DisplayUnitsRedirect)
                {
                    var setValue = value.Value;
                    // If the hardware point currently holds the TemporaryRequestMode set, the
                    // chosen set's number is looked up as a key in the locale's
                    // TwoToThreeStateMapping translation set. When the key exists, its string
                    // value is parsed as an integer and becomes the written set. When it does not,
                    // DefaultRequestMode is written.
                    if (hardwarePointObject.Properties[AttributeSet.DisplayUnitsRedirect].AsEnum().EnumSet == EnumSet.TemporaryRequestMode)
                    {
                        var translationSet = translation.GetSet((int)EnumSet.TwoToThreeStateMapping);
                        if (translationSet.Contains((int)value.Value))
                        {
                            // int.Parse throws FormatException on a non-numeric entry. The cast
                            // through ushort keeps only the low 16 bits.
                            setValue = (EnumSet)(ushort)int.Parse(translationSet[(int)value.Value]);
                        }
                        else
                        {
                            setValue = EnumSet.DefaultRequestMode;
                        }
                    }
                    Helpers.UpdateStatesText(hardwarePointObject, setValue);
                }
                else
                {
                    updateHardwarePointStatesText(hardwarePointObject, value.Value);
                }

                // Mapped sensors with the same source attribute get the untranslated set and
                // recompute their own max values.
                foreach (var sensor in this.HardwarePoint.MappedSensors)
                {
                    if (sensor.SourceAttribute == this.SourceAttribute)
                    {
                        Helpers.UpdateStatesText(sensor.O1.Object, value.Value);
                        sensor.UpdateSourceMaxValues();
                    }
                }
                // Control points whose destination attribute matches get the set on their I1 port.
                // Their max values are not recomputed.
                foreach (var controlPoint in this.HardwarePoint.MappedControlPoints)
                {
                    if (controlPoint.DestinationAttribute == this.SourceAttribute)
                    {
                        Helpers.UpdateStatesText(controlPoint.I1.Object, value.Value);
                    }
                }
                // Runs last because UpdateSourceMaxValues reads the set property that was just
                // written on the hardware point.
                this.UpdateSourceMaxValues();
            }
        }

        /// <summary>
        /// Only the first HardwareReference entry is used. Each read builds a new HardwarePoint
        /// wrapper around the referenced object.
        /// </summary>
        public HardwarePoint HardwarePoint
        {
            get
            {
                if (this.Object.Properties[AttributeSet.HardwareReference].AsArray().Items.Count == 0) { return null; }
                var href = this.Object.Properties[AttributeSet.HardwareReference].AsArray().Items[0].AsAttributeReference().Value;
                var hwPoint = this.Object.Objects[href.Reference];
                if (hwPoint == null) { return null; }
                return new HardwarePoint(hwPoint);
            }
        }

        /// <summary>
        /// Returns null when there is no hardware point, no Signals entry, or no signal in
        /// Caf.Signals that matches both the hardware point's class and the stored signal id.
        /// </summary>
        public Signal Signal
        {
            get
            {
                var hwPoint = this.HardwarePoint;
                if (hwPoint == null) { return null; }
                if (this.Object.Properties[AttributeSet.Signals].AsArray().Items.Count == 0) { return null; }
                var signalId = (SignalSet)this.Object.Properties[AttributeSet.Signals].AsArray().Items[0].AsUnsignedShort().Value;
                return this.Diagram.Caf.Signals.Where(s => s.ClassId == hwPoint.Object.ClassId && s.SignalId == signalId).FirstOrDefault();
            }
            // The checks run in order before anything is written. The signal's class must match
            // the hardware point. The signal must have a sensor port class, and that class must
            // match the O1 port's class. A coupled signal may not be replaced by an uncoupled one
            // while the hardware point is mapped.
            set
            {
                var hardwarePoint = this.HardwarePoint;
                (value.ClassId == hardwarePoint.Object.ClassId).ThrowOnFalse(() => new Exception("The given signal is not valid for the existing hardware point class."));
                var portObj = this.Ports.Where(p => p.GetAttribute(PortDirection.Typical) == AttributeSet.PresentValue).First();
                (value.SensorPortClass.HasValue).ThrowOnFalse(() => new Exception("The given signal cannot be used for sensor primitives."));
                (value.SensorPortClass.Value == portObj.Object.ClassId).ThrowOnFalse(() => new Exception("The given signal is not valid for the existing sensor primitive O1 port."));
                (!value.Coupling && hardwarePoint.IsMapped && this.Signal.Coupling).ThrowOnTrue(() => new Exception("The coupled signal must be un-mapped before changing the signal."));

                var physicalPortA = this.HardwarePoint.PhysicalPortA;
                // Throws only when the port model's signal list exists and lacks the id. A missing
                // port, model or list compares as null, which is not false, so the check passes.
                if (physicalPortA?.PortModel?.Signals?.Contains(value.SignalId) == false)
                {
                    throw new Exception("The given signal is not supported. The package data for the port doesn't list the given signal.");
                }

                // Creates the first Signals entry if needed, otherwise overwrites it. Later
                // entries are left as they are.
                if (this.Object.Properties[AttributeSet.Signals].AsArray().Items.Count == 0)
                {
                    this.Object.Properties[AttributeSet.Signals].AsArray().Items.Add((ushort)value.SignalId);
                }
                else
                {
                    this.Object.Properties[AttributeSet.Signals].AsArray().Items[0].AsUnsignedShort().Value = (ushort)value.SignalId;
                }
                // The signal writes its properties onto the hardware point only after the block's
                // signal id is stored.
                value.WriteProperties(hardwarePoint.Object);
            }
        }

        public AttributeSet SourceAttribute
        {
            get
            {
                // Takes the attribute part of the first HardwareReference entry, so it assumes at
                // least one entry exists.
                return this.Object.Properties[AttributeSet.HardwareReference].AsArray().Items[0].AsAttributeReference().Value.Attribute;
            }
        }


        /// <summary>
        /// Returns if this sensor is a MISC sensor (signalId 61)
        /// </summary>
        public bool IsMiscellaneousSensor
        {
            // Only the first Signals entry is compared. Unlike the Signal getter, this does not
            // check for an empty array first.
            get { return this.Object.Properties[AttributeSet.Signals].AsArray().Items[0].AsUnsignedShort().Value == (ushort)SignalSet.Miscellaneous; }

        }

        #endregion

        #region Methods

        /// <summary>
        /// Miscellaneous sensors never delete a hardware point. Otherwise the non-miscellaneous
        /// control points and sensors mapped to the hardware point are counted. A total of exactly
        /// one deletes it; zero or two or more leave it in place.
        /// </summary>
        protected override void PrepareForDeletion()
        {
            if (!this.IsMiscellaneousSensor)
            {
                var hardwarePoint = this.HardwarePoint;
                if (hardwarePoint != null)
                {
                    if (hardwarePoint.MappedControlPoints.Where(cp => !cp.IsMiscellaneousControlPoint).Count() + hardwarePoint.MappedSensors.Where(s => !s.IsMiscellaneousSensor).Count() == 1)
                    {
                        hardwarePoint.Delete();
                    }
                }
            }
        }

        /// <summary>
        /// Sets the source max value on the block.
        /// </summary>
        private ushort SourceMaxValues
        {
            // Write-only. It adds an entry when the array is empty, then sets the first entry, so
            // repeated writes keep a single value.
            set
            {
                if (this.Object.Properties[AttributeSet.SourceMaxValues].AsArray().Items.Count == 0)
                {
                    this.Object.Properties[AttributeSet.SourceMaxValues].AsArray().Items.Add();
                }
                this.Object.Properties[AttributeSet.SourceMaxValues].AsArray().Items[0].AsUnsignedShort().Value = value;
            }
        }

        /// <summary>
        /// Updates the source max values on the block based on the referenced attribute on the hardware point.
        /// </summary>
        internal void UpdateSourceMaxValues()
        {
            // Does nothing when there is no hardware point, leaving the existing value in place.
            var hardwarePoint = this.HardwarePoint;
            if (hardwarePoint != null)
            {
                var attr = hardwarePoint.Object.Objects.Caf.ClassData.GetProperty(hardwarePoint.Object.ClassId, this.SourceAttribute);
                // Any source property whose Type is not "enum" sets the value to 0.
                if (attr.Type == "enum")
                {
                    // IsHardwareOn on a binary relay, triac relay or triac pulse-space point is
                    // fixed at 1 without consulting translations.
                    if (this.SourceAttribute == AttributeSet.IsHardwareOn
                        && (hardwarePoint.Object.Class.BacNetClassId == ClassSet.BinaryRelay || hardwarePoint.Object.Class.BacNetClassId == ClassSet.TriacRelay
                        || hardwarePoint.Object.Class.BacNetClassId == ClassSet.TriacPulseSpace))
                    {
                        this.SourceMaxValues = 1;
                        return;
                    }

                    var setEnumProp = (EnumerationProperty)attr.UniqueProperty.Property;

                    if (setEnumProp.SetPropertyId.HasValue)
                    {
                        var setAttr = setEnumProp.SetPropertyId.Value;

                        ushort enumBlock;

                        // The nullable accessor is preferred. If it holds no value, .Value.Value
                        // throws InvalidOperationException.
                        if (hardwarePoint.Object.Properties[setAttr].AsNullableEnum() != null)
                        {
                            enumBlock = hardwarePoint.Object.Properties[setAttr].AsNullableEnum().Value.Value.Member;
                        }
                        else
                        {
                            enumBlock = hardwarePoint.Object.Properties[setAttr].AsEnum().Value.Member;
                        }
                        // The set property's member selects a translation set, and the largest key
                        // is stored. For example, keys 0, 1 and 2 store 2. An empty set makes Max
                        // throw InvalidOperationException.
                        var translations = hardwarePoint.Object.Objects.Caf.Translations.GetSet(enumBlock);
                        this.SourceMaxValues = (ushort)translations.Select(kvp => kvp.Key).Max();
                    }
                    else
                    {
                        // An enumeration without a SetPropertyId has no translation set to
                        // measure, so the value is 0.
                        this.SourceMaxValues = 0;
                    }
                }
                else
                {
                    this.SourceMaxValues = 0;
                }
            }
        }

        #endregion
    }
}
