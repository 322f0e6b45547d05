#region USING DIRECTIVES

using System;
using System.Collections;
using System.Text;
using System.IO;
using System.Security;
using SolreTra.Garvevex.BACnet;
using log4net;

#endregion


namespace SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView
{
    /// <summary>
    /// Describes the filter set, paging and register file for inbound Alarm subscriptions.
    /// </summary>
    public class ViewRegistrationMessage
    {
        #region CONST, READONLY, STATIC MEMBERS

        // Default to a reasonably high page size.
        const int DefaultPageSize = 1000;

        // Smallest buffer size requested by a client.
        const int DefaultBufferSize = 500;

        #endregion

        #region MEMBER VARIABLES

        /// <summary>
        /// Zero-based or one-based numbering is not fixed here; the value is carried through encode
        /// and decode unchanged.
        /// </summary>
        uint page;

        /// <summary>
        /// Never zero after construction or decode, because the PageSize setter replaces zero with
        /// DefaultPageSize; negative values are kept as given.
        /// </summary>
        int size;

        string id;
        string uri;

        uint taskId;

        /// <summary>
        /// Keyed by the filter's uint Type, so at most one filter per type; Decode throws on a
        /// duplicate type because Hashtable.Add rejects repeated keys.
        /// </summary>
        Hashtable filters;


        //track how long this object sits on the queue
        public DateTime diagInfoListRequestDate;

        #endregion


        #region CTOR 

        /// <summary>
        /// Initializes a new instance of the ViewRegistrationMessage class.
        /// </summary>
        public ViewRegistrationMessage() :
            this(0, string.Empty, string.Empty, 0)
        { }

        /// <summary>
        /// Initializes a new instance of the ViewRegistrationMessage class.
        /// </summary>
        public ViewRegistrationMessage(uint page, string id, string uri, uint taskId) :
            this(page, DefaultPageSize, id, uri, taskId)
        { }

        /// <summary>
        /// Initializes a new instance of the ViewRegistrationMessage class.
        /// </summary>
        public ViewRegistrationMessage(uint page, int pageSize, string id, string uri, uint taskId)
        {
            this.page = page;
            // Goes through the property rather than the field so a pageSize of 0 becomes
            // DefaultPageSize (1000).
            PageSize = pageSize;
            this.id = id;
            this.uri = uri;
            this.taskId = taskId;
            filters = new Hashtable();
        }

        #endregion

        #region PROPERTIES

        /// <summary>
        /// Gets an identifier of the page to retrieve.  
        /// </summary>
        public uint Page
        {
            get { return page; }
            set { page = value; }
        }

        /// <summary>
        /// Gets the number of records to return per page.
        /// </summary>
        public int PageSize
        {
            get { return size; }
            set
            {
                size = value;
                // Zero means "use the default", so a client sending 0 gets 1000 records per page
                // and BufferSize becomes 500.
                if (size == 0)
                {
                    size = DefaultPageSize;
                }
            }
        }

        /// <summary>
        /// Gets the id of the GUI (client) sending the message.
        /// </summary>
        public string Id
        {
            get { return id; }
            set { id = value; }
        }

        /// <summary>
        /// Gets the uri of the object.
        /// </summary>
        public string Uri
        {
            get { return uri; }
            set { uri = value; }
        }

        /// <summary>
        /// Gets the identifier of the task.
        /// </summary>
        public uint TaskId
        {
            get { return taskId; }
            set { taskId = value; }
        }

        /// <summary>
        /// Gets the size of the buffer on the client side that will receive the record.
        /// </summary>
        public int BufferSize
        {
            // Ask for records in batches[buffer size = page size / 2] to begin with.
            get
            {
                // Half the page size, floored at DefaultBufferSize: size 1000 gives 500, size 4000
                // gives 2000, size 10 gives 500. Integer division truncates, so size 1001 also
                // gives 500.
                if (size/2 < DefaultBufferSize)
                {
                    return DefaultBufferSize;
                }
                else
                {                   
                    return size/2;
                }
            }
        }

        /// <summary>
        /// Gets the collection of filter criteria.
        /// </summary>
        public Hashtable Filters
        {
            get { return filters; }
        }

