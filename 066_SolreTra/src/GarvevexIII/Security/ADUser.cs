/*
 * Represents a directory user for XML exchange in the ActiveDirectory web-service namespace. It
 * holds an id, a validated non-empty name, three status flags and a numeric access type. The
 * constructor and the XML serializer both fill these properties, and the name passes through the
 * Name setter either way. Equals and GetHashCode read the same six values, so instances that
 * compare equal also hash equal and land in the same dictionary or set slot.
 */
using System;
using System.Xml.Serialization;
using SolreTra.Garvevex.Security;

namespace SolreTra.GarvevexIII.Security
{
    [XmlType(AnonymousType=true, Namespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/")]
    [XmlRoot("User", Namespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", IsNullable=false)]
    public class ADUser : IUser, IEquatable<ADUser>
    {
        /// <summary>
        /// Backing store for Name. It stays null until Name is set, which the parameterless
        /// constructor never does.
        /// </summary>
        string userName;

        #region Constructors

        /// <summary>
        /// garvevexAccess goes into GarvevexAccessSuspended. A true value means access is suspended,
        /// not granted.
        /// </summary>
        public ADUser(int id, string name, bool garvevexAccess,  bool accountDeleted, bool accountDisabled, AccessType userAccessType)
        {
            Id = id;
            Name = name;
            GarvevexAccessSuspended = garvevexAccess;
            ADAccountDeleted = accountDeleted;
            AccountDisabled = accountDisabled;
            // The enum is narrowed to ushort to match the unsignedShort XML attribute on
            // AccessType.
            AccessType = (ushort) userAccessType;
        }

        /// <summary>
        /// Leaves Name null. XmlSerializer needs this public parameterless constructor to create an
        /// instance before it fills the attributes.
        /// </summary>
        public ADUser() { }

        #endregion

        #region IEquatable Members


        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Exact type test: an instance of a class derived from ADUser never equals an ADUser
            // here.
            if (obj.GetType() != typeof(ADUser))
            {
                return false;
            }

            return Equals((ADUser)obj);
        }

        public bool Equals(ADUser other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Compares the backing field directly, so two instances whose Name was never set match
            // on the name.
            return (other.userName == userName) &&
                   (other.Id == Id) &&
                   (GarvevexAccessSuspended == other.GarvevexAccessSuspended) &&
                   (other.ADAccountDeleted == ADAccountDeleted) &&
                   (other.AccountDisabled == AccountDisabled) &&
                   (other.AccessType == AccessType);
        }

        public override int GetHashCode()
        {
            unchecked   // disable overflow, for the unlikely possibility that you are compiling with overflow-checking enabled
            {
                // A null name contributes 0. Trace with a null name, Id 5 and every other value
                // false or 0: 0, then 0*397^5 = 5, then 5*397^0 = 1985, and so on. The unchecked
                // block lets the later products wrap instead of throwing.
                int result = userName != null ? userName.GetHashCode() : 0;
                result = (result * 397) ^ Id;
                result = (result * 397) ^ GarvevexAccessSuspended.GetHashCode();
                result = (result * 397) ^ ADAccountDeleted.GetHashCode();
                result = (result * 397) ^ AccountDisabled.GetHashCode();
                result = (result * 397) ^ AccessType.GetHashCode();
                return result;
            }
        }

        #endregion

        #region IUser Members

        [XmlAttribute("Id")]
        public int Id { get; set; }
        
        [XmlAttribute("Name")]
        public string Name
        {
            get
            {
                return userName;
            }
            set
            {
                // Both null and empty names are rejected, so once Name has been set it is always a
                // non-empty string.
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                if (value == string.Empty)
                {
                    throw new ArgumentOutOfRangeException("value");
                }
                userName = value;
            }
        }

        /// <summary>
        /// TRUE if Garvevex access to user has been suspended; otherwise FALSE.
        /// </summary>
        [XmlAttribute("ADAccountDisabled")]
        public bool GarvevexAccessSuspended
        {
            get;
            set;
        }

        /// <summary>
        /// TRUE if AD User Account has been deleted; otherwise FALSE.
        /// </summary>
        [XmlAttribute("ADAccountDeleted")]
        public bool ADAccountDeleted
        {
            get;
            set;
        }

        /// <summary>
        /// Returns a Boolean that indicates whether this user account is disabled in AD; otherwise false.
        /// </summary>
        [XmlAttribute("accountDisabled")]
        public bool AccountDisabled
        {
            get;
            set;
        }
 
        /// <summary>
        /// Stored as ushort so the serializer writes an xs:unsignedShort value in the range 0 to
        /// 65535.
        /// </summary>
        [XmlAttribute("accessType", DataType = "unsignedShort")]
        public ushort AccessType
        {
            get;
            set;
        }

        #endregion
    }
}
