using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Describes the attribute capabilities
    /// </summary>
    public class AttributeCapabilities
    {
        /// <summary>
        /// All fields are readonly; the parameterless constructor leaves the ids at their default
        /// values and every flag false.
        /// </summary>
        private readonly ClassId itemId;
        private readonly ClassAttr attrId;
        private readonly bool writableFlag;
        private readonly bool priorityOnWriteFlag;
        private readonly bool executeOnWriteFlag;
        private readonly bool defaultFlag;
        private readonly bool internalFlag;
        private readonly bool valueNotRequiredFlag;
        private readonly bool archivableFlag;
        private readonly bool configurableFlag;
        private readonly bool keyFlag;
        private readonly bool inputFromOthersFlag;
        private readonly bool reliableFlag;
        private readonly bool pmiRefreshFlag;

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeCapabilities"/> class.
        /// </summary>
        public AttributeCapabilities()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeCapabilities"/> class.
        /// </summary>
        /// <param name="itemId">The item id.</param>
        /// <param name="attrId">The attribute id.</param>
        /// <param name="writableFlag">if set to <c>true</c> [writable].</param>
        /// <param name="priorityOnWriteFlag">if set to <c>true</c> [priority on write].</param>
        /// <param name="executeOnWriteFlag">if set to <c>true</c> [execute on write].</param>
        /// <param name="defaultFlag">if set to <c>true</c> [default].</param>
        /// <param name="internalFlag">if set to <c>true</c> [internal].</param>
        /// <param name="valueNotRequiredFlag">if set to <c>true</c> [value not required].</param>
        /// <param name="archivableFlag">if set to <c>true</c> [archivable].</param>
        /// <param name="configurableFlag">if set to <c>true</c> [configurable].</param>
        /// <param name="keyFlag">if set to <c>true</c> [key].</param>
        /// <param name="inputFromOthersFlag">if set to <c>true</c> [input from others].</param>
        /// <param name="reliableFlag">if set to <c>true</c> [reliable].</param>
        /// <param name="pmiRefreshFlag">if set to <c>true</c> [pmi refresh].</param>
        public AttributeCapabilities(ClassId itemId, ClassAttr attrId, bool writableFlag, bool priorityOnWriteFlag,
            bool executeOnWriteFlag, bool defaultFlag, bool internalFlag, bool valueNotRequiredFlag, bool archivableFlag,
            bool configurableFlag, bool keyFlag, bool inputFromOthersFlag, bool reliableFlag, bool pmiRefreshFlag)
        {
            // Values are stored as given; no combination of flags is checked or rejected.
            this.itemId = itemId;
            this.attrId = attrId;
            this.writableFlag = writableFlag;
            this.priorityOnWriteFlag = priorityOnWriteFlag;
            this.executeOnWriteFlag = executeOnWriteFlag;
            this.defaultFlag = defaultFlag;
            this.internalFlag = internalFlag;
            this.valueNotRequiredFlag = valueNotRequiredFlag;
            this.archivableFlag = archivableFlag;
            this.configurableFlag = configurableFlag;
            this.keyFlag = keyFlag;
            this.inputFromOthersFlag = inputFromOthersFlag;
            this.reliableFlag = reliableFlag;
            this.pmiRefreshFlag = pmiRefreshFlag;
        }

        /// <summary>
        /// Gets the object type of this attribute
        /// </summary>
        public ClassId ItemId
        {
            get { return itemId; }
        }

        /// <summary>
        /// Gets the attribute id
        /// </summary>
        public ClassAttr AttrId
        {
            get { return attrId; }
        }

        /// <summary>
        /// Gets a value indicating whether this <see cref="AttributeCapabilities"/> is writable.
        /// </summary>
        public bool IsWritable
        {
            get { return writableFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this is a  <see cref="AttributeCapabilities"/> PRIORITY_ON_WRITE.
        /// </summary>
        public bool IsPriorityOnWrite
        {
            get { return priorityOnWriteFlag; }
        }
        /// <summary>
        /// Gets a value indicating whether this is a <see cref="AttributeCapabilities"/> EXECUTE_ON_WRITE.
        /// </summary>
        public bool IsExecutedOnWrite
        {
            get { return executeOnWriteFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this is a default <see cref="AttributeCapabilities"/>.
        /// </summary>
        /// <remarks>
        /// Default means that in clients logical view), the attribute should
        /// not be displayed in viwes that contains links that point to this
        /// attribute</remarks>
        public bool IsDefault
        {
            // Set only by the constructor; the remark describes how clients are expected to use
            // the flag, not anything this class enforces.
            get { return defaultFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this is an <see cref="AttributeCapabilities"/> INTERNAL attribute
        /// </summary>
        /// <remarks>
        /// Internal means it should not be displayed in device properties</remarks>
        public bool IsInternal
        {
            get { return internalFlag; }
        }
        /// <summary>
        /// Gets a value indicating whether is <see cref="AttributeCapabilities"/> value not required
        /// </summary>
        public bool IsValueNotRequired
        {
            get { return valueNotRequiredFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this is an archivable <see cref="AttributeCapabilities"/>
        /// </summary>
        public bool IsArchivable
        {
            get { return archivableFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a configurable <see cref="AttributeCapabilities"/>.
        /// </summary>
        public bool IsConfigurable
        {
            get { return configurableFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this is a <see cref="AttributeCapabilities"/> KEY attribute
        /// </summary>
        public bool IsKey
        {
            get { return keyFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this is a <see cref="AttributeCapabilities"/> HAS_INPUT_FROM_OTHERS attribute
        /// </summary>
        public bool HasInputFromOthers
        {
            get { return inputFromOthersFlag; }
        }

        /// <summary>
        /// Gets a value indicating whether this is a <see cref="AttributeCapabilities"/> RELIABLE
        /// </summary>
        public bool IsReliable
        {
            get { return reliableFlag; }

        }

        /// <summary>
        /// Gets a value indicating whether this is a <see cref="AttributeCapabilities"/> PMI_REFRESH
        /// </summary>
        public bool IsPmiRefresh
        {
            get { return pmiRefreshFlag; }
        }
    }
}
