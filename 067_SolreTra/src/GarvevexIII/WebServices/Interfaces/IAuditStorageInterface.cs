/*
 * Stores an audit message for a reference and returns a bool result.
 */
using SolreTra.GarvevexIII.AuditTrails;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface IAuditStorageInterface
    {
        bool StoreAudit(string reference, AuditMsg audit_msg);
    }
}
