using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using System;
using System.Collections;
using System.Data.SqlTypes;
using System.Diagnostics;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView
{
    /// <summary>
    /// The class that represents ViewList.
    /// </summary>
    /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/*'/>
    public class ViewList
    {
        /// <summary>
        /// Set to local time in every constructor for diagnostic purposes; it is not encoded.
        /// </summary>
        public DateTime DiagInfoCreationDate;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ListType/*'/>
        protected ViewListTypeEnum listType;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ID/*'/>
        protected string id;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/URI/*'/>
        protected string uri;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/Items/*'/>
        protected ArrayList items;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/Error/*'/>
        protected error err;

        private int standardFilterListCount;
        private int customFilterListCount;

        // BACnet tag values.
        protected const byte ListTag = 0;
        /// <summary>
        /// The list body and the error body use different context tags, so a reader can tell which
        /// one follows the header.
        /// </summary>
        protected const byte ErrorTag = 9;

        // Max size of fixed-sized elements in bytes.
        protected const int MaxFixedSize = 15;

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ListType/*'/>
        public ViewListTypeEnum ListType
        {
            get { return listType; }
            set { listType = value; }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ID/*'/>
        public string Id
        {
            get { return id; }
            set { id = value; }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/Items/*'/>
        public ArrayList Items
        {
            get { return items; }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/Error/*'/>
        public error Error
        {
            get { return err; }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/StandardFilterListCount/*'/>
        public int StandardFilterListCount
        {
            set
            {
                standardFilterListCount = value;
                // Negative counts are clamped to 0, because they are later written as unsigned
                // values.
                if (standardFilterListCount < 0)
                    standardFilterListCount = 0;
            }
            get { return standardFilterListCount; }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/CustomFilterListCount/*'/>
        public int CustomFilterListCount
        {
            set
            {
                customFilterListCount = value;
                if (customFilterListCount < 0)
                    customFilterListCount = 0;
            }
            get { return customFilterListCount; }
        }

        /// <overloads>
        /// Initializes a new instance of the ViewList class.
        /// </overloads>
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ctor/overload[1]/*'/>
        public ViewList()
        {
            items = new ArrayList();
            DiagInfoCreationDate = DateTime.Now;
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ctor/overload[2]/*'/>
        /// <param name="listType">One of the ViewListTypeEnums.</param>
        /// <param name="id">The id of the view.</param>
        public ViewList(ViewListTypeEnum listType, string id) : this(listType, id, string.Empty) { }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ctor/overload[3]/*'/>
        /// <param name="listType">One of the ViewListTypeEnums.</param>
        /// <param name="id">The id of the view.</param>
        /// <param name="uri">The uri that identifies the nav tree node.</param>
        public ViewList(ViewListTypeEnum listType, string id, string uri) : this(listType, id, uri, 0, 0, new ArrayList()) { }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ctor/overload[4]/*'/>
        /// <param name="listType">One of the ViewListTypeEnums.</param>
        /// <param name="id">The id of the view.</param>
        /// <param name="stdFilterCount">The standard filter list count.</param>
        /// <param name="custFilterCount">The custom filter list count.</param>
        /// <param name="items">Array containing items for the list.</param>
        public ViewList(ViewListTypeEnum listType, string id, int stdFilterCount, int custFilterCount, ArrayList items) : this(listType, id, string.Empty, stdFilterCount, custFilterCount, items) { }

        // Main constructor.  
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ctor/overload[5]/*'/>
        /// <param name="listType">One of the ViewListTypeEnums.</param>
        /// <param name="id">The id of the view.</param>
        /// <param name="uri">The uri that identifies the nav tree node.</param>
        /// <param name="stdFilterCount">The standard filter list count.</param>
        /// <param name="custFilterCount">The custom filter list count.</param>
        /// <param name="items">Array containing items for the list.</param>
        private ViewList(ViewListTypeEnum listType, string id, string uri, int stdFilterCount, int custFilterCount, ArrayList items)
        {
            // Items must be a real list since BACnetMaxSize and Encode iterate it without a null
            // check.
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }

            this.listType = listType;
            this.id = id;
            this.uri = uri;
            // The constructor stores counts directly, so negative values passed here bypass the
            // clamping done by the setters.
            standardFilterListCount = stdFilterCount;
            customFilterListCount = custFilterCount;
            // The caller's list is kept by reference, not copied; later changes to it show up in
            // this view.
            this.items = items;
            DiagInfoCreationDate = DateTime.Now;
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ctor/overload[6]/*'/>
        /// <param name="listType">One of the possible viewListTypeEnums.</param>
        /// <param name="id">The id of the view.</param>
        /// <param name="errorCode">The error code encountered.</param>
        /// <param name="errorString">Additional diagnostic information.</param>
        public ViewList(ViewListTypeEnum listType, string id, Status errorCode, string errorString) : this(listType, id, new error(errorCode, errorString)) { }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/ctor/overload[7]/*'/>
        /// <param name="listType">One of the possible viewListTypeEnums.</param>
        /// <param name="id">The id of the view.</param>
        /// <param name="err">The error encountered.</param>
        public ViewList(ViewListTypeEnum listType, string id, error err)
        {
            // An error list must carry an error object, since Encode writes the error body
            // whenever err is not null.
            if (err == null)
            {
                throw new ArgumentNullException("err");
            }

            // An error list still gets an empty item list so Items and BACnetMaxSize work on it.
            items = new ArrayList();
            this.listType = listType;
            this.id = id;
            this.err = err;
            DiagInfoCreationDate = DateTime.Now;
        }

        /// <summary>
        /// Get the implementation stack trace.
        /// </summary>
        private static string GetStackTrace()
        {
            var stackTrace = new StackTrace(true);
            return stackTrace.ToString();
        }

        //------------------------
        // Encoders
        //------------------------

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/BACnetMaxSize/*'/>
        /// <returns>Maximum size, in bytes, of the encoded this.</returns>
        public int BACnetMaxSize
        {
            get
            {
                int max = MaxFixedSize;
                // The estimate leaves out the error body, so the stream may have to grow when an
                // error is encoded.
                max += TaggedValue.CalculateSize(id);
                for (int i = 0; i < items.Count; i++)
                {
                    // Every item must derive from ViewListItem or this cast throws.
                    var item = (ViewListItem)items[i];
                    max += item.GetBACnetMaxSize();
                }
                return max;
            }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/Encode/*'/>
        /// <returns>The BACnet encoding of this.</returns>
        public byte[] Encode()
        {
            // The max size is only an initial capacity; MemoryStream grows if the estimate is too
            // low.
            var stream = new System.IO.MemoryStream(BACnetMaxSize);
            var wrtr = new BACnetWriter(stream);

            // Encode list type, id and filter list counts.
            wrtr.WriteEnumAP(listType);
            wrtr.WriteStringAP(id);
            wrtr.WriteUnsignedAP(standardFilterListCount);
            wrtr.WriteUnsignedAP(customFilterListCount);

            // Exactly one of the item list or the error is written, never both.
            if (err == null)
            {
                // Encode list items.
                wrtr.WriteOpenCS(ListTag);
                for (int i = 0; i < items.Count; ++i)
                {
                    ((ViewListItem)items[i]).Encode(wrtr);
                }
                wrtr.WriteCloseCS(ListTag);
            }
            else
            {
                wrtr.WriteOpenCS(ErrorTag);
                err.Encode(wrtr);
                wrtr.WriteCloseCS(ErrorTag);
            }

            // ToArray returns only the bytes written, not the unused spare capacity.
            return stream.ToArray();
        }

        //------------------------
        // Decoders
        //------------------------

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewList"]/Decode/*'/>
        /// <param name="encodedBytes">The encoded byte array to decode.</param>
        public virtual void Decode(byte[] encodedBytes) { }
    }
}
