using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView;
using System;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.AuditTrails;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.NotificationAndCollection.AuditTrails.RepositoryView
{
    /// <summary>
    /// Represents a single audit row for Audit List grid.
    /// </summary>
    public class AuditViewListItem : ViewListItem
    {
        #region Members

        // Represents an audit message that will be used for boxing actions and displaying message in message column.
        private AuditMsg auditMsg;

        #endregion Members

        #region Ctors

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditViewListItem"/> class.
        /// </summary>
        public AuditViewListItem()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditViewListItem"/> class.
        /// </summary>
        /// <param name="uniqueIdentifier">The unique identifier.</param>
        public AuditViewListItem(string uniqueIdentifier)
            : base(uniqueIdentifier)
        {
            // Intentionally left blank
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditViewListItem"/> class.
        /// </summary>
        /// <param name="uniqueIdentifier">The unique identifier.</param>
        /// <param name="annotationCount">The annotation count.</param>
        /// <param name="state">The state.</param>
        /// <param name="result">The result.</param>
        /// <param name="uiState">State of the UI item.</param>
        public AuditViewListItem(string uniqueIdentifier, AnnotationCountEnum annotationCount, StateEnum state, ResultEnum result, UIItemStateEnum uiState)
            : base(uniqueIdentifier, result, state, annotationCount)
        {
            // The base constructor does not take the UI state, so it is set here after the base
            // has run.
            this.UIItemState = uiState;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditViewListItem"/> class.
        /// </summary>
        /// <param name="uniqueIdentifier">The unique identifier.</param>
        /// <param name="annotationCount">The annotation count.</param>
        /// <param name="state">The state.</param>
        /// <param name="result">The result.</param>
        /// <param name="uiState">State of the UI item.</param>
        /// <param name="auditMsg">The audit MSG.</param>
        public AuditViewListItem(string uniqueIdentifier, AnnotationCountEnum annotationCount, StateEnum state, ResultEnum result,
            UIItemStateEnum uiState, AuditMsg auditMsg)
            : this(uniqueIdentifier, annotationCount, state, result, uiState)
        {
            this.Audit = auditMsg;
        }

        #endregion Ctors

        #region Encoding/Decoding Constants 
        // BACnet context tag specification for audit view item elements
        private const byte ItemTag = 0;
        /// <summary>
        /// Optional nested section; its presence in the encoded bytes signals that an AuditMsg
        /// follows.
        /// </summary>
        private const byte AuditTag = 1;

        // The largest possible fixed sizes of all elements combined, encodingType=1, offlineTypeType=1,sortKeyIndex=1, UtcOffset=1
        // Audit Item context tag =1 encoded with 2 bytes
        private const int MaxFixedSize = 12;

        #endregion Encoding/Decoding Constants 

        #region Properties

        /// <summary>
        /// Gets the audit MSG.
        /// </summary>
        public AuditMsg Audit
        {
            get
            {
                return this.auditMsg;
            }
            set
            {
                this.auditMsg = value;
            }
        }

        #endregion Properties

        #region Base Overrides 

        /// <summary>
        /// Gets the previous state.
        /// </summary>
        /// <returns>Previous State</returns>
        public override StateEnum GetPreviousState()
        {
            // Every known state maps back to Normal, and only Unknown maps to itself.
            if (this.State == StateEnum.Unknown)
                return StateEnum.Unknown;
            else
                return StateEnum.Normal;
        }

        /// <summary>
        /// Compares the given audit list item to the current audit list item
        /// </summary>
        /// <param name="obj">another audit list item needs to be compared with</param>
        /// <returns>-1,0,1</returns>
        public override int CompareTo(object obj)
        {
            AuditViewListItem otherItem = obj as AuditViewListItem;

            // A null argument and an argument of another type both produce this exception.
            if (otherItem == null)
            {
                throw new ArgumentNullException("Object passed in must be an instance of AuditViewListItem.");
            }
            int retVal = 0;

            // Compare Creation Timestamp in descending order so that most current is at the first
            if (this.Audit != null && otherItem.Audit != null)
                retVal = this.Audit.CreationTimestamp.UtcDateTime.CompareTo(otherItem.Audit.CreationTimestamp.UtcDateTime);
            if (retVal != 0)
                return -retVal;

            AuditMsg currentItemAudit = this.Audit;
            AuditMsg otherItemAudit = otherItem.Audit;

            // Ties on the timestamp fall back to AuditId in ascending order.
            if (currentItemAudit != null && otherItemAudit != null)
            {
                retVal = currentItemAudit.AuditId.CompareTo(otherItemAudit.AuditId);
            }
            return retVal;
        }

        /// <summary>
        /// Clones the list item.
        /// </summary>
        /// <param name="shallowCopy">The shallow copy.</param>
        /// <returns>Returns AuditViewListItem cloned object.</returns>
        public override ViewListItem Clone(bool shallowCopy)
        {
            // The "shallow" clone omits the AuditMsg, while the other branch shares the same
            // AuditMsg reference instead of copying it.
            if (shallowCopy)
            {
                return new AuditViewListItem(this.UniqueIdentifier, this.AnnotationCount, this.State,
                this.Result, this.UIItemState);
            }
            else
            {
                return new AuditViewListItem(this.UniqueIdentifier, this.AnnotationCount, this.State,
                    this.Result, this.UIItemState, this.Audit);
            }
        }

        #endregion Base Overrides 

        #region Encoding/Decoding

        /// <summary>
        /// Gets worse-case encoded size in bytes.
        /// </summary>
        /// <returns>Worst case bytes</returns>
        public override int GetBACnetMaxSize()
        {
            int size = AuditViewListItem.MaxFixedSize;

            size += TaggedValue.CalculateSize(this.UniqueIdentifier);
            // Adds only the tag bytes and not the size of the audit message, so the estimate is
            // below the real size when an audit is present.
            if (this.auditMsg != null)
            {
                // Add one more byte for tag nunmber for audit and one byte for BACNet length
                size += 1 + 1;
            }

            return size;
        }

        /// <summary>
        /// Encodes the audit list item to BACnet.
        /// </summary>
        /// <param name="wrtr">BACnet writer</param>
        public override void Encode(BACnetWriter wrtr)
        {
            BACnetWriter writer = wrtr;
            // The field order must match Decode exactly, because the fields are read back by
            // position inside ItemTag.
            writer.WriteOpenCS(ItemTag);

            writer.WriteStringAP(UniqueIdentifier);
            writer.WriteEnumAP(Result);
            writer.WriteEnumAP(State);
            writer.WriteEnumAP(UIItemState);
            writer.WriteEnumAP(AnnotationCount);

            if (this.auditMsg != null)
            {
                writer.WriteOpenCS(AuditTag);
                this.auditMsg.Encode(writer);
                writer.WriteCloseCS(AuditTag);
            }

            writer.WriteCloseCS(ItemTag);
        }

        /// <summary>
        /// Decodes the audit list item from BACnet.
        /// </summary>
        /// <param name="rdr">BACnet Reader</param>
        public override void Decode(BACnetReader rdr)
        {
            BACnetReader reader = rdr;
            reader.ReadOpenTag(ItemTag);

            UniqueIdentifier = reader.ReadStringAP();
            Result = (ResultEnum)reader.ReadEnumAP();
            State = (StateEnum)reader.ReadEnumAP();
            UIItemState = (UIItemStateEnum)reader.ReadEnumAP();
            AnnotationCount = (AnnotationCountEnum)reader.ReadEnumAP();

            // The audit section is optional; items encoded without one decode with a null Audit.
            if (reader.PeekAtTagNumber() == AuditTag)
            {
                reader.ReadOpenTag(AuditTag);
                this.auditMsg = new AuditMsg();
                this.auditMsg.Decode(reader);
                reader.ReadCloseTag(AuditTag);
            }

            reader.ReadCloseTag(ItemTag);
        }
        #endregion Encoding/Decoding
    }
}
