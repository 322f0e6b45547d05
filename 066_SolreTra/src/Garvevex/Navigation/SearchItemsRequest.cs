using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    ///     Search Items Request
    /// </summary>
    /// <since>Garvevex 5.2</since>
    /// <remarks> Preliminary </remarks>
    public class SearchItemsRequest : IBACnetEncodable<SearchItemsRequest>, IEquatable<SearchItemsRequest>
    {
        /// <summary>
        /// The search regexp
        /// </summary>
        private readonly string searchRegExp;

        /// <summary>
        /// The include child objects
        /// </summary>
        private readonly bool includeChildObjects;

        /// <summary>
        /// The include search location objects
        /// </summary>
        private readonly bool includeSearchLocationObjects;

        /// <summary>
        /// The include extensions
        /// </summary>
        private readonly bool includeExtensions;

        /// <summary>
        /// The class identifiers
        /// </summary>
        private readonly BACnetEncodableList<ClassId> classIds = new BACnetEncodableList<ClassId>();

        /// <summary>
        /// The include list a
        /// </summary>
        private readonly BACnetEncodableList<string> includeListA = new BACnetEncodableList<string>();

        /// <summary>
        /// The exclude list a
        /// </summary>
        private readonly BACnetEncodableList<string> excludeListA = new BACnetEncodableList<string>();

        /// <summary>
        /// The include list b
        /// </summary>
        private readonly BACnetEncodableList<string> includeListB = new BACnetEncodableList<string>();

        /// <summary>
        /// The exclude list b
        /// </summary>
        private readonly BACnetEncodableList<string> excludeListB = new BACnetEncodableList<string>();

        /// <summary>
        /// The search locations
        /// </summary>
        private readonly BACnetEncodableList<string> searchLocations = new BACnetEncodableList<string>();

        /// <summary>
        /// The object categories list
        /// </summary>
        private readonly BACnetEncodableList<ObjectCategory> objectCategoriesList;

        /// <summary>
        /// The maximum results
        /// </summary>
        private readonly ushort maximumResults;

        /// <summary>
        /// The customer identifier
        /// </summary>
        private readonly uint customerId;

        /// <summary>
        /// The archive name
        /// </summary>
        private readonly string archiveName;

        /// <summary>
        /// Gets the customer identifier.
        /// </summary>
        /// <returns></returns>
        public uint CustomerId()
        {
            return customerId;
        }

        /// <summary>
        /// Gets the name of the archive.
        /// </summary>
        /// <returns></returns>
        public string ArchiveName()
        {
            return archiveName;
        }

        /// <summary>
        ///     The Search Regular Expression to search for and return query results
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public string SearchRegExp
        {
            get { return searchRegExp; }
        }

        /// <summary>
        ///     If specified with value true, then all child nodes will be included in UploadResponse.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public bool IncludeChildObjects
        {
            get { return includeChildObjects; }
        }

        /// <summary>
        ///     If specified with value true, then all search locations nodes will be included in UploadResponse.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public bool IncludeSearchLocationObjects
        {
            get { return includeSearchLocationObjects; }
        }

        /// <summary>
        ///     Include Extensions. Note: This is a lagacy Tag, may not be supported in the future.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public bool IncludeExtensions
        {
            get { return includeExtensions; }
        }

        /// <summary>
        ///     A List of Class Ids to be explicitly included. This is optional and can be null. Mutually exclusive to
        ///     IncludeExtensions
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public BACnetEncodableList<ClassId> ClassIds
        {
            get { return classIds; }
        }

        /// <summary>
        ///     A List of regular expressions to be explicitly included which are evaluated against each node's additional string
        ///     data. This is optional and can be null.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public BACnetEncodableList<string> IncludeListA
        {
            get { return includeListA; }
        }

        /// <summary>
        ///     A List of regular expressions to be explicitly excluded which are evaluated against each node's additional string
        ///     data. This is optional and can be null.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public BACnetEncodableList<string> ExcludeListA
        {
            get { return excludeListA; }
        }

        /// <summary>
        ///     A List of regular expressions to be explicitly included which are evaluated against each node's additional string
        ///     data. This is optional and can be null.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public BACnetEncodableList<string> IncludeListB
        {
            get { return includeListB; }
        }

        /// <summary>
        ///     A List of regular expressions to be explicitly excluded which are evaluated against each node's additional string
        ///     data. This is optional and can be null.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public BACnetEncodableList<string> ExcludeListB
        {
            get { return excludeListB; }
        }

        /// <summary>
        ///     The locations to search in.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public BACnetEncodableList<string> SearchLocations
        {
            get { return searchLocations; }
        }

        /// <summary>
        /// A List of <seealso cref="ObjectCategory"/>
        /// </summary>
        public BACnetEncodableList<ObjectCategory> ObjectCategoriesList
        {
            get { return objectCategoriesList; }
        }

        /// <summary>
        ///     The maximum number of results to return.
        /// </summary>
        /// <since>Garvevex 5.2</since>
        public ushort MaximumResults
        {
            get { return maximumResults; }
        }

        /// <summary>
        ///     Tests if the include/exclude option was used for this instance.
        /// </summary>
        private bool IncludeExcludeOptionUsed
        {
            get
            {
                // The lists are never null after construction, so only their counts decide this. A
                // request built with only empty lists counts as not using include/exclude.
                return (
                    includeListA.Count > 0 ||
                    excludeListA.Count > 0 ||
                    includeListB.Count > 0 ||
                    excludeListB.Count > 0
                       );
            }
        }

        /// <summary>
        ///     Constructor. Use if IncludeExtensions is chosen.
        /// </summary>
        /// <param name="searchString">
        ///     The Search regular expression to search for and return query results.
        /// </param>
        /// <param name="includeChildObjects">
        ///     If specified with value true, then all child nodes will be included in UploadResponse.
        /// </param>
        /// <param name="includeSearchLoctionObjects"> </param>
        /// <param name="incudeExtensions">
        ///     Include Extensions. Note: This is a lagacy Tag, may not be supported in the future.
        /// </param>
        /// <param name="searchLocations"></param>
        /// <param name="maximumResults">The maximum number of results to return.</param>
        /// <param name="archiveName"></param>
        /// <param name="customerId"></param>
        /// <param name="objectCategories"></param>
        /// <since>Garvevex 5.2</since>
        public SearchItemsRequest(
            string searchString,
            bool includeChildObjects,
            bool includeSearchLoctionObjects,
            bool incudeExtensions,
            IList<string> searchLocations,
            ushort maximumResults,
            string archiveName,
            uint customerId,
            IList<ObjectCategory> objectCategories = null)
        {
            this.searchRegExp = searchString;
            this.includeChildObjects = includeChildObjects;
            this.includeSearchLocationObjects = includeSearchLoctionObjects;
            this.includeExtensions = incudeExtensions;
            this.searchLocations = new BACnetEncodableList<string>(searchLocations);
            this.maximumResults = maximumResults;
            this.archiveName = archiveName;
            this.customerId = customerId;
            // A null categories argument stays null rather than becoming an empty list. Equals and
            // GetHashCode both check for null before using it.
            this.objectCategoriesList = objectCategories != null ? new BACnetEncodableList<ObjectCategory>(objectCategories) : null;
        }

        /// <summary>
        ///     Contructor. Use if IncludeExtensions is chosen.
        /// </summary>
        /// <param name="searchString">
        ///     The Search regular expression to search for and return query results.
        /// </param>
        /// <param name="includeChildObjects">
        ///     If specified with value true, then all child nodes will be included in
        ///     UploadResponse.
        /// </param>
        /// <param name="includeSearchLoctionObjects"> </param>
        /// <param name="incudeExtensions">
        ///     Include Extensions. Note: This is a lagacy Tag, may not be supported in
        ///     the future.
        /// </param>
        /// <param name="searchLocations"></param>
        /// <param name="maximumResults">The maximum number of results to return.</param>
        /// <param name="objectCategories"></param>
        /// <since>Garvevex 5.2 </since>
        public SearchItemsRequest(
            string searchString,
            bool includeChildObjects,
            bool includeSearchLoctionObjects,
            bool incudeExtensions,
            IList<string> searchLocations,
            ushort maximumResults,
            IList<ObjectCategory> objectCategories = null)
            : this(
                searchString,
                includeChildObjects,
                includeSearchLoctionObjects,
                incudeExtensions,
                searchLocations,
                maximumResults,
                null,
                0,
                objectCategories
                )
        {
        }

        /// <summary>
        ///     Constructor. Use if IncludeExtensions is not chosen.
        /// </summary>
        /// <param name="searchString">
        ///     The Search regular expression to search for and return query results.
        /// </param>
        /// <param name="includeChildObjects">
        ///     If specified with value true, then all child nodes will be included in UploadResponse.
        /// </param>
        /// <param name="includeSearchLoctionObjects"> </param>
        /// <param name="classIds">
        ///     A List of Class Ids to be explicitly included. Mutually
        ///     exclusive to IncludeExtensions.
        /// </param>
        /// <param name="searchLocations"></param>
        /// <param name="maximumResults">The maximum number of results to return.</param>
        /// <param name="archiveName"></param>
        /// <param name="customerId"></param>
        /// <param name="objectCategories"></param>
        /// <since>Garvevex 5.2</since>
        public SearchItemsRequest(
            string searchString,
            bool includeChildObjects,
            bool includeSearchLoctionObjects,
            IList<ClassId> classIds,
            IList<string> searchLocations,
            ushort maximumResults,
            string archiveName,
            uint customerId,
            IList<ObjectCategory> objectCategories = null)
        {
            // Unlike the list constructors, a null class id list is rejected here instead of
            // falling back to the empty default.
            if (classIds == null)
            {
                throw new ArgumentNullException("classIds");
            }
            this.searchRegExp = searchString;
            this.includeChildObjects = includeChildObjects;
            this.includeSearchLocationObjects = includeSearchLoctionObjects;
            // The class ids are copied into an encodable list. A non-empty list makes Encode
            // choose tag 1 over the extensions flag.
            this.classIds = new BACnetEncodableList<ClassId>(classIds);
            this.searchLocations = new BACnetEncodableList<string>(searchLocations);
            this.maximumResults = maximumResults;
            this.archiveName = archiveName;
            this.customerId = customerId;
            this.objectCategoriesList = objectCategories != null ? new BACnetEncodableList<ObjectCategory>(objectCategories) : null;
        }

        /// <summary>
        ///     Contructor. Use if IncludeExtensions is not chosen.
        /// </summary>
        /// <param name="searchString">
        ///     The Search regular expression to search for and return query results.
        /// </param>
        /// <param name="includeChildObjects">
        ///     If specified with value true, then all child nodes will be included in
        ///     UploadResponse.
        /// </param>
        /// <param name="includeSearchLoctionObjects"> </param>
        /// <param name="classIds">
        ///     A List of Class Ids to be explicitly included. Mutually
        ///     exclusive to IncludeExtensions.
        /// </param>
        /// <param name="searchLocations"></param>
        /// <param name="maximumResults">The maximum number of results to return.</param>
        /// <param name="objectCategories"></param>
        /// <since>Garvevex 5.2 </since>
        public SearchItemsRequest(
            string searchString,
            bool includeChildObjects,
            bool includeSearchLoctionObjects,
            IList<ClassId> classIds,
            IList<string> searchLocations,
            ushort maximumResults,
            IList<ObjectCategory> objectCategories = null)
            : this(
                searchString,
                includeChildObjects,
                includeSearchLoctionObjects,
                classIds,
                searchLocations,
                maximumResults,
                null,
                0,
                objectCategories
                )
        {
        }

        /// <summary>
        ///     Contructor. Use if an Include\Exclude list is to be set.
        /// </summary>
        /// <param name="searchString">
        ///     The Search regular expression to search for and return query results.
        /// </param>
        /// <param name="includeChildObjects">
        ///     If specified with value true, then all child nodes will be included in UploadResponse.
        /// </param>
        /// <param name="includeSearchLoctionObjects"> </param>
        /// <param name="includeListA">
        ///     A List of regular expressions to be explicitly included which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="excludeListA">
        ///     A List of regular expressions to be explicitly excluded which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="includeListB">
        ///     A List of regular expressions to be explicitly included which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="excludeListB">
        ///     A List of regular expressions to be explicitly excluded which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="searchLocations"></param>
        /// <param name="maximumResults">The maximum number of results to return.</param>
        /// <param name="archiveName"></param>
        /// <param name="customerId"></param>
        /// <since>Garvevex 5.2</since>
        public SearchItemsRequest(
            string searchString,
            bool includeChildObjects,
            bool includeSearchLoctionObjects,
            IList<string> includeListA,
            IList<string> excludeListA,
            IList<string> includeListB,
            IList<string> excludeListB,
            IList<string> searchLocations,
            ushort maximumResults,
            string archiveName,
            uint customerId
            )
        {
            this.searchRegExp = searchString;
            this.includeChildObjects = includeChildObjects;
            this.includeSearchLocationObjects = includeSearchLoctionObjects;
            // At least one of the four lists must be non-null. A null list keeps the empty default
            // from its field initializer.
            if (includeListA != null || excludeListA != null || includeListB != null || excludeListB != null)
            {
                if (includeListA != null)
                {
                    this.includeListA = new BACnetEncodableList<string>(includeListA);
                }

                if (excludeListA != null)
                {
                    this.excludeListA = new BACnetEncodableList<string>(excludeListA);
                }

                if (includeListB != null)
                {
                    this.includeListB = new BACnetEncodableList<string>(includeListB);
                }

                if (excludeListB != null)
                {
                    this.excludeListB = new BACnetEncodableList<string>(excludeListB);
                }
            }
            else
            {
                // This is reached only when all four lists are null. The parameter name given is
                // always the first list, even though any one of them would have been enough.
                throw new ArgumentNullException("includeListA");
            }
            // Include/exclude requests take no object categories, so objectCategoriesList stays
            // null on this path.
            this.searchLocations = new BACnetEncodableList<string>(searchLocations);
            this.maximumResults = maximumResults;
            this.archiveName = archiveName;
            this.customerId = customerId;
        }

        /// <summary>
        ///     Contructor. Use if an Include\Exclude list is to be set.
        /// </summary>
        /// <param name="searchString">
        ///     The Search regular expression to search for and return query results.
        /// </param>
        /// <param name="includeChildObjects">
        ///     If specified with value true, then all child nodes will be included in UploadResponse.
        /// </param>
        /// <param name="includeSearchLoctionObjects"> </param>
        /// <param name="includeListA">
        ///     A List of regular expressions to be explicitly included which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="excludeListA">
        ///     A List of regular expressions to be explicitly excluded which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="includeListB">
        ///     A List of regular expressions to be explicitly included which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="excludeListB">
        ///     A List of regular expressions to be explicitly excluded which are evaluated against each node's additional
        ///     string data. This is optional and can be null.
        /// </param>
        /// <param name="searchLocations"></param>
        /// <param name="maximumResults">The maximum number of results to return.</param>
        /// <since>Garvevex 5.2</since>
        public SearchItemsRequest(
            string searchString,
            bool includeChildObjects,
            bool includeSearchLoctionObjects,
            IList<string> includeListA,
            IList<string> excludeListA,
            IList<string> includeListB,
            IList<string> excludeListB,
            IList<string> searchLocations,
            ushort maximumResults
            )
            : this(
                searchString,
                includeChildObjects,
                includeSearchLoctionObjects,
                includeListA,
                excludeListA,
                includeListB,
                excludeListB,
                searchLocations,
                maximumResults,
                null,
                0)
        {
        }

        /// <inheritdoc />
        public bool Equals(SearchItemsRequest other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Fields are compared with the properties of this instance. A null and an empty
            // object categories list compare as equal, since they encode the same way.
            return Equals(other.searchRegExp, SearchRegExp) &&
                   other.includeChildObjects.Equals(IncludeChildObjects) &&
                   other.includeSearchLocationObjects.Equals(IncludeSearchLocationObjects) &&
                   other.includeExtensions.Equals(IncludeExtensions) &&
                   Equals(other.classIds, ClassIds) &&
                   Equals(other.includeListA, IncludeListA) &&
                   Equals(other.excludeListA, ExcludeListA) &&
                   Equals(other.includeListB, IncludeListB) &&
                   Equals(other.excludeListB, ExcludeListB) &&
                   Equals(other.searchLocations, SearchLocations) &&
                   other.maximumResults == MaximumResults &&
                ((objectCategoriesList == null || objectCategoriesList.Count == 0)
                    ? (other.objectCategoriesList == null || other.objectCategoriesList.Count == 0)
                    : Equals(other.objectCategoriesList, objectCategoriesList));
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            // The exact type must match, so an instance of a derived type is never equal to a base
            // instance.
            return obj.GetType() == typeof(SearchItemsRequest) && Equals((SearchItemsRequest)obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            unchecked
            {
                // The fields are combined with the multiplier 397 in unchecked arithmetic, so
                // overflow wraps instead of throwing. Categories are mixed in only when present.
                int hashCode = searchRegExp.GetHashCode();
                hashCode = (hashCode * 397) ^ includeChildObjects.GetHashCode();
                hashCode = (hashCode * 397) ^ includeSearchLocationObjects.GetHashCode();
                hashCode = (hashCode * 397) ^ includeExtensions.GetHashCode();
                hashCode = (hashCode * 397) ^ classIds.GetHashCode();
                hashCode = (hashCode * 397) ^ includeListA.GetHashCode();
                hashCode = (hashCode * 397) ^ excludeListA.GetHashCode();
                hashCode = (hashCode * 397) ^ includeListB.GetHashCode();
                hashCode = (hashCode * 397) ^ excludeListB.GetHashCode();
                hashCode = (hashCode * 397) ^ searchLocations.GetHashCode();
                if(objectCategoriesList != null && objectCategoriesList.Count > 0)
                    hashCode = (hashCode * 397) ^ objectCategoriesList.GetHashCode();
                hashCode = (hashCode * 397) ^ maximumResults.GetHashCode();
                return hashCode;
            }
        }

        /// <summary>
        ///     Decode a payload into a SearchItemRequest
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public static SearchItemsRequest Decode(byte[] data)
        {
            // The shared static encoder is used. It holds no per-call state, since every call
            // works on its own reader or writer.
            return Encoder.Instance.Decode(data);
        }

        /// <summary>
        ///     Encode the SearchItemsRequest into a byte array.
        /// </summary>
        /// <returns></returns>
        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        /// <inheritdoc />
        public IBACnetEncoder<SearchItemsRequest> GetEncoder()
        {
            // A new encoder is returned on each call, although the static Instance would behave
            // the same.
            return new Encoder();
        }

        /// <summary>
        ///     This class handles both the encoding and decoding of SearchItemsRequest data
        /// </summary>
        private sealed class Encoder : BACnetEncoder<SearchItemsRequest>
        {
            /// <summary>
            ///     The Tag used for Extentions
            /// </summary>
            private const byte TagExtensions = 0;

            /// <summary>
            ///     The Tag Used for ClassIDs
            /// </summary>
            private const byte TagClassIDs = 1;

            /// <summary>
            ///     The TagUsed for the include\exclude options
            /// </summary>
            private const byte TagIncExc = 2;

            ///<summary>
            /// The Tag User for the include a
            /// </summary>
            private const byte TagIncludeListA = 3;

            ///<summary>
            /// The tag used for the exclude a
            /// </summary>
            private const byte TagExcludeListA = 4;

            /// <summary>
            /// The tag used for the incluse b
            /// </summary>
            private const byte TagIncludeListB = 5;

            /// <summary>
            /// The tag used for the exclude b
            /// </summary>
            private const byte TagExcludeListB = 6;

            /// <summary>
            /// The tag used for the search locations
            /// </summary>
            private const byte TagSearchLocations = 7;

            /// <summary>
            /// The tag used for the archive
            /// </summary>
            private const byte TagArchive = 8;

            /// <summary>
            /// The tag used for the customer id
            /// </summary>
            private const byte TagCustomerId = 9;

            /// <summary>
            /// The TAG used for the object categories
            /// </summary>
            private const byte TagObjectCategories = 10;

            /// <summary>
            ///     The static instance of this encoder
            /// </summary>
            public static readonly Encoder Instance = new Encoder();

            /// <inheritdoc />
            public override void Encode(SearchItemsRequest data, BACnetWriter writer)
            {
                // Write Search String
                writer.WriteStringAP(data.searchRegExp);

                // WriteInclude Child Objects
                writer.WriteBooleanAP(data.includeChildObjects);

                // Write Include Search Location Objects
                writer.WriteBooleanAP(data.includeSearchLocationObjects);

                // The three filter forms are mutually exclusive on the wire, with a fixed
                // priority. Any non-empty include/exclude list wins. Otherwise a non-empty class
                // id list is used. Otherwise the extensions flag is written. Decode reverses this
                // with a switch on the first context tag after the two booleans.
                if (data.IncludeExcludeOptionUsed)
                {
                    // The four include/exclude lists go inside one opening/closing pair of context
                    // tag 2. Each list keeps its own inner tag from 3 to 6.
                    writer.WriteOpenCS(TagIncExc);
                    // The lists must be written in the order 3, 4, 5, 6. Decode peeks for each tag
                    // once, in that sequence, so a list written out of order is not read as that
                    // list.
                    ListEncodeHelper(data.includeListA, writer, TagIncludeListA);
                    ListEncodeHelper(data.excludeListA, writer, TagExcludeListA);
                    ListEncodeHelper(data.includeListB, writer, TagIncludeListB);
                    ListEncodeHelper(data.excludeListB, writer, TagExcludeListB);
                    writer.WriteCloseCS(TagIncExc);
                }
                else
                {
                    if (data.classIds.Count > 0)
                    {
                        writer.WriteListCS(TagClassIDs, data.classIds);
                    }
                    else
                    {
                        // The flag is written even when it is false. This guarantees that one of
                        // tags 0, 1 or 2 always follows the booleans, which Decode requires or it
                        // throws.
                        writer.WriteBooleanCS(data.includeExtensions, TagExtensions);
                    }
                }
                // Search locations and maximum results follow the filter block in a fixed order.
                // Decode reads both unconditionally, so neither can be made optional here alone.
                writer.WriteListCS(TagSearchLocations, data.searchLocations);
                writer.WriteUnsignedAP(data.maximumResults);
                // Object categories are written only when the list is present and non-empty. A
                // null list and an empty list therefore encode the same way.
                if (data.ObjectCategoriesList != null && data.ObjectCategoriesList.Count > 0)
                {
                    writer.WriteListCS(TagObjectCategories, data.objectCategoriesList);
                }
            }

            /// <inheritdoc />
            public override SearchItemsRequest Decode(BACnetReader reader)
            {
                bool extensions = false;
                BACnetEncodableList<ClassId> classIds = new BACnetEncodableList<ClassId>();
                // The object categories list starts empty rather than null. A request decoded
                // without tag 10 still carries a non-null, empty list.
                BACnetEncodableList<ObjectCategory> objectCategories = new BACnetEncodableList<ObjectCategory>();
                BACnetEncodableList<string> incA = new BACnetEncodableList<string>();
                BACnetEncodableList<string> excA = new BACnetEncodableList<string>();
                BACnetEncodableList<string> incB = new BACnetEncodableList<string>();
                BACnetEncodableList<string> excB = new BACnetEncodableList<string>();

                // These three values are the fixed application-tagged header. They must be read in
                // the same order Encode writes them.
                string searchText = reader.ReadStringAP();
                bool includeChildObjects = reader.ReadBooleanAP();
                bool includeSearchLocationObjects = reader.ReadBooleanAP();
                // Not Parsing if ClassId or Extension is returned because we aren't enforcing the protocol as a client. Possible to cause the server to miss a tag.
                switch (reader.PeekAtTagNumberCS())
                {
                    case TagExtensions:
                        extensions = reader.ReadBooleanCS(TagExtensions);
                        break;
                    case TagClassIDs:
                        classIds = reader.ReadListCS<ClassId>(TagClassIDs);
                        break;
                    case TagIncExc:
                        reader.ReadOpenTag(TagIncExc);
                        {
                            // Each inner list is optional. A missing one stays as the empty list
                            // created above, which the constructor treats as unused.
                            if (reader.PeekForOpenCS(TagIncludeListA))
                            {
                                incA = reader.ReadListCS<string>(TagIncludeListA);
                            }
                            if (reader.PeekForOpenCS(TagExcludeListA))
                            {
                                excA = reader.ReadListCS<string>(TagExcludeListA);
                            }
                            if (reader.PeekForOpenCS(TagIncludeListB))
                            {
                                incB = reader.ReadListCS<string>(TagIncludeListB);
                            }
                            if (reader.PeekForOpenCS(TagExcludeListB))
                            {
                                excB = reader.ReadListCS<string>(TagExcludeListB);
                            }
                        }
                        reader.ReadCloseTag(TagIncExc);
                        break;
                    // No filter tag was found, so the payload cannot form any of the three
                    // constructor shapes.
                    default:
                        throw new BACnetException(
                            "Decode Failed none of - IncludeExtenstions, ClassIds, Include/Exclude Tag is not present");
                }
                BACnetEncodableList<string> searchLocations = reader.ReadListCS<string>(TagSearchLocations);
                // The value is cast without a range check, so higher bits are dropped. For
                // example, 70000 decodes as 4464.
                ushort maximumResults = (ushort)reader.ReadUnsignedAP();
                string archive = null;
                uint customerId = 0;
                // The trailing tags 8, 9 and 10 are optional but must arrive in that order. Each
                // one is peeked only once, after the previous one.
                if (reader.PeekAtTagNumberCS() == TagArchive)
                {
                    archive = reader.ReadStringCS(TagArchive);
                }
                if (reader.PeekAtTagNumberCS() == TagCustomerId)
                {
                    customerId = reader.ReadUnsignedCS(TagCustomerId);
                }
                if (reader.PeekAtTagNumberCS() == TagObjectCategories)
                {
                    objectCategories = reader.ReadListCS<ObjectCategory>(TagObjectCategories);
                }

                // This picks the constructor matching the filter form that was decoded. It uses
                // the same priority as Encode, so a re-encode produces the same filter block.
                if (incA.Count > 0 || excA.Count > 0 || incB.Count > 0 || excB.Count > 0)
                {
                    return new SearchItemsRequest(
                            searchText,
                            includeChildObjects,
                            includeSearchLocationObjects,
                            incA,
                            excA,
                            incB,
                            excB,
                            searchLocations,
                            maximumResults,
                            archive,
                            customerId);
                }
                else
                {
                    // An empty class id list falls through to the extensions constructor. Its flag
                    // is false unless tag 0 was present.
                    if (classIds.Count > 0)
                    {
                        return new SearchItemsRequest(
                        searchText,
                        includeChildObjects,
                        includeSearchLocationObjects,
                        classIds,
                        searchLocations,
                        maximumResults,
                        archive,
                        customerId, objectCategories);
                    }
                    else
                    {
                        return new SearchItemsRequest(
                        searchText,
                        includeChildObjects,
                        includeSearchLocationObjects,
                        extensions,
                        searchLocations,
                        maximumResults,
                        archive,
                        customerId, objectCategories);
                    }
                }
            }

            /// <summary>
            ///     Helper method for converting a list into AP/CS tags that the NS understands.
            /// </summary>
            /// <param name="list">The list.</param>
            /// <param name="writer">The writer.</param>
            /// <param name="tag">The tag.</param>
            private static void ListEncodeHelper<T>(BACnetEncodableList<T> list, BACnetWriter writer, byte tag)
            {
                // Empty lists are left out entirely. Writing an empty tagged list would decode the
                // same as leaving it out.
                if (list.Count != 0)
                {
                    writer.WriteListCS(tag, list);
                }
            }
        }
    }
}
