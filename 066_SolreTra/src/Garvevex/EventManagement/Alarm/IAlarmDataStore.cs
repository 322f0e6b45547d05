/*
 * Alarm storage as asynchronous Begin/End pairs: each Begin takes its inputs plus an AsyncCallback
 * and caller state and returns an IAsyncResult. That IAsyncResult must be handed to the matching
 * End, which returns the typed result. Reads return lists of FmsEvent, MonthYear or Annotation,
 * adds return an int, and purge returns a bool.
 */
using System;
using System.Collections.Generic;
using SolreTra.GarvevexIII.EventManagement;
using SolreTra.GarvevexIII;

namespace SolreTra.Garvevex.EventManagement.Alarm
{
    public interface IAlarmDataStore
    {
        IAsyncResult BeginGetAlarms(AlarmFilter alarmParam, AsyncCallback callback, object callerState);
        IList<FmsEvent> EndGetAlarms(IAsyncResult asyncResult);

        IAsyncResult BeginGetAlarmsMonth(AlarmMonthFilter filter, AsyncCallback callback, object callerState);
        IList<MonthYear> EndGetAlarmsMonth(IAsyncResult asyncResult);

        IAsyncResult BeginGetAllLatestAlarms(AlarmFilter filter, AsyncCallback callback, object callerState);
        IList<FmsEvent> EndGetAllLatestAlarms(IAsyncResult asyncResult);

        IAsyncResult BeginGetAllAlarmsOccurrences(AlarmFilter filter, AsyncCallback callback, object callerState);
        IList<FmsEvent> EndGetAllAlarmsOccurrences(IAsyncResult asyncResult);

        IAsyncResult BeginGetAnnotations(int eventId, AsyncCallback callback, object callerState);
        IList<Annotation> EndGetAnnotations(IAsyncResult asyncResult);

        IAsyncResult BeginGetAnnotationsForMultiple(List<int> eventIDList, AsyncCallback callback, object callerState);
        IList<Annotation> EndGetAnnotationsForMultiple(IAsyncResult asyncResult);

        IAsyncResult BeginAddAnnotation(Annotation annotation, int timeZoneId, AsyncCallback callback, object callerState);
        int EndAddAnnotation(IAsyncResult asyncResult);

        /// <summary>
        /// Bulk form of the annotation add; the single timeZoneId applies to every annotation in
        /// the list.
        /// </summary>
        IAsyncResult BeginAddBulkAnnotation(List<Annotation> annotations, int timeZoneId, AsyncCallback callback, object callerState);
        int EndAddBulkAnnotation(IAsyncResult asyncResult);

        IAsyncResult BeginAddEnumInfo(EnumWrapper wrapper, AsyncCallback callback, object callerState);
        int EndAddEnumInfo(IAsyncResult asyncResult);

        IAsyncResult BeginPurgeAlarms(Dictionary<string, string> historicalDataLicensePeriods, Dictionary<string, int> devicesBufferSize, int bufferDurationDays, AsyncCallback callback, object callerState);
        bool EndPurgeAlarms(IAsyncResult asyncResult);
    }
}
