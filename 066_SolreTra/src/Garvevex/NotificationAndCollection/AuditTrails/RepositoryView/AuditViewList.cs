using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView;
using SolreTra.GarvevexIII.Constants;
using System;

namespace SolreTra.Garvevex.NotificationAndCollection.AuditTrails.RepositoryView
{
    /// <summary>
    /// ViewList for Audit data
    /// </summary> 
    public class AuditViewList : ViewList
    {
        // BACnet context tags for the list and error sections
        private const byte ListTag = 0;
        /// <summary>
        /// Context tag that marks an error payload in place of the item list; Decode branches on
        /// whichever of the two tags comes first.
        /// </summary>
        private const byte ErrorTag = 9;

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditViewList" /> class for createing a list from error.
        /// </summary>        
        /// <param name="listType">The type of list .</param>
        /// <param name="id">The identifier.</param>
        /// <param name="statusCode">The status code.</param>
        /// <param name="errorString">The error string.</param>
        AuditViewList(ViewListTypeEnum listType, string id, Status statusCode, String errorString)
            :
                base(listType, id, statusCode, errorString)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AuditViewList" /> class for creating a list.
        /// </summary>       
        /// <param name="listType">Type of the list.</param>
        /// <param name="id">The identifier.</param>        
        /// <param name="stdFilterCount">The standard filter count.</param>
        /// <param name="custFilterCount">The custom filter count.</param>
        /// <param name="items">The items.</param>
        AuditViewList(ViewListTypeEnum listType, string id, int stdFilterCount, int custFilterCount, System.Collections.ArrayList items)
            :
                base(listType, id, stdFilterCount, custFilterCount, items)
        {
        }

        /// <summary>
        /// Prevents a default instance of the <see cref="AuditViewList"/> class from being created.
        /// </summary>
        private AuditViewList()
        {
        }

        /// <summary>
        /// Creates a view list from error.
        /// </summary>
        /// <param name="listType">The type of list.</param>
        /// <param name="id">The id.</param>
        /// <param name="errStatus">The error status.</param>
        /// <param name="errString">The error string.</param>
        /// <returns>ViewList instance for the given error</returns>
        public static AuditViewList CreateFromError(ViewListTypeEnum listType, string id, Status errStatus, string errString)
        {
            // Used for a failed query: the list then carries an error in place of items.
            return new AuditViewList(listType, id, errStatus, errString);
        }

        /// <summary>
        /// Creates a view list.
        /// </summary>
        /// <param name="listType">Type of the list.</param>
        /// <param name="id">The id.</param>
        /// <param name="stdFilterCount">The standard filter count.</param>
        /// <param name="custFilterCount">The custom filter count.</param>
        /// <param name="items">The items.</param>
        /// <returns>ViewList instance for the given audits</returns>
        public static AuditViewList CreateFromList(ViewListTypeEnum listType, string id, int stdFilterCount, int custFilterCount,
            System.Collections.ArrayList items)
        {
            return new AuditViewList(listType, id, stdFilterCount, custFilterCount, items);
        }

        /// <summary>
        /// Creates the initialized list.
        /// </summary>
        /// <param name="id">The unique identifier.</param>
        /// <returns></returns>
        public static AuditViewList CreateInitializedList(string id)
        {
            // Starts as an InitializedList with zero filter counts and an empty, non-null item
            // list.
            return CreateFromList(ViewListTypeEnum.InitializedList, id, 0, 0, new System.Collections.ArrayList());
        }

        /// <summary>
        /// Encodes the given audit list view to BACnet.
        /// </summary>
        /// <param name="o">View List to be encoded</param>
        /// <returns>Encoded bytes</returns>
        public static byte[] ToBACnetPayload(object o)
        {
            ViewList viewList = o as ViewList;
            // Throws NullReferenceException when o is not a ViewList, because the as-cast yields
            // null.
            return viewList.Encode();
        }

        /// <summary>
        /// Decodes the given Audit View list from BACnet bytes.
        /// </summary>
        /// <param name="encodedBytes">Encoded bytes</param>
        /// <returns>View List</returns>
        public static AuditViewList FromBACnetPayload(byte[] encodedBytes)
        {
            AuditViewList viewList = new AuditViewList();
            viewList.Decode(encodedBytes);
            return viewList;
        }

        /// <summary>
        /// Decodes the given Audit View list from BACnet bytes.
        /// </summary>
        /// <param name="encodedBytes">Encoded bytes</param>
        /// <returns>View List</returns>
        public static object FromBACnetReplyPayload(byte[] encodedBytes)
        {
            // Always returns null; the reply payload is never decoded here.
            return null;
        }

        /// <summary>
        /// Decodes the view list from BACnet.
        /// </summary>
        /// <param name="encodedBytes">Encoded bytes.</param>
        public override void Decode(byte[] encodedBytes)
        {
            // Clearing first lets one instance be decoded again without keeping items from the
            // previous payload.
            items.Clear();

            BACnetReader reader = new BACnetReader(encodedBytes);

            // The header fields are read in a fixed order that must match what Encode writes.
            listType = (ViewListTypeEnum)reader.ReadEnumAP();
            id = reader.ReadStringAP();
            this.StandardFilterListCount = (int)reader.ReadUnsignedAP();
            this.CustomFilterListCount = (int)reader.ReadUnsignedAP();

            // Exactly one of the list or error sections must follow the header; any other tag
            // throws InvalidOperationException.
            switch (reader.PeekAtTagNumberCS())
            {
                case ListTag:
                    reader.ReadOpenTag(ListTag);
                    // An empty list is valid: when the open tag is followed directly by the close
                    // tag, no items are added.
                    while (!reader.EndOfStream && !reader.PeekForClose())
                    {
                        AuditViewListItem viewListItem = new AuditViewListItem();
                        viewListItem.Decode(reader);
                        items.Add(viewListItem);
                    }
                    reader.ReadCloseTag(ListTag);
                    break;

                case ErrorTag:
                    reader.ReadOpenTag(ErrorTag);

                    // Decode error
                    this.err = GarvevexIII.CoreXmlDatatypes.error.Decode(reader);
                    reader.ReadCloseTag(ErrorTag);
                    break;

                default:
                    throw new InvalidOperationException("Invalid tag in AuditViewList Data");
            }
        }
    }
}
