/*
 * Display data for numeric attributes, adding units and a display precision to the common
 * DisplayData fields. Every constructor chains to the nine-argument one, which replaces omitted
 * units, precision, minimum, maximum and extra with the unknown constants. ToBACnetValue fills a
 * default union through the base, then stores units in slot DD1 and precision in DD2. Unlike the
 * other display data classes, the data type is a parameter, so this one class serves several
 * numeric types.
 */
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Item
{
    /// <summary>
    /// This class represnts the display data structure for Numeric data types
    /// </summary>
    [System.CLSCompliant(false)]
    public class NumericDisplayData : DisplayData
    {
        //Unknown units
        public const Units UnknownUnits = (Units)0xFFFF;
        //Unknown precision
        public const DisplayPrecision UnknownPrecision = (DisplayPrecision)0xFFFF;
        /// <summary>
        /// Both fields are kept as given and written to the union by ToBACnetValue, whatever the
        /// data type.
        /// </summary>
        private readonly Units units;
        private readonly DisplayPrecision displayPrecision;

        public NumericDisplayData(DataType dataType, BitString attributeProps, string label, AttributeCategory category)
            : this(dataType, attributeProps, label, category, UnknownUnits, UnknownPrecision)
        {}

        public NumericDisplayData(DataType dataType, BitString attributeProps, string label, AttributeCategory category, 
            Units units)
            : this(dataType, attributeProps, label, category, units, UnknownPrecision)
        {}

        /// <summary>
        /// Takes bounds but no precision, so the precision falls back to UnknownPrecision.
        /// </summary>
        public NumericDisplayData(DataType dataType, BitString attributeProps, string label, AttributeCategory category,
            Units units, BACnetValue min, BACnetValue max, BACnetValue extra)
            : this(dataType, attributeProps, label, category, units, UnknownPrecision,
                   min, max, extra)
        {}

        public NumericDisplayData(DataType dataType, BitString attributeProps, string label, AttributeCategory category, 
            Units units, DisplayPrecision displayPrecision)
            : this(dataType, attributeProps, label, category, units, displayPrecision,
                   UnknownMinimum, UnknownMaximum, UnknownExtra)
        {}

        /// <summary>
        /// The only constructor that calls the base; the data type passed here also decides whether
        /// DisplayPrecision reports the stored precision.
        /// </summary>
        public NumericDisplayData(DataType dataType, BitString attributeProps, string label, AttributeCategory category,
            Units units, DisplayPrecision displayPrecision, BACnetValue min, BACnetValue max, BACnetValue extra)
            : base(attributeProps, label, category, dataType, min, max, extra)
        {
            this.units = units;
            this.displayPrecision = displayPrecision;
        }

        public override BACnetValue ToBACnetValue()
        {
            var union = new DisplayDataUnion();
            ToBACnetValue(union);
            union.Units = units;
            // The stored precision is written even for integer types, where the DisplayPrecision
            // property hides it.
            union.DisplayPrecision = displayPrecision;
            return union.ToBACnetValue();
        }

        public Units Units
        { get { return units; } }

        public DisplayPrecision DisplayPrecision
        {
            get
            {
                var type = DataType;

                // Only Float and Double report the stored precision; an Integer instance built
                // with any precision still reads as Unspecified.
                if (type == DataType.Float || type == DataType.Double)
                    return displayPrecision;

                return DisplayPrecision.Unspecified;
            }
        }

        public override bool IsNumericDisplayData
        { get { return true; } }

        public bool IsFloatingPoint
        {
            get
            {
                var type = DataType;

                // Uses the same two-type test as DisplayPrecision.
                return (type == DataType.Float || type == DataType.Double);
            }
        }

        public override NumericDisplayData ToNumericDisplayData()
        {
            return this;
        }

        public bool Equals(NumericDisplayData numericDisplayData)
        {
            // If parameter is null, return false.
            if(ReferenceEquals(null, numericDisplayData))
            {
                return false;
            }

            // Optimization for a common success case.
            if (ReferenceEquals(this, numericDisplayData))
            {
                return true;
            }

            // The raw precision field is compared below, not the property, so two Integer
            // instances built with different precisions are unequal even though both report
            // Unspecified.
            if (!base.Equals(numericDisplayData))            
                return false;            

            if(!object.Equals(units, numericDisplayData.units))            
                return false;            

            if (!object.Equals(displayPrecision, numericDisplayData.displayPrecision))            
                return false;            

            return true;
        }

        public override bool Equals(object obj)
        {
            // Optimization for a common success case.
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            // 'as' turns any other type into null, which the typed overload rejects.
            return Equals(obj as NumericDisplayData);
        }
    }
}
