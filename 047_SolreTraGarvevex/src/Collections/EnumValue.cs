namespace SolreTra.Garvevex.Collections
{
    using SolreTra.GarvevexIII.Constants;
    using System.Text;

    /// <summary>
    /// Data structure used to hold enumerated attributes
    /// </summary>
    public class EnumValue
    {
        #region DATA AREA
        /// <summary>
        /// The set of possible enumerated strings for this attribute
        /// </summary>
        private readonly ClassAttr enumSet;

        /// <summary>
        /// The index into the enumerated set for the current enum value
        /// </summary>
        private readonly int enumMember;

        /// <summary>
        /// The attribute associated with this enumeration
        /// </summary>
        private readonly ClassAttr changedAttr;

        /// <summary>
        /// Member string if just one enumeration is to be retrieved
        /// </summary>
        private string text;

        /// <summary>
        /// The <c>String[]</c> of enumerations if the entire
        /// enumeration is to be retrieved
        /// </summary>
        private string[] textList;
        #endregion

        #region INITIALIZATION AREA
        /// <summary>
        /// Do not allow default constructor; must specify all information about the enumeration
        /// </summary>
        private EnumValue() { }

        /// <summary>
        /// Constructor for retrieving one enumerated string
        /// </summary>
        /// <param name="enumSet">The set of enumerated values</param>
        /// <param name="enumMember">Specific initial member of the enumeration</param>
        /// <param name="changedAttr">The attribute associated with this enumeration</param>
        public EnumValue(ClassAttr enumSet, int enumMember, ClassAttr changedAttr)
        {
            // The index is stored without checking it against the set's range.
            this.enumSet = enumSet;
            this.enumMember = enumMember;
            this.changedAttr = changedAttr;
        }

        /// <summary>
        /// Constructor for retrieving the entire enumeration
        /// </summary>
        /// <param name="enumSet">The set of enumerated values</param>
        /// <param name="changedAttr">The attribute associated with this enumeration</param>
        public EnumValue(ClassAttr enumSet, ClassAttr changedAttr)
        {
            this.enumSet = enumSet;
            // -1 marks this value as holding the entire enumeration.
            this.enumMember= -1;
            this.changedAttr = changedAttr;
        }
        #endregion

        #region PUBLIC METHODS AREA
        /// <summary>
        /// Determines whether the specified object is
        /// equal to the current <c>EnumValue</c>.
        /// </summary>
        /// <param name="obj">Reference to the object to compare</param>
        /// <returns>True if the objects are the same</returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            // An exact type match is required, so a subclass instance never equals a base
            // instance.
            if (GetType() != obj.GetType())
            {
                return false;
            }

            EnumValue enumValue = (EnumValue)obj;
            // enumSet and changedAttr must be non-null here, or this call throws.
            if (!this.enumSet.Equals(enumValue.enumSet))
            {
                return false;
            }

            // A single-member value never equals a whole-enumeration value over the same set,
            // since their indexes differ.
            if (!this.enumMember.Equals(enumValue.enumMember))
            {
                return false;
            }

            if (!this.changedAttr.Equals(enumValue.changedAttr))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Compare two <c>EnumValue</c> objects
        /// </summary>
        /// <param name="ref1">The first <c>EnumValue</c> object</param>
        /// <param name="ref2">The second <c>EnumValue</c> object</param>
        /// <returns>True if both <c>EnumValue</c> objects are identical</returns>
        public static bool operator ==(EnumValue ref1, EnumValue ref2)
        {
            // ReferenceEquals is used instead of == so this operator does not call itself.
            if (ReferenceEquals(ref1, null) && ReferenceEquals(ref2, null))
            {
                return true;
            }

            if (ReferenceEquals(ref1, null) || ReferenceEquals(ref2, null))
            {
                return false;
            }

            return ref1.Equals(ref2);
        }

        /// <summary>
        /// Compare two <c>EnumValue</c> objects
        /// </summary>
        /// <param name="ref1">The first <c>EnumValue</c> object</param>
        /// <param name="ref2">The second <c>EnumValue</c> object</param>
        /// <returns>True if both <c>EnumValue</c> objects are not identical</returns>
        public static bool operator !=(EnumValue ref1, EnumValue ref2)
        {
            // Defined through == so both operators treat null the same way.
            return !(ref1 == ref2);
        }

        /// <summary>
        /// Returns a hash code for the <c>EnumValue</c> object
        /// </summary>
        /// <returns>The hash code for the EnumValue</returns>
        public override int GetHashCode()
        {
            // Only the three fields compared in Equals feed the hash, so setting Value never
            // changes it. For example, a set printing "A", member 12 and an attribute printing "B"
            // hash the string "A12B".
            string enumSetString = new StringBuilder().Append(this.enumSet).Append(this.enumMember).Append(this.changedAttr).ToString();
            return enumSetString.GetHashCode();
        }

        #endregion

        #region ACCESSOR AREA
        /// <summary>
        /// The <c>EnumSet</c> enumeration
        /// </summary>
        public ClassAttr EnumSet
        {
            get { return this.enumSet; }
        }

        /// <summary>
        /// The index of the enumerated member for the <c>EnumSet</c>
        /// </summary>
        public int EnumMem
        {
            get { return this.enumMember; }
        }

        /// <summary>
        /// The attribute associated with this enumeration
        /// </summary>
        public ClassAttr ChangedAttr
        {
            get { return this.changedAttr; }
        }

        /// <summary>
        /// Gets the all members
        /// </summary>
        /// <value>
        /// The all members.
        /// </value>
        public bool AllMembers
        {
            // Passing -1 to the single-member constructor also yields true here.
            get { return this.enumMember == -1; }
        }

        /// <summary>
        /// Gets or sets the Value object containing either a <c>String</c> or <c>String[]</c>
        /// </summary>
        /// <value>
        /// The value.
        /// </value>
        public object Value
        {
            // A -1 index returns the string[] list, and any other index returns the single string;
            // either may be null until set.
            get { return this.enumMember == -1 ? (object)this.textList : (object)this.text; }
            set
            {
                // The cast below throws InvalidCastException if the value's type does not match
                // the mode: string[] for all members, string otherwise. Null passes either cast.
                if (this.enumMember == -1)
                {
                    this.textList = (string[])value;
                }
                else
                {
                    this.text = (string)value;
                }
            }
        }
        #endregion
    }
}
