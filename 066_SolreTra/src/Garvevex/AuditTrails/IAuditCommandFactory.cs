/*
 * Declares a factory for a boolean-result command that purges audits using license periods,
 * per-device buffer sizes and buffer days.
 */
using System.Collections.Generic;


namespace SolreTra.Garvevex.AuditTrails
{
    public interface IAuditCommandFactory
    {
        ICommand<bool> CreatePurgeAuditsCommand(Dictionary<string, string> historicalDataLicensePeriods, Dictionary<string, int> devicesBufferSize, int bufferDurationDays);
    }
}
