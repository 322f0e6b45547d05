/*
 * Wraps a list of ADUser as the root Users element, with each entry written as a User child
 * element. The constructor copies the given users' references into the class's own list. The
 * setter swaps a null for an empty list, so UserElements never returns null.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.Security
{
    [Serializable()]
    [XmlType(AnonymousType = true, Namespace = "http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/")]
    [XmlRoot("Users", Namespace = "http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", IsNullable = false)]
    public class ADUsers
    {
        private List<ADUser> userElements = new List<ADUser>();

        public ADUsers()
        {
        }

        public ADUsers(IEnumerable<ADUser> users)
        {
            if (users == null)
            {
                throw new ArgumentNullException("users");
            }
            this.userElements.AddRange(users);
        }

        [XmlElement("User")]
        public List<ADUser> UserElements
        {
            get => this.userElements;
            set => this.userElements = value ?? new List<ADUser>();
        }
    }
}
