using System;
using System.Collections.Generic;
using System.Linq;

namespace Garvevex.Components.Models
{
    public abstract class ValueObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ValueObject"/> class.
        /// </summary>
        protected ValueObject()
        {
        }

        /// <summary>
        /// Gets the equalities.
        /// </summary>
        /// <returns>The equalities.</returns>
        protected abstract IEnumerable<object> GetEqualities();

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            // Types must match exactly, so a subclass instance never equals a base instance.
            // Equalities are compared in order.
            return obj != null && obj.GetType() == GetType() && ((ValueObject)obj).GetEqualities().SequenceEqual(GetEqualities());
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            // Seeded with 1, and a null equality adds 0. For a single equality with hash h the
            // result is 23 + h.
            return GetEqualities().Aggregate(1, (hashCode, equality) => hashCode * 23 + (equality != null ? equality.GetHashCode() : 0));
        }

        /// <summary>
        /// Implements the <see langword="==" /> operator.
        /// </summary>
        /// <param name="a">The left-hand side.</param>
        /// <param name="b">The right-hand side.</param>
        public static bool operator ==(ValueObject a, ValueObject b)
        {
            // Uses "is" so the null checks do not recurse into this operator. Two nulls are equal;
            // one null is not.
            return a is null && b is null || a is object && b is object && a.Equals(b);
        }

        /// <summary>
        /// Implements the <see langword="!=" /> operator.
        /// </summary>
        /// <param name="a">The left-hand side.</param>
        /// <param name="b">The right-hand side.</param>
        public static bool operator !=(ValueObject a, ValueObject b)
        {
            return !(a == b);
        }
    }
}