        /// <summary>
        /// Gets the <see cref="ViewRegistrationFilter"/>for a particular filter criteria.
        /// </summary>
        public ViewRegistrationFilter this[uint type]
        {
            get
            {
                // Any failure while looking up or casting the entry is reported as
                // ArgumentOutOfRangeException naming the key; a missing key is not an error and
                // returns null.
                try
                {
                    if (filters.ContainsKey(type))
                    {
                        return (ViewRegistrationFilter)filters[type];
                    }
                    else
                    {
                        return (ViewRegistrationFilter)null;
                    }
                }
                catch(Exception)
                {
                    throw new ArgumentOutOfRangeException("Incorrect Key value: " + type);
                }
            }
        }

        #endregion

        #region HELPER FUNCTIONS

        /// <summary>
        /// Determines whether the specified <see cref="ViewRegistrationMessage"/> is equal to the current <see cref="ViewRegistrationMessage"/>.
        /// </summary>
        /// <param name="viewRegistrationMessage">The <see cref="ViewRegistrationMessage"/> to compare with the current <see cref="T:System.Object"/>.</param>
        /// <returns>true if the specified <see cref="ViewRegistrationMessage"/> is equal to the current <see cref="ViewRegistrationMessage"/>; otherwise, false.</returns>
        public bool IsEqualTo(ViewRegistrationMessage viewRegistrationMessage)
        {
            // Check id
            if (id != viewRegistrationMessage.Id)
            {
                return false;
            }

            // PageSize is not compared, so two messages that differ only in page size count as
            // equal.
            if (page != viewRegistrationMessage.Page)
            {
                return false;
            }

            // Check uri
            if (uri != viewRegistrationMessage.Uri)
            {
                return false;
            }

            // Check task id
            if (taskId != viewRegistrationMessage.TaskId)
            {
                return false;
            }

            // Check number of filters
            if (filters.Count != viewRegistrationMessage.Filters.Count)
            {
                // Matching counts plus a match for every local filter means both sets hold the
                // same filter types, since keys are unique within each table.
                return false;
            }

            // Check filters
            foreach (ViewRegistrationFilter filter in this.Filters.Values)
            {
                // Get the filter with the same type from the comparing message
                ViewRegistrationFilter otherFilter = (ViewRegistrationFilter)viewRegistrationMessage.Filters[filter.Type];
                if (otherFilter == null)
                {
                    return false;
                }

                // Check to see if the filters are equal
                if (!filter.IsEqualTo(otherFilter))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Converts message to string.
        /// </summary>
        /// <returns>String representation of the message.</returns>
        public override string ToString()
        {
            StringBuilder moreInfo = new StringBuilder();

            // Filter entries follow the header with no separator before the first one; Hashtable
            // order is not defined, so the filter order can change from run to run.
            moreInfo.Append(string.Format("ViewRegistration id: [{0}], page: [{1}], uri: [{2}] with [{3}] filters", id, page, uri, filters.Count));
            ViewRegistrationFilter filter = null;
            IDictionaryEnumerator iter = filters.GetEnumerator();
            while (iter.MoveNext())
            {
                filter = ((ViewRegistrationFilter)(iter.Value));
                moreInfo.Append("Filter info: " + filter.ToString() + "\n");
            }

            return moreInfo.ToString();
        }
        #endregion

        #region Encoding and Decoding Related

        /// <summary>
        /// Convert the given view registration to xml format
        /// </summary>
        /// <returns>XML in string format</returns>
        public string ToXml()
        {
            return ToXml(0);
        }

        /// <summary>
        /// Convert the given view registration to xml format
        /// </summary>
        /// <param name="rootIndent">root level indentation</param>
        /// <returns>XML in string format</returns>
        public string ToXml(int rootIndent)
        {
            StringBuilder xmlString = new StringBuilder();
            xmlString.Append(' ', rootIndent);
            // The uri and id are XML-escaped, so quotes or angle brackets in them keep the markup
            // well formed.
            xmlString.Append(String.Format("<ViewRegistration uri=\"{0}\" id=\"{1}\" page=\"{2}\">\r\n", SecurityElement.Escape(uri), SecurityElement.Escape(id), page));

            IDictionaryEnumerator enumerator = filters.GetEnumerator();
            while (enumerator.MoveNext())
            {
                ViewRegistrationFilter filter = (ViewRegistrationFilter)enumerator.Value;
                // Each filter line gets Indent spaces here as well as rootIndent + Indent passed
                // to the filter, so nested lines carry both.
                xmlString.Append(' ', Indent);
                xmlString.Append(filter.ToXml(rootIndent + Indent));
            }

            xmlString.Append("</ViewRegistration>\r\n");

            return xmlString.ToString();
        }
        // Indentation for formatting of nested strings
        const int Indent = 2;

        // The indent character.
        const char IndentChar = ' ';

        // BACnet context tags            
        const int filtersTag = 0;

        // The largest possible fixed sizes of all the fixed parameters combined
        // (page, size, taskId) = 3 * maxNumSize = 15
        const int maxFixedSize = 15;

        /// <summary>
        /// Gets worse-case encoded size in bytes.
        /// </summary>
        public int BACnetMaxSize
        {
            get
            {
                // Upper bound only, used as the initial MemoryStream capacity; the stream still
                // grows if the estimate is low.
                int maxSize = maxFixedSize;
                maxSize += TaggedValue.CalculateSize(Id);
                maxSize += TaggedValue.CalculateSize(uri);

                foreach (ViewRegistrationFilter filter in Filters.Values)
                {
                    maxSize += filter.BACnetMaxSize;
                }
                return maxSize;
            }
        }

        /// <summary>
        /// Encodes the view registration to BACnet payload.
        /// </summary>
        /// <param name="o"></param>
        /// <returns>Encoded bytes</returns>
        public static byte[] ToBACnetPayload(object o)
        {
            ViewRegistrationMessage message = o as ViewRegistrationMessage;
            // Throws NullReferenceException when o is not a ViewRegistrationMessage, because the
            // as-cast yields null.
            return message.Encode();
        }

        /// <summary>
        /// Encodes the view registration list to BACnet.
        /// </summary>
        /// <returns>enocded bytes</returns>
        public byte[] Encode()
        {
            MemoryStream stream = new MemoryStream(this.BACnetMaxSize);
            BACnetWriter writer = new BACnetWriter(stream);

            // The field order page, size, id, uri, taskId must match Decode exactly, since fields
            // are read back by position.
            writer.BaseStream.Position = 0;

            writer.WriteUnsignedAP(page);
            writer.WriteUnsignedAP(size);
            writer.WriteStringAP(id);
            writer.WriteStringAP(uri);
            writer.WriteEnumAP(taskId);

            // Encode the appropriate filters if specified
            if (Filters.Count > 0)
            {
                writer.WriteOpenCS(filtersTag);
                
                foreach (ViewRegistrationFilter filter in Filters.Values)
                {
                    filter.Encode(writer);
                }
                
                writer.WriteCloseCS(filtersTag);
            }

            return stream.ToArray();
        }

        /// <summary>
        /// Decodes the view registration message from BACnet.
        /// </summary>
        /// <param name="encodedBytes">Encoded bytes</param>
        /// <returns>View Registration message</returns>
        public static object FromBACnetPayload(byte[] encodedBytes)
        {
            ViewRegistrationMessage message = new ViewRegistrationMessage();
            
            message.Decode(encodedBytes);

            return message;
        }

        /// <summary>
        /// Decodes the bacnet bytes.
        /// </summary>
        /// <param name="encodedBytes">The encoded bytes.</param>
        public void Decode(byte[] encodedBytes)
        {
            // Clearing first lets one instance be decoded again without keeping filters from the
            // previous payload.
            filters.Clear();
            BACnetReader reader = new BACnetReader(encodedBytes);

            // Decode page
            page = reader.ReadUnsignedAP();

            // Decode page size
            PageSize = (int)reader.ReadUnsignedAP();

            // Decode Id string
            id = reader.ReadStringAP();

            // Decode uri string
            uri = reader.ReadStringAP();

            // Decode taskId
            taskId = reader.ReadEnumAP();

            // Decode the filters if specified
            if (reader.PeekAtTagNumber() == filtersTag)
            {
                reader.ReadOpenTag(filtersTag);

                // Loop through the filters specified in the view registration
                while (!reader.EndOfStream && !reader.PeekForClose())
                {
                    ViewRegistrationFilter filter = new ViewRegistrationFilter();
                    filter.Decode(reader);
                    filters.Add(filter.Type, filter);
                }
            }
        }
        #endregion
    }
}
