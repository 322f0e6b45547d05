/*
 * Wraps a list of User as the root Users element of the Security namespace, with each entry a User
 * child. Two Users objects are equal when they hold the same number of entries and every entry of
 * the other is found in this list by User.Equals, regardless of order. The hash is the entry
 * count, which equal objects always share.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.Security
{
    [Serializable()]
    [XmlType(AnonymousType = true, Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/")]
    [XmlRoot("Users", Namespace = "http://solretra.com/GarvevexIII/WebServices/Security/", IsNullable = false)]
    public class Users
    {
        #region Constructors
        public Users() { }

        public Users(ICollection<User> users)
        {
            // An empty collection is rejected with the same ArgumentNullException as null, so this
            // constructor never produces an empty list. The parameterless constructor gives an
            // empty one.
            if (users == null || users.Count == 0)
            {
                    throw new ArgumentNullException("users");
            }
            userElements.AddRange(users);
        }
        #endregion

        #region Equatable

         public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            Users userObj = obj as Users;
            if (userObj == null)
            {
                return false;
            }
            else
            {
                return FieldCompare(userObj);
            }
        }

        public bool Equals(Users x)
        {
            if (x == null)
            {
                return false;
            }

            return FieldCompare(x);
        }

        private bool FieldCompare(Users x)
        {
            // The count check runs first. Contains then calls User.Equals on each pair, so the
            // cost grows with the square of the count.
            if (this.userElements.Count != x.UserElements.Count)
            {
                return false;
            }
            foreach (var u in x.UserElements)
            {
                if (!this.userElements.Contains(u))
                {
                    return false;
                }
            }
            return true;
        }

         public override int GetHashCode()
         {
             // A null list and an empty list both give 0; any list of three users gives 3,
             // whatever they hold.
             if (this.UserElements == null || this.UserElements.Count == 0)
             {
                 return 0;
             }
             return this.UserElements.Count;
         }
        #endregion
        #region Public Properties

        [XmlElement("User")]
        public List<User> UserElements
        {
            get => userElements;
            // A null is replaced by an empty list, so the getter never returns null.
            set => userElements = value ?? new List<User>();
        }

        #endregion

        #region Private Fields
        private List<User> userElements = new List<User>();
        #endregion
    }
}
