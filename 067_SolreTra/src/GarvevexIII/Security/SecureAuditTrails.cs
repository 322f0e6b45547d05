using System.Xml;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// This class contains methods for managing audit objects within the network.
    /// </summary>
    public sealed class SecureAuditTrails : SecureWebServiceProtocol, WebServices.Interfaces.ISecureAuditTrails
    {
        /// <summary>
        /// Typed view of proxyClass, set once in whichever constructor runs.
        /// </summary>
        readonly WebReferences.AuditTrails auditTrails;

        /// <summary>
        /// Initializes a new instance of the <see cref="SecureAuditTrails"/> class.
        /// </summary>
        public SecureAuditTrails()
            : base(new WebReferences.AuditTrails())
        {
            // This constructor does not assign Hostname, so the host stays as the base class left
            // it.
            auditTrails = (WebReferences.AuditTrails) proxyClass;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SecureAuditTrails"/> class.
        /// </summary>
        /// <param name="hostname">Target director to perform api calls against.</param>
        public SecureAuditTrails(string hostname)
            : base(new WebReferences.AuditTrails())
        {
            auditTrails = (WebReferences.AuditTrails)proxyClass;
            // Unlike the parameterless constructor, this one assigns Hostname, after the cast.
            Hostname = hostname;
        }

        #region API Definitions

        /// <summary>
        /// Updates the audit list.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="auditList">The audit list.</param>
        /// <returns></returns>
        public XmlNode UpdateAuditList(string reference, XmlNode auditList)
        {
            // AddSoapHeader comes before every proxy call in this class, so each request is sent
            // after the headers are added.
            AddSoapHeader();
            return auditTrails.UpdateAuditList(reference, auditList);
        }

        /// <summary>
        /// Gets the filtered audit list.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="requestingUser">The requesting user.</param>
        /// <param name="startDateTime">The start date time.</param>
        /// <param name="endDateTime">The end date time.</param>
        /// <param name="filterUser">The filter user.</param>
        /// <param name="classIDList">The class ID list.</param>
        /// <returns>XmlNode</returns>
        public XmlNode GetFilteredAuditList(string reference, string requestingUser, string startDateTime, string endDateTime, string filterUser, string classIDList)
        {
            AddSoapHeader();
            // The dates, the user filter and the class ID list are strings forwarded unparsed. Any
            // format error is reported by the service, not here.
            return auditTrails.GetFilteredAuditList(reference, requestingUser, startDateTime, endDateTime, filterUser, classIDList);
        }

        /// <summary>
        /// Gets the audits.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="auditList">The audit list.</param>
        /// <returns></returns>
        public XmlNode GetAudits(string reference, XmlNode auditList)
        {
            AddSoapHeader();
            return auditTrails.GetAudits(reference, auditList);
        }

        /// <summary>
        /// Gets the audits.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="startDate">The start date.</param>
        /// <param name="endDate">The end date.</param>
        /// <param name="index">The index.</param>
        /// <param name="users">The users.</param>
        /// <param name="classEnum">The class enum.</param>
        /// <returns></returns>
        public XmlNode GetAllAudits(string reference, string startDate, string endDate, string index, string users, string classEnum)
        {
            AddSoapHeader();
            return auditTrails.GetAllAudits(reference, startDate, endDate, index, users, classEnum);
        }

        /// <summary>
        /// Same as GetAllAudits plus discardedState, which is passed through as a string.
        /// </summary>
        public XmlNode GetAllAuditsWithDiscardState(string reference, string startDate, string endDate, string index, string users, string classEnum, string discardedState)
        {
            AddSoapHeader();
            return auditTrails.GetAllAuditsWithDiscardState(reference, startDate, endDate, index, users, classEnum, discardedState);
        }

        /// <summary>
        /// Annotations the supported.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <returns></returns>
        public XmlNode AnnotationsSupported(string reference)
        {
            AddSoapHeader();
            return auditTrails.AnnotationsSupported(reference);
        }

        /// <summary>
        /// Adds the annotation.
        /// </summary>
        /// <param name="reference">The reference object reference.</param>
        /// <param name="auditList">The audit list.</param>
        /// <param name="text">The text.</param>
        /// <returns></returns>
        public XmlNode AddAnnotation(string reference, XmlNode auditList, string text)
        {
            AddSoapHeader();
            return auditTrails.AddAnnotation(reference, auditList, text);
        }

        /// <summary>
        /// Gets the annotations.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="auditList">The audit list.</param>
        /// <returns></returns>
        public XmlNode GetAnnotations(string reference, XmlNode auditList)
        {
            AddSoapHeader();
            return auditTrails.GetAnnotations(reference, auditList);
        }

        /// <summary>
        /// Clears the audits.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="user">The user.</param>
        /// <returns></returns>
        public XmlNode ClearAudits(string reference, string user)
        {
            AddSoapHeader();
            return auditTrails.ClearAudits(reference, user);
        }

        /// <summary>
        /// Discards(or soft deletes: aka, deletes from the user's view, but can still been seen in the database by an administrator.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="auditList">The audit list(xml of guids).</param>
        /// <returns>Number of audits discarded.</returns>
        public XmlNode DiscardAuditMsg(string reference, System.Xml.XmlNode auditList)
        {
            AddSoapHeader();
            // auditList is forwarded as is, and the service's XmlNode reply is returned unchanged.
            return auditTrails.DiscardAuditMsg(reference, auditList);
        }

        /// <summary>
        /// Forward Audit Messages in the queue over a dial up connection... Helpful for weak connection
        /// </summary>
        /// <param name="reference">can be empty string</param>
        /// <param name="user">can be empty string</param>
        public void ForwardAudits(string reference, string user)
        {
            AddSoapHeader();
            // No result value, so a failed forward can only surface as an exception from the proxy
            // call. Both arguments may be empty strings, as the doc above states.
            auditTrails.ForwardAudits(reference, user);
        }
        #endregion
    }
}
