using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{

    /// <remarks>
    /// Represents the database (Guid) reference of a resource in CCT.
    /// </remarks>
    public class FdbReference : DataReference
    {
	    private Guid reference;

	    public Guid Reference
	    {
		    get { return reference; }
		    set { reference = value; }
	    }


        /// <remarks>
        /// Initializes a new instance of the <see cref="FdbReference" /> class.
        /// </remarks>
        public FdbReference()
        {
            reference = Guid.Empty;
        }

        /// <remarks>
        /// Initializes a new instance of the FdbReference class that represents the item specified.
        /// </remarks>
        /// <param name="destinationString">
        /// String representation of the Guid of the item.
        ///</param>
        public FdbReference(string destinationString)
        {
            // Throws FormatException for a string that is not a Guid and ArgumentNullException for
            // null.
            reference = new Guid(destinationString);
        }
       
        /// <summary>
        /// This method will produce the Guid reference being represented by this 
        /// Reference object
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return reference.ToString();
        }

	    /// <summary>
	    /// Requires an exact type match, so a derived-type instance never equals an FdbReference
	    /// with the same Guid.
	    /// </summary>
	    public override bool Equals(object obj)
	    {
		    if (obj == null)
			    return false;

		    // If parameter cannot be cast to FdbReference return false:
		    if (this.GetType() != obj.GetType())
			    return false;

		    FdbReference p = (FdbReference)obj;
		    return Reference.Equals(p.Reference);
	    }

	    /// <summary>
	    /// The hash follows the mutable Reference; changing it on an object already used as a
	    /// hashtable key loses that entry.
	    /// </summary>
	    public override int GetHashCode()
	    {
		    return reference.GetHashCode();
	    }
    }
}
