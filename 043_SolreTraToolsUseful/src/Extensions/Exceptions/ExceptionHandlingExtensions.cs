using System;
using System.Runtime.CompilerServices;
using SolreTra.Tools.Useful.Exceptions;

namespace SolreTra.Tools.Useful.Extensions.Exceptions
{
    /// <summary>
    /// Extensions to let you throw most exceptions easily on conditions you're testing for, such as <see cref="SolreTra.Tools.Useful.Extensions.Exceptions.ExceptionHandlingExtensions.ThrowOnTrue(bool, Func{Exception})"/>.
    /// </summary>
    public static class ExceptionHandlingExtensions
    {
        /// <summary>
        /// Throws a new exception provided by <paramref name="exception"/> if the given
        /// <paramref name="obj"/> is null.
        /// </summary>
        /// <param name="obj">The object to check against null.</param>
        /// <param name="exception">A delegate that provides the exception when called.</param>
        /// <exception cref="Exception">Thrown when <paramref name="obj"/> is null (the return value from <paramref name="exception"/>).</exception>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowOnNull(this object obj, Func<Exception> exception)
        {
            // The delegate is only called when the exception is going to be thrown, so building an
            // exception costs nothing on the success path.
            if (obj == null)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws a new exception provided by <paramref name="exception"/> if the given
        /// <paramref name="obj"/> is not null.
        /// </summary>
        /// <param name="obj">The object to check against null.</param>
        /// <param name="exception">A delegate that provides the exception when called.</param>
        /// <exception cref="Exception">Thrown when <paramref name="obj"/> is not null (the return value from <paramref name="exception"/>).</exception>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowOnNotNull(this object obj, Func<Exception> exception)
        {
            if (obj != null)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the received value is true.
        /// </summary>
        /// <param name="value">The value to check.</param>
        /// <param name="exception">A delegate to provide an exception if the value is true.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowOnTrue(this bool value, Func<Exception> exception)
        {
            if (value)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the received value is false.
        /// </summary>
        /// <param name="value">The value to check.</param>
        /// <param name="exception">A delegate to provide an exception if the value is false.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowOnFalse(this bool value, Func<Exception> exception)
        {
            if (!value)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the received value is equal (<see cref="object.Equals(object, object)"/>) to <paramref name="equalsValue"/>.
        /// </summary>
        /// <param name="value">The value to check.</param>
        /// <param name="equalsValue">The value to check against.</param>
        /// <param name="exception">A delegate to provide an exception when true.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowWhenEquals<T>(this T value, T equalsValue, Func<Exception> exception)
        {
            // object.Equals treats two nulls as equal and boxes value types, so a struct with a
            // custom Equals(object) is compared by that override.
            if (object.Equals(value, equalsValue))
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the received value is not equal (<see cref="object.Equals(object, object)"/>) to <paramref name="equalsValue"/>.
        /// </summary>
        /// <param name="value">The value to check.</param>
        /// <param name="equalsValue">The value to check against.</param>
        /// <param name="exception">A delegate to provide an exception when false.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowWhenNotEquals<T>(this T value, T equalsValue, Func<Exception> exception)
        {
            if (!object.Equals(value, equalsValue))
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the <paramref name="value"/> is less than <paramref name="other"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to compare and throw on.</typeparam>
        /// <param name="value">The object to check.</param>
        /// <param name="other">The value to check against.</param>
        /// <param name="exception">The exception to throw when <paramref name="value"/> is less than <paramref name="other"/>.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowWhenLessThan<T>(this T value, T other, Func<Exception> exception)
            where T : IComparable<T>
        {
            // value is dereferenced for CompareTo, so a null reference-type value throws
            // NullReferenceException rather than the supplied exception.
            if (value.CompareTo(other) < 0)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the <paramref name="value"/> is less than or equal to <paramref name="other"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to compare and throw on.</typeparam>
        /// <param name="value">The object to check.</param>
        /// <param name="other">The value to check against.</param>
        /// <param name="exception">The exception to throw when <paramref name="value"/> is less than or equal to <paramref name="other"/>.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowWhenLessThanOrEqualTo<T>(this T value, T other, Func<Exception> exception)
            where T : IComparable<T>
        {
            // Equality counts as a failure here, so the check passes only when value is strictly
            // greater than other.
            if (value.CompareTo(other) <= 0)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the <paramref name="value"/> is greater than <paramref name="other"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to compare and throw on.</typeparam>
        /// <param name="value">The object to check.</param>
        /// <param name="other">The value to check against.</param>
        /// <param name="exception">The exception to throw when <paramref name="value"/> is greater than <paramref name="other"/>.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowWhenGreaterThan<T>(this T value, T other, Func<Exception> exception)
            where T : IComparable<T>
        {
            if (value.CompareTo(other) > 0)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws the given exception if the <paramref name="value"/> is greater than or equal to <paramref name="other"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to compare and throw on.</typeparam>
        /// <param name="value">The object to check.</param>
        /// <param name="other">The value to check against.</param>
        /// <param name="exception">The exception to throw when <paramref name="value"/> is greater than or equal to <paramref name="other"/>.</param>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public static void ThrowWhenGreaterThanOrEqualTo<T>(this T value, T other, Func<Exception> exception)
            where T : IComparable<T>
        {
            // Equality counts as a failure here, so the check passes only when value is strictly
            // less than other.
            if (value.CompareTo(other) >= 0)
            {
                throw exception();
            }
        }

        /// <summary>
        /// Throws <see cref="System.ArgumentNullException"/> if the given object is null; otherwise, continues by simply returning <paramref name="obj"/>.
        /// </summary>
        /// <typeparam name="T">The type of the object to decorate.</typeparam>
        /// <param name="obj">The object.</param>
        /// <param name="argumentName">The name of the argument being checked.</param>
        /// <returns><paramref name="obj"/>.</returns>
        /// <exception cref="System.ArgumentNullException">Thrown when the given object is null.</exception>
        public static T ThrowOnNullArgument<T>(this T obj, string argumentName)
            where T : class
        {
            // A null argumentName is itself reported as a null argument, so the name used in
            // ArgumentNullException is never null.
            if (argumentName is null)
            {
                // This recursive call always throws, because argumentName is known to be null
                // here.
                argumentName.ThrowOnNullArgument(nameof(argumentName));
            }

            if (obj is null)
            {
                throw new ArgumentNullException(argumentName);
            }

            // Returning obj lets a call be chained as the right-hand side of an assignment.
            return obj;
        }
    }
}
