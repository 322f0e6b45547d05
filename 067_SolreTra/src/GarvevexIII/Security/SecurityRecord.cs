/*
 * Holds one owner's security record for XML serialisation and for BACnet application-tagged
 * encoding. The BACnet form writes the owner id, type and name, then a permission count, then each
 * PermissionSet wrapped in the caller's context tag. Decode reads the same order. BACnetMaxSize
 * gives an upper bound for sizing a buffer before Encode.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII;
using SolreTra.Garvevex.Logging;

namespace SolreTra.GarvevexIII.Security
{
    [Serializable]
    [XmlRoot("securityRecord", Namespace = "http://solretra.com/GarvevexIII/2002/3/Core")]
    public class SecurityRecord
    {
        [XmlElement("ownerId")]
        public int OwnerId;

        [XmlElement()]
        public UserSecurityRecord UserSecurityRecord;

        [XmlElement("ownerType")]
        public string OwnerType;

        /// <summary>
        /// Not serialised to XML, but written and read in the BACnet form.
        /// </summary>
        [XmlIgnore] public string OwnerName;

        #region BACnet Encoding

        /// <summary>
        /// Adds up to 18 bytes, plus the variable parts added in BACnetMaxSize.
        /// </summary>
        private const int
            maxFixedSize = /*open*/ 2 + /*tag*/ 2 + /*OwnerId*/ 6 + /*close*/
                           2
                           + /*type*/ 3 + /*Name*/ 3; // sizes of fixed tags and unsigned ints for a security record;

        public SecurityRecord()
        {
        }

        public int BACnetMaxSize
        {
            get
            {
                var sz = maxFixedSize;
                sz += TaggedValue.CalculateSize(OwnerType);
                sz += TaggedValue.CalculateSize(OwnerName);
                // Each permission set adds its own maximum size. A missing record or permission
                // array adds nothing.
                if (UserSecurityRecord != null)
                    if (UserSecurityRecord.CategoryPermission != null)
                        foreach (var perm in UserSecurityRecord.CategoryPermission)
                            sz += perm.BACnetMaxSize;
                return sz;
            }
        }

        public void Encode(BACnetWriter wrtr, byte permissionTag)
        {
            wrtr.WriteUnsignedAP(OwnerId);
            wrtr.WriteStringAP(OwnerType);
            wrtr.WriteStringAP(OwnerName);
            // A null record or permission array is encoded as a count of 0 with no entries.
            var perms = UserSecurityRecord != null && UserSecurityRecord.CategoryPermission != null
                ? UserSecurityRecord.CategoryPermission
                : new PermissionSet[0];
            wrtr.WriteUnsignedAP(perms.Length);
            foreach (var perm in perms)
            {
                wrtr.WriteOpenCS(permissionTag);
                perm.Encode(wrtr);
                wrtr.WriteCloseCS(permissionTag);
            }
        }


 
        public void Decode(BACnetReader rdr, byte permissionTag)
        {
            OwnerId = (int) rdr.ReadUnsignedAP();
            OwnerType = rdr.ReadStringAP();
            OwnerName = rdr.ReadStringAP();
            var nPerms = rdr.ReadUnsignedAP();
            // With a count of 0, UserSecurityRecord is left as it was, not cleared.
            if (nPerms > 0)
            {
                UserSecurityRecord = new UserSecurityRecord();
                var permissions = new List<PermissionSet>();
                // Reading stops early at end of stream or when the next tag is not permissionTag.
                // The result can therefore hold fewer sets than the count, for example 1 of 3.
                for (var i = 0; i < nPerms && !rdr.EndOfStream && rdr.PeekAtTagNumber() == permissionTag; ++i)
                {
                    rdr.ReadOpenTag(permissionTag);
                    var permission = new PermissionSet();
                    permission.Decode(rdr);
                    permissions.Add(permission);
                    rdr.ReadCloseTag(permissionTag);
                }
                UserSecurityRecord.CategoryPermission = permissions.ToArray();
            }
        }

        #endregion
    }
}
