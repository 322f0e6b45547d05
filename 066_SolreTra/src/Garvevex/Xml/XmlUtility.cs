/*
 * Converts between the core XML schema node types (@object, property and their data values) and
 * the BACnet-side model (Attributes, AttributeValue, BACnetValue, DisplayData). Going toward
 * BACnet, each property of an @object becomes an AttributeValue. A property with data is turned
 * into a typed BACnetValue by dispatching on its ParmDataType, with container nodes enumerated
 * recursively, and its display metadata is assembled in a DisplayDataUnion; a property without
 * data, or an error node, becomes an error AttributeValue carrying the status. Going back, each
 * AttributeValue becomes a property. A fixed set of class attributes gets a hand-built shape, and
 * every other attribute has its XML type inferred from the runtime kind of its BACnetValue. The
 * class holds no state and all members are static.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.Item;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.Garvevex.Xml
{
    /// <summary>
    /// A utility class with extension methods to enable converting to and from
    /// structures described by the core Xml Schema
    /// </summary>
    public static class XmlUtility
    {
        #region Object Transforms

        /// <summary>
        /// Converts the given <see cref="object"/> node to an <see cref="Attributes"/>
        /// instance
        /// </summary>
        /// <param name="anObject">the object node to convert</param>
        /// <returns>an <see cref="Attributes"/> object</returns>
        public static Attributes ToAttributes(@object anObject)
        {
            // Delegates with includeViews false, so only the property collection is read and an
            // object reporting no properties makes ToAttributeValues throw ArgumentException.
            return ToAttributes(anObject, false);
        }

        /// <summary>
        /// Converts the given <see cref="object"/> node to an <see cref="Attributes"/>
        /// instance
        /// </summary>
        /// <param name="anObject">the object node to convert</param>
        /// <param name="includeViews">should soft properties be included</param>
        /// <returns>an <see cref="Attributes"/> object</returns>
        public static Attributes ToAttributes(@object anObject, bool includeViews)
        {
            // Conversion runs before the Attributes is built, so any argument or conversion
            // exception surfaces here and no partial Attributes is returned.
            var values = ToAttributeValues(anObject, includeViews);
            // The object's Reference becomes the path of the result, paired with the values in the
            // order the property collection enumerated them.
            return new Attributes(anObject.Reference, values);
        }

        /// <summary>
        /// Converts the given <see cref="object"/> node to an enumerable collection of
        /// <see cref="AttributeValue"/> instances
        /// </summary>
        /// <param name="anObject">the object node to convert</param>
        /// <returns>A collection of <see cref="AttributeValue"/> instances</returns>
        public static IEnumerable<AttributeValue> ToAttributeValues(@object anObject)
        {
            // Same default as the ToAttributes overload above: soft properties are excluded.
            return ToAttributeValues(anObject, false);
        }

        /// <summary>
        /// Converts the given <see cref="object"/> node to an enumerable collection of
        /// <see cref="AttributeValue"/> instances
        /// </summary>
        /// <param name="anObject">the object node to convert</param>
        /// <param name="includeViews">should soft properties be included</param>
        /// <returns>A collection of <see cref="AttributeValue"/> instances</returns>
        public static IEnumerable<AttributeValue> ToAttributeValues(@object anObject, bool includeViews)
        {
            if (anObject == null)
            {
                throw new ArgumentNullException("anObject");
            }

            // The HasProperties check applies only when views are excluded; with views included an
            // object whose GetProperties is empty simply yields an empty list.
            if (!includeViews && !anObject.HasProperties)
            {
                throw new ArgumentException("anObject does not have properties");
            }

            // Both sources are handled as a non-generic ICollection so one loop serves either; the
            // foreach casts each element to property, so an element of any other type throws
            // InvalidCastException.
            var values = includeViews ? anObject.GetProperties().Values : (ICollection)anObject.GetPropertyCollection();

            // Results are collected eagerly rather than yielded, so the argument checks above run
            // at call time, not on first enumeration.
            var result = new List<AttributeValue>();
            foreach (property p in values)
            {
                result.Add(ToAttributeValue(p));
            }
            return result;
        }

        /// <summary>
        /// Converts the given <see cref="error"/> node to an <see cref="Attributes"/> instance
        /// using the list of given <see cref="ClassAttr"/> instances
        /// </summary>
        /// <param name="errorNode">The error node to convert</param>
        /// <param name="reference">The fully qualified reference path of the node</param>
        /// <param name="classAttrs">The class attributes of the attempted read</param>
        /// <returns>An instance of <see cref="Attributes"/></returns>
        public static Attributes ToAttributes(error errorNode, string reference, IEnumerable<ClassAttr> classAttrs)
        {
            if (errorNode == null)
            {
                throw new ArgumentNullException("errorNode");
            }
            // An empty reference is rejected as well as null, because it becomes the path of the
            // returned Attributes.
            if (String.IsNullOrEmpty(reference))
            {
                throw new ArgumentException("must not be null or empty", "reference");
            }
            if (classAttrs == null)
            {
                throw new ArgumentNullException("classAttrs");
            }

            var attributes = new List<AttributeValue>();
            // Every requested class attribute gets an error entry carrying the same node status,
            // so a failed read of three attributes yields three error values; an empty classAttrs
            // yields an Attributes with no values.
            foreach (ClassAttr c in classAttrs)
            {
                attributes.Add(AttributeValue.FromErrorData(c, errorNode.Status));
            }
            return new Attributes(reference, attributes);
        }

        #endregion

        #region Property Transforms

        /// <summary>
        /// A property with data becomes a value entry carrying the converted BACnetValue plus its
        /// priority, reliability, data type and display data; otherwise it becomes an error entry
        /// with the property's Status. There is no null check, so a null prop throws
        /// NullReferenceException at HasData.
        /// </summary>
        public static AttributeValue ToAttributeValue(property prop)
        {
            if (prop.HasData)
            {
                var bacnetValue = ToBACnetValue(prop);
                return AttributeValue.FromValueData(prop.ClassAttr, bacnetValue, prop.Priority, prop.Reliability, (DataType)prop.DataType, GetDisplayData(prop));
            }
            return AttributeValue.FromErrorData(prop.ClassAttr, prop.Status);
        }

        /// <summary>
        /// Routes the node's boxed DataValue and its declared DataType into the private dispatcher
        /// below, which picks the typed overload.
        /// </summary>
        public static BACnetValue ToBACnetValue(ICoreXmlValue data)
        {
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            return ToBACnetValue(data.DataValue, data.DataType);
        }
        public static BACnetValue ToBACnetValue(bits bits)
        {
            // The bits text is parsed by BitString.Parse; a null node yields BACnetValue.None
            // instead of throwing, the same null rule used by every typed overload below.
            return bits == null ? BACnetValue.None : BACnetValue.FromBitString(BitString.Parse(bits.BitString));
        }

        public static BACnetValue ToBACnetValue(XmlEnum xmlEnum)
        {
            return xmlEnum == null ? BACnetValue.None : BACnetValue.FromEnum((xmlEnum).Value);
        }

        public static BACnetValue ToBACnetValue(BACoid bacoid)
        {
            // The class id and instance number are copied into a new ObjectIdentifier.
            return bacoid == null ? BACnetValue.None : BACnetValue.FromObjectIdentifier(new ObjectIdentifier(bacoid.BACnetClassId, bacoid.InstanceNumber));
        }

        /// <summary>
        /// Each element goes back through the ICoreXmlValue overload and from there into the
        /// dispatcher, so nested containers become nested BACnet lists. A null element throws
        /// ArgumentNullException from that overload, and an empty enumerator yields an empty list.
        /// </summary>
        public static BACnetValue ToBACnetValue(IEnumerator<ICoreXmlValue> enumerator)
        {
            if (enumerator == null)
            {
                throw new ArgumentNullException("enumerator");
            }

            var values = new List<BACnetValue>();
            while (enumerator.MoveNext())
            {
                values.Add(XmlUtility.ToBACnetValue(enumerator.Current));
            }
            return BACnetValue.FromList(values);
        }

        /// <summary>
        /// Both arguments are checked before iterating, so a null argument fails before the action
        /// has run on any element.
        /// </summary>
        public static void ForEach<T>(IEnumerable<T> collection, Action<T> action)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }
            foreach (var o in collection)
            {
                action(o);
            }
        }

        private static void ForEach<T>(IEnumerator<T> enumerator, Action<T> action)
        {
            while (enumerator.MoveNext())
            {
                action(enumerator.Current);
            }
        }

        /// <summary>
        /// The list, listof, array and struct overloads all flatten into a plain BACnet list
        /// through the enumerator, so the container kind is not kept: a struct and an array with
        /// the same elements give the same value.
        /// </summary>
        public static BACnetValue ToBACnetValue(list list)
        {
            return list == null ? BACnetValue.None : XmlUtility.ToBACnetValue(list.GetEnumerator());
        }

        public static BACnetValue ToBACnetValue(listof listof)
        {
            return listof == null ? BACnetValue.None : XmlUtility.ToBACnetValue(listof.GetEnumerator());
        }

        public static BACnetValue ToBACnetValue(array array)
        {
            return array == null ? BACnetValue.None : XmlUtility.ToBACnetValue(array.GetEnumerator());
        }

        public static BACnetValue ToBACnetValue(@struct theStruct)
        {
            return theStruct == null ? BACnetValue.None : XmlUtility.ToBACnetValue(theStruct.GetEnumerator());
        }

        public static BACnetValue ToBACnetValue(objref objectReference)
        {
            // An object reference becomes just its path string.
            return objectReference == null ? BACnetValue.None : BACnetValue.FromString(objectReference.Reference);
        }

        /// <summary>
        /// Builds a three-element list: the path string, an empty list in the middle slot, and the
        /// class attribute as an enumeration. ToAttributeReference and ToAttributeReferenceList
        /// read back index 0 and index 2 of this shape, so the element order must stay aligned with
        /// them.
        /// </summary>
        public static BACnetValue ToBACnetValue(attrref attributeReference)
        {
            if (attributeReference == null)
            {
                return BACnetValue.None;
            }

            // masd obcj SHALL refer to a path reference
            string path = attributeReference.Reference;

            // masd attrref SHALL refer to a mux masd class attribute
            var classAttrValue = (ushort) attributeReference.ClassAttr;
            return BACnetValue.FromList(new[]
            {
                BACnetValue.FromString(path),
                BACnetValue.EmptyList
                , BACnetValue.FromEnum(classAttrValue)
            });
        }

        public static BACnetValue ToBACnetValue(byte[] hexBinaryArray)
        {
            // The byte array is converted with an explicit cast to OctetString.
            return hexBinaryArray != null ? BACnetValue.FromOctetString((OctetString) hexBinaryArray) : BACnetValue.None;
        }

        public static BACnetValue ToBACnetValue(string stringValue, ParmDataType dataType)
        {
            // Passes a null formatOptions, which only the date branch uses.
            return ToBACnetValue(stringValue, dataType, null);
        }
        public static BACnetValue ToBACnetValue(string stringValue, ParmDataType dataType, string formatOptions)
        {
            // The null check comes before the type switch, so a null string returns None even for
            // a data type this method would otherwise reject.
            if (stringValue == null)
            {
                return BACnetValue.None;
            }

            switch (dataType)
            {
                case ParmDataType.@string:
                    return BACnetValue.FromString(stringValue);
                case ParmDataType.date:
                    // formatOptions is used only here; time parsing ignores it.
                    return BACnetValue.FromDate(BACnetDate.Parse(stringValue, formatOptions));
                case ParmDataType.time:
                    return BACnetValue.FromTime(BACnetTime.Parse(stringValue));
                default:
                    // Any other type is rejected, including numeric types whose value arrives as
                    // text.
                    throw new ArgumentOutOfRangeException("dataType", "only string, date and time types are supported by this method.");
            }
        }

        private static BACnetValue ToBACnetValue(object value, ParmDataType dataType)
        {
            // convert types
            if (value == null ||
                dataType == ParmDataType.none)
            {
                return BACnetValue.None;
            }

            switch (dataType)
            {
                case ParmDataType.boolean:
                    // Only a boxed bool true counts as true; any other object, including the
                    // string "true", maps to False.
                    return true.Equals(value) ? BACnetValue.True : BACnetValue.False;

                case ParmDataType.oid:
                case ParmDataType.unsignedByte:
                case ParmDataType.unsignedLong:
                case ParmDataType.unsignedShort:
                    // Convert.ToUInt32 throws OverflowException for a negative value or one above
                    // UInt32.MaxValue, and FormatException for non-numeric text.
                    return BACnetValue.FromUnsigned(Convert.ToUInt32(value));

                case ParmDataType.@long:
                case ParmDataType.@short:
                    // Short and long both go through Convert.ToInt32, so any value outside the
                    // Int32 range throws OverflowException.
                    return BACnetValue.FromSigned(Convert.ToInt32(value));

                case ParmDataType.@float:
                    return BACnetValue.FromSingle(Convert.ToSingle(value));

                case ParmDataType.@double:
                    return BACnetValue.FromDouble(Convert.ToDouble(value));

                // The "as" casts below turn a value of an unexpected CLR type into null, which
                // each typed overload then maps to None instead of throwing.
                case ParmDataType.hexBinary:
                    return ToBACnetValue(value as byte[]);

                case ParmDataType.@string:
                    return ToBACnetValue(value as string, ParmDataType.@string);

                case ParmDataType.bits:
                    return ToBACnetValue(value as bits);

                case ParmDataType.@enum:
                    return ToBACnetValue(value as XmlEnum);

                case ParmDataType.date:
                    // Dates are parsed with "yyyy" as the format option, the same format string
                    // TryConvertToProperty and RecursiveToList use when they write dates back.
                    return ToBACnetValue(value as string, ParmDataType.date, "yyyy");

                case ParmDataType.time:
                    return ToBACnetValue(value as string, ParmDataType.time);

                case ParmDataType.BACoid:
                    return ToBACnetValue(value as BACoid);

                case ParmDataType.list:
                    return ToBACnetValue(value as list);

                case ParmDataType.listof:
                    return ToBACnetValue(value as listof);

                case ParmDataType.array:
                    return ToBACnetValue(value as array);

                case ParmDataType.@struct:
                    return ToBACnetValue(value as @struct);
                case ParmDataType.objref:
                    return ToBACnetValue(value as objref);

                case ParmDataType.attrref:
                    return ToBACnetValue(value as attrref);

                default:
                    // Reached for any data type not listed above; the message carries both the
                    // value and the type.
                    throw new NotSupportedException(String.Format("Cannot convert the value '{0}' with dataType '{1}' to a BACnetValue", value, dataType));
            }
        }

        /// <summary>
        /// Builds display metadata in a DisplayDataUnion, first the common fields and then the
        /// type-specific ones, serializes the union to a BACnetValue and parses that back into
        /// DisplayData.
        /// </summary>
        public static DisplayData GetDisplayData(property prop)
        {
            if (prop == null)
            {
                throw new ArgumentNullException("prop");
            }

            var displayData = new DisplayDataUnion
            {
                DataType = (DataType) prop.DataType,
                Category = prop.AttributeCategory,
                Label = null
            };

            // prop.w, prop.c, prop.z, prop.n and prop.f are passed through unchanged.
            displayData.SetAttributeProperties(prop.w, prop.c, prop.z, prop.n, prop.f);

            // Only the listed numeric types, string, enum, date and time get extra fields;
            // boolean, oid, containers and references keep just the common ones.
            switch (prop.DataType)
            {
                case ParmDataType.unsignedLong:
                case ParmDataType.@long:
                case ParmDataType.@float:
                case ParmDataType.@double:
                case ParmDataType.unsignedByte:
                case ParmDataType.@short:
                case ParmDataType.unsignedShort:
                    WriteNumericData(displayData, prop.Data.NumericProp);
                    break;

                case ParmDataType.@string:
                    WriteStringData(displayData, prop.Data.StringProp);
                    break;

                case ParmDataType.@enum:
                    WriteEnumData(displayData, prop.Data.EnumProp);
                    break;

                case ParmDataType.date:
                    WriteDateData(displayData, prop.Data.DateProp);
                    break;

                case ParmDataType.time:
                    WriteTimeData(displayData, prop.Data.TimeProp);
                    break;
            }

            return DisplayData.FromBACnetValue(displayData.ToBACnetValue());
        }

        /// <summary>
        /// A missing numeric sub-property sets both Units and DisplayPrecision to Invalid, so the
        /// union never carries leftover values for them.
        /// </summary>
        private static void WriteNumericData(DisplayDataUnion union, uniquePropNumericProp numericProp)
        {
            if (numericProp == null)
            {
                union.Units = Units.Invalid;
                union.DisplayPrecision = DisplayPrecision.Invalid;
                return;
            }
            union.Units = numericProp.Units;
            union.DisplayPrecision = numericProp.DisplayPrecision;
        }

        private static void WriteStringData(DisplayDataUnion union, uniquePropStringProp stringProp)
        {
            // A missing string sub-property falls back to UInt16.MaxValue (65535) as the maximum
            // length.
            union.MaximumLength = stringProp == null ? UInt16.MaxValue : stringProp.MaxLength;
        }

        private static void WriteEnumData(DisplayDataUnion union, uniquePropEnumProp enumProp)
        {
            // A missing enum sub-property sets the set to Invalid and its size to UInt16.MaxValue.
            if (enumProp == null)
            {
                union.EnumSet = EnumSets.Invalid;
                union.EnumSetSize = UInt16.MaxValue;
                return;
            }
            union.EnumSet = enumProp.EnumSet;
            union.EnumSetSize = enumProp.EnumSetSize;
        }

        private static void WriteDateData(DisplayDataUnion union, uniquePropDateProp dateProp)
        {
            // A missing date sub-property uses DateDisplayData.DefaultDateProperties; otherwise
            // the sub-property is encoded as a bit string.
            union.DateProperties = dateProp == null ? DateDisplayData.DefaultDateProperties : dateProp.ToBitString();
        }

        private static void WriteTimeData(DisplayDataUnion union, uniquePropTimeProp timeProp)
        {
            // Mirrors the date case, using TimeDisplayData.DefaultTimeProperties as the fallback.
            union.TimeProperties = timeProp == null ? TimeDisplayData.DefaultTimeProperties : timeProp.ToBitString();
        }

        #endregion

        #region Attribute Transforms

        public static @object ToObject(Attributes attributes)
        {
            // A null Attributes yields an empty @object rather than an exception.
            if (attributes == null)
            {
                return new @object();
            }

            var props = new List<property>();
            // Values are converted in order, and the first unsupported one throws out of
            // ToProperty, so no partial object is returned.
            foreach (AttributeValue att in attributes)
            {
                props.Add(ToProperty(att));
            }
            return new @object(attributes.ReferenceString, props);
        }

        /// <summary>
        /// The class attributes listed in the switch get a fixed target shape whatever kind their
        /// BACnetValue reports, and the To* call on that value decides what happens on a mismatch.
        /// Every other attribute goes through TryConvertToProperty and throws ArgumentException if
        /// inference fails.
        /// </summary>
        public static property ToProperty(AttributeValue attributeValue)
        {
            property result;
            ClassAttr attCode = attributeValue.ClassAttr;
            switch (attCode)
            {
                case ClassAttr.priorityForWriting:
                    // The enumeration value is narrowed to ushort before it is stored.
                    return property.FromEnum(ClassAttr.priorityForWriting, (ushort) attributeValue.BACnetValue.ToEnum());

                case ClassAttr.stateVector:
                    // This group of attributes is always stored as unsigned 32-bit values,
                    // whatever their BACnet kind.
                    return property.FromUInt32(ClassAttr.stateVector, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.storedState:
                    return property.FromUInt32(ClassAttr.storedState, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.setTemperatureUnit:
                    return property.FromUInt32(ClassAttr.setTemperatureUnit, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.alarmGroupMapping:
                    // The BACnetValue's string form is stored, whatever kind it reports.
                    return property.FromString(ClassAttr.alarmGroupMapping, attributeValue.BACnetValue.ToString());

                case ClassAttr.supportsUnreliable:
                    return property.FromBoolean(ClassAttr.supportsUnreliable, attributeValue.BACnetValue.ToBoolean());

                case ClassAttr.FFDevice:
                    return property.FromSingle(ClassAttr.FFDevice, attributeValue.BACnetValue.ToSingle());

                case ClassAttr.manualOverridePriority:
                    return property.FromUInt32(ClassAttr.manualOverridePriority, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.autoOverridePriority:
                    return property.FromUInt32(ClassAttr.autoOverridePriority, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.relativeOverridePriority:
                    return property.FromUInt32(ClassAttr.relativeOverridePriority, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.percentOverridePriority:
                    return property.FromUInt32(ClassAttr.percentOverridePriority, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.temperatureOverridePriority:
                    return property.FromUInt32(ClassAttr.temperatureOverridePriority, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.humidityOverridePriority:
                    return property.FromUInt32(ClassAttr.humidityOverridePriority, attributeValue.BACnetValue.ToUnsigned());

                // Expects a list whose first three elements are a string and two booleans; the
                // fourth struct field is always an empty listof whatever the input holds.
                case ClassAttr.transportError:
                    try
                    {
                        var elements = attributeValue.BACnetValue.ToList();
                        var helper = new structStructElement[]
                        {
                            new structStructElement(elements[0].ToString(), ParmDataType.@string),
                            new structStructElement(elements[1].ToBoolean(), ParmDataType.boolean),
                            new structStructElement(elements[2].ToBoolean(), ParmDataType.boolean),
                            new structStructElement(new listof(), ParmDataType.listof), // empty list value
                        };

                        var theStruct = new @struct(helper);
                        return new property(attCode, theStruct, ParmDataType.@struct);
                    }
                    catch
                    {
                        // Any failure (a non-list value, fewer than three elements or a wrong
                        // element kind) falls back to storing the whole value's string form, so
                        // this attribute never throws here.
                        return property.FromString(attCode, attributeValue.BACnetValue.ToString());
                    }

                case ClassAttr.syslogForwards:
                {
                    // Each forward must itself be a list with a host string first and an
                    // enumeration level second. There is no catch here, so a malformed entry
                    // throws out of ToProperty.
                    var forwards = attributeValue.BACnetValue.ToList();
                    IList<object> forwardStructs = new List<object>(forwards.Count);
                    foreach (var forward in forwards)
                    {
                        var forwardValues = forward.ToList();
                        var host = structStructElement.FromString(forwardValues[0].ToString());
                        var level = structStructElement.FromEnum(468, (ushort) forwardValues[1].ToEnum());
                        forwardStructs.Add(new @struct(new[] {host, level}));
                    }
                    // The two-field structs are wrapped as a listof of struct, and the property is
                    // built from that data with no separate type argument.
                    var forwardData = data.FromListOf(forwardStructs, ParmDataType.@struct);
                    return new property(ClassAttr.syslogForwards, forwardData);
                }

                case ClassAttr.transportFailureRate:
                    // These three failure-period attributes share ToListOfStructProperty and
                    // differ only in the field types they pass.
                    return TransportFailureRateAttrToProperty(attributeValue);

                case ClassAttr.maximumIntermittentFailurePeriod:
                    return MaximumIntermittentFailurePeriodAttrToProperty(attributeValue);

                case ClassAttr.averageIntermittentFailurePeriod:
                    return AverageIntermittentFailurePeriodAttrToProperty(attributeValue);

                case ClassAttr.rulePeriodLimit:
                    return property.FromUInt32(ClassAttr.rulePeriodLimit, attributeValue.BACnetValue.ToUnsigned());


                case ClassAttr.maximumUploadInterval:
                    return property.FromSingle(ClassAttr.maximumUploadInterval, attributeValue.BACnetValue.ToSingle());


                case ClassAttr.uploadPeriod:
                    return property.FromUInt32(ClassAttr.uploadPeriod, attributeValue.BACnetValue.ToUnsigned());

                case ClassAttr.scratchPad:
                    // Each element's raw Value is copied as is, without conversion, into an array
                    // declared with string elements.
                    var elements2 = attributeValue.BACnetValue.ToList();
                    int numElements = elements2.Count;
                    var dataElements = new object[numElements];
                    for (int i = 0; i < numElements; ++i)
                    {
                        dataElements[i] = elements2[i].Value;
                    }
                    return property.FromArray(ClassAttr.scratchPad, dataElements, ParmDataType.array, ParmDataType.@string);

                case ClassAttr.resetStatistics:
                    // Unlike the priorityForWriting case, this enumeration is built with an extra
                    // fixed first argument.
                    return property.FromEnum(ClassAttr.resetStatistics, 33u, (ushort) attributeValue.BACnetValue.ToEnum());

                // These are attribute references.
                case ClassAttr.data:
                case ClassAttr.prerequisite:
                    // If ToAttributeReference returns null (no value, or fewer than three
                    // elements), the property is still created, holding a null attrref.
                    return new property(attributeValue.ClassAttr, ToAttributeReference(attributeValue), ParmDataType.attrref);

                case ClassAttr.controlParameters:
                    // May return null instead of a property; see ToAttributeReferenceList.
                    return ToAttributeReferenceList(attributeValue);
                default:
                    if (TryConvertToProperty(attributeValue, out result))
                    {
                        // Got one.
                        return result;
                    }

                    // Reached when inference returns false, including when it swallowed an
                    // exception during conversion.
                    throw new ArgumentException(String.Format("The attribute {0} is not supported", attributeValue.ClassAttr), "attributeValue");
            }
        }

        /// <summary>
        /// Attempts to convert an attribute === BACnetValue to a property.
        /// Recurses our BACnetValue lists to build Xml lists.
        /// </summary>
        /// <param name="attributeValue">Original BACnetValue</param>
        /// <param name="result">NewPropetry</param>
        /// <returns>True ==> complete success.</returns>
        public static bool TryConvertToProperty(AttributeValue attributeValue, out property result)
        {
            // The branches below are tested in order and the first matching Is* test wins, so a
            // value reporting several kinds takes the earliest one.
            BACnetValue value = attributeValue.BACnetValue;
            ClassAttr attributeCode = attributeValue.ClassAttr;
            try
            {
                if (value == null || value.IsNull)
                {
                    // A null or BACnet-null value counts as success and gives a property of type
                    // none with no data.
                    result = new property(attributeCode, null, ParmDataType.none);
                }
                else if (value.IsBoolean)
                {
                    result = property.FromBoolean(attributeCode, value.ToBoolean());
                }
                else if (value.IsEnumerated)
                {
                    result = property.FromEnum(attributeCode, (ushort) value.ToEnum());
                }
                else if (value.IsString)
                {
                    result = property.FromString(attributeCode, value.ToString());
                }
                else if (value.IsDate)
                {
                    // we don't really know the format.
                    result = new property(attributeCode, value.ToDate().ToString("yyyy"), ParmDataType.date);
                }
                else if (value.IsTime)
                {
                    result = new property(attributeCode, value.ToTime().ToString(), ParmDataType.time);
                }
                else if (value.IsDouble)
                {
                    result = new property(attributeCode, value.ToDouble(), ParmDataType.@double);
                }
                else if (value.IsObjectIdentifier)
                {
                    var oid = value.ToObjectIdentifier();
                    result = new property(attributeCode, new BACoid(oid.ObjectType, oid.InstanceNumber), ParmDataType.BACoid);
                }
                else if (value.IsSingle)
                {
                    result = new property(attributeCode, value.ToSingle(), ParmDataType.@float);
                }
                else if (value.IsUnsigned)
                {
                    // Unsigned values use the FromUInt32 helper, while signed values below are
                    // stored directly with type long.
                    result = property.FromUInt32(attributeCode, value.ToUnsigned());
                }
                else if (value.IsSigned)
                {
                    result = new property(attributeCode, value.ToSigned(), ParmDataType.@long);
                }
                else if (value.IsOctetString)
                {
                    result = new property(attributeCode, value.ToOctetString().GetBytes(), ParmDataType.hexBinary);
                }
                else if (value.IsBitString)
                {
                    // A bit string is stored as text with type string, so converting it back gives
                    // a BACnet string, not a bit string.
                    result = new property(attributeCode, value.ToBitString().ToString(), ParmDataType.@string);
                }
                else if (value.IsList)
                {
                    // recursively build list
                    var list = RecursiveToList(value.ToList());
                    // Lists are rebuilt recursively, and any exception from an element is caught
                    // below.
                    result = property.FromList(attributeCode, list);
                }
                else
                {
                    // We can't parse this at all.
                    result = null;
                    // A kind matched by no branch gives false with a null result, and ToProperty
                    // then throws.
                    return false;
                }


                return true;
            }
            catch (Exception)
            {
                // Every exception is turned into a false result, so callers see failure only
                // through the return value.
                result = null;
                return false;
            }
        }

        /// <summary>
        /// Recursively build an XML list structure from BAcnet list structure.
        /// </summary>
        /// <param name="bacnetValues">The list elements</param>
        /// <returns>the XML list element.</returns>
        private static list RecursiveToList(IEnumerable<BACnetValue> bacnetValues)
        {
            // Each element becomes a listListElement tagged with its ParmDataType. Unlike
            // TryConvertToProperty, an element matching no branch is skipped, so the output can be
            // shorter than the input; nested lists recurse with no depth limit.
            var structList = new List<listListElement>();
            foreach (var myList in bacnetValues)
            {
                if (myList == null || myList.IsNull)
                {
                    structList.Add(new listListElement(ParmDataType.none, null));
                }
                else if (myList.IsBoolean)
                {
                    structList.Add(new listListElement(ParmDataType.boolean, myList.ToBoolean()));
                }
                else if (myList.IsEnumerated)
                {
                    // The enumeration is wrapped in an XmlEnum whose first argument is fixed at
                    // UInt32.MaxValue and whose value is narrowed to ushort.
                    structList.Add(new listListElement(ParmDataType.@enum, new XmlEnum(UInt32.MaxValue, (ushort) myList.ToEnum())));
                }
                else if (myList.IsString)
                {
                    structList.Add(new listListElement(ParmDataType.@string, myList.ToString()));
                }
                else if (myList.IsDate)
                {
                    structList.Add(new listListElement(ParmDataType.date, myList.ToDate().ToString("yyyy")));
                }
                else if (myList.IsTime)
                {
                    structList.Add(new listListElement(ParmDataType.time, myList.ToTime().ToString()));
                }
                else if (myList.IsDouble)
                {
                    structList.Add(new listListElement(ParmDataType.@double, myList.ToDouble()));
                }
                else if (myList.IsObjectIdentifier)
                {
                    var oid = myList.ToObjectIdentifier();
                    structList.Add(new listListElement(ParmDataType.BACoid, new BACoid(oid.ObjectType, oid.InstanceNumber)));
                }
                else if (myList.IsSingle)
                {
                    structList.Add(new listListElement(ParmDataType.@float, myList.ToSingle()));
                }
                else if (myList.IsUnsigned)
                {
                    // Unsigned values are stored as decimal text typed unsignedLong, so 42 becomes
                    // "42".
                    structList.Add(new listListElement(ParmDataType.unsignedLong, myList.ToUnsigned().ToString()));
                }
                else if (myList.IsOctetString)
                {
                    structList.Add(new listListElement(ParmDataType.hexBinary, myList.ToOctetString().GetBytes()));
                }
                else if (myList.IsBitString)
                {
                    structList.Add(new listListElement(ParmDataType.@string, myList.ToBitString().ToString()));
                }
                else if (myList.IsSigned)
                {
                    // Here signed is checked after octet and bit strings, while
                    // TryConvertToProperty checks it right after unsigned.
                    structList.Add(new listListElement(ParmDataType.@long, myList.ToSigned()));
                }
                else if (myList.IsList)
                {
                    // recurse
                    structList.Add(new listListElement(ParmDataType.list, RecursiveToList(myList.ToList())));
                }
            }

            // Done.
            return new list(structList);
        }

        private static property TransportFailureRateAttrToProperty(AttributeValue value)
        {
            // X [ failure rate (string) ] < time period (unsigned) >
            var types = new[] {ParmDataType.@string, ParmDataType.unsignedLong};
            // Each entry becomes a struct of a string and an unsigned 32-bit value.
            return ToListOfStructProperty(value, types);
        }

        private static property MaximumIntermittentFailurePeriodAttrToProperty(AttributeValue value)
        {
            // X [ string ] < maxFailurePeriod (unsigned) >
            var types = new[] {ParmDataType.@string, ParmDataType.unsignedShort};
            // The second field uses unsignedShort, so ToStructElement narrows the unsigned value
            // to ushort.
            return ToListOfStructProperty(value, types);
        }

        private static property AverageIntermittentFailurePeriodAttrToProperty(AttributeValue value)
        {
            // X [ string ] < avgFailurePeriod (unsigned) >
            var types = new[] {ParmDataType.@string, ParmDataType.unsignedShort};
            // Same field layout as the maximum period above.
            return ToListOfStructProperty(value, types);
        }

        private static property ToListOfStructProperty(AttributeValue value, params ParmDataType[] dataTypes)
        {
            // The attribute value must be a list of lists, with each inner list holding one
            // struct's fields in order.
            var syslogForwards = value.BACnetValue.ToList();
            IList<object> structures = new List<object>();
            foreach (var valueSyslogForwards in syslogForwards)
            {
                structures.Add(ToStructure(valueSyslogForwards, dataTypes));
            }
            // The structs are wrapped in a listof of struct, keeping the attribute's own
            // ClassAttr.
            return property.FromListOf(value.ClassAttr, new listof(structures, ParmDataType.@struct));
        }

        private static @struct ToStructure(BACnetValue listValue, params ParmDataType[] dataTypes)
        {
            var structValues = listValue.ToList();
            var helper = new List<structStructElement>();
            // Element i is paired with dataTypes[i]: an entry shorter than the type list gives a
            // shorter struct, and a longer one throws IndexOutOfRangeException; with two types, a
            // three-element entry fails at i = 2.
            for (int i = 0; i < structValues.Count; i++)
            {
                var dataType = dataTypes[i];
                var value = structValues[i];
                helper.Add(ToStructElement(value, dataType));
            }

            return new @struct(helper);
        }

        private static structStructElement ToStructElement(BACnetValue value, ParmDataType dataType)
        {
            switch (dataType)
            {
                case ParmDataType.@string:
                    return structStructElement.FromString(value.ToString());
                case ParmDataType.unsignedShort:
                    // The unsigned value is cast to ushort, so in the default unchecked context
                    // 70000 becomes 4464 (70000 minus 65536).
                    return structStructElement.FromUInt16((ushort) value.ToUnsigned());
                case ParmDataType.unsignedLong:
                    return structStructElement.FromUInt32(value.ToUnsigned());
                default:
                    // Any other field type is rejected, which limits the helpers above to these
                    // three types.
                    throw new NotSupportedException("Only string, unsignedLong, and unsignedShort data types are supported at this time.");
            }
        }

        public static attrref ToAttributeReference(AttributeValue value)
        {
            // A null Value gives a null reference rather than an exception, and so does a list
            // shorter than three elements.
            if (value.Value == null)
            {
                return null;
            }

            var values = value.BACnetValue.ToList();
            if (values.Count < 3)
            {
                return null;
            }

            // Reads the three-element shape written by the attrref overload of ToBACnetValue: the
            // path at index 0 and the class attribute at index 2, narrowed to ushort; the middle
            // element is ignored.
            return new attrref(values[0].ToString(), (ClassAttr) (ushort) values[2].ToEnum());
        }

        private static property ToAttributeReferenceList(AttributeValue attributeValue)
        {
            List<object> results = new List<object>();
            // Each element must itself be a three-element attribute reference list; an empty outer
            // list gives a property holding an empty listof.
            foreach (var val in attributeValue.BACnetValue.ToList())
            {
                var vals = val.ToList();
                if (vals.Count < 3)
                {
                    // One short element makes the whole result null, discarding the references
                    // already built.
                    return null;
                }

                var attref = new attrref(vals[0].ToString(), (ClassAttr) (ushort) vals[2].ToEnum());
                results.Add(attref);
            }

            var listOf = new listof(results, ParmDataType.attrref);

            // The references are wrapped in data typed listof, unlike the single-reference case,
            // which stores an attrref directly.
            return new property(attributeValue.ClassAttr, new data(listOf, ParmDataType.listof));
        }

        #endregion
    }
}
