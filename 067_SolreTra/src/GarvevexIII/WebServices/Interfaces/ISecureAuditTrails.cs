/*
 * Declares a ReportType enum and an audit-trail contract for listing, filtering, annotating,
 * discarding and clearing audits per reference. Every method returns an XmlNode, and dates,
 * indexes, user lists and class lists are all passed as strings.
 */
using System.Xml;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    /// <summary>
    /// Values are implicit, so Offline is 0 and Out_Of_Service is 7, and inserting or reordering
    /// members shifts every later value.
    /// </summary>
    public enum ReportType
    {
        Offline,
        Alarm,
        Disable,
        Override,
        Load,
        Supervisory_Override,
        Trouble,
        Out_Of_Service
    }

    public interface ISecureAuditTrails
    {
        XmlNode UpdateAuditList(string reference, XmlNode auditList);

        XmlNode GetFilteredAuditList(string reference, string requestingUser, string startDateTime, string endDateTime, string filterUser, string classIDList);

        XmlNode GetAudits(string reference, XmlNode auditList);

        XmlNode GetAllAudits(string reference, string startDate, string endDate, string index, string users, string classEnum);

        /// <summary>
        /// Takes the same filters as GetAllAudits plus a discard-state string.
        /// </summary>
        XmlNode GetAllAuditsWithDiscardState(string reference, string startDate, string endDate, string index, string users, string classEnum, string discardedState);

        XmlNode AnnotationsSupported(string reference);

        XmlNode AddAnnotation(string reference, XmlNode auditList, string text);

        XmlNode GetAnnotations(string reference, XmlNode auditList);

        XmlNode ClearAudits(string reference, string user);

        XmlNode DiscardAuditMsg(string reference, XmlNode auditList);
    }
}
