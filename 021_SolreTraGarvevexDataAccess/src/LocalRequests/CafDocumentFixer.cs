/*
 * Repairs stale or malformed data inside an XmlDocument in place, and records each kind of repair
 * as a flag in a CafFixes value that FixesApplied exposes. Every query runs through one namespace
 * manager that binds the "jalberio" prefix, so the XPath constants only match elements in that
 * namespace. Several public methods each handle one kind of repair and can be called on their own.
 * The application-data pass first builds Block and ActivityInfo models from the document and
 * caches them in fields. It then repairs duplicate and misplaced connections, mismatched child
 * identifiers and the exposed ports of ghost blocks, tracing each change it makes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Xml;
using SolreTra.Garvevex.DataAccess.CCTClassExtensions;
using SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using Block = SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes.Block;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    using Connection = SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes.Connection;
    /// <summary>
    /// Used to find specific problems with out-of-date data in a CAF document and correct them.
    /// The CAF document has problems in it that can cause issues when trying to download
    /// parts of a site. This class tries to find some of those problems and correct them
    /// on the fly.
    /// </summary>
    public class CafDocumentFixer
    {
        /// <summary>
        /// Class ids that FixObjectVersions looks up in the class cache and stamps onto matching
        /// objects. Because this is a public static list, a change to it affects every instance.
        /// </summary>
        public static List<int> ObjectsToFix = new List<int> { 161, 263 };
        /// <summary>
        /// Absolute path to every object element. UpdateObjectVersion appends a classid predicate
        /// to it.
        /// </summary>
        private const string ObjectPath = "/jalberio:objects/jalberio:object";
        /// <summary>
        /// Like ObjectPath, but skips the object whose ref is '8-1'. GetBlocks turns every
        /// remaining object into a Block.
        /// </summary>
        private const string ChildObjectPath = "/jalberio:objects/jalberio:object[@ref!='8-1']";

        /// <summary>
        /// Paths that start with "./" are evaluated against an object or struct node, not the
        /// document. This one yields the identifiers that make up ActivityInfo.BlockList, in
        /// document order.
        /// </summary>
        private const string BlockListArrayPath = @"./jalberio:property[@id=3375]/jalberio:data/jalberio:array/jalberio:BACoid";
        /// <summary>
        /// CreateBlock reads each object's identifier from here; the node is passed on even when
        /// absent.
        /// </summary>
        private const string ObjectIdentifierPath = @"./jalberio:property[@id=75]/jalberio:data/jalberio:BACoid";
        /// <summary>
        /// GetConnections numbers these structs by position, starting at 0, and that position is
        /// the connection index used everywhere else.
        /// </summary>
        private const string ConnectionStructPath = @"./jalberio:property[@id=3118]/jalberio:data/jalberio:array/jalberio:struct";
        /// <summary>
        /// FixContinuationList pairs the nth struct here with connection index n.
        /// </summary>
        private const string ContinuationStructPath = @"./jalberio:property[@id=3384]/jalberio:data/jalberio:listof/jalberio:struct";
        /// <summary>
        /// Evaluated against one state struct: its second struct element holds the list of
        /// connection entries for that state.
        /// </summary>
        private const string StateConnectionStructPath = @"./jalberio:structElement[2]/jalberio:listof/jalberio:struct";
        /// <summary>
        /// Text node of a connection entry's first struct element, holding the connection index
        /// that the entry points to.
        /// </summary>
        private const string StateConnectionIndexPath = @"./jalberio:structElement[1]/jalberio:unsignedShort/text()";
        /// <summary>
        /// {0} is replaced with a connection index, so that the single entry in a swimlane pointing
        /// at that connection is found.
        /// </summary>
        private const string StateConnectionIndexSearchPath = @"./jalberio:structElement[2]/jalberio:listof/jalberio:struct[jalberio:structElement[1]/jalberio:unsignedShort/text()={0}]";
        /// <summary>
        /// {0} is filled with the enum set and {1} with its content, taken from a ghost block's
        /// attribute id, to find the matching exposed-port entry in the parent block.
        /// </summary>
        private const string ExposedPortsListQuery = @"./jalberio:property[@id=3184]/jalberio:data/jalberio:array/jalberio:enum[@set={0} and text()={1}]";
        private const string AttributeIdPath = @"./jalberio:property[@id=3365]/jalberio:data/jalberio:enum";
        /// <summary>
        /// Selects the ref attribute of every object; each value becomes a key in the class lookup
        /// built by FixSingleSimpleDataTypeValues.
        /// </summary>
        private const string ReferenceValuePath = @"/jalberio:objects/jalberio:object/@ref";
        private const string StateBlockIndexPath = @"./jalberio:structElement[2]/jalberio:listof/jalberio:unsignedShort";
        /// <summary>
        /// The listof container that FixInvalidConnections appends new state structs to;
        /// StateConnectionPath selects the structs already inside it.
        /// </summary>
        private const string StateConnectionListPath = @"./jalberio:property[@id=3461]/jalberio:data/jalberio:listof";

        private const string StateConnectionPath = @"./jalberio:property[@id=3461]/jalberio:data/jalberio:listof/jalberio:struct";
        private const string StateBlockPath = @"./jalberio:property[@id=3162]/jalberio:data/jalberio:listof/jalberio:struct";
        /// <summary>
        /// DetermineHybridActivities treats the parent block of each object matched here as a
        /// hybrid activity.
        /// </summary>
        private const string AttributeIdObjectPath = @"/jalberio:objects/jalberio:object[jalberio:property[@id=3365]/jalberio:data/jalberio:enum[@set=509]/text()=32520]";

        /// <summary>
        /// FixPeerReferenceStructures replaces each unsignedLong found under the third struct
        /// element.
        /// </summary>
        private const string InvalidPeerReferenceArrayIndexPath = @"/jalberio:objects/jalberio:object/jalberio:property[@id=748]/jalberio:data/jalberio:struct/jalberio:structElement[position()=3]/jalberio:unsignedLong";

        /// <summary>
        /// The leading "//" searches the whole document, and SelectSingleNode keeps only the first
        /// match.
        /// </summary>
        private const string StandardVersionPropertyPath = @"//jalberio:property[@id='3671']/jalberio:data/jalberio:string";
        private const string ApplicationClassSetVersionPropertyPath = @"//jalberio:property[@id='4128']/jalberio:data/jalberio:unsignedByte";
        private const string DeviceModelClassSetVersionPropertyPath = @"//jalberio:property[@id='4129']/jalberio:data/jalberio:unsignedByte";


        /// <summary>
        /// Bound in the constructor; every XPath constant depends on this prefix.
        /// </summary>
        private const string XmlNamespacePrefix = "jalberio";
        private const string NamespaceUri = "http://bas-vendor.example/GarvevexIII/2002/3/Core";
        /// <summary>
        /// Built on the document's NameTable, so it can only be used with queries against this
        /// document.
        /// </summary>
        private readonly XmlNamespaceManager nsmgr;
        private readonly XmlDocument doc;
        /// <summary>
        /// Flags are OR-ed in by each fix and are never cleared, so FixesApplied reports everything
        /// this instance has done so far. It starts at the enum's default value.
        /// </summary>
        private CafFixes fixesDone;

        /// <summary>
        /// Filled by GetInitialData. The helpers behind FixApplicationData read it and need it to
        /// be set first.
        /// </summary>
        private IEnumerable<Block> blocks;
        /// <summary>
        /// Activity-sequencer blocks with their swimlanes and connections, built once by
        /// GetInitialData and then modified by the connection fixes.
        /// </summary>
        private IEnumerable<ActivityInfo> activities;

        /// <summary>
        /// Constructs a CafDocumentFixer.
        /// </summary>
        public CafDocumentFixer(XmlDocument doc)
        {
            // All fixes edit this document in place; nothing is copied.
            this.doc = doc;
            // The manager must share the document's NameTable so that prefixed names resolve
            // against it.
            nsmgr = new XmlNamespaceManager(doc.NameTable);
            nsmgr.AddNamespace(XmlNamespacePrefix, NamespaceUri);
        }

        /// <summary>
        /// The fixes that were applied.
        /// </summary>
        public CafFixes FixesApplied
        {
            get { return fixesDone; }

        }

        /// <summary>
        /// Runs two InvalidOneItemClassFixer passes, one for listof wrappers and one for array
        /// wrappers, and sets DataTypeFixes if either changes anything. Any exception is only
        /// traced, so the document can be left partly changed.
        /// </summary>
        public void FixSingleSimpleDataTypeValues()
        {
            try
            {
                var InvalidOneItemListFixer = new InvalidOneItemClassFixer(CCTConfiguration.SimpleDataTypes, "listof", "jalberio:");
                InvalidOneItemListFixer.TraceDelegate = (s) =>
                {
                    WriteMessage("Fixing single simple data type value to a listof simple data type values; " + s);
                };

                var InvalidOneItemArrayFixer = new InvalidOneItemClassFixer(CCTConfiguration.SimpleDataTypes, "array", "jalberio:");
                InvalidOneItemArrayFixer.TraceDelegate = (s) =>
                {
                    WriteMessage("Fixing single simple data type value to an array simple data type values; " + s);
                };

                // Maps each object ref to a function that finds the class id of a node. Every ref
                // gets the same DetermineObjectClass.
                var objectClasses = new Dictionary<string, Func<XmlNode, int?>>();

                var references = doc.SelectNodes(ReferenceValuePath, nsmgr);
                if (references != null)
                {
                    foreach (XmlNode reference in references)
                    {
                        // A repeated ref value simply overwrites its earlier entry.
                        objectClasses[reference.Value] = DetermineObjectClass;
                    }
                }

                // Both passes are run into variables before they are tested, so the array pass
                // runs even when the list pass already fixed something.
                var fixedInvalidListElements = InvalidOneItemListFixer.CheckForInvalidElements(doc, objectClasses, nsmgr);
                var fixedInvalidArrayElements = InvalidOneItemArrayFixer.CheckForInvalidElements(doc, objectClasses, nsmgr);
                if (fixedInvalidArrayElements || fixedInvalidListElements)
                {
                    fixesDone |= CafFixes.DataTypeFixes;
                }
            }
            catch (Exception e)
            {
                // The exception is swallowed after tracing, and fixesDone is not updated for this
                // method.
                Trace.WriteLine(TraceLevel.Warning, string.Format("Exception during FixSingleSimpleDataTypeValues: {0}", e.ToString()), "CafDocumentFixer", "FixSingleSimpleDataTypeValues");
            }
        }

        /// <summary>
        /// Determines the object class for the specified XmlNode.
        /// </summary>
        /// <param name="node">The XmlNode from which to determine the object class.</param>
        /// <returns>The determined object class or null if the object class could not be determined.</returns>
        private static int? DetermineObjectClass(XmlNode node)
        {
            // Reads the classid attribute two levels above the node. For example, a node two
            // levels below an object with classid="12" yields 12. The result is null when the
            // attribute is missing or is not an integer.
            var objectClass = default(int?);
            // Get the classid from the parent object node.
            var parent = node.SelectSingleNode(@"../../@classid");
            int temp;
            if (parent != null && int.TryParse(parent.Value, out temp))
            {
                objectClass = temp;
            }
            return objectClass;
        }

        /// <summary>
        /// Fix any out-of-date object version references. Objects can be out-of-date
        /// after reloading their definition and the not retrieving the newest version of the class
        /// from the controller.
        /// </summary>
        /// <param name="classCache">The references class cache.</param>
        public void FixObjectVersions(XmlNode classCache)
        {
            // Classes that are missing from the cache, or that lack a classVersion, are skipped
            // with a warning, so only the classes that were found are updated.
            var classVersions = FindClassVersions(ObjectsToFix, classCache);
            foreach (var classVersion in classVersions)
            {
                UpdateObjectVersion(classVersion.Key, classVersion.Value);
            }
        }

        /// <summary>
        /// Finds the latest class version for the specified class ids.
        /// </summary>
        /// <params name-"classIds">The class id list of class versions to find.</params>
        /// <params name="classCache">The class cache to search for the versions.</params>
        /// <returns>A dictionary of class ids and versions found in the cache: classId -> classVersion.</returns>
        private Dictionary<int, string> FindClassVersions(IEnumerable<int> classIds, XmlNode classCache)
        {
            var classVersions = new Dictionary<int, string>();
            foreach (var classId in classIds)
            {
                // The query is not namespace-qualified, so it only matches objectClass elements
                // with no namespace. Its leading "//" searches the whole document that owns
                // classCache, not only the nodes beneath it.
                var classQuery = string.Format("//objectClass[@id='{0}']", classId);
                var classNode = classCache.SelectSingleNode(classQuery);
                if (classNode == null)
                {
                    Trace.WriteLine(TraceLevel.Warning, string.Format("Did not find object classId {0}", classId), "CafDocumentFixer", "FindClassVersions");
                    continue;
                }

                // The null-conditional operators turn a missing attribute collection or attribute
                // into null instead of throwing.
                var classVersion = classNode.Attributes?["classVersion"]?.Value;
                if (classVersion == null)
                {
                    Trace.WriteLine(TraceLevel.Warning, string.Format("Did not find classVersion for object classId {0}", classId), "CafDocumentFixer", "FindClassVersions");
                    continue;
                }

                // Add throws if classIds contains the same id twice.
                classVersions.Add(classId, classVersion);
            }

            return classVersions;
        }

        /// <summary>
        /// Updates the object version for objects of a class using the classid.
        /// </summary>
        /// <params name="classId">The classid of the object to update.</params>
        /// <params name="classVersion">The new class version for the objects.</params>
        private void UpdateObjectVersion(int classId, string classVersion)
        {
            // For example, classId 161 gives "/jalberio:objects/jalberio:object[@classid=161]", a
            // numeric comparison against the attribute.
            var objectQueryString = string.Format("{0}[@classid={1}]", ObjectPath, classId);
            var objectNodes = doc.SelectNodes(objectQueryString, nsmgr);

            // OfType skips any non-element results. SetAttribute adds the attribute or overwrites
            // an existing one.
            foreach (var objectNode in objectNodes.OfType<XmlElement>())
            {
                objectNode.SetAttribute("classVersion", classVersion);
            }
        }

        /// <summary>
        /// Fix wrong versions like 10.1.0.0 to 10.1.0.61
        /// </summary>
        /// <param name="nodePath"></param>
        private void FixVersionInNode(string nodePath)
        {
            // Does nothing when the path matches no node.
            var versionNode = doc.SelectSingleNode(nodePath, nsmgr);

            if (versionNode != null)
            {
                // Any other text, including empty text, is overwritten with this value and the
                // Version_10_1 flag is set. A node that already holds it is left alone.
                const string release_10_Version = "62";
                //0.0 version is only 10.1.0.0 version so both are same
                if (versionNode.InnerText != release_10_Version)
                {
                    versionNode.InnerText = release_10_Version;
                    fixesDone |= CafFixes.Version_10_1;
                }
            }
        }

        /// <summary>
        /// Fix wrong versions like 10.1.0.0 to 10.1.0.61
        /// </summary>
        public void FixACSAndDMCSVersion()
        {
            var version = doc.SelectSingleNode(StandardVersionPropertyPath, nsmgr);
            if (version != null)
            {
                var standardVersion = version.InnerText;
                //this is just invalid version, all other releases have valid versions 10.1.2 etc
                if (standardVersion.StartsWith("10.1."))
                {
                    FixVersionInNode(ApplicationClassSetVersionPropertyPath);
                    FixVersionInNode(DeviceModelClassSetVersionPropertyPath);
                }
            }

        }

        /// <summary>
        /// Corrects invalid null values in Time Value ema's and Field Point Objects.
        /// </summary>
        public void RemoveNilFlag()
        {
            // Value property id is 174
            var valueNodes = doc.SelectNodes("//jalberio:property[@id='174']", nsmgr);
            // Three passes, each over one property id. Each pass replaces value nodes through
            // FixNilNode and sets NullFlag when a replacement reports a fix.
            if (valueNodes != null)
            {
                foreach (XmlNode valueNode in valueNodes)
                {
                    // Expects the shape property, then data, then value. A property without a
                    // child, or a child without its own child, makes FirstChild null, and the call
                    // throws.
                    XmlNode dataNode = valueNode.FirstChild.FirstChild;
                    var isFixedforNU = FixNilNode(dataNode);
                    if (isFixedforNU)
                        fixesDone |= CafFixes.NullFlag;
                }
            }

            // Value property id is 123 Present value of TimeBool/ classid= 31
            valueNodes = doc.SelectNodes("//jalberio:property[@id='123']", nsmgr);
            if (valueNodes != null)
            {
                foreach (XmlNode singleNode in valueNodes)
                {
                    // For property 123, each child of the data's first child is handed to
                    // FixTimeValueNilNodes.
                    XmlNodeList list = singleNode.FirstChild.FirstChild.ChildNodes;
                    for (int index = 0; index < list.Count; index++)
                    {
                        var isFixedforNU = FixTimeValueNilNodes(list[index]);
                        if (isFixedforNU)
                            fixesDone |= CafFixes.NullFlag;
                    }
                }
            }

            // TimeValue Value property id is 38
            valueNodes = doc.SelectNodes("//jalberio:property[@id='38']", nsmgr);
            if (valueNodes != null)
            {
                foreach (XmlNode singleNode in valueNodes)
                {
                    // For property 38, each item's sixth child (index 5) is used and its first
                    // child is passed on. An item with fewer than six children throws.
                    XmlNodeList list = singleNode.FirstChild.FirstChild.ChildNodes;
                    for (int index = 0; index < list.Count; index++)
                    {
                        var isFixedforNU = FixTimeValueNilNodes(list[index].ChildNodes[5].FirstChild);
                        if (isFixedforNU)
                            fixesDone |= CafFixes.NullFlag;
                    }
                }
            }

        }

        /// <summary>
        /// Walks every child of inputNode that has children, treats that child's last child's first
        /// child as the value, and fixes it. Returns true if any of those fixes reported a change.
        /// </summary>
        private bool FixTimeValueNilNodes(XmlNode inputNode)
        {
            bool isNodeFixedForNullFindings = false;

            //Included because sometimes the last day value returns with no node at all
            if (inputNode.ChildNodes.Count == 0)
            {
                // An input with no children gets an empty "struct" element in the namespace of the
                // document's first child. That element has no children itself, so the loop below
                // skips it.
                XmlNode copiedNode = doc.CreateNode(XmlNodeType.Element, "struct", doc.FirstChild.NamespaceURI);
                inputNode.AppendChild(copiedNode);
            }

            XmlNodeList childNodeList = inputNode.ChildNodes;
            for (int i = 0; i < childNodeList.Count; i++)
            {
                if (childNodeList[i].HasChildNodes)
                {
                    XmlNode valueNode = childNodeList[i].LastChild.FirstChild;
                    // The OR keeps the result true once any child has been fixed.
                    isNodeFixedForNullFindings |= FixNilNode(valueNode);
                }
            }
            return isNodeFixedForNullFindings;
        }

        /// <summary>
        /// Computes a replacement with GetWithoutNilNode, then detaches the old node and appends
        /// the replacement to the same parent. The result is the flag that GetWithoutNilNode
        /// reports.
        /// </summary>
        private bool FixNilNode(XmlNode inputNode)
        {
            XmlNode parentNode = inputNode.ParentNode;
            bool isNodeFixedForNullFindings = false;
            XmlNode referenceNode = GetWithoutNilNode(inputNode, out isNodeFixedForNullFindings);
            if (parentNode != null)
            {
                //remove the complete node containing the "nil" = "true" not just the attribute.
                parentNode.RemoveChild(inputNode);
                // AppendChild puts the node at the end of the parent's children, not at the old
                // position. When GetWithoutNilNode returns oldNode itself, that node is simply
                // moved to the end.
                parentNode.AppendChild(referenceNode);
            }
            return isNodeFixedForNullFindings;
        }

        /// <summary>
        /// Removes the nil flag from the XML node and returns the new node 
        /// which needs to be added in its place.
        /// </summary>
        /// <param name="oldNode">The xml node.</param>
        private XmlNode GetWithoutNilNode(XmlNode oldNode, out bool isNodeFixedForNullFindings)
        {
            // Two cases by element name. A "numeric" element is always replaced with a new element
            // whose kind depends on the owning object's type properties. Any other element is only
            // changed when it carries an "xsi:nil" attribute.
            isNodeFixedForNullFindings = false;
            if (oldNode.Name.Equals("numeric"))
            {
                string targetDataType = "enum";
                // determine the data type from the present value type property of the object
                XmlNode temp1 = oldNode.SelectSingleNode("ancestor::jalberio:object/jalberio:property[@id='951']", nsmgr);
                if (temp1 != null)
                {
                    string str = temp1.FirstChild.FirstChild.InnerText;
                    if (str.Equals("1"))
                        targetDataType = "boolean";
                    else if (str.Equals("2"))
                        targetDataType = "unsignedLong";
                    else if (str.Equals("3"))
                        targetDataType = "long";
                    else if (str.Equals("4"))
                        targetDataType = "float";
                    else if (str.Equals("5"))
                        targetDataType = "double";
                    else if (str.Equals("9"))
                        targetDataType = "enum";
                    else if (str.Equals("16"))
                        targetDataType = "unsignedByte";
                    else if (str.Equals("17"))
                        targetDataType = "short";
                    else if (str.Equals("18"))
                        targetDataType = "unsignedShort";
                }
                else
                {
                    //check if the object is an Analog
                    XmlNode analogPV = oldNode.SelectSingleNode("ancestor::jalberio:object/jalberio:property[@id='950']", nsmgr);
                    // Used only when property 951 is absent: text "1" gives float and anything
                    // else gives enum. With neither property present, the type stays enum.
                    if (analogPV != null)
                    {
                        string str = analogPV.FirstChild.FirstChild.InnerText;
                        targetDataType = str.Equals("1") ? "float" : "enum";
                    }
                    else
                        targetDataType = "enum";

                }
                if (targetDataType.Equals("enum"))
                {
                    // The enum replacement is created in the namespace of the document's first
                    // child and holds the fixed text 65532.
                    XmlNode referenceNode = doc.CreateNode(XmlNodeType.Element, "enum", doc.FirstChild.NamespaceURI);
                    referenceNode.InnerText = "65532";
                    isNodeFixedForNullFindings = true;
                    return referenceNode;
                }
                else if (targetDataType.Equals("boolean")
                    || targetDataType.Equals("float")
                    || targetDataType.Equals("double")
                    || targetDataType.Equals("short")
                    || targetDataType.Equals("long")
                    || targetDataType.Equals("unsignedLong")
                    || targetDataType.Equals("unsignedShort")
                    || targetDataType.Equals("unsignedByte"))
                {
                    // Every non-enum type becomes a "null" element whose text is the numeric data
                    // type id from FdbStoredProcWrapper.
                    XmlNode referenceNode = doc.CreateNode(XmlNodeType.Element, "null", doc.FirstChild.NamespaceURI);
                    referenceNode.InnerText = FdbStoredProcWrapper.GetDataTypeId(targetDataType).ToString();
                    isNodeFixedForNullFindings = true;
                    return referenceNode;
                }
            }
            else
            {
                // The attribute is looked up by its qualified name "xsi:nil", so the prefix must
                // be exactly "xsi".
                var nilAttribute = oldNode.Attributes?["xsi:nil"];

                if (nilAttribute != null)
                {
                    // An enum is fixed in place: the attribute is dropped, the text is set, and
                    // the node itself is returned by the final return.
                    if (oldNode.Name.Equals("enum"))
                    {
                        oldNode.Attributes.Remove(nilAttribute);
                        oldNode.InnerText = "65532";
                    }

                    if (oldNode.Name.Equals("boolean")
                    || oldNode.Name.Equals("float")
                    || oldNode.Name.Equals("double")
                    || oldNode.Name.Equals("short")
                    || oldNode.Name.Equals("long")
                    || oldNode.Name.Equals("unsignedLong")
                    || oldNode.Name.Equals("unsignedShort")
                    || oldNode.Name.Equals("unsignedByte"))
                    {
                        // The attribute is removed from the old node, but the new "null" element
                        // is what FixNilNode puts in its place.
                        oldNode.Attributes.Remove(nilAttribute);
                        XmlNode newNode = doc.CreateNode(XmlNodeType.Element, "null", doc.FirstChild.NamespaceURI);
                        newNode.InnerText = FdbStoredProcWrapper.GetDataTypeId(oldNode.Name.Trim()).ToString();
                        return newNode;
                    }
                }
            }

            // Anything that matched no case comes back unchanged, and FixNilNode still moves it to
            // the end of its parent.
            return oldNode;
        }

        #region Fix Attached, Connections, etc.

        /// <summary>
        /// The main method to fix application data.
        /// </summary>
        public void FixApplicationData()
        {
            // The order matters. GetInitialData fills blocks and activities, which every later
            // step reads. Connections are repaired before identifiers are compared. The
            // ghost-block step runs last and removes exposed ports.
            GetInitialData();
            FixConnections();
            FixMismatchingChildBacOIds();
            PrintGhostBlocks();
        }

        /// <summary>
        /// Gets the initial data - block, activities.
        /// </summary>
        private void GetInitialData()
        {
            blocks = GetBlocks();
            // The query is deferred until ToList below, so CreateActivityInfo runs exactly once
            // for each activity-sequencer block.
            var activityBlocks =
                from block in blocks
                where block.ObjectIdentifier.IsActivitySequencer
                select CreateActivityInfo(block);
            activities = activityBlocks.ToList();
            // Must run after activities is assigned, because it searches that field.
            DetermineHybridActivities();
        }

        /// <summary>
        /// Fix connections.
        /// </summary>
        private void FixConnections()
        {
            activities.ForEach(FixConnections);
        }

        /// <summary>
        /// Fix connections.
        /// </summary>
        /// <param name="activityInfo">The activity info.</param>
        private void FixConnections(ActivityInfo activityInfo)
        {
            // Duplicates are removed and the indexes renumbered first, so the invalid-connection
            // pass works with the compacted indexes. Only hybrid activities get the second pass.
            FixDuplicateConnections(activityInfo);
            if (activityInfo.IsHybrid)
            {
                FixInvalidConnections(activityInfo);
            }
        }

        /// <summary>
        /// Fix duplicate connections.
        /// </summary>
        /// <param name="activityInfo">The activity info.</param>
        private void FixDuplicateConnections(ActivityInfo activityInfo)
        {
            var removedConnections = RemoveDuplicateConnections(activityInfo);

            if (removedConnections.Count > 0)
            {
                // Both calls use removedConnections, whose Connection objects keep their original
                // indexes because they were taken out of info.Connections before renumbering.
                FixContinuationList(activityInfo, removedConnections);
                FixStateConnections(activityInfo, removedConnections);
                fixesDone |= CafFixes.Connections;
            }
        }

        /// <summary>
        /// Fixes the state connections.
        /// </summary>
        /// <params name="info">The info.</params>
        /// <params name="removedConnections">The removed connections.</params>
        private void FixStateConnections(ActivityInfo info, List<Connection> removedConnections)
        {
            // Deletes each state entry that pointed at a removed connection and shifts every other
            // entry down by the number of removed connections with a lower index. For example,
            // with 2 and 5 removed, entry 7 becomes 5, entry 3 becomes 2 and entry 1 stays 1.
            var builder = new StringBuilder("\n");
            foreach (var connectionSwimlane in info.ConnectionSwimlanes)
            {
                var stateConnections = connectionSwimlane.Node.SelectNodes(StateConnectionStructPath, nsmgr);
                if (stateConnections != null)
                {
                    foreach (XmlNode stateConnection in stateConnections)
                    {
                        var connectionIndexNode = stateConnection.SelectSingleNode(StateConnectionIndexPath, nsmgr);

                        // Entries already detached from the tree, or entries without an index
                        // node, are skipped.
                        if (stateConnection.ParentNode != null && connectionIndexNode != null)
                        {
                            // int.Parse throws if the index text is not an integer.
                            var connectionIndex = int.Parse(connectionIndexNode.Value);
                            if (removedConnections.Exists(connection => connection.Index == connectionIndex))
                            {
                                builder.AppendFormat("Removing state connection structure under '{0}': {1}\n",
                                    info.Block.Reference, stateConnection.OuterXml);
                                stateConnection.RemoveSelf();
                                // The in-memory swimlane is kept in step with the XML so that
                                // later lookups see the same items.
                                connectionSwimlane.RemoveItem(connectionIndex);
                            }
                            else
                            {
                                var numberRemoved = removedConnections.Count(connection => connection.Index < connectionIndex);
                                var updatedIndex = connectionIndex - numberRemoved;

                                builder.AppendFormat("Updating state connection index under '{0}' to '{1}': {2}\n",
                                    info.Block.Reference, updatedIndex, stateConnection.OuterXml);
                                // connectionIndexNode is a text node, so setting Value rewrites
                                // the index text directly.
                                connectionIndexNode.Value = Convert.ToString(updatedIndex);
                                connectionSwimlane.ChangeItem(connectionIndex, updatedIndex);
                            }
                        }
                    }
                }
            }

            // The builder starts with "\n", so a run with nothing logged trims to an empty string,
            // which WriteMessage ignores.
            var message = builder.ToString().TrimEnd('\n', '\r');
            WriteMessage(message);
        }

        /// <summary>
        /// Fixes the continuation list.
        /// </summary>
        /// <params name="info">The info.</params>
        /// <params name="removedConnections">The removed connections.</params>
        private void FixContinuationList(ActivityInfo info, List<Connection> removedConnections)
        {
            // Continuation structs are positional: the counter advances for every struct,
            // including removed ones, so position n is compared with original connection index n.
            var continuationNodes = info.Block.Node.SelectNodes(ContinuationStructPath, nsmgr);
            if (continuationNodes != null)
            {
                var connectionIndex = 0;
                var builder = new StringBuilder("\n");
                foreach (XmlNode continuationNode in continuationNodes)
                {
                    int tempConnectionIndex = connectionIndex;
                    if (continuationNode.ParentNode != null && removedConnections.Exists(connection => connection.Index == tempConnectionIndex))
                    {
                        builder.AppendFormat("Removing continuation structure at '{0}' under '{1}': {2}\n",
                            connectionIndex, info.Block.Reference, continuationNode.OuterXml);
                        continuationNode.RemoveSelf();
                    }
                    connectionIndex++;
                }
                var message = builder.ToString().TrimEnd('\n', '\r');
                WriteMessage(message);
            }
        }

        /// <summary>
        /// Fixes the invalid connections.
        /// </summary>
        /// <params name="info">The info.</params>
        private void FixInvalidConnections(ActivityInfo info)
        {
            // For each connection whose state differs from its block's state, the target state is
            // created if needed, the connection's entry is removed from its current state, and a
            // new entry is added to the block's state.
            IEnumerable<InvalidConnection> invalidConnections = info.GetInvalidConnections();

            var builder = new StringBuilder("\n");
            foreach (var item in invalidConnections)
            {
                var invalidState = item.Connection.Swimlane;
                var targetState = item.Block.Swimlane;
                var connectionIndex = item.Connection.Index;
                // Checks whether the block's state already has a struct in the state-connection
                // list.
                var stateExists = info.ConnectionSwimlanes.Any(cnxnSwimlane => cnxnSwimlane.State == targetState);

                if (!stateExists)
                {
                    // Need to create state connections state if it doesn't exist, e.g. Block Swimlane is 1, but
                    // Connection Swimlanes only contains state 3
                    var connectionList = info.Block.Node.SelectSingleNode(StateConnectionListPath, nsmgr);
                    // When the list node is missing, no state is added here, and the Single lookup
                    // below then finds no swimlane for the target state.
                    if (connectionList != null)
                    {
                        builder.AppendFormat("Adding state connection state structure with state '{0}' under '{1}'\n",
                            targetState, info.Block.Reference);
                        // Builds a struct whose first element holds the state in a nested enum. It
                        // then appends an empty listof element as the second struct element,
                        // matching the layout that StateConnectionStructPath expects.
                        var structConnectionElements = CreateXmlElementChain(targetState.ToString(), "struct", "structElement", "enum");
                        var structEmptyList = CreateXmlElementChain(null, "structElement", "listof");
                        structConnectionElements.AppendChild(structEmptyList);

                        connectionList.AppendChild(structConnectionElements);
                        // Registering the new swimlane lets the Single lookup below find it.
                        info.ConnectionSwimlanes.Add(new ConnectionSwimlane(structConnectionElements, targetState));
                    }
                }

                // Remove the connection from its current state object.
                var connectionSwimlanes = info.ConnectionSwimlanes.Where(cnxnSwimlane => cnxnSwimlane.State == invalidState);

                // Removes, from every swimlane of the old state, the entry that points at this
                // connection index, in the XML and in the swimlane model.
                connectionSwimlanes.ForEach(oldSwimlane =>
                {
                    var stateConnection = oldSwimlane.Node.SelectSingleNode(string.Format(StateConnectionIndexSearchPath, connectionIndex), nsmgr);

                    if (stateConnection != null)
                    {
                        builder.AppendFormat("Removing state connection from state '{0}' under '{1}': {2}\n",
                            oldSwimlane.State, info.Block.Reference, stateConnection.OuterXml);
                        stateConnection.RemoveSelf();
                        oldSwimlane.RemoveItem(connectionIndex);
                    }
                });

                // Get the new swimlane for the block.
                var newSwimlane = info.ConnectionSwimlanes.Single(cnxnSwimlane => cnxnSwimlane.State == targetState);

                // Add the connection to the new state.
                var connectionType = info.DetermineConnectionType(item.Connection);
                builder.AppendFormat("Adding state connection structure to state '{0}' under '{1}'; connection index = {2}; connection type = {3}\n",
                    newSwimlane.State, info.Block.Reference, connectionIndex, connectionType);
                // The index is cast to UInt16 for the new entry, and the type comes from
                // DetermineConnectionType.
                newSwimlane.CreateXmlItem(new SwimlaneConnection((UInt16)connectionIndex, connectionType));
            }

            // The Connections flag is set only when at least one invalid connection was handled.
            if (invalidConnections.Any())
            {
                fixesDone |= CafFixes.Connections;
            }

            var message = builder.ToString().TrimEnd('\n', '\r');
            WriteMessage(message);
        }

        /// <summary>
        /// Remove duplicate connections.
        /// </summary>
        /// <params name="info">The info.</params>
        /// <returns></returns>
        private static List<Connection> RemoveDuplicateConnections(ActivityInfo info)
        {
            var builder = new StringBuilder("\n");
            // Groups connections by their own equality. In each group the first one is kept and
            // the rest are removed. For example, if 1 and 3 equal 0 out of indexes 0 to 3, then 1
            // and 3 are removed and 0 and 2 are renumbered to 0 and 1.
            var connectionGroups = info.Connections.GroupBy(connection => connection).Where(connectionGroup => connectionGroup.Count() > 1);
            var duplicateConnections = connectionGroups.SelectMany(group => group.Skip(1)).ToList();

            duplicateConnections.ForEach(connection =>
            {
                builder.AppendFormat("Removing duplicate connection at index '{0}' under '{1}': {2}\n", connection.Index, info.Block.Reference, connection.Node.OuterXml);
                connection.Node.RemoveSelf();
            });

            // Matches by index, so every list entry sharing a removed connection's index is
            // dropped.
            info.Connections.RemoveAll(connection => duplicateConnections.Any(dupeConnection => connection.Index == dupeConnection.Index));

            // Renumbers the survivors contiguously from 0, so Index again equals each connection's
            // position among the connection structs.
            info.Connections.ForEach((connection, index) => { connection.Index = index; });

            var message = builder.ToString().TrimEnd('\n', '\r');
            WriteMessage(message);
            return duplicateConnections;
        }

        /// <summary>
        /// Prints the ghost blocks.
        /// </summary>
        private void PrintGhostBlocks()
        {
            // GetGhostBlocks already removed the exposed ports. This method only sets the
            // GhostBlocks flag when a header has at least one ghost, and logs each ghost; the
            // ghosts' own object elements are not touched here.
            var ghostBlocks = GetGhostBlocks();

            var builder = new StringBuilder("\n");
            foreach (var value in ghostBlocks.Values)
            {
                if (value.Any())
                {
                    fixesDone |= CafFixes.GhostBlocks;
                    foreach (var block in value)
                    {
                        builder.AppendFormat("Deleting ghost block '{0}'\n", block.Reference);
                    }
                }
            }

            var message = builder.ToString().TrimEnd('\n', '\r');
            WriteMessage(message);
        }

        /// <summary>
        /// For each activity whose block-list length equals the number of child blocks found by
        /// reference, list identifiers that match no child are paired in order with children that
        /// match no list entry. Each wrong identifier then takes the child's class and instance.
        /// For example, list [A,B,X] and children [A,B,Y] pair X with Y.
        /// </summary>
        private void FixMismatchingChildBacOIds()
        {
            var builder = new StringBuilder("\n");
            foreach (var activityInfo in activities)
            {
                var headerBlock = activityInfo.Block;
                var childBlocks = GetChildBlocks(headerBlock);
                // Pairing by position needs both sides to be the same size, so activities with a
                // different count are left alone.
                if (activityInfo.BlockList.Count == childBlocks.Count)
                {
                    var mismatchedBacOIds = new List<BacOId>(activityInfo.BlockList);
                    var matchingBlockList = mismatchedBacOIds.Where(childBacOId => childBlocks.Any(childBlock => childBacOId.Equals(childBlock.ObjectIdentifier))).ToList();
                    var found = childBlocks.Where(childBlock => !matchingBlockList.Any(childBacOId => childBacOId.Equals(childBlock.ObjectIdentifier))).ToList();
                    // What remains are the list identifiers that no child carries.
                    mismatchedBacOIds.RemoveAll(bacOId => matchingBlockList.Any(bacOId.Equals));

                    // The pairing only happens when the leftovers on both sides have equal counts.
                    if (mismatchedBacOIds.Count() == found.Count())
                    {
                        for (int i = 0; i < mismatchedBacOIds.Count; i++)
                        {
                            var wrong = mismatchedBacOIds[i];
                            var correct = found[i];

                            if (!correct.ObjectIdentifier.Equals(wrong))
                            {
                                var originalWrong = wrong;
                                // The message is formatted before UpdateValues runs, so it shows
                                // the old value even though originalWrong and wrong are the same
                                // object.
                                builder.AppendFormat("Fixing mismatch '{0}' -> '{1}'\n", originalWrong, correct.ObjectIdentifier);
                                wrong.UpdateValues(correct.ObjectIdentifier.ClassId, correct.ObjectIdentifier.InstanceId);
                                fixesDone |= CafFixes.MismatchedBACOIds;
                            }
                        }
                    }
                }
            }

            var message = builder.ToString().TrimEnd('\n', '\r');
            WriteMessage(message);
        }

        /// <summary>
        /// Returns a dictionary containing ghost blocks.
        /// </summary>
        /// <returns>The dictionary containing the ghost blocks.</returns>
        private Dictionary<Block, List<Block>> GetGhostBlocks()
        {
            // A ghost is a block found as a child by its reference but absent from the header's
            // BlockList. The result maps each activity block to its ghosts, and the exposed-port
            // entries of ghosts are removed from the parent along the way.
            var childBacOIds = new Dictionary<Block, List<BacOId>>();
            var childBlocks = new Dictionary<Block, List<Block>>();

            foreach (var activity in activities)
            {
                childBacOIds[activity.Block] = activity.BlockList;
                childBlocks[activity.Block] = GetChildBlocks(activity.Block);
            }

            var ghostBlocks = new Dictionary<Block, List<Block>>(childBlocks.Count - childBacOIds.Count);
            foreach (var headerBlock in childBlocks.Keys)
            {
                Block tempKey = headerBlock;
                ghostBlocks[headerBlock] = childBlocks[headerBlock].Where(
                    childBlock => !childBacOIds[tempKey].Any(childBacOId => childBacOId.Equals(childBlock.ObjectIdentifier))).ToList();
            }

            var hanging = new StringBuilder("\n");
            foreach (var keyValuePair in ghostBlocks)
            {
                var parentBlock = keyValuePair.Key;

                foreach (var ghostBlock in keyValuePair.Value)
                {
                    var exposedPort = ghostBlock.AttributeId;
                    // A block without an attribute id has a default JalberioEnum whose Exists is
                    // false, so it has no port to remove.
                    if (exposedPort.Exists)
                    {
                        var exposedPortsListItem = parentBlock.Node.SelectSingleNode(string.Format(ExposedPortsListQuery, exposedPort.Set, exposedPort.Content), nsmgr);
                        if (exposedPortsListItem != null)
                        {
                            hanging.AppendFormat("Removing exposed port in block '{0}' because the child block is a ghost: {1}\n",
                                parentBlock.Reference, exposedPort);
                            exposedPortsListItem.RemoveSelf();
                        }
                    }
                }
            }
            var message = hanging.ToString().TrimEnd('\n', '\r');
            WriteMessage(message);

            return ghostBlocks;
        }

        /// <summary>
        /// Gets the child blocks.
        /// </summary>
        /// <params name="activityInfo">The activity info.</params>
        /// <returns>Returns the child blocks.</returns>
        private List<Block> GetChildBlocksFromBlockList(ActivityInfo activityInfo)
        {
            // Calculate possible matches.
            var possibleMatches = activityInfo.BlockList.Select((childBlock, index) => new
            {
                Index = index,
                Reference = string.Format("{0}.{1}_{2}", activityInfo.Block.Reference, childBlock.ClassId, childBlock.InstanceId)
            });

            // Joins the blocks on the reference "parent.classId_instanceId". For example, parent
            // "P" with an entry of class 5 and instance 3 gives "P.5_3". The projection changes
            // the shared Block objects, setting Index to the block-list position and Swimlane to
            // the state that contains that position, or -1.
            var childBlocks = blocks.Join(possibleMatches, block => block.Reference, bacoid => bacoid.Reference, (block, bacoid) =>
            {
                block.Index = bacoid.Index;
                // GetSwimlane returns null when no state contains the position and throws when
                // more than one does.
                var swimlane = GetSwimlane<BlockSwimlane, int>(block.Index, activityInfo.BlockSwimlanes);
                block.Swimlane = swimlane == null ? -1 : swimlane.State;
                return block;
            });

            // The Join is deferred, so the Block updates happen here.
            return childBlocks.ToList();
        }

        /// <summary>
        /// Gets the child blocks.
        /// </summary>
        /// <params name="block">The block.</params>
        /// <returns>Returns the child blocks.</returns>
        private List<Block> GetChildBlocks(Block block)
        {
            // Unlike GetChildBlocksFromBlockList, this ignores the BlockList. A child is any block
            // whose reference equals the header reference followed by ".classId_instanceId" built
            // from the child's own identifier.
            var childBlocks = new List<Block>();
            foreach (var actualBlock in blocks)
            {
                var formattedReference = string.Format("{0}.{1}_{2}", block.Reference, actualBlock.ObjectIdentifier.ClassId, actualBlock.ObjectIdentifier.InstanceId);

                if (actualBlock.Reference.Equals(formattedReference))
                {
                    childBlocks.Add(actualBlock);
                }
            }
            return childBlocks;
        }
        #endregion

        #region Create Tuples for activities

        /// <summary>
        /// Create activityinfo.
        /// </summary>
        /// <params name="activityBlock">The activity block.</params>
        /// <returns>A new ActivityInfo.</returns>
        private ActivityInfo CreateActivityInfo(Block activityBlock)
        {
            // The swimlanes and BlockList must be set before Connections and ChildBlocks are
            // built, because those two read them from info.
            var info = new ActivityInfo
            {
                ConnectionSwimlanes = GetConnectionSwimlanes(activityBlock.Node),
                BlockSwimlanes = GetBlockSwimlanes(activityBlock.Node),
                BlockList = GetBlockList(activityBlock.Node),
                Block = activityBlock
            };
            info.Connections = GetConnections(activityBlock.Node, info.ConnectionSwimlanes);
            info.ChildBlocks = GetChildBlocksFromBlockList(info);
            return info;
        }

        private void DetermineHybridActivities()
        {
            // Each matching object's parent block marks its activity as hybrid. SingleOrDefault
            // throws if two activities share that block.
            var nodes = doc.SelectNodes(AttributeIdObjectPath, nsmgr);

            if (nodes != null)
            {
                foreach (XmlNode node in nodes)
                {
                    Block parentBlock = GetParentBlock(node);

                    ActivityInfo info = activities.SingleOrDefault(activity => activity.Block.Equals(parentBlock));
                    if (info != null)
                    {
                        info.IsHybrid = true;
                    }
                }
            }
        }

        private Block GetParentBlock(XmlNode node)
        {
            // Strips the last "." segment of the object's ref, so "A.B.C" gives "A.B". A ref
            // without '.' makes Substring throw, and Single throws unless exactly one block has
            // that reference.
            var attributeId = XmlNodeHelper.GetAttributeValue(node, "ref");
            var parentReference = attributeId.Substring(0, attributeId.LastIndexOf('.'));
            return blocks.Single(block => block.Reference == parentReference);
        }

        private List<Connection> GetConnections(XmlNode activityNode, IEnumerable<ConnectionSwimlane> swimlanes)
        {
            var connections = new List<Connection>();

            // Indexes follow document order from 0. Each connection takes the state of the
            // swimlane that holds its index.
            var connectionNodes = activityNode.SelectNodes(ConnectionStructPath, nsmgr);
            if (connectionNodes != null)
            {
                int index = 0;
                foreach (XmlNode connectionNode in connectionNodes)
                {
                    ConnectionSwimlane swimlane = GetSwimlane<ConnectionSwimlane, SwimlaneConnection>(index, swimlanes);
                    // Post-increment passes the current index and then advances it.
                    connections.Add(CreateConnection(connectionNode, index++, swimlane));
                }
            }
            return connections;
        }

        /// <summary>
        /// Gets the connection swimlanes.
        /// </summary>
        /// <params name="activityNode">The activity node.</params>
        /// <returns>The connection swimlanes.</returns>
        private List<ConnectionSwimlane> GetConnectionSwimlanes(XmlNode activityNode)
        {
            // One ConnectionSwimlane per state struct under the state-connection property.
            return GetObjects(activityNode, StateConnectionPath, CreateConnectionSwimlane);
        }

        /// <summary>
        /// Gets the block swimlanes.
        /// </summary>
        /// <params name="activityNode">The activity node.</params>
        /// <returns>The block swimlanes.</returns>
        private List<BlockSwimlane> GetBlockSwimlanes(XmlNode activityNode)
        {
            // One BlockSwimlane per state struct under the state-block property.
            return GetObjects(activityNode, StateBlockPath, CreateBlockSwimlane);
        }

        private List<BacOId> GetBlockList(XmlNode node)
        {
            return GetObjects(node, BlockListArrayPath, CreateBacOId);
        }

        /// <summary>
        /// Gets the blocks.
        /// </summary>
        /// <returns>The blocks.</returns>
        private List<Block> GetBlocks()
        {
            // Every object except '8-1' becomes a Block, so activities and their children all come
            // from this list.
            return GetObjects(doc, ChildObjectPath, CreateBlock);
        }

        /// <summary>
        /// Applies the factory to each match in document order and passes the shared namespace
        /// manager. It returns an empty list when nothing matches.
        /// </summary>
        private List<T> GetObjects<T>(XmlNode node, string xPath, Func<XmlNode, XmlNamespaceManager, T> func)
        {
            var items = new List<T>();
            var itemNodes = node.SelectNodes(xPath, nsmgr);

            if (itemNodes != null)
            {
                foreach (XmlNode stateBlockNode in itemNodes)
                {
                    items.Add(func(stateBlockNode, nsmgr));
                }
            }
            return items;
        }
        #endregion

        #region Helper Functions


        /// <summary>
        /// Creates the xml element chain.
        /// </summary>
        /// <params name="lastValue">The last value.</params>
        /// <params name="names">The element chain.</params>
        /// <returns></returns>
        private XmlElement CreateXmlElementChain(string lastValue, params string[] names)
        {
            // Creates the elements in this class's namespace rather than in the namespace of the
            // document's first child.
            return this.doc.CreateXmlElementChain(lastValue, NamespaceUri, names);
        }

        /// <summary>
        /// SingleOrDefault returns null when no swimlane contains the index and throws when more
        /// than one does.
        /// </summary>
        private static T GetSwimlane<T, TSwimlane>(int connectionIndex, IEnumerable<T> swimlanes) where T : Swimlane<TSwimlane>
        {
            return swimlanes.SingleOrDefault(swimlane => swimlane.ContainsItem(connectionIndex));
        }

        private static ConnectionSwimlane CreateConnectionSwimlane(XmlNode node, XmlNamespaceManager nsmgr)
        {
            var connections = GetSwimlaneItems(node, nsmgr, StateConnectionStructPath, CreateSwimlaneConnection);
            return XmlDataTypeFactory.CreateSwimlane<ConnectionSwimlane, SwimlaneConnection>(node, connections);
        }

        /// <summary>
        /// Reads by child position: the first child holds the index and the second holds the type.
        /// ushort.Parse throws on non-numeric or out-of-range text, and Enum.Parse accepts a member
        /// name or a number.
        /// </summary>
        private static SwimlaneConnection CreateSwimlaneConnection(XmlNode node)
        {
            var connectionIndex = node.ChildNodes[0].InnerText;
            var type = node.ChildNodes[1].InnerText;

            return new SwimlaneConnection(ushort.Parse(connectionIndex), (ConnectionType)Enum.Parse(typeof(ConnectionType), type));
        }

        private static BlockSwimlane CreateBlockSwimlane(XmlNode node, XmlNamespaceManager nsmgr)
        {
            // Each unsignedShort in the state's list is a block-list position.
            var items = GetSwimlaneItems(node, nsmgr, StateBlockIndexPath, stateNode => int.Parse(stateNode.InnerText));
            return XmlDataTypeFactory.CreateSwimlane<BlockSwimlane, int>(node, items);
        }

        /// <summary>
        /// An iterator, so nothing is read until the sequence is enumerated, and enumerating it
        /// twice runs the query twice.
        /// </summary>
        private static IEnumerable<T> GetSwimlaneItems<T>(XmlNode node, XmlNamespaceManager nsmgr, string xPath, Func<XmlNode, T> itemSelector)
        {
            var itemNodes = node.SelectNodes(xPath, nsmgr);
            if (itemNodes != null)
            {
                foreach (XmlNode itemNode in itemNodes)
                {
                    yield return itemSelector(itemNode);
                }
            }
        }

        private static Connection CreateConnection(XmlNode node, int index, ConnectionSwimlane swimlane)
        {
            // A connection held by no state gets state -1, the same marker used for blocks.
            var state = (swimlane == null) ? -1 : swimlane.State;
            return XmlDataTypeFactory.CreateConnection(node, index, state);
        }

        /// <summary>
        /// Helper fucntion to get a JalberioEnum from an XmlNode.
        /// </summary>
        /// <params name="node">The XmlNode.</params>
        /// <returns>The JalberioEnum.</returns>
        private static JalberioEnum CreateJalberioEnum(XmlNode node)
        {
            // A missing attribute id gives a default JalberioEnum, whose Exists is used when looking
            // for ghost ports.
            if (node == null)
            {
                return new JalberioEnum();
            }

            // Both the set attribute and the text must parse as integers, or int.Parse throws.
            var set = XmlNodeHelper.GetAttributeValue(node, "set");
            var content = node.InnerText;
            return new JalberioEnum(int.Parse(set), int.Parse(content));
        }

        /// <summary>
        /// Helper function to get a BacOId from an XmlNode.
        /// </summary>
        private static BacOId CreateBacOId(XmlNode node, XmlNamespaceManager nsmgr)
        {
            // The namespace manager is unused; the parameter only fits the delegate shape that
            // GetObjects expects.
            return XmlDataTypeFactory.CreateBacOId(node);
        }

        /// <summary>
        /// Helper function to get a Block from an XmlNode.
        /// </summary>
        private static Block CreateBlock(XmlNode node, XmlNamespaceManager nsmgr)
        {
            // Either node may be absent. A missing attribute id turns into a default JalberioEnum.
            var objectIdNode = node.SelectSingleNode(ObjectIdentifierPath, nsmgr);
            var attrIdNode = node.SelectSingleNode(AttributeIdPath, nsmgr);

            var bacOId = CreateBacOId(objectIdNode, nsmgr);
            var attrId = CreateJalberioEnum(attrIdNode);

            return XmlDataTypeFactory.CreateBlock(node, bacOId, attrId);
        }
        #endregion

        /// <summary>
        /// Write the specified message to the trace log.
        /// </summary>
        /// <params name="message">The specified message.</params>
        private static void WriteMessage(string message)
        {
            // Empty messages are dropped, which is why the builders above start with "\n" and trim
            // it.
            if (string.IsNullOrEmpty(message))
            {
                return;
            }

            var stackTrace = new StackTrace();
            // Frame 1 is the immediate caller, so the trace entry names the method that logged the
            // message.
            var thisMethod = stackTrace.GetFrame(1).GetMethod();
            Trace.WriteLine(TraceLevel.Warning, message, thisMethod.DeclaringType.Name, thisMethod.Name);
        }

        /// <summary>
        /// Fix malformed peer reference structs, from:
        /// <struct>
        /// <objectIdentifier>
        /// </objectIdentifier>
        /// <totalSum>
        /// </totalSum>
        /// <totalSum>
        /// 20332 <- the problem, write a struct around this instead
        /// </totalSum>
        /// <alternateintervals>
        /// <unsignedShort>
        /// </unsignedShort>
        /// </alternateintervals>
        /// </struct>
        /// to:
        /// <struct>
        /// <objectIdentifier>
        /// </objectIdentifier>
        /// <totalSum>
        ///     <unsignedShort>
        ///     </unsignedShort>
        /// </totalSum>
        /// <alternateintervals>
        /// <unsignedShort>
        /// </unsignedShort>
        /// </alternateintervals>
        /// </struct>
        /// </summary>
        public void FixPeerReferenceStructures()
        {
            // Each matching unsignedLong is replaced by an unsignedShort with the same text,
            // appended at the end of the same parent. The PeerReferences flag is set when at least
            // one node matched.
            var invalidNodes = doc.SelectNodes(InvalidPeerReferenceArrayIndexPath, nsmgr);
            if (invalidNodes != null)
            {
                foreach (XmlNode invalidNode in invalidNodes)
                {
                    XmlElement newStructure = CreateXmlElementChain(invalidNode.InnerText, "unsignedShort");
                    // The new element is appended before the old node is removed, because
                    // ParentNode is no longer available once the node has been detached.
                    invalidNode.ParentNode.AppendChild(newStructure);
                    invalidNode.RemoveSelf();
                }

                if (invalidNodes.Count > 0)
                {
                    fixesDone |= CafFixes.PeerReferences;
                }
            }
        }
    }
}
