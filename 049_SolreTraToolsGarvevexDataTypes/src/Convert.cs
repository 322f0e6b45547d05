using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Reflection;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Provides utility methods to convert data to and from data type values.
    /// </summary>
    public static class Convert
    {
        #region Contants

        /// <summary>
        /// The <see cref="Boolean"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type BooleanType = typeof(Boolean);
        /// <summary>
        /// The <see cref="Double"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type DoubleType = typeof(Double);
        /// <summary>
        /// The <see cref="EnumMember"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type EnumMemberType = typeof(EnumMember);
        /// <summary>
        /// The <see cref="Float"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type FloatType = typeof(Float);
        /// <summary>
        /// The <see cref="Long"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type LongType = typeof(Long);
        /// <summary>
        /// The <see cref="OId"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type OIdType = typeof(OId);
        /// <summary>
        /// The <see cref="Short"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type ShortType = typeof(Short);
        /// <summary>
        /// The <see cref="UnsignedByte"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type UnsignedByteType = typeof(UnsignedByte);
        /// <summary>
        /// The <see cref="UnsignedLong"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type UnsignedLongType = typeof(UnsignedLong);
        /// <summary>
        /// The <see cref="UnsignedShort"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type UnsignedShortType = typeof(UnsignedShort);
        /// <summary>
        /// The <see cref="List"/> <see cref="System.Type"/>.
        /// </summary>
        static readonly Type ListDataType = typeof(List);
        /// <summary>
        /// The <see cref="IConvertible"/> <see cref="Type"/>.
        /// </summary>
        static readonly Type IConvertibleType = typeof(IConvertible);
        /// <summary>
        /// The generic List (IList) type.
        /// </summary>
        static readonly Type IListType = typeof(IList<>);

        #endregion Contants

        #region ChangeType

        /// <summary>
        /// Converts the specified value to the specified type.
        /// </summary>
        /// <typeparam name="T">The type to convert to.</typeparam>
        /// <param name="value">The value to convert.</param>
        /// <returns>The value as the specified type.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="value"/> is <c>null</c>.</exception>
        /// <exception cref="InvalidOperationException"><paramref name="value"/> could not be converted to <typeparamref name="T"/>.</exception>
        public static T? ChangeType<T>(object? value)
        {
            // The cast unboxes or downcasts whatever the non-generic overload returns. A null
            // input gives null or an empty list for reference targets. It gives an
            // InvalidCastException for non-nullable value-type targets, as decided there.
            return (T?)ChangeType(value, typeof(T));
        }

        /// <summary>
        /// Returns an object of the specified type whose value is equivalent to the specified value.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <param name="conversionType">The type to which value is to be converted. This can be the non nullable version.</param>
        /// <returns>An object whose <see cref="Type"/> is <paramref name="conversionType"/> (or optionally, its underlying type if <paramref name="conversionType"/> is nullable) and whose value is equivalent to value. -or- <c>null</c> if value is <c>null</c> and <paramref name="conversionType"/> is not a value type.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="conversionType"/> is <c>null</c>.</exception>
        /// <exception cref="ArgumentException"><paramref name="value"/> is not of a supported type.</exception>
        public static object? ChangeType(object? value, Type conversionType)
        {
            // Checked before anything else because every later branch reads members of
            // conversionType.
            if (conversionType == null)
            {
                throw new ArgumentNullException(nameof(conversionType), "Parameter conversionType cannot be null.");
            }

            // If value is null
            if (value == null)
            {
                // If type is value type
                if (conversionType.IsValueType && Nullable.GetUnderlyingType(conversionType) == null)
                {
                    // A null value has no value-type equivalent, so this throws instead of
                    // returning a default such as zero. The To* helpers below answer null
                    // themselves before calling here.
                    throw new InvalidCastException("Cannot change the type of a null value to a value type of " + conversionType.FullName + ".");
                }

                // If type is list
                if (conversionType.IsGenericType && conversionType.GetGenericTypeDefinition() == IListType)
                {
                    // A null value asked for as IList<T> still yields an empty List<T>, never
                    // null, so callers can enumerate the result directly. The cast only fixes
                    // which private ToList overload is bound; both return an empty list for null.
                    return ToList((ICollectionDataType?)null, conversionType.GenericTypeArguments[0]);
                }

                // If type is List data type
                if (conversionType == ListDataType)
                {
                    // Likewise, a null value asked for as the List data type yields a new empty
                    // List rather than null.
                    return ToListDataType((ICollectionDataType?)null);
                }

                // Any other reference type receives null unchanged.
                return null;
            }

            // If type is nullable
            if (conversionType.IsGenericType && conversionType.GetGenericTypeDefinition() == typeof(Nullable<>))
            {
                // Nullable targets are unwrapped to their underlying type, so an int? target is
                // converted as int and boxed. GetUnderlyingType cannot return null here, because
                // the generic definition was just checked.
                var type = Nullable.GetUnderlyingType(conversionType);
                // If type is Null data type
                if (value == Null.Instance)
                {
                    // value is typed object, so this compares references. Only the shared
                    // Null.Instance maps to null; any other value goes on to the underlying type.
                    return null;
                }

                // The recursion ends after one step, since an underlying type is never itself
                // nullable.
                return ChangeType(value, type);
            }

            // If type is IList<>
            if (conversionType.IsGenericType && conversionType.GetGenericTypeDefinition() == IListType)
            {
                // Try collection
                if (value is ICollectionDataType collection)
                {
                    // Tested before the single-value case, so a value that is a collection is
                    // spread into its elements. Each element is converted to the element type,
                    // rather than the whole value being converted as one element.
                    return ToList(collection, conversionType.GenericTypeArguments[0]);
                }

                // Try single
                if (value is IDataTypeValue single)
                {
                    // A single value becomes a one-element list holding that value converted to
                    // the element type.
                    return ToList(single, conversionType.GenericTypeArguments[0]);
                }

                // Plain CLR values are not wrapped into lists; only data type values are.
                throw new ArgumentException("Cannot convert from an unhandled data type " + value.GetType().FullName + " to " + conversionType.FullName + ".");
            }

            // If type is Enum
            if (conversionType.IsEnum)
            {
                if (value is IDataTypeValue enumer)
                {
                    // ToEnum first converts the value to the enum's underlying integral type and
                    // then maps that number to the enum, so names are never looked up. Values that
                    // are not data type values fall through to the branches below.
                    return enumer.ToEnum(conversionType);
                }
            }

            // If type is List data type
            if (conversionType == ListDataType)
            {
                // Try collection
                if (value is ICollectionDataType collection)
                {
                    // An existing List is returned as the same instance; other collection kinds
                    // are copied into a new List.
                    return ToListDataType(collection);
                }

                // Try single
                if (value is IDataTypeValue single)
                {
                    // A Struct becomes a List of its own contents; any other single value becomes
                    // a one-element List.
                    return ToListDataType(single);
                }

                throw new ArgumentException("Cannot convert from an unhandled data type " + value.GetType().FullName + " to " + conversionType.FullName + ".");
            }

            // Handled convertibles
            if (value is IConvertibleDataType convertibleDataType)
            {
                // This branch comes before the IConvertible fallback, so a data value that also
                // implements IConvertible is converted by its own To* methods for data type
                // targets. Each target is matched by exact type equality.
                if (conversionType == BooleanType)
                {
                    return convertibleDataType.ToBoolean();
                }

                if (conversionType == DoubleType)
                {
                    return convertibleDataType.ToDouble();
                }

                if (conversionType == EnumMemberType)
                {
                    return convertibleDataType.ToEnumMember();
                }

                if (conversionType == FloatType)
                {
                    return convertibleDataType.ToFloat();
                }

                if (conversionType == LongType)
                {
                    return convertibleDataType.ToLong();
                }

                if (conversionType == OIdType)
                {
                    return convertibleDataType.ToOId();
                }

                if (conversionType == ShortType)
                {
                    return convertibleDataType.ToShort();
                }

                if (conversionType == UnsignedByteType)
                {
                    return convertibleDataType.ToUnsignedByte();
                }

                if (conversionType == UnsignedLongType)
                {
                    return convertibleDataType.ToUnsignedLong();
                }

                if (conversionType == UnsignedShortType)
                {
                    return convertibleDataType.ToUnsignedShort();
                }

                // For CLR targets such as int or string, the data value is handed to
                // System.Convert only if it also implements IConvertible. Otherwise the throw
                // below is reached.
                if (IConvertibleType.IsAssignableFrom(conversionType))
                {
                    if (value is IConvertible convertible)
                    {
                        // The two-argument System.Convert.ChangeType uses the current culture, not
                        // the invariant one used elsewhere in this method.
                        return System.Convert.ChangeType(convertible, conversionType);
                    }
                }

                throw new ArgumentException("Cannot convert from an unhandled data type " + value.GetType().FullName + " to " + conversionType.FullName + ".");
            }

            // Fallback to IConvertible
            if (value is IConvertible simpleConvertible)
            {
                // Plain CLR values, strings included, are read with the invariant culture, so
                // "1.5" parses as one and a half whatever the thread culture. Out-of-range inputs
                // throw OverflowException, and unparsable strings throw FormatException.
                if (conversionType == BooleanType)
                {
                    // Boolean results reuse the shared True and False instances rather than
                    // allocating.
                    return simpleConvertible.ToBoolean(CultureInfo.InvariantCulture) ? Boolean.True : Boolean.False;
                }

                if (conversionType == DoubleType)
                {
                    return new Double(simpleConvertible.ToDouble(CultureInfo.InvariantCulture));
                }

                if (conversionType == EnumMemberType)
                {
                    // EnumMember takes a UInt32, so negative inputs throw OverflowException; -1 is
                    // not read as 4,294,967,295.
                    return new EnumMember(simpleConvertible.ToUInt32(CultureInfo.InvariantCulture));
                }

                if (conversionType == FloatType)
                {
                    // Narrowing to single precision can lose digits: 0.1 becomes about
                    // 0.100000001.
                    return new Float(simpleConvertible.ToSingle(CultureInfo.InvariantCulture));
                }

                if (conversionType == LongType)
                {
                    // Long is built from a 32-bit Int32 here, so inputs outside -2,147,483,648 to
                    // 2,147,483,647 throw. A double such as 2.5 rounds to the nearest even
                    // integer, 2, while 3.5 becomes 4.
                    return new Long(simpleConvertible.ToInt32(CultureInfo.InvariantCulture));
                }

                if (conversionType == OIdType)
                {
                    // OId is read as a UInt16: 0 to 65,535 pass, and 65,536 throws
                    // OverflowException.
                    return new OId(simpleConvertible.ToUInt16(CultureInfo.InvariantCulture));
                }

                if (conversionType == ShortType)
                {
                    // Short accepts -32,768 to 32,767; fractional doubles round to the nearest
                    // even integer as for Long.
                    return new Short(simpleConvertible.ToInt16(CultureInfo.InvariantCulture));
                }

                if (conversionType == UnsignedByteType)
                {
                    // UnsignedByte accepts 0 to 255; 256 throws OverflowException instead of
                    // wrapping to 0.
                    return new UnsignedByte(simpleConvertible.ToByte(CultureInfo.InvariantCulture));
                }

                if (conversionType == UnsignedLongType)
                {
                    // UnsignedLong is built from a 32-bit UInt32 here: 0 to 4,294,967,295.
                    return new UnsignedLong(simpleConvertible.ToUInt32(CultureInfo.InvariantCulture));
                }

                if (conversionType == UnsignedShortType)
                {
                    return new UnsignedShort(simpleConvertible.ToUInt16(CultureInfo.InvariantCulture));
                }

                if (IConvertibleType.IsAssignableFrom(conversionType))
                {
                    // This uses the current culture, so 1.5 converted to string gives "1,5" under
                    // a German culture, unlike the invariant branches above.
                    return System.Convert.ChangeType(simpleConvertible, conversionType);
                }

                // Reached for targets that are not IConvertible, such as object.
                throw new ArgumentException("Cannot convert from an unhandled type " + value.GetType().FullName + " to " + conversionType.FullName + ".");
            }

            // Return the value directly.
            if (value.GetType() == conversionType)
            {
                // Only an exact type match passes through. A value reaching this point whose type
                // merely derives from or implements conversionType reaches the throw below.
                return value;
            }

            throw new InvalidCastException("Cannot convert an unhandled type " + value.GetType().FullName + " to " + conversionType.FullName + ".");
        }

        #endregion ChangeType

        #region Convertibles

        /// <summary>
        /// Returns the specified value as a <see cref="Boolean"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Boolean"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Boolean"/>.</exception>
        public static Boolean ToBoolean(object? value)
        {
            if (value == null)
            {
                // Null is answered here with the type's zero, False, so it never reaches
                // ChangeType, which has no zero default for null. The same holds for each object
                // overload below.
                return Boolean.False;
            }
            // An int or string argument binds to the IConvertible overload instead, because
            // IConvertible is more specific than object; only other static types bind here.
            return (Boolean)ChangeType(value, BooleanType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="Boolean"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Boolean"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Boolean"/>.</exception>
        public static Boolean ToBoolean(this IConvertibleDataType? value) => value?.ToBoolean() ?? Boolean.False;

        /// <summary>
        /// Returns the specified value as a <see cref="Boolean"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Boolean"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="Exception">The <paramref name="value"/> is not convertible to an <see cref="Boolean"/>.</exception>
        public static Boolean ToBoolean(this IConvertible? value) => value != null ? new Boolean(value.ToBoolean(CultureInfo.InvariantCulture)) : Boolean.False;

        /// <summary>
        /// Returns the specified value as a <see cref="Double"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Double"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Double"/>.</exception>
        public static Double ToDouble(object? value)
        {
            if (value == null)
            {
                return new Double(0.0d);
            }
            return (Double)ChangeType(value, DoubleType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="Double"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Double"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Double"/>.</exception>
        public static Double ToDouble(this IConvertibleDataType? value) => value?.ToDouble() ?? new Double(0.0d);

        /// <summary>
        /// Returns the specified value as a <see cref="Double"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Double"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Double"/>.</exception>
        public static Double ToDouble(this IConvertible? value) => value != null ? new Double(value.ToDouble(CultureInfo.InvariantCulture)) : new Double(0.0d);

        /// <summary>
        /// Returns the specified value as an <see cref="EnumMember"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="EnumMember"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="EnumMember"/>.</exception>
        public static EnumMember ToEnumMember(object? value)
        {
            if (value == null)
            {
                return new EnumMember(0);
            }
            return (EnumMember)ChangeType(value, EnumMemberType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="EnumMember"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="EnumMember"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="EnumMember"/>.</exception>
        public static EnumMember ToEnumMember(this IConvertibleDataType? value) => value?.ToEnumMember() ?? new EnumMember(0);

        /// <summary>
        /// Returns the specified value as a <see cref="EnumMember"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="EnumMember"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="EnumMember"/>.</exception>
        public static EnumMember ToEnumMember(this IConvertible? value) => value != null ? new EnumMember(value.ToUInt32(CultureInfo.InvariantCulture)) : new EnumMember(0);

        /// <summary>
        /// Returns the specified value as a <see cref="Float"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Float"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Float"/>.</exception>
        public static Float ToFloat(object? value)
        {
            if (value == null)
            {
                return new Float(0.0f);
            }
            return (Float)ChangeType(value, FloatType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="Float"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Float"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Float"/>.</exception>
        public static Float ToFloat(this IConvertibleDataType? value) => value?.ToFloat() ?? new Float(0.0f);

        /// <summary>
        /// Returns the specified value as a <see cref="Float"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Float"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Float"/>.</exception>
        public static Float ToFloat(this IConvertible? value) => value != null ? new Float(value.ToSingle(CultureInfo.InvariantCulture)) : new Float(0.0f);

        /// <summary>
        /// Returns the specified value as a <see cref="Long"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Long"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Long"/>.</exception>
        public static Long ToLong(object? value)
        {
            if (value == null)
            {
                return new Long(0);
            }
            return (Long)ChangeType(value, LongType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="Long"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Long"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Long"/>.</exception>
        public static Long ToLong(this IConvertibleDataType? value) => value?.ToLong() ?? new Long(0);

        /// <summary>
        /// Returns the specified value as a <see cref="Long"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Long"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Long"/>.</exception>
        public static Long ToLong(this IConvertible? value) => value != null ? new Long(value.ToInt32(CultureInfo.InvariantCulture)) : new Long(0);

        /// <summary>
        /// Returns the specified value as a <see cref="OId"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="OId"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="OId"/>.</exception>
        public static OId ToOId(object? value)
        {
            if (value == null)
            {
                return new OId(0);
            }
            return (OId)ChangeType(value, OIdType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="OId"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="OId"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="OId"/>.</exception>
        public static OId ToOId(this IConvertibleDataType? value) => value?.ToOId() ?? new OId(0);

        /// <summary>
        /// Returns the specified value as a <see cref="OId"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="OId"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="OId"/>.</exception>
        public static OId ToOId(this IConvertible? value) => value != null ? new OId(value.ToUInt16(CultureInfo.InvariantCulture)) : new OId(0);

        /// <summary>
        /// Returns the specified value as a <see cref="Short"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Short"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Short"/>.</exception>
        public static Short ToShort(object? value)
        {
            if (value == null)
            {
                return new Short(0);
            }
            return (Short)ChangeType(value, ShortType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="Short"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Short"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Short"/>.</exception>
        public static Short ToShort(this IConvertibleDataType? value) => value?.ToShort() ?? new Short(0);

        /// <summary>
        /// Returns the specified value as a <see cref="Short"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="Short"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="Short"/>.</exception>
        public static Short ToShort(this IConvertible? value) => value != null ? new Short(value.ToInt16(CultureInfo.InvariantCulture)) : new Short(0);

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedByte"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedByte"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedByte"/>.</exception>
        public static UnsignedByte ToUnsignedByte(object? value)
        {
            if (value == null)
            {
                return new UnsignedByte(0);
            }
            return (UnsignedByte)ChangeType(value, UnsignedByteType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedByte"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedByte"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedByte"/>.</exception>
        public static UnsignedByte ToUnsignedByte(this IConvertibleDataType? value) => value?.ToUnsignedByte() ?? new UnsignedByte(0);

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedByte"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedByte"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedByte"/>.</exception>
        public static UnsignedByte ToUnsignedByte(this IConvertible? value) => value != null ? new UnsignedByte(value.ToByte(CultureInfo.InvariantCulture)) : new UnsignedByte(0);

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedLong"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedLong"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedLong"/>.</exception>
        public static UnsignedLong ToUnsignedLong(object? value)
        {
            if (value == null)
            {
                return new UnsignedLong(0);
            }
            return (UnsignedLong)ChangeType(value, UnsignedLongType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedLong"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedLong"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedLong"/>.</exception>
        public static UnsignedLong ToUnsignedLong(this IConvertibleDataType? value) => value?.ToUnsignedLong() ?? new UnsignedLong(0);

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedLong"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedLong"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedLong"/>.</exception>
        public static UnsignedLong ToUnsignedLong(this IConvertible? value) => value != null ? new UnsignedLong(value.ToUInt32(CultureInfo.InvariantCulture)) : new UnsignedLong(0);

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedShort"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedShort"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedShort"/>.</exception>
        public static UnsignedShort ToUnsignedShort(object? value)
        {
            if (value == null)
            {
                return new UnsignedShort(0);
            }
            return (UnsignedShort)ChangeType(value, UnsignedShortType)!;
        }

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedShort"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedShort"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedShort"/>.</exception>
        public static UnsignedShort ToUnsignedShort(this IConvertibleDataType? value) => value?.ToUnsignedShort() ?? new UnsignedShort(0);

        /// <summary>
        /// Returns the specified value as a <see cref="UnsignedShort"/>.
        /// </summary>
        /// <param name="value">The value to convert. This value can be null.</param>
        /// <returns>An object whose <see cref="Type"/> is <see cref="UnsignedShort"/> and whose value is equivalent to value. -or- <c>0</c> if value is <c>null</c>.</returns>
        /// <exception cref="ArgumentException">The <paramref name="value"/> is not convertible to an <see cref="UnsignedShort"/>.</exception>
        public static UnsignedShort ToUnsignedShort(this IConvertible? value) => value != null ? new UnsignedShort(value.ToUInt16(CultureInfo.InvariantCulture)) : new UnsignedShort(0);

        #endregion Convertibles

        #region Enums

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <typeparam name="T">The underlying the Enum.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>The value as the specified Enum.</returns>
        public static T ToEnum<T>(this EnumMember value) where T : struct, Enum => (T)Enum.ToObject(typeof(T), value.Member);

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <typeparam name="T">The underlying the Enum.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>The value as the specified Enum.</returns>
        public static T ToEnum<T>(this Long value) where T : struct, Enum => (T)Enum.ToObject(typeof(T), value.Value);

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <typeparam name="T">The underlying the Enum.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>The value as the specified Enum.</returns>
        public static T ToEnum<T>(this Short value) where T : struct, Enum => (T)Enum.ToObject(typeof(T), value.Value);

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <typeparam name="T">The underlying the Enum.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>The value as the specified Enum.</returns>
        public static T ToEnum<T>(this UnsignedByte value) where T : struct, Enum => (T)Enum.ToObject(typeof(T), value.Value);

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <typeparam name="T">The underlying the Enum.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>The value as the specified Enum.</returns>
        public static T ToEnum<T>(this UnsignedLong value) where T : struct, Enum => (T)Enum.ToObject(typeof(T), value.Value);

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <typeparam name="T">The underlying the Enum.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>The value as the specified Enum.</returns>
        public static T ToEnum<T>(this UnsignedShort value) where T : struct, Enum => (T)Enum.ToObject(typeof(T), value.Value);

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <typeparam name="T">The underlying the Enum.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>The value as the specified Enum.</returns>
        public static T ToEnum<T>(this IDataTypeValue value) where T : struct, Enum => (T)ToEnum(value, typeof(T));

        /// <summary>
        /// Returns the specified value as an Enum.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <param name="enumType">The type of the underlying the Enum.</param>
        /// <returns>The value as the specified Enum.</returns>
        internal static object? ToEnum(this IDataTypeValue value, Type enumType) => Enum.ToObject(enumType, ChangeType(value, Enum.GetUnderlyingType(enumType))!);

        #endregion Enums

        #region Lists as T

        /// <summary>
        /// Returns the specified value as a list of elements.
        /// </summary>
        /// <typeparam name="T">The element type.</typeparam>
        /// <param name="value">The data type value.</param>
        /// <returns>the value as a list of elements.</returns>
        public static IList<T> ToList<T>(this IDataTypeValue? value)
        {
            if (value == null)
            {
                // Null gives an empty list, never null.
                return new List<T>(0);
            }
            else if (value is ICollectionDataType collection)
            {
                // Collections convert element by element.
                return collection.ToList<T>();
            }
            // Any other value becomes a one-element list; a failed conversion throws rather than
            // producing an empty list.
            return new List<T>(new[] { (T)ChangeType(value, typeof(T))! });
        }
        private static object ToList(IDataTypeValue? value, Type elementType)
        {
            // The element type is only known at run time, so List<elementType> is built by
            // reflection and returned as object for ChangeType to hand back.
            var listType = typeof(List<>).MakeGenericType(elementType);
            var list = Activator.CreateInstance(listType)!;
            // A null value leaves the list empty.
            if (value != null)
            {
                // List<T> has a single public Add, so looking it up by name finds exactly one
                // method. ChangeType runs before Invoke, so its exceptions reach the caller
                // unwrapped rather than as TargetInvocationException.
                listType.GetMethod("Add")!.Invoke(list, new[] { ChangeType(value, elementType) });
            }
            return list;
        }

        /// <summary>
        /// Returns the specified collection as a list of elements.
        /// </summary>
        /// <typeparam name="T">The element type.</typeparam>
        /// <param name="collection">The collection.</param>
        /// <returns>The collection as a list of elements.</returns>
        public static IList<T> ToList<T>(this ICollectionDataType? collection)
        {
            if (collection == null)
            {
                return new List<T>(0);
            }
            else
            {
                // ToList enumerates eagerly, so a conversion failure on any element throws at once
                // and no partial list is returned.
                return collection.Select(x => (T)ChangeType(x, typeof(T))!).ToList();
            }
        }
        private static object ToList(ICollectionDataType? collection, Type elementType)
        {
            var listType = typeof(List<>).MakeGenericType(elementType);
            // Add is resolved once, outside the loop, and reused for every element.
            var addMethod = listType.GetMethod("Add")!;

            var list = Activator.CreateInstance(listType)!;
            if (collection != null)
            {
                foreach (var element in collection)
                {
                    // Elements keep the collection's enumeration order; one that fails to convert
                    // aborts the whole call.
                    addMethod.Invoke(list, new[] { ChangeType(element, elementType) });
                }
            }
            return list;
        }

        #endregion Lists as T

        #region Lists as ListOf<T>

        /// <summary>
        /// Returns the specified collection as a Garvevex list.
        /// </summary>
        /// <param name="collection">The collection.</param>
        /// <returns>The collection as a Garvevex list.</returns>
        public static List ToListDataType(this ICollectionDataType? collection)
        {
            if (collection == null)
            {
                // Null gives a new empty List on each call, unlike GetDefault, which hands out the
                // shared List.Empty.
                return new List();
            }
            else if (collection is List list)
            {
                // An existing List is returned as the same instance, not copied.
                return list;
            }
            else
            {
                // Other collection kinds are copied into a new List.
                return new List(collection);
            }
        }

        /// <summary>
        /// Returns the specified value as a Garvevex list.
        /// </summary>
        /// <param name="value">The data type value.</param>
        /// <returns>the value as a Garvevex list.</returns>
        public static List ToListDataType(this IDataTypeValue value)
        {
            if (value is ICollectionDataType collection)
            {
                // Collections go through the overload above, so a List stays the same instance.
                return collection.ToListDataType();
            }
            else if (value is Struct structure)
            {
                // A Struct is turned into a List by its own constructor overload rather than
                // wrapped as one element.
                return new List(structure);
            }
            else
            {
                // Any other value is wrapped as a one-element List.
                return new List(new[] { value });
            }
        }

        #endregion Lists as ListOf<T>
    }
}
