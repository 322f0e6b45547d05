namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    using System;

    /// <summary>
    /// A structure to hold an enumeration set and its content value
    /// </summary>
    public struct JalberioEnum : IEquatable<JalberioEnum>
    {
        /// <summary>
        /// The set.
        /// </summary>
        private readonly int set;

        /// <summary>
        /// The content.
        /// </summary>
        private readonly int content;

        /// <summary>
        /// The exists.
        /// </summary>
        private readonly bool exists;

        public JalberioEnum(int set, int content)
        {
            this.set = set;
            this.content = content;
            // Only this constructor sets the flag; default(JalberioEnum) keeps it false, which
            // marks a value that was never given.
            this.exists = true;
        }

        public int Set
        {
            get { return set; }
        }

        public int Content
        {
            get { return content; }
        }

        public bool Exists
        {
            get { return exists; }
        }

        public bool Equals(JalberioEnum other)
        {
            // Exists is not compared, so default(JalberioEnum) equals new JalberioEnum(0, 0) even
            // though only the latter reports Exists as true.
            return other.set == set && other.content == content;
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            // Only a boxed JalberioEnum can match; any other type returns false.
            return obj.GetType() == typeof(JalberioEnum) && Equals((JalberioEnum)obj);
        }

        public override int GetHashCode()
        {
            // Large sets make the multiply overflow; unchecked makes it wrap instead of throwing.
            // For example, set 2 and content 5 give 794 ^ 5 = 799.
            unchecked
            {
                return (set * 397) ^ content;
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
            return String.Format("Set: {0}, Content: {1}", set, content);
        }
    }
}
