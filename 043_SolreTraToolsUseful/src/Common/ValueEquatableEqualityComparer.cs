using System;
using System.Collections;
using System.Collections.Generic;

namespace SolreTra.Tools.Useful.Common
{
    /// <summary>
    /// A class that can determine equality in a comparison on a given object type.
    /// </summary>
    /// <typeparam name="T">Objects to be compared by this class.</typeparam>
    public abstract class ValueEquatableEqualityComparer<T> : IEqualityComparer<T>
    {
        /// <summary>
        /// Initializer for the instance of this class.
        /// </summary>
        private static ValueEquatableEqualityComparer<T> InitializeInstance()
        {
            // T is checked once per closed type, when Instance is first built.
            if (typeof(IValueEquatable<T>).IsAssignableFrom(typeof(T)))
            {
                // Reflection is needed because ByValueEquals carries a constraint that T is not
                // known here to satisfy; its constructor has no parameters.
                return (ValueEquatableEqualityComparer<T>)typeof(ValueEquatableEqualityComparer<>.ByValueEquals<>)
                    .MakeGenericType(typeof(T), typeof(T))
                    .GetConstructor(Type.EmptyTypes)
                    .Invoke(null);
            }
            else
            {
                // Types without IValueEquatable fall back to the default equality comparer.
                return new ByEquals<T>();
            }
        }

        /// <summary>
        /// Protected constructor to create a single instance of this class.
        /// </summary>
        protected ValueEquatableEqualityComparer()
        {

        }

        /// <summary>
        /// The instance of this class.
        /// </summary>
        public static ValueEquatableEqualityComparer<T> Instance { get; } = InitializeInstance();

        /// <summary>
        /// Returns whether the objects are equal.
        /// </summary>
        public abstract bool Equals(T x, T y);

        /// <summary>
        /// Returns the hashcode of the object.
        /// </summary>
        public abstract int GetHashCode(T obj);

        /// <summary>
        /// Class that encapsulates equality based on the .Equals method of .Net classes.
        /// </summary>
        /// <typeparam name="R">A class that does not implement IValueEquatable and instead uses .Net's .Equals method.</typeparam>
        private class ByEquals<R> : ValueEquatableEqualityComparer<R>
        {
            /// <summary>
            /// Compares two object's based on their .Equals member function.
            /// </summary>
            public override bool Equals(R x, R y)
            {
                return EqualityComparer<R>.Default.Equals(x, y);
            }

            /// <summary>
            /// Determines an objects hash code using its .GetHashCode member function.
            /// </summary>
            public override int GetHashCode(R obj)
            {
                return EqualityComparer<R>.Default.GetHashCode(obj);
            }
        }

        /// <summary>
        /// Class that encapsulates equality based on the ValueEquals method of IValueEquatable classes.
        /// </summary>
        /// <typeparam name="R">A class that implements IValueEquatable and uses its ValueEquals member function.</typeparam>
        private class ByValueEquals<R> : ValueEquatableEqualityComparer<R> where R : IValueEquatable<R>
        {
            /// <summary>
            /// Compares two object's based on their .ValueEquals member function.
            /// </summary>
            public override bool Equals(R x, R y)
            {
                // Reference equality comes first so two nulls, or the same instance, count as
                // equal without calling ValueEquals.
                if (object.ReferenceEquals(x, y))
                {
                    return true;
                }
                // For value-type R this null check is always false, so the comparison goes
                // straight to ValueEquals.
                if (x == null || y == null)
                {
                    return false;
                }
                return x.ValueEquals(y);
            }

            /// <summary>
            /// Determines an objects hash code using its GetValueHashCode member function.
            /// </summary>
            public override int GetHashCode(R obj)
            {
                // Null hashes to 0 so null keys can still be hashed.
                return obj == null ? 0 : obj.GetValueHashCode();
            }
        }
    }
}
