/*
 * Builds the commands behind alarm reads and writes: event lists by filter, month-year lists,
 * annotations for one or many event IDs, annotation and enum-info adds, and alarm purges. Each
 * factory method takes the same arguments and yields the same result type as the matching
 * Begin/End pair of the alarm data store, without the callback and state.
 */
using System.Collections.Generic;
using SolreTra.GarvevexIII.EventManagement;
using SolreTra.GarvevexIII;

namespace SolreTra.Garvevex.EventManagement.Alarm
{
    public interface IAlarmCommandFactory
    {
        ICommand<IList<FmsEvent>> CreateGetAlarmsCommand(AlarmFilter alarmParam);
        ICommand<IList<MonthYear>> CreateGetAlarmsMonthCommand(AlarmMonthFilter alarmFilter);
        ICommand<IList<FmsEvent>> CreateGetAllAlarmOccurrencesCommand(AlarmFilter filter);
        ICommand<IList<FmsEvent>> CreateGetAllLatestAlarmsCommand(AlarmFilter filter);
        ICommand<IList<Annotation>> CreateGetAnnotationsCommand(int eventID);
        ICommand<IList<Annotation>> CreateGetAnnotationsForMultipleCommand(List<int> eventIdList);
        ICommand<int> CreateAddAnnotationsCommand(Annotation annotation, int timeZoneId);
        ICommand<int> CreateAddBulkAnnotationsCommand(List<Annotation> annotations, int timeZoneId);
        ICommand<int> CreateAddEnumInfoCommand(EnumWrapper wrapper);
        /// <summary>
        /// Same argument shape as the audit and reporting purges: license periods keyed by string,
        /// buffer sizes keyed by string, and a buffer duration in days.
        /// </summary>
        ICommand<bool> CreatePurgeAlarmsCommand(Dictionary<string, string> historicalDataLicensePeriods, Dictionary<string, int> devicesBufferSize, int bufferDurationDays);
    }
}
