/*
 * Builds reporting commands that read settings for a key list into a dictionary, set one setting,
 * and purge data with the alarm and audit purge arguments.
 */
using System.Collections.Generic;

namespace SolreTra.Garvevex.Reporting
{
    public interface IReportingDataCommandFactory
    {
        ICommand<Dictionary<string, string>> CreateGetReportingSettingsCommand(
            List<string> reportingSettingKeys);
        ICommand<bool> CreateSetReportingSettingCommand(string reportingSettingKey, string reportingSettingValue);
        ICommand<bool> CreatePurgeReportingDataCommand(Dictionary<string, string> historicalDataLicensePeriods, Dictionary<string, int> objectsBufferSize, int bufferDurationDays);
    }
}
