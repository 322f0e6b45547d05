/*
 * Represents a security-service user for XML exchange in the Security namespace. It holds an id, a
 * validated non-empty name, a user-defined flag, an account-disabled flag and a numeric access
 * type. Equality is field by field through FieldCompare, and GetHashCode combines the same five
 * values, so equal users hash equal. The user-defined flag reaches XML only through the string
 * property StrUserDefined.
 */
using System;
using System.Xml.Serialization;
using SolreTra.Garvevex.Security;

namespace SolreTra.GarvevexIII.Security
{
    [Serializable()]
    [XmlType(AnonymousType=true, Namespace="http://solretra.com/GarvevexIII/WebServices/Security/")]
    [XmlRoot("User", Namespace="http://solretra.com/GarvevexIII/WebServices/Security/", IsNullable=false)]
    public class User : IUser
    {
        /// <summary>
        /// Backing store for Name; it stays null until Name is set.
        /// </summary>
        string userName;

        #region Constructors

        public User() { }

        public User(int userId, string name, bool userDefined, bool userAccountDisabled, AccessType userAccessType)
        {
            Id = userId;
            Name = name;
            UserDefined = userDefined;
            AccountDisabled = userAccountDisabled;
            AccessType = (ushort)userAccessType;
        }

        #endregion

        #region IEquatable Members


        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            // Unlike ADUser, the as cast accepts instances of derived classes, which are then
            // compared on these five fields only.
            User userObj = obj as User;
            if (userObj == null)
            {
                return false;
            }
            else
            {
                return FieldCompare(userObj);
            }
        }

        public bool Equals(User x)
        {
            if (x == null)
            {
                return false;
            }

            return FieldCompare(x);
        }

        /// <summary>
        /// The order of the checks only decides which mismatch returns first. Name uses string
        /// equality, so two null names match.
        /// </summary>
        private bool FieldCompare(User x)
        {
            if (this.AccessType != x.AccessType)
            {
                return false;
            }
            if (this.AccountDisabled != x.AccountDisabled)
            {
                return false;
            }
            if (this.UserDefined != x.UserDefined)
            {
                return false;
            }

            if (this.Id != x.Id)
            {
                return false;
            }

            if (this.Name != x.Name)
            {
                return false;
            }

            return true;
        }

        public override int GetHashCode()
        {
            // Trace with AccessType 2, Id 1 and both flags false: 7*31+2 = 219, then 219*31+0 =
            // 6789, then 6789*31+0 = 210459, then 210459*31+1 = 6524230. A null name leaves that
            // result unchanged.
            int hash = 7;
            hash = 31 * hash + this.AccessType.GetHashCode();
            hash = 31 * hash + this.AccountDisabled.GetHashCode();
            hash = 31 * hash + this.UserDefined.GetHashCode();

            hash = 31 * hash + this.Id.GetHashCode();
            if (this.Name != null)
            {
                hash = 31 * hash + this.Name.GetHashCode();
            }
            return hash;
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
        /// Writes the flag as "True" or "False". On read, Convert.ToBoolean accepts those words in
        /// any case, turns null into false, and throws FormatException for other text such as "1".
        /// </summary>
        [XmlAttribute("userDefined")]
        public string StrUserDefined
        {
            get
            {
                return UserDefined.ToString();
            }
            set
            {
                UserDefined = System.Convert.ToBoolean(value);
            }
        }


        /// <summary>
        /// Kept out of XML so the flag is written only once, through StrUserDefined.
        /// </summary>
        [XmlIgnore]
        public bool UserDefined
        {
            get;
            set;
        }


        [XmlAttribute("accountDisabled")]
        public bool AccountDisabled
        {
            get;
            set;
        }

        [XmlAttribute("accessType", DataType = "unsignedShort")]
        public ushort AccessType
        {
            get;
            set;
        }
        #endregion
    }
}
