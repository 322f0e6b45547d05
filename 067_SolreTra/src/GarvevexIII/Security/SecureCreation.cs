using System;
using System.Xml;

using SolreTra.Garvevex;

using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.WebServices;
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Creation web reference object for web service calls.
    /// </summary>
    public sealed class SecureCreation : SecureWebServiceProtocol, ICreationProxy, WebServices.Interfaces.ICreation
    {
        #region Private Members

        #region properties
        /// <summary>
        /// Casts proxyClass on every access instead of caching it, so Close and Open take effect
        /// with no field to refresh. Between Close and Open this returns null, and calls through it
        /// throw NullReferenceException.
        /// </summary>
        private WebReferences.Creation Creation
        {
            get { return (WebReferences.Creation)proxyClass; }
        }
        #endregion

        #endregion Private Members

        #region Constructors (6)

        /// <summary>
        /// Initializes a new instance of the <see cref="Creation"/> class.
        /// </summary>
        public SecureCreation()
            : this(String.Empty)
        {
        }
        
        /// <summary>
        /// Initializes a new instance of the <see cref="Creation"/> class.
        /// </summary>
        /// <param name="hostName">Name of the host.</param>
        public SecureCreation(string hostName)
            : base(new WebReferences.Creation())
        {
            // The parameterless constructor passes an empty host here.
            Hostname = hostName;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Creation"/> class.
        /// </summary>
        /// <param name="hostName">Name of the host.</param>
        /// <param name="isSctUrl">if set to <c>true</c> [is is sct URL].</param>
        public SecureCreation(string hostName, bool isSctUrl)
            : base(new WebReferences.Creation(hostName, isSctUrl))
        {
            // The host and the SCT flag go both to the proxy constructor and to the wrapper
            // properties.
            Hostname = hostName;
            IsSctUrl = isSctUrl;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Creation"/> class.
        /// </summary>
        /// <param name="hostName">Name of the host.</param>
        /// <param name="port">Port number to use</param>
        public SecureCreation(string hostName, ushort port)
            : base(new WebReferences.Creation())
        {
            // The proxy is built without host arguments here. Host and port reach it only through
            // the wrapper properties.
            Hostname = hostName;
            Port = port;
        }

        #endregion Constructors (6)

        #region Methods (10)

        /// <summary>
        /// Creates a new clone based on the given reference, and creationRequst string. A navTree node can be created by reading nodes and OIDs in the webservice.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="creationRequest">The creation request (XmlNode).</param>
        /// <returns></returns>
        public WebServices.Interfaces.CreateItemResult CreateItem(string reference, XmlNode creationRequest)
        {
            // Headers are added before the proxy call that sends the request.
            AddSoapHeader();
            return Creation.CreateItem(reference, creationRequest);
        }

        /// <summary>
        /// Async form of CreateItem. Headers are added here because Begin issues the request.
        /// </summary>
        public IAsyncResult BeginCreateItem(string reference, XmlNode creationRequest, AsyncCallback userCallback, Object userState)
        {
            AddSoapHeader();
            return Creation.BeginCreateItem(reference, creationRequest, userCallback, userState);
        }

        public WebServices.Interfaces.CreateItemResult EndCreateItem(IAsyncResult userContext)
        {
            // Completes BeginCreateItem. Pass the IAsyncResult that call returned on this
            // instance.
            return Creation.EndCreateItem(userContext);
        }

        #region Header Properties
        /// <summary>
        /// Invoke Property of Annotate Header
        /// </summary>
        public Annotation AnnotationHeader
        {
            // Goes straight to the proxy's annotationHeader field; the wrapper keeps no copy.
            get { return Creation.annotationHeader; }
            set { Creation.annotationHeader = value; }
        }

        /// <summary>
        /// Invoke Property of Signature Header
        /// </summary>
        public Signature SignatureHeader
        {
            // Goes straight to the proxy's sigHeader field; the wrapper keeps no copy.
            get { return Creation.sigHeader; }
            set { Creation.sigHeader = value; }
        }
        
        #endregion Header Properties

        /// <summary>
        /// Deletes a child from a given reference. If this child reference equals a copy of the instance given in 
        /// the http://server/C=/cfunc/create/create.asmx#createItem(System.Xml.Nodereference,%20SolreTra.GarvevexIII.WebServices.Interfaces.referenceSpecifier,%20SolreTra.GarvevexIII.WebServices.Interfaces.referenceSpecifier,SolreTra.GarvevexIII.CoreXmlDatatypes.nodeReplaceFilters) Method.
        /// </summary>
        /// <param name="reference">Parent reference of the delete.</param>
        /// <param name="childReference">Reference of child to be deleted.</param>
        /// <returns>
        /// Returns a references Changed count.
        /// </returns>
        public int DeleteItem(string reference, string childReference)
        {
            AddSoapHeader();
            return Creation.DeleteItem(reference, childReference);
        }

        /// <summary>
        /// Gets the potential parents.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <returns></returns>
        public XmlNode GetPotentialParents(string reference, ClassId classId, int subClassId, string classVersion)
        {
            // Casts the enum and defers to the int overload, so AddSoapHeader runs once, in that
            // overload.
            return GetPotentialParents(reference, (int)classId, subClassId, classVersion);
        }

        /// <summary>
        /// Gets the potential parents.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <returns></returns>
        public XmlNode GetPotentialParents(string reference, int classId, int subClassId, string classVersion)
        {
            AddSoapHeader();
            return Creation.GetPotentialParents(reference, classId, subClassId, classVersion);
        }

        /// <summary>
        /// Called to create an "AsyncResult". This method must be called immediately before calling
        /// EndGetProperty.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="userCallback">An optional AsyncCallback that - if implemented - will be called
        /// when this IO operation completes. Otherwise this value should be NULL.</param>
        /// <param name="userState">User state data that will be assigned to the UserState property
        /// of the IAsyncResult.</param>
        /// <returns></returns>
        public IAsyncResult BeginGetPotentialParents(string reference, ClassId classId, int subClassId, string classVersion, AsyncCallback userCallback, Object userState)
        {
            // This overload calls the proxy directly, so it runs AddSoapHeader itself, as the int
            // overload below does.
            AddSoapHeader();
            return Creation.BeginGetPotentialParents(reference, (int)classId, subClassId, classVersion, userCallback, userState);
        }

        /// <summary>
        /// Called by the client to finish an async IO operation previously started by GetProperty.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="userCallback">An optional AsyncCallback that - if implemented - will be called
        /// when this IO operation completes. Otherwise this value should be NULL.</param>
        /// <param name="userState">User state data that will be assigned to the UserState property
        /// of the IAsyncResult.</param>
        /// <returns></returns>
        public IAsyncResult BeginGetPotentialParents(string reference, int classId, int subClassId, string classVersion, AsyncCallback userCallback, Object userState)
        {
            AddSoapHeader();
            return Creation.BeginGetPotentialParents(reference, classId, subClassId, classVersion, userCallback, userState);
        }

        /// <summary>
        /// Called to finishes this IO operation.
        /// </summary>
        /// <param name="userContext">The state object previously returned by BeginGetProperty.</param>
        /// <returns></returns>
        public node EndGetPotentialParents(IAsyncResult userContext)
        {
            // Turns the raw XmlNode into the root node. A deserialization failure or a
            // service-reported error comes out of this End call as a GarvevexException.
            return DeserializePotentialParentsResults(Creation.EndGetPotentialParents(userContext));
        }

        /// <summary>
        /// Gets the potential parents with level.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="level">The level.</param>
        /// <returns></returns>
        public XmlNode GetPotentialParentsWithLevel(string reference, ClassId classId, int subClassId, string classVersion, int level)
        {
            // Casts the enum and defers to the int overload, where AddSoapHeader runs.
            return GetPotentialParentsWithLevel(reference, (int)classId, subClassId, classVersion, level);
        }

        /// <summary>
        /// Gets the potential parents with level.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="level">The level.</param>
        /// <returns></returns>
        public XmlNode GetPotentialParentsWithLevel(string reference, int classId, int subClassId, string classVersion, int level)
        {
            AddSoapHeader();
            return Creation.GetPotentialParentsWithLevel(reference, classId, subClassId, classVersion, level);
        }

        /// <summary>
        /// Called to create an "AsyncResult". This method must be called immediately before calling
        /// EndGetProperty.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="level">The level.</param>
        /// <param name="userCallback">An optional AsyncCallback that - if implemented - will be called
        /// when this IO operation completes. Otherwise this value should be NULL.</param>
        /// <param name="userState">User state data that will be assigned to the UserState property
        /// of the IAsyncResult.</param>
        /// <returns></returns>
        public IAsyncResult BeginGetPotentialParentsWithLevel(string reference, ClassId classId, int subClassId, string classVersion, int level,
            AsyncCallback userCallback, Object userState)
        {
            // Calls the proxy directly, so AddSoapHeader is run here. The int overload below also
            // runs it.
            AddSoapHeader();
            return Creation.BeginGetPotentialParentsWithLevel(reference, (int)classId, subClassId, classVersion, level, userCallback, userState);
        }

        /// <summary>
        /// Called to create an "AsyncResult". This method must be called immediately before calling
        /// EndGetProperty.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="classId">The class id.</param>
        /// <param name="subClassId">The sub class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="level">The level.</param>
        /// <param name="userCallback">An optional AsyncCallback that - if implemented - will be called
        /// when this IO operation completes. Otherwise this value should be NULL.</param>
        /// <param name="userState">User state data that will be assigned to the UserState property
        /// of the IAsyncResult.</param>
        /// <returns></returns>
        public IAsyncResult BeginGetPotentialParentsWithLevel(string reference, int classId, int subClassId, string classVersion, int level,
            AsyncCallback userCallback, Object userState)
        {
            AddSoapHeader();
            return Creation.BeginGetPotentialParentsWithLevel(reference, classId, subClassId, classVersion, level, userCallback, userState);
        }

        /// <summary>
        /// Called to finishes this IO operation.
        /// </summary>
        /// <param name="userContext">The state object previously returned by BeginGetProperty.</param>
        /// <returns></returns>
        public node EndGetPotentialParentsWithLevel(IAsyncResult userContext)
        {
            // Shares the helper with EndGetPotentialParents, so both report errors the same way.
            return DeserializePotentialParentsResults(Creation.EndGetPotentialParentsWithLevel(userContext));
        }

        /// <summary>
        /// Shared by both End methods. It turns the XmlNode reply into a navView and returns its
        /// RootNode.
        /// </summary>
        static node DeserializePotentialParentsResults(XmlNode result)
        {
            navView view;
            try
            {
                // Any deserialization failure is rethrown as a GarvevexException with
                // FAILED_TO_COMPLETE and the original as inner exception.
                view = Garvevex.XmlCereal.Deserialize<navView>(result);
            }
            catch (Exception ex)
            {
                throw new GarvevexException("Unable to deserialize the returned navView for GetPotentialParentsWithLevel.",
                    Status.FAILED_TO_COMPLETE, ex);
            }
            // A reply that deserializes can still carry a service error. It is raised with the
            // error code in the message and no status argument.
            if (view.HasError)
            {
                throw new GarvevexException(
                    "An error occured in Garvevex in the GetPotentialParentsWithLevel web service (code = " +
                    view.Error.code + ").");
            }
            return view.RootNode;
        }

        /// <summary>
        /// Gets the valid child types.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="useDictionary">if set to <c>true</c> [use dictionary].</param>
        /// <returns></returns>
        public XmlNode GetValidChildTypes(string reference, bool useDictionary)
        {
            AddSoapHeader();
            return Creation.GetValidChildTypes(reference,useDictionary);
        }
        #endregion Methods (8)

        #region Meta Methods (3)

        /// <summary>
        /// Open a new Creation Object.
        /// </summary>
        public void Open()
        {
            // Creates a proxy only when none exists, using the parameterless constructor. Nothing
            // else needs updating because Creation reads proxyClass on each access.
            if (proxyClass == null)
            {
                proxyClass = new WebReferences.Creation();
            }
        }

        /// <summary>
        /// Close the Creation Object.
        /// </summary>
        public void Close()
        {
            Dispose();
            // Clearing proxyClass after Dispose is what lets a later Open build a new proxy.
            proxyClass = null;
        }

        /// <summary>
        /// Gets or sets the name of the SCT archive. If Value is null default to using EBI_ARCHIVE.
        /// </summary>
        /// <value>The name of the SCT archive.</value>
        public string SctArchiveName
        {
            get
            {
                // ArchiveValue is null when no SCT archive is set, since the setter clears it for
                // a null name; null is returned in that case.
                if (Creation.ArchiveValue == null)
                    return null;
                return Creation.ArchiveValue.Name;
            }
            set
            {
                // Null switches SCT addressing off and removes the archive from the proxy. Any
                // other string, empty included, switches it on.
                if (value == null)
                {
                    IsSctUrl = false;
                    //IF MYSELF calling db set value as null.
                    Creation.ArchiveValue = null;
                }
                else
                {
                    IsSctUrl = true;
                    // The Archive object is created lazily, on the first non-null name.
                    if (Creation.ArchiveValue == null)
                    {
                        Creation.ArchiveValue = new Archive();
                    }
                    Creation.ArchiveValue.Name = value;
                }
            }
        }
        #endregion Meta Methods
    }
}
