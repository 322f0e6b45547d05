/*
 * Immutable pair of a set number and a content number with value equality, plus a flag recording
 * whether it was built with values. The operators, both Equals methods and the hash all depend on
 * set and content alone.
 */
using System;

namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    public struct JalberioEnum : IEquatable<JalberioEnum>
    {
        private readonly int set;
        private readonly int content;
        /// <summary>
        /// Only the two-argument constructor sets this. default(JalberioEnum) reports false,
        /// although it compares equal to a (0, 0) value because Equals ignores exists.
        /// </summary>
        private readonly bool exists;

        public JalberioEnum(int set, int content)
        {
            this.set = set;
            this.content = content;
            exists = true;
        }

        public int Set
        {
            get { return this.set; }
        }

        public int Content
        {
            get { return this.content; }
        }

        public bool Exists
        {
            get { return this.exists; }
        }

        public bool Equals(JalberioEnum other)
        {
            return other.set == this.set && other.content == this.content;
        }

        /// <summary>
        /// Null and boxed values of any other type compare unequal; only a boxed JalberioEnum is
        /// unboxed and compared.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj))
            {
                return false;
            }
            return obj.GetType() == typeof(JalberioEnum) && this.Equals((JalberioEnum)obj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                // Set 2 and content 5 give 2*397 = 794, and 794 ^ 5 = 799; unchecked lets large
                // sets wrap instead of throwing.
                return (this.set*397) ^ this.content;
            }
        }

        public static bool operator ==(JalberioEnum left, JalberioEnum right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(JalberioEnum left, JalberioEnum right)
        {
            return !left.Equals(right);
        }

        public override string ToString()
        {
            // For example set 2 and content 5 give "Set: 2, Content: 5".
            return string.Concat("Set: ", this.set, ", Content: ", this.content);
        }
    }
}
