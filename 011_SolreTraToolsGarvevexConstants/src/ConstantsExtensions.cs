using System;
using System.Globalization;

namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Every enumeration here has ushort as its underlying type, so each AsString casts to ushort.
    /// Changing an enum's underlying type to a wider one would truncate values above 65535 in the
    /// cast.
    /// </summary>
    public static class ConstantsExtensions
    {
        /// <summary>
        /// Produces the member's number, not its name. An undefined value still formats, so
        /// (DisplayPrecisionSet)999 gives "999" without any error.
        /// </summary>
        public static string AsString( this DisplayPrecisionSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        /// <summary>
        /// The number is the text written out, so renumbering a member of this set changes what
        /// older text parses back to.
        /// </summary>
        public static string AsString( this MstpDataLinkBaudRateSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this MstpDataLinkCommunicationOptionSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this MstpDataLinkBusTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this FieldControllerModelNameSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        /// <summary>
        /// Produces digits, not the member name. AsEnum parses only digits, so this text is what
        /// round-trips through it.
        /// </summary>
        public static string AsString( this DataTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this UnitSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        /// <summary>
        /// For a member with value 0, the result is "0". Any unassigned value is formatted the same
        /// way as a defined one.
        /// </summary>
        public static string AsString( this ClassSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        /// <summary>
        /// AttributeCategorySet.Table gives "15" and BacnetObjectReference gives "109". There are
        /// no separators or culture digits, because the invariant culture is used.
        /// </summary>
        public static string AsString( this AttributeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this StructElementSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this InternationalizationLanguagesSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this EnumSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this UnitSetSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this FolderNameSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this AttributeCategorySet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this BasInterfaceTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this PeerReferenceTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this JalberioNetworkPortTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this LocaleSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this SignalTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this SignalSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this DeviceHierarchySet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this PortTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this AddLocalDisplayBehaviorSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this IOPortTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this PortDataTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this PhysicalAddressTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this ToolDeviceTypeSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this DeviceRegionCategorySet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        public static string AsString( this MultiStateSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        /// <summary>
        /// Each new enumeration needs its own overload of this form; the generic AsEnum covers
        /// parsing but not formatting.
        /// </summary>
        public static string AsString( this TwoStateSet enumeration )
        {
            //enumerationValue is cast to an int using the numeric cast operator "(ushort)"
            //converting an int to a string is performed using the method "ToString"
            //Culture is set to InvariantCulture to ensure uniform behavior across all locales
            return ( ( ushort ) enumeration ).ToString( CultureInfo.InvariantCulture );
        }

        /// <summary>
        /// Returns the enumeration type represented by the string.
        /// </summary>
        /// <typeparam name="T">The enumeration type</typeparam>
        /// <param name="enumerationString">The enumeration string representation</param>
        /// <returns>The enumeration type represented by the string</returns>
        /// <example>
        /// string enumerationStringRepresentation = "Analog";
        /// var resultingEnumerationType = enumerationStringRepresentation.AsEnum&lt;DataTypeSet&gt;();
        /// </example>
        public static T AsEnum<T>( this string enumerationString )
            where T : struct
        {
            // This is ushort for every set here. It throws ArgumentException if T is a struct but
            // not an enum, since the constraint allows any struct.
            var enumerationUnderlyingType = Enum.GetUnderlyingType( typeof( T ) );
            // The lookup finds the static Parse(string, IFormatProvider) on the underlying numeric
            // type, so the input must be digits, not a member name.
            var parseMethodInfo = enumerationUnderlyingType.GetMethod( "Parse", new[] { typeof( string ), typeof( IFormatProvider ) } );

            // Reflection wraps parse failures in TargetInvocationException. Null input gives an
            // ArgumentNullException inside it. Non-numeric text gives a FormatException, and
            // "70000" gives an OverflowException for ushort. A number with no defined member, such
            // as "3" for AttributeCategorySet, still converts. The boxed ushort unboxes to T
            // because the underlying types match.
            return ( T ) parseMethodInfo.Invoke( enumerationString, new object[] { enumerationString, CultureInfo.InvariantCulture } );
        }

        /// <summary>
        /// Returns the label from DisplayStringAttribute on the matching member, or null if there
        /// is none. A null argument throws at GetType.
        /// </summary>
        public static string GetDisplayString( this Enum e )
        {
            // This is null for values with no defined member, such as (AttributeCategorySet)3. If
            // two members share a value, only one of their names is returned.
            string name = Enum.GetName( e.GetType(), e );
            if ( name == null )
            {
                return null;
            }

            // GetMember by name returns the enum field; the false argument skips inherited
            // attributes, which fields do not have anyway.
            var attributes = e.GetType().GetMember( name )[ 0 ].GetCustomAttributes( typeof( DisplayStringAttribute ), false );
            // A member with no label gives null rather than its name, so callers must supply their
            // own fallback.
            if ( attributes.Length == 0 )
            {
                return null;
            }

            // AllowMultiple is false, so the first attribute is the only one.
            return ( ( DisplayStringAttribute ) attributes[ 0 ] ).DisplayString;
        }
    }
}
