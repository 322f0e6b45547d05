/*
 * Wraps a generated UserInterface SOAP proxy so that each event, snooze and annotation request
 * goes out with login credentials. Most request methods first call the inherited AddSoapHeader,
 * which attaches a locally generated LoginResult only when the proxy has none yet, and then
 * forward to the proxy unchanged. The async Begin/End pairs split a call in two: only the Begin
 * side stamps headers, and the End side collects the reply. The annotated Begin overloads also set
 * or clear the proxy's AnnotationHeader before sending.
 */
using System;
using System.Xml;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using SolreTra.Garvevex.Logging;

namespace SolreTra.GarvevexIII.Security
{
    public sealed class SecureUserInterface : SecureWebServiceProtocol, IUserSecurityRecord, IAsyncUserInterface,
        IAckForwarderInterface, IDisposable
    {
        /// <summary>
        /// The same object as the base class's proxyClass, typed as UserInterface so its service
        /// methods can be called without casting each time.
        /// </summary>
        private readonly UserInterface userInterface;

        /// <summary>
        /// With an empty host name, the Hostname setter leaves the proxy URL unchanged and creates
        /// no connection cache entry.
        /// </summary>
        public SecureUserInterface() : this(string.Empty)
        {
        }

        /// <summary>
        /// The base constructor stores the new proxy and sets its timeout to 30000 ms before this
        /// body runs, so proxyClass is ready for the cast below.
        /// </summary>
        public SecureUserInterface(string hostName) : base(new UserInterface()
        )

        {
            userInterface = (UserInterface) proxyClass;
            // Assigning Hostname invalidates the connection cache for the previous host
            // ("localhost" at first). For a non-empty name, it also rewrites the proxy URL's host
            // and port.
            Hostname = hostName;
        }

        #region IUserSecurityRecord Interface

        public UserSecurityRecord UserSecurityRecord
        {
            // The cast goes through object so it compiles whatever the static type of proxyClass
            // is. At runtime it succeeds only if the proxy object implements IUserSecurityRecord.
            get => ((IUserSecurityRecord) (object) proxyClass).UserSecurityRecord;
            set => ((IUserSecurityRecord) (object) proxyClass).UserSecurityRecord = value;
        }

        public Annotation AnnotationHeader
        {
            get => ((IUserSecurityRecord) (object) proxyClass).AnnotationHeader;
            set => ((IUserSecurityRecord) (object) proxyClass).AnnotationHeader = value;
        }

        #endregion

        #region IUserInterface Methods

        /// <summary>
        /// AddSoapHeader keeps any LoginResult the proxy already holds, for example one from Login.
        /// So only the first unauthenticated call here generates one.
        /// </summary>
        public XmlNode GetTopEvent(string reference)
        {
            AddSoapHeader();
            return userInterface.GetTopEvent(reference);
        }

        public XmlNode UpdateEventList(string reference, XmlNode eventList)
        {
            AddSoapHeader();
            return userInterface.UpdateEventList(reference, eventList);
        }

        public XmlNode GetEvents(string reference, XmlNode eventList)
        {
            AddSoapHeader();
            return userInterface.GetEvents(reference, eventList);
        }

        public XmlNode GetAllEvents(string reference, string startDate, string endDate, string isDiscarded)
        {
            AddSoapHeader();
            return userInterface.GetAllEvents(reference, startDate, endDate, isDiscarded);
        }

        public XmlNode AcknowledgeEvents(string reference, XmlNode eventList)
        {
            AddSoapHeader();
            return userInterface.AcknowledgeEvents(reference, eventList);
        }

        #endregion

        #region IAsyncUserInterface

        /// <summary>
        /// This overload does not touch AnnotationHeader, so whatever annotation the proxy last
        /// held goes out with this request too.
        /// </summary>
        public IAsyncResult BeginAcknowledgeEvents(string reference, XmlNode eventList,
            AsyncCallback userCallback, object userState)
        {
            AddSoapHeader();
            return userInterface.BeginAcknowledgEvents(reference, eventList, userCallback, userState);
        }

        public IAsyncResult BeginAcknowledgeEvents(string reference, XmlNode eventList, string userName,
            string annotationText, AsyncCallback userCallback, object userState)
        {
            // The annotation is set or cleared before the request is sent. This way a header left
            // over from an earlier annotated call is not reused when no text is given. A null or
            // empty text sends no annotation, even if userName is given.
            if (string.IsNullOrEmpty(annotationText))
            {
                userInterface.AnnotationHeader = null;
            }
            else
            {
                var annotationHeader = new Annotation
                {
                    Text = annotationText,
                    User = userName,
                    Action = ActionEnum.Acknowledged
                };
                userInterface.AnnotationHeader = annotationHeader;
            }

            AddSoapHeader();
            return userInterface.BeginAcknowledgEvents(reference, eventList, userCallback, userState);
        }

        /// <summary>
        /// AddSoapHeader is not needed here because the request and its headers already went out in
        /// the matching Begin call.
        /// </summary>
        public XmlNode EndAcknowledgeEvents(IAsyncResult userContext)
        {
            return userInterface.EndAcknowledgeEvents(userContext);
        }

        public XmlNode DiscardEvents(string reference, XmlNode eventList)
        {
            AddSoapHeader();
            return userInterface.DiscardEvents(reference, eventList);
        }

        public IAsyncResult BeginDiscardEvents(string reference, XmlNode eventList, AsyncCallback userCallback,
            object userState)
        {
            AddSoapHeader();
            return userInterface.BeginDiscardEvents(reference, eventList, userCallback, userState);
        }

        /// <summary>
        /// Mirrors the annotated acknowledge overload, except that the annotation is tagged as a
        /// discard.
        /// </summary>
        public IAsyncResult BeginDiscardEvents(string reference, XmlNode eventList, string userName,
            string annotationText, AsyncCallback userCallback, object userState)
        {
            if (string.IsNullOrEmpty(annotationText))
            {
                userInterface.AnnotationHeader = null;
            }
            else
            {
                var annotationHeader = new Annotation
                {
                    Text = annotationText,
                    User = userName,
                    Action = ActionEnum.Discarded
                };
                userInterface.AnnotationHeader = annotationHeader;
            }

            AddSoapHeader();
            return userInterface.BeginDiscardEvents(reference, eventList, userCallback, userState);
        }

        public XmlNode EndDiscardEvents(IAsyncResult userContext)
        {
            return userInterface.EndDiscardEvents(userContext);
        }

        #endregion

        public XmlNode SnoozeEvents(string reference, XmlNode eventList)
        {
            AddSoapHeader();
            return userInterface.SnoozeEvents(reference, eventList);
        }

        public XmlNode SnoozeAll(string reference)
        {
            AddSoapHeader();
            return userInterface.SnoozeAll(reference);
        }

        #region Annotations

        public XmlNode AnnotationsSupported(string reference)
        {
            AddSoapHeader();
            return userInterface.AnnotationsSupported(reference);
        }

        public XmlNode AddAnnotation(string reference, XmlNode eventList, string text)
        {
            AddSoapHeader();
            return userInterface.AddAnnotation(reference, eventList, text);
        }

        public XmlNode GetAnnotations(string reference, XmlNode eventList)
        {
            AddSoapHeader();
            return userInterface.GetAnnotations(reference, eventList);
        }

        #endregion
    }
}
