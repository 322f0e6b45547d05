/*
 * Represents an event view list that holds either EventViewListItem entries or an error result,
 * built through static factory methods or read back from a BACnet byte payload. The factories pick
 * between the error constructor and the list constructor, and CreateInitializedList supplies an
 * empty list. FromBACnetPayload creates a blank instance with the private parameterless
 * constructor and fills it through Decode, which reads a header and then a tag-0 item block or a
 * tag-9 error block.
 */
using System;
using System.Collections;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView;

namespace SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView
{
    public class EventViewList : ViewList
    {
        private EventViewList(ViewListTypeEnum listType, string id, GarvevexIII.Constants.Status errorCode, string errorString) :
            base(listType, id, errorCode, errorString)
        {
        }

        private EventViewList(ViewListTypeEnum listType, string id, int stdFilterCount, int custFilterCount, ArrayList items) :
            base(listType, id, stdFilterCount, custFilterCount, items)
        {
        }

        #region Constructors

        public EventViewList(ViewListTypeEnum listType, string id)
            : base(listType, id)
        {
        }

        private EventViewList()
            : base()
        {
        }

        #endregion

        #region Static Methods

        /// <summary>
        /// A shared constructor for creating a EventViewList object given the id and error code
        /// </summary>
        public static EventViewList CreateFromError(ViewListTypeEnum listType, string id, GarvevexIII.Constants.Status errStatus, string errString)
        {
            return new EventViewList(listType, id, errStatus, errString);
        }

        /// <summary>
        /// A shared constructor for creating a EventViewList object given an id and a list
        /// </summary>
        public static EventViewList CreateFromList(ViewListTypeEnum listType, string id, int stdFilterCount, int custFilterCount, ArrayList items)
        {
            return new EventViewList(listType, id, stdFilterCount, custFilterCount, items);
        }

        /// <summary>
        /// A shared constructor for creating an empty initialized EventViewList object given an id
        /// </summary>
        public static EventViewList CreateInitializedList(string id)
        {
            // An InitializedList starts with both filter counts at 0 and a new empty ArrayList, so
            // callers get a non-null item collection.
            return EventViewList.CreateFromList(ViewListTypeEnum.InitializedList, id, 0, 0, new ArrayList());
        }

        #endregion

        #region Implementation of IBACnetviewList

        public static byte[] ToBACnetPayload(object o)
        {
            ViewList list = o as ViewList;

            return list.Encode();
        }

        public new static object FromBACnetPayload(byte[] encodedBytes)
        {
            // The parameterless constructor leaves the fields unset; Decode below fills them.
            EventViewList viewList = new EventViewList();

            viewList.Decode(encodedBytes);

            return viewList;
        }

        public static object FromBACnetReplyPayload(byte[] encodedBytes)
        {
            return null;
        }

        public override void Decode(byte[] encodedBytes)
        {
            // Clearing first stops items from an earlier decode of the same instance mixing with
            // the new ones.
            items.Clear();

            BACnetReader reader = new BACnetReader(encodedBytes);

            // Header fields are read in a fixed order: list type, id, standard filter count, then
            // custom filter count.
            listType = (ViewListTypeEnum)reader.ReadEnumAP();
            id = reader.ReadStringAP();

            StandardFilterListCount = (int)reader.ReadUnsignedAP();
            CustomFilterListCount = (int)reader.ReadUnsignedAP();

            // Peeking leaves the tag unread so the matching ReadOpenTag can consume it; tag 0
            // carries items, tag 9 an error, and any other tag throws.
            switch (reader.PeekAtTagNumberCS())
            {
                case 0:
                    reader.ReadOpenTag(0);

                    // Items are read until a closing tag or the end of input; an opening tag 0
                    // directly followed by its close yields an empty list.
                    while (!reader.EndOfStream && !reader.PeekForClose())
                    {
                        EventViewListItem item = new EventViewListItem();

                        item.Decode(reader);

                        items.Add(item);
                    }

                    reader.ReadCloseTag(0);
                    break;
                case 9:
                    reader.ReadOpenTag(9);
                    err = GarvevexIII.CoreXmlDatatypes.error.Decode(reader);
                    reader.ReadCloseTag(9);
                    break;
                default:
                    throw new InvalidOperationException("Invalid tag in EventViewList Data");
            }
        }
        #endregion
    }
}
