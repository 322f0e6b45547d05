using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    #region FdbReference class
    /// <summary>
    /// This class represents a FdbReference Object and clones
    /// from DataReference base class. 
    /// </summary>
    public class FdbReference : DataReference
    {
        #region Get/Set Methods
        /// <summary>
        /// ObjectId
        /// </summary>
        public Guid Reference
        {
            get { return reference; }
            set { reference = value; }
        }
        #endregion Get/Set Methods

        #region Constructors/Destructors
        /// <summary>
        /// No parameter constructor
        /// </summary>
        public FdbReference()
        {
            // Guid.Empty stands for an unset reference and is equal to every other
            // default-constructed FdbReference.
            reference = Guid.Empty;
        }
        /// <summary>
        /// Constructor with destinationString as a parameter
        /// </summary>
        public FdbReference(string destinationString)
        {
            // Throws FormatException or ArgumentNullException when the string is not a GUID.
            reference = new Guid(destinationString);
        }
        #endregion Constructors/Destructors
 
        /// <summary>
        /// ToString override for Fdb References
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return reference.ToString();
        }

        /// <summary>
        /// Equals for FdbReference
        /// </summary>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;
            // Exact type comparison, so an instance of a derived type never equals a plain
            // FdbReference.
            if (this.GetType() != obj.GetType())
                return false;
            FdbReference childFdbReference = (FdbReference)obj;
            if (this.Reference.Equals(childFdbReference.Reference))
                return true;
            return false;
        }

        /// <summary>
        /// GetHashCode is overriden since Equals is overriden
        /// which is necessary when using the hashtable.
        /// </summary>
        /// <returns>hashCode</returns>
        public override int GetHashCode()
        {
            // Hash is taken from the same Guid that Equals compares, so equal references hash
            // alike as Hashtable keys.
            return reference.GetHashCode();
        }

        #region Private Data Members
        /// <summary>
        /// reference as Guid data member
        /// </summary>
        private Guid reference;
        #endregion Private Data Members

    }
    #endregion FdbReference class
}
