/*
 * Orders alarm results either by most recent alarm or by priority.
 */
namespace SolreTra.Garvevex.EventManagement.Alarm
{
    public enum AlarmSortType
    {
        MostRecentAlarm = 0,
        Priority = 1
    }
}
