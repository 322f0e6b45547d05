using System;
using System.Collections.Generic;
using System.Xml;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Holds the data for the class cache 
    /// </summary>
    public class ClassCache
    {
        #region Private Constants

        /// <summary>
        /// Property xml attribute defines whether a property is configurable or not
        /// </summary>
        private const string CONFIGURABLE_FLAG = "c";
        /// <summary>
        /// Property xml attribute defines whether a property is archivable or not
        /// </summary>
        private const string ARCHIVABLE_FLAG = "a";

        #endregion Private Constants

        private XmlDocument document;
        private XmlNamespaceManager nsMgr;
        
        /// <summary>
        /// Cached per instance lookup of a property definition node lookup
        /// </summary>
        private Dictionary<Tuple<string, string>, XmlNode> classPropertyCache = new Dictionary<Tuple<string, string>, XmlNode>();

        /// <summary>
        /// Constructor used in the ClassCacheManager
        /// </summary>
        internal ClassCache()
        {
        }

        /// <summary>
        /// Constructor used in the Mocks
        /// </summary>
        internal ClassCache(int deviceFamily, int deviceVersion, ExtendedVersion standardVersion)
        {
            this.DeviceFamily = deviceFamily;
            this.DeviceVersion = deviceVersion;
            this.StandardVersion = standardVersion;
        }

        /// <summary>
        /// The current device family when the class cache was loaded
        /// </summary>
        internal int? DeviceFamily { get; private set; }

        /// <summary>
        /// The current device version when the class cache was loaded
        /// </summary>
        internal int? DeviceVersion { get; private set; }

        /// <summary>
        /// The current standard version when the class cache was loaded
        /// </summary>
        internal ExtendedVersion StandardVersion { get; private set; }

        /// <summary>
        /// Whether the XML document is Loaded
        /// </summary>
        internal bool Loaded
        {
            get
            {
                return this.document != null;
            }
        }
        
        /// <summary>
        /// The XML document
        /// </summary>
        public XmlDocument Document
        {
            get
            {
                if (!this.Loaded)
                {
                    throw new Exception("Class cache document is not loaded");
                }

                return this.document;
            }
        }

        /// <summary>
        /// The XML namespace manager for the XML document
        /// </summary>
        internal XmlNamespaceManager NamespaceManager
        {
            get
            {
                if (!this.Loaded)
                {
                    throw new Exception("Class cache document is not loaded");
                }

                if (this.nsMgr == null)
                {
                    this.nsMgr = new XmlNamespaceManager(this.Document.NameTable);
                    // Prefix "jalberio" is bound to the namespace of the document's first child. If the
                    // first child is a declaration or comment, this namespace may not be the root
                    // element's.
                    this.nsMgr.AddNamespace("jalberio", this.Document.FirstChild.NamespaceURI);
                }

                return this.nsMgr;
            }
        }

        /// <summary>
        /// Load an XML document
        /// </summary>
        /// <param name="loadedDoc"></param>
        internal void Load(XmlDocument loadedDoc)
        {
            // Loading is a no-op once a document is present; call Unload first to replace it.
            if (!this.Loaded)
            {
                this.document = loadedDoc;
            }
        }

        /// <summary>
        /// Clear the loaded XML document
        /// </summary>
        internal void Unload()
        {
            this.document = null;
            this.nsMgr = null;
            this.classPropertyCache.Clear();
        }


        /// <summary>
        /// Get the BACnet class for a particular class (or null)
        /// </summary>
        /// <param name="classId"></param>
        /// <returns></returns>
        public ushort? GetBACnetClass(ushort classId)
        {
            if (!this.Loaded)
            {
                throw new Exception("Class cache document is not loaded");
            }

            // Find the class definition node
            var classNode = this.Document.SelectSingleNode("/objectClasses/objectClass[@id=\"" + classId.ToString() + "\"]/@bacnetClassid", this.NamespaceManager);

            // No class found, return null;
            if (classNode == null)
            {
                return null;
            }

            ushort bacnetId;

            // Parse the value from the attribute
            if (ushort.TryParse(classNode.Value, out bacnetId))
            {
                return bacnetId;
            }

            // In all other cases, return null
            return null;
        }

        /// <summary>
        /// Find the class property node for a class or parent class
        /// </summary>
        /// <param name="classId"></param>
        /// <param name="propId"></param>
        /// <returns></returns>
        internal XmlNode GetClassPropertyNode(string classId, string propId)
        {
            if (!this.Loaded)
            {
                throw new Exception("Class cache document is not loaded");
            }

            var key = Tuple.Create(classId, propId);

            // A cached null returns here as a miss as well.
            if (this.classPropertyCache.ContainsKey(key))
            {
                return this.classPropertyCache[key];
            }
 
            // Find the class definition node
            var classNode = this.Document.SelectSingleNode("/objectClasses/objectClass[@id=\"" + classId +"\"]", this.NamespaceManager);

            // No class found, so checking for the property is impossible
            if (classNode == null)
            {
                this.classPropertyCache[key] = null;
                return null;
            }

            // Find the property node
            var propertyNode = classNode.SelectSingleNode("./propertyDefns/property[@id=\"" + propId + "\"]", this.NamespaceManager);

            // If found this is the end of the search
            if (propertyNode != null)
            {
                this.classPropertyCache[key] = propertyNode;
                return propertyNode;
            }

            // If we have a super class, recurse looking at the parent
            var superClassIdNode = classNode.Attributes != null ? classNode.Attributes["superClassid"] : null;
            if (superClassIdNode != null)
            {
                // The result is cached under the subclass key too, so later lookups skip the walk
                // up the hierarchy. A cycle in superClassid would recurse without end.
                var result =  this.GetClassPropertyNode(superClassIdNode.Value, propId);
                this.classPropertyCache[key] = result;
                return result;
            }

            // Fallen off the hierarchy, the class and its ancestors do not have the property
            this.classPropertyCache[key] = null;
            return null;
        }

        /// <summary>
        /// Check to see whether a particular property is archivable or configurable
        /// </summary>
        /// <param name="classId"></param>
        /// <param name="propertyId"></param>
        /// <returns></returns>
        internal bool IsPropertyArchivableOrConfigurable(string classId, string propertyId)
        {
            var propertyNode = this.GetClassPropertyNode(classId, propertyId);

            // Property not found
            if (propertyNode == null)
            {
                return false;
            }

            // Check whether the property is configurable
            if (this.IsPropertyNodeFlagTrue(propertyNode, CONFIGURABLE_FLAG))
            {
                return true;
            }

            // Return whether or not the property is archivable
            return this.IsPropertyNodeFlagTrue(propertyNode, ARCHIVABLE_FLAG);
        }

        /// <summary>
        /// Check a flag attribute on a property node and see whether or not it is true
        /// </summary>
        /// <param name="propertyNode"></param>
        /// <param name="flag"></param>
        /// <returns></returns>
        private bool IsPropertyNodeFlagTrue(XmlNode propertyNode, string flag) 
        {
            var attribute = propertyNode.Attributes[flag];
            // Only the exact string "1" counts as true; "true" or " 1" do not.
            return (attribute != null) && (attribute.Value == "1");
        }
    }
}
