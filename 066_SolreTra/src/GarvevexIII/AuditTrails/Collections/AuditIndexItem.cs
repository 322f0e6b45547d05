using System.IO;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails.Collections
{
    /// <summary>
    /// This class is used by the AuditTrailLocalMgr, AuditTrailInterMgr, and
    /// AuditTrailDetailMgr to help manage Audit Items in an AuditLog.
    /// </summary>
    [System.Serializable]
    public sealed class AuditIndexItem : System.IComparable
    {
        #region Member Data

        /// <summary>
        /// An unique Id that's equal to the UniqueIdentifier of the
        /// associated AuditMsg item that is stored in the audit trail manager.
        /// </summary>
        public readonly string UniqueIdentifier;

        /// <summary>
        /// The timestamp of when the associated AuditMsg was created.
        /// (This value is unique to the audit trail when used in
        /// determining comparison)
        /// </summary>
        public readonly TimeStamp CreationTimestamp;

        /// <summary>
        /// The user who did the operation that created the event.
        /// </summary>
        public readonly string User;

        /// <summary>
        /// The XmlEnum representing the AuditTrail message Class
        /// type.
        /// </summary>
        public readonly XmlEnum ClassEnum;

        /// <summary>
        /// Flag indicating if the Audit was forwarded.
        /// </summary>
        public bool Forwarded;

        /// <summary>
        /// Flag indicating the result, success/failure/unknown.
        /// </summary>
        public ResultEnum Result;

        /// <summary>
        /// Flag that indicates if the Audit is in a normal, offNormal state.
        /// </summary>
        public StateEnum State;

        /// <summary>
        /// Flag that indicates the number of annotations for the AuditRecord
        /// NoAnnotations and AnnotationId both indicate no annotations
        /// MultipleAnnotations represents multiple annotations
        /// SingleAnnotation represents a single annotation which is needed
        /// to support filtering and searching for audits with a single annotation which
        /// the server does not maintain information about.
        /// </summary>
        public AnnotationCountEnum AnnotationCount;

        #endregion

        #region Public API

        /// <summary>
        /// The readonly fields keep their default values, and nothing can assign them after
        /// construction.
        /// </summary>
        public AuditIndexItem()
        {
        }

        /// <summary>
        /// Constructor for class, the audit ptr passed in is valid for the life of the object.
        /// </summary>
        /// <param name="anAudit"></param>
        public AuditIndexItem(AuditMsg anAudit) : this(
            anAudit.UniqueIdentifier,
            anAudit.CreationTimestamp,
            anAudit.User,
            anAudit.ClassEnum.e)
        {
        }

        public AuditIndexItem(
            string uniqueIdentifier,
            TimeStamp creationTimestamp,
            string user,
            XmlEnum classEnum)
        {
            this.UniqueIdentifier = uniqueIdentifier;
            this.CreationTimestamp = creationTimestamp;
            this.User = user;
            this.ClassEnum = classEnum;

            // A new entry starts as not forwarded, Ok, Normal and unannotated, whatever the source
            // AuditMsg holds.
            Forwarded = false;
            Result = ResultEnum.Ok;
            State = StateEnum.Normal;
            AnnotationCount = AnnotationCountEnum.NoAnnotations;
        }

        /// <summary>
        /// Constructor for class
        /// </summary>
        public AuditIndexItem(BinaryReader reader)
        {
            // The read order must match Save field for field. A stream written with one order
            // cannot be read with another.
            this.UniqueIdentifier = StringUtility.RestoreString(reader);
            this.CreationTimestamp = TimeStamp.Restore(reader);

            this.User = StringUtility.RestoreString(reader);
            this.ClassEnum = new XmlEnum();
            ClassEnum.Restore(reader);

            Forwarded = reader.ReadBoolean();
            // The enums are stored as Int32 values, so renumbering a member changes how existing
            // streams are read back.
            Result = (ResultEnum)reader.ReadInt32();
            State = (StateEnum)reader.ReadInt32();
            AnnotationCount = (AnnotationCountEnum)reader.ReadInt32();
        }

        /// <summary>
        /// Write out the IndexItem to file to be restored later
        /// </summary>
        public void Save(BinaryWriter writer)
        {
            StringUtility.SaveString(UniqueIdentifier, writer);
            TimeStamp.Save(CreationTimestamp, writer);
            StringUtility.SaveString(User, writer);
            ClassEnum.Save(writer);

            // The flags follow the identifying fields in a fixed order of one bool and three Int32
            // values.
            writer.Write(Forwarded);
            writer.Write((int)Result);
            writer.Write((int)State);
            writer.Write((int)AnnotationCount);
        }

        #endregion

        #region Comparison Methods

        /// <summary>
        /// Comparison, used for sorting.
        /// </summary>
        int System.IComparable.CompareTo(object obj)
        {
            // Sorts newest first. A later UTC creation time gives -1, and an equal or earlier time
            // gives 1, so this never returns 0. Two items with the same timestamp each report
            // themselves as greater than the other.
            AuditIndexItem rhs = (AuditIndexItem)obj;

            if (this.CreationTimestamp.UtcDateTime > rhs.CreationTimestamp.UtcDateTime)
            {
                return -1;
            }

            return 1;
        }
        /// <summary>
        /// Provide a unique Hash Code value used for indexing
        /// </summary>
        /// <returns>unique hash code for the Audit Index Item</returns>
        public override int GetHashCode()
        {
            // Only the identifier is hashed. Items that compare equal share it, and changing the
            // mutable flags leaves the hash code unchanged.
            return UniqueIdentifier.GetHashCode();
        }

        /// <summary>
        /// Every field counts here, including the mutable flags. Two index entries for the same
        /// audit differ once one is forwarded or annotated.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (null == obj)
            {
                return false;
            }

            if (GetType() != obj.GetType())
            {
                return false;
            }

            AuditIndexItem rhs = (AuditIndexItem)obj;

            // Compare Unique Identifier
            if (!this.UniqueIdentifier.Equals(rhs.UniqueIdentifier))
            {
                return false;
            }

            // Compare User
            if (!this.User.Equals(rhs.User))
            {
                return false;
            }

            // Compare the creation timestamp
            if (!this.CreationTimestamp.Equals(rhs.CreationTimestamp))
            {
                return false;
            }

            // Compare the XmlEnum
            if (!this.ClassEnum.Equals(rhs.ClassEnum))
            {
                return false;
            }

            // Compare Forwarded
            if (!this.Forwarded.Equals(rhs.Forwarded))
            {
                return false;
            }

            // Compare Result
            if (!this.Result.Equals(rhs.Result))
            {
                return false;
            }

            // Compare State
            if (!this.State.Equals(rhs.State))
            {
                return false;
            }

            // Compare Annotation count
            if (!this.AnnotationCount.Equals(rhs.AnnotationCount))
            {
                return false;
            }
            return true;
        }

        public static bool operator ==(AuditIndexItem lhs, AuditIndexItem rhs)
        {
            // Object.Equals treats two nulls as equal and one null as unequal before it calls
            // Equals, so either side may be null.
            return System.Object.Equals(lhs, rhs);
        }

        public static bool operator !=(AuditIndexItem lhs, AuditIndexItem rhs)
        {
            return !(lhs == rhs);
        }

        public static bool operator <(AuditIndexItem lhs, AuditIndexItem rhs)
        {
            // A forwarded item is always less than an unforwarded one, whatever their times. The
            // timestamp only decides between items with the same Forwarded flag, and there the
            // older item is less.
            if ((lhs.Forwarded == true) && (rhs.Forwarded == false))
            {
                return true;
            }
            else if ((lhs.Forwarded == false) && (rhs.Forwarded == true))
            {
                return false;
            }
            return lhs.CreationTimestamp.UtcDateTime < rhs.CreationTimestamp.UtcDateTime;
        }

        public static bool operator >(AuditIndexItem lhs, AuditIndexItem rhs)
        {
            // This is the plain negation of <, so it is also true when the timestamps are equal
            // and both flags match.
            return !(lhs < rhs);
        }

        #endregion
    }
}
