using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Exceptions
{
    /// <summary>
    /// This static helper class contains convenient functions to validate function call requirements.
    /// </summary>
    public static class Ensure
    {
        /// <summary>
        /// Builds the phrase placed before the bound descriptor in a message. DescriptorOnly gives
        /// an empty string, so the descriptor has to read on its own.
        /// </summary>
        private static string ComparisonString(RangeExceptionStyle style, ViolatedBoundary boundary, bool inclusive)
        {
            // Unknown enum values lead to InvalidProgramLocationException rather than a partial
            // message.
            return style switch
            {
                RangeExceptionStyle.GreaterThanLessThan => boundary switch
                {
                    ViolatedBoundary.Lower => inclusive ? "greater than or equal to " : "greater than ",
                    ViolatedBoundary.Upper => inclusive ? "less than or equal to " : "less than ",
                    _ => throw new InvalidProgramLocationException()
                },
                RangeExceptionStyle.DescriptorOnly => "",
                _ => throw new InvalidProgramLocationException()
            };
        }

        /// <summary>
        /// A null name becomes "The given parameter", so messages still read as a sentence.
        /// </summary>
        private static string ParameterName(string parameterName) => parameterName is null ? "The given parameter" : $"Parameter {parameterName}";

        #region ArgumentRange/LowerBound/UpperBound
        /// <summary>
        /// Ensures that the <paramref name="value"/> lies in the range given, ditctated by <paramref name="lowerStyle"/>, <paramref name="lowerBoundDescriptor"/>, <paramref name="lowerBound"/>, <paramref name="upperBoundDescriptor"/>, <paramref name="lowerBoundInclusive"/> and <paramref name="upperBoundInclusive"/>, and <paramref name="upperBound"/> with an exception expected to be <see cref="ArgumentException"/>-like.  Specifically, sub-certain non-validity levels of arguments to functions.
        /// </summary>
        /// <typeparam name="T">The type of values.</typeparam>
        /// <param name="parameterName">The name of the parameter being checked that was fwired to <paramref name="value"/>.</param>
        /// <param name="value">The actual parameter value/object.</param>
        /// <param name="lowerStyle">The style that the lower bound descriptor should use.  Note that if <see cref="RangeExceptionStyle.DescriptorOnly"/> is used, then both the lower and upper styles need to be <see cref="RangeExceptionStyle.DescriptorOnly"/>.  They are use separate because the lower and upper bound descriptors may be more complex than what the <see cref="RangeExceptionStyle"/> can describe, but both still need to use the same styling in terms of generating the exception messages.</param>
        /// <param name="lowerBoundDescriptor">A descriptor of what the lower bound value represents/is.  It used to construct the exception message if the given value does not lie with the specified range.</param>
        /// <param name="lowerBound">The lower bound of the range.  The actual value specified for this may be null, but then the descriptor should be something along the lines of "null" or "non-null" to have the exception message correctly relay what is expected.</param>
        /// <param name="lowerBoundInclusive">Whether or not the lower bound allowed value is inclusive... that is, should the actual value and lower bound value which may equal be allowed (<paramref name="lowerBoundInclusive"/> is <c>true</c>), or should they not be allowed to be equal (<paramref name="lowerBoundInclusive"/> is <c>false</c>).</param>
        /// <param name="upperStyle">The form of exception message to generate for the upper bound, just like <paramref name="lowerStyle"/>.</param>
        /// <param name="upperBoundDescriptor">A descriptor of what the upper bound represents/is.  It used to construct the exception message if the given value does not lie with the specified range.</param>
        /// <param name="upperBound">The upper bound of the range.  The actual value specified for this may be null, but then the descriptor should be something along the lines of "null" or "non-null" to have the exception message correctly relay what is expected.</param>
        /// <param name="upperBoundInclusive">Whether or not the upper bound allowed value is inclusive... that is, should the actual value and upper bound value which may equal be allowed (<paramref name="upperBoundInclusive"/> is <c>true</c>), or should they not be allowed to be equal (<paramref name="upperBoundInclusive"/> is <c>false</c>).</param>
        /// <exception cref="ArgumentValueOutOfRangeException{T}">Thrown when <paramref name="value"/> does not lie within the range given.</exception>
        public static void ArgumentRange<T>(string parameterName, T value, RangeExceptionStyle lowerStyle, string lowerBoundDescriptor, T lowerBound, bool lowerBoundInclusive, RangeExceptionStyle upperStyle, string upperBoundDescriptor, T upperBound, bool upperBoundInclusive) where T : IComparable<T>
        {
            // Inclusive bounds fail only on a strict comparison. For lower bound 0: inclusive
            // rejects -1 and accepts 0; exclusive also rejects 0.
            var lowerComparison = lowerBoundInclusive ? value.CompareTo(lowerBound) < 0 : value.CompareTo(lowerBound) <= 0;
            // Both comparisons are worked out before either is checked, so CompareTo runs twice
            // even when the lower bound already fails.
            var upperComparison = upperBoundInclusive ? value.CompareTo(upperBound) > 0 : value.CompareTo(upperBound) >= 0;

            // When the lower bound is above the upper bound, a value can break both; the lower
            // bound is reported in that case.
            if (lowerComparison)
            {
                // The message states the full range either way. For example, "Parameter index must
                // be greater than or equal to 0 and must be less than the size of the collection.
                // The actual value was: 7."
                throw new ArgumentValueOutOfRangeException<T>(parameterName, value, ViolatedBoundary.Lower, lowerBound, upperBound, $"{ParameterName(parameterName)} must {(lowerStyle == RangeExceptionStyle.GreaterThanLessThan ? "be " : "")}{ComparisonString(lowerStyle, ViolatedBoundary.Lower, lowerBoundInclusive)}{lowerBoundDescriptor} and must {(upperStyle == RangeExceptionStyle.GreaterThanLessThan ? "be " : "")}{ComparisonString(upperStyle, ViolatedBoundary.Upper, upperBoundInclusive)}{upperBoundDescriptor}.  The actual value was: {value?.ToString() ?? "null"}.");
            }
            else if (upperComparison)
            {
                throw new ArgumentValueOutOfRangeException<T>(parameterName, value, ViolatedBoundary.Upper, lowerBound, upperBound, $"{ParameterName(parameterName)} must {(lowerStyle == RangeExceptionStyle.GreaterThanLessThan ? "be " : "")}{ComparisonString(lowerStyle, ViolatedBoundary.Lower, lowerBoundInclusive)}{lowerBoundDescriptor} and must {(upperStyle == RangeExceptionStyle.GreaterThanLessThan ? "be " : "")}{ComparisonString(upperStyle, ViolatedBoundary.Upper, upperBoundInclusive)}{upperBoundDescriptor}.  The actual value was: {value?.ToString() ?? "null"}.");
            }
        }
        
        /// <summary>
        /// Ensures that the <paramref name="value"/> lies in the range given, ditctated by <paramref name="style"/>, <paramref name="lowerBoundDescriptor"/>, <paramref name="lowerBoundInclusive"/>, and <paramref name="lowerBound"/> with an exception expected to be <see cref="ArgumentException"/>-like.  Specifically, sub-certain non-validity levels of arguments to functions.
        /// </summary>
        /// <typeparam name="T">The type of value to check out.</typeparam>
        /// <param name="parameterName">The name of the parameter that value is associated with.</param>
        /// <param name="value">The value to check.</param>
        /// <param name="lowerBoundInclusive">Whether or not the lower bound allowed value is inclusive... that is, should the actual value and lower bound value which may equal be allowed (<paramref name="lowerBoundInclusive"/> is <c>true</c>), or should they not be allowed to be equal (<paramref name="lowerBoundInclusive"/> is <c>false</c>).</param>
        /// <param name="style">The form of exception message to generate for the lower bound.</param>
        /// <param name="lowerBoundDescriptor">A descriptor of what the lower bound value represents/is.  It used to construct the exception message if the given value does not lie with the specified range.</param>
        /// <param name="lowerBound">The lower bound of the range.  The actual value specified for this may be null, but then the descriptor should be something along the lines of "null" or "non-null" to have the exception message correctly relay what is expected.</param>
        /// <exception cref="ArgumentValueOutOfRangeException{T}">Thrown when <paramref name="value"/> does not lie within the range given.</exception>
        public static void ArgumentLowerBound<T>(string parameterName, T value, RangeExceptionStyle style, string lowerBoundDescriptor, T lowerBound, bool lowerBoundInclusive) where T : IComparable<T>
        {
            // Same inclusive rule as ArgumentRange; UpperLimit is left undefined in the exception.
            if (lowerBoundInclusive ? value.CompareTo(lowerBound) < 0 : value.CompareTo(lowerBound) <= 0)
            {
                throw new ArgumentValueOutOfRangeException<T>(parameterName, value, ViolatedBoundary.Lower, lowerBound, Optional.NotDefined, $"{ParameterName(parameterName)} must {(style == RangeExceptionStyle.GreaterThanLessThan ? "be " : "")}{ComparisonString(style, ViolatedBoundary.Lower, lowerBoundInclusive)}{lowerBoundDescriptor}.  The actual value was: {value?.ToString() ?? "null"}.");
            }
        }

        /// <summary>
        /// Ensures that the <paramref name="value"/> lies in the range given, ditctated by <paramref name="style"/>, <paramref name="upperBoundDescriptor"/>, <paramref name="upperBoundDescriptor"/>, and <paramref name="upperBound"/> with an exception expected to be <see cref="ArgumentException"/>-like.  Specifically, sub-certain non-validity levels of arguments to functions.
        /// </summary>
        /// <typeparam name="T">The type of value to check out.</typeparam>
        /// <param name="parameterName">The name of the parameter that value is associated with.</param>
        /// <param name="value">The value to check.</param>
        /// <param name="style">The form of exception message to generate for the upper bound.</param>
        /// <param name="upperBoundDescriptor">A descriptor of what the upper bound value represents/is.  It used to construct the exception message if the given value does not lie with the specified range.</param>
        /// <param name="upperBound">The upper bound of the range.  The actual value specified for this may be null, but then the descriptor should be something along the lines of "null" or "non-null" to have the exception message correctly relay what is expected.</param>
        /// <param name="upperBoundInclusive">Whether or not the upper bound allowed value is inclusive... that is, should the actual value and upper bound value which may equal be allowed (<paramref name="upperBoundInclusive"/> is <c>true</c>), or should they not be allowed to be equal (<paramref name="upperBoundInclusive"/> is <c>false</c>).</param>
        /// <exception cref="ArgumentValueOutOfRangeException{T}">Thrown when <paramref name="value"/> does not lie within the range given.</exception>
        public static void ArgumentUpperBound<T>(string parameterName, T value, RangeExceptionStyle style, string upperBoundDescriptor, T upperBound, bool upperBoundInclusive) where T : IComparable<T>
        {
            // Same inclusive rule as ArgumentRange; LowerLimit is left undefined in the exception.
            if (upperBoundInclusive ? value.CompareTo(upperBound) > 0 : value.CompareTo(upperBound) >= 0)
            {
                throw new ArgumentValueOutOfRangeException<T>(parameterName, value, ViolatedBoundary.Upper, Optional.NotDefined, upperBound, $"{ParameterName(parameterName)} must {(style == RangeExceptionStyle.GreaterThanLessThan ? "be " : "")}{ComparisonString(style, ViolatedBoundary.Upper, upperBoundInclusive)}{upperBoundDescriptor}.  The actual value was: {value?.ToString() ?? "null"}.");
            }
        }
        #endregion // ArgumentRange/LowerBound/UpperBound

        #region CollectionSpread

        /// <summary>
        /// Ensures that the <paramref name="index"/> given is valid for the given collection using <see cref="ArgumentValueOutOfRangeException{T}"/> when violated.  This is particularly useful for checking arguments to functions or constructors that take such parameters.
        /// </summary>
        /// <typeparam name="T">The type of <paramref name="collection"/>.</typeparam>
        /// <param name="parameterName">The name of the parameter associated with the index.</param>
        /// <param name="index">The index to check.</param>
        /// <param name="collection">The collection to check <paramref name="index"/> against.</param>
        /// <param name="includeCountInRange">Whether or not to include <see cref="ICollection{T}.Count"/> as an acceptable value.</param>
        /// <exception cref="ArgumentValueOutOfRangeException{T}">Thrown when the given <paramref name="index"/> is invalid.</exception>
        public static void IndexInCollection<T>(string parameterName, int index, ICollection<T> collection, bool includeCountInRange)
        {
            // Only Count is used, so the collection is not enumerated.
            IndexInCollection(parameterName, index, collection.Count, includeCountInRange);
        }

        

        /// <summary>
        /// Ensures that the <paramref name="index"/> given is valid for the given collection using <see cref="ArgumentValueOutOfRangeException{T}"/> when violated.  This is particularly useful for checking arguments to functions or constructors that take such parameters.
        /// </summary>
        /// <param name="parameterName">The name of the parameter associated with the index.</param>
        /// <param name="index">The index to check.</param>
        /// <param name="count">The size of the collection that the index is associated with (the indices are thus checked against the count).</param>
        /// <param name="includeCountInRange">Whether or not to include count (<paramref name="count"/>) as an acceptable value.</param>
        /// <exception cref="ArgumentValueOutOfRangeException{T}">Thrown when the given <paramref name="index"/> is invalid.</exception>
        public static void IndexInCollection(string parameterName, int index, int count, bool includeCountInRange = false)
        {
            // Valid range is [0, count) or, with includeCountInRange, [0, count]; the latter suits
            // insert positions.
            ArgumentRange(
                parameterName, index,
                RangeExceptionStyle.GreaterThanLessThan, "0", 0, true,
                RangeExceptionStyle.GreaterThanLessThan, "the size of the collection", count, includeCountInRange
                );
        }

        /// <summary>
        /// Ensures that the <paramref name="index"/> and (<paramref name="index"/> + <paramref name="count"/>) given are valid for the given collection size (<paramref name="collectionSize"/>) using <see cref="ArgumentValueOutOfRangeException{T}"/> when violated.  This is particularly useful for checking arguments to functions or constructors that take such parameters.
        /// </summary>
        /// <param name="indexParameterName">The name of the <paramref name="index"/> parameter associated with the index.</param>
        /// <param name="index">The starting index of the spread.</param>
        /// <param name="countParameterName">The name of the <paramref name="count"/> parameter associated with the counter that defines how far past <paramref name="index"/> the spread should reach.</param>
        /// <param name="count">The number of elements past <paramref name="index"/> in a collection of <paramref name="collectionSize"/> that is acceptable.</param>
        /// <param name="collectionSize">The size of the collection in relation to which <paramref name="index"/> and <paramref name="count"/> should be checked.</param>
        /// <exception cref="ArgumentValueOutOfRangeException{T}">Thrown when the given <paramref name="index"/> and <paramref name="count"/> and <paramref name="collectionSize"/> are invalid in relation to one another.</exception>
        /// <remarks>Note that index + count can reach up to <paramref name="collectionSize"/>.  Note that this function will throw if <paramref name="count"/> would cause the spread to extend past the <paramref name="collectionSize"/>.</remarks>
        public static void RangeInCollection(string indexParameterName, int index, string countParameterName, int count, int collectionSize)
        {
            // index must be below collectionSize, so an empty collection rejects every index, even
            // with count 0.
            IndexInCollection(indexParameterName, index, collectionSize, false);
            // count is limited to collectionSize - index. For example, size 10 and index 7 allow a
            // count of 0 to 3. This runs only after index is validated, so the subtraction cannot
            // go below 1.
            ArgumentRange(
                countParameterName, count,
                RangeExceptionStyle.GreaterThanLessThan, "0", 0, true,
                RangeExceptionStyle.DescriptorOnly, "not extend past the end of the collection", collectionSize - index, true
                );
        }

        #endregion // CollectionSpread
    }
}
