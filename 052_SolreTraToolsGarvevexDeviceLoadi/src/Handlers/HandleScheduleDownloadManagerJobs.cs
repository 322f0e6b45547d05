/*
 * Runs a batch of download manager file transfer jobs against one download manager and collects
 * one result per ended job. Jobs are grouped by priority and fed in highest-first, capped by a
 * maximum session count, and kept from running two sessions on the same device at once. After the
 * first feed, a polling loop asks the download manager for trunk status and hands each entry to
 * its session. It ends sessions that are no longer in progress and feeds more jobs when a session
 * ends or finishes sending data. Per-device job lists decide when a device is reported complete or
 * recorded as failed.
 */
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Buffers;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers
{
    /// <summary>
    /// Processes the <see cref="ScheduleDownloadManagerJobs{U}"/> request. 
    /// </summary>
    /// <typeparam name="T">The type of job that will be scheduled</typeparam>
    public abstract class HandleScheduleDownloadManagerJobs<T,U> : RequestHandler<Adapter, T, IEnumerable<U>>
        where T : ScheduleDownloadManagerJobs<U> where U : DownloadManagerJobResult
    {
        #region Query Members

        /// <summary>
        /// Tasks that are awaited after the disconnect command, just before the results are
        /// returned.
        /// </summary>
        internal List<Task> FinalTasks = new List<Task>();
        /// <summary>
        /// Measures the whole run from construction, for debug and trace logging.
        /// </summary>
        private readonly Stopwatch TotalTime = Stopwatch.StartNew();
        #endregion

        #region Request Member Accessors

        /// <summary>
        /// Gets the Client ID used for all file transfers in the Download Manager
        /// </summary>
        public string ClientID => Request.ClientID;
        internal abstract DownloadManagerFileSession<T,U> CreateFileSession(DownloadManagerJob job);
        internal abstract U CreateJobResult(DownloadManagerFileSession<T,U> session, Exception ex);
        #endregion

        #region State Members

        /// <summary>
        /// Taken from the request at the start of Work and used as the cap on concurrently active
        /// sessions in FeedJobs.
        /// </summary>
        int MaximumSimultaneousSessions;
        /// <summary>
        /// The manager each new session is started against, found once in Work.
        /// </summary>
        GarvevexObjectReference InitialDownloadManager;
        /// <summary>
        /// Set from each started session and used for every trunk status and disconnect command;
        /// CommandCycle refuses to run while it is null.
        /// </summary>
        GarvevexObjectReference TrueDownloadManager;
        /// <summary>
        /// One list per priority level, highest first; the list at the front is moved into
        /// CurrentPendingList once the previous list is empty.
        /// </summary>
        Queue<List<DownloadManagerJob>> PendingJobsLists;
        List<DownloadManagerJob> CurrentPendingList = new List<DownloadManagerJob>(0);

        /// <summary>
        /// Maps each device to the jobs that still involve it; EndSession removes jobs from these
        /// lists to tell when a device has no work left.
        /// </summary>
        Dictionary<RemoteFieldDevice, List<DownloadManagerJob>> JobsByDevice;
        /// <summary>
        /// Devices whose session ended with an error or without a Complete status.
        /// </summary>
        HashSet<RemoteFieldDevice> FailedDevices = new HashSet<RemoteFieldDevice>();

        /// <summary>
        /// Active sessions keyed by their session number
        /// </summary>
        Dictionary<uint, DownloadManagerFileSession<T,U>> Sessions;

        /// <summary>
        /// One entry per ended session, added by EndSession; a non-empty list makes Work return
        /// partial results instead of rethrowing.
        /// </summary>
        List<U> Results;

        const uint GetTrunkStatusCommand = 231;
        const uint ManagerClientDisconnectCommand = 235;

        /// <summary>
        /// Restarted whenever trunk status reports an update; CommandCycle compares it with the
        /// inactivity timeout.
        /// </summary>
        readonly Stopwatch ActivityWatch = new Stopwatch();
        /// <summary>
        /// Counts consecutive changed-only trunk checks with no session update; reaching the
        /// request's limit makes the next check cover all devices.
        /// </summary>
        long DownloadManagerStuckBugCallCounter = 0;
        internal IReadOnlyCollection<RemoteFieldDevice> DeviceExclusions => FailedDevices;

        #endregion

        #region Private Methods

        /// <summary>
        /// Runs the task as async/await pattern
        /// </summary>
        protected override async Task<IEnumerable<U>> Work(CancellationToken cancellationToken)
        {
            PendingJobsLists = MakePrioritizedListQueue(Request.Jobs);
            Sessions = new Dictionary<uint, DownloadManagerFileSession<T,U>>(Math.Min(Request.Jobs.Count, MaximumSimultaneousSessions));
            Results = new List<U>(Request.Jobs.Count);

            MaximumSimultaneousSessions = Request.MaximumSimultaneousSessions;

            // Falls back from the request's manager to the supervisor of the first job's first
            // device, then to a service device fetched over the bus.
            InitialDownloadManager = Request.DownloadManager ?? Request.Jobs[0].Devices[0].Supervisor?.DeviceObject ?? await Bus.Submit(new Tools.Garvevex.DeviceMessaging.Requests.GetServiceDevice(), cancellationToken);

            // Pairs each job with each of its devices, then groups by device, so a job listing two
            // devices appears in both devices' lists.
            JobsByDevice = Request.Jobs.SelectMany(job => job.Devices, (job, device) => (device, job)).ToLookup(x => x.device, x => x.job).ToDictionary(x => x.Key, x => x.ToList());

            try
            {
                ActivityWatch.Start();
                // Only this first feed passes true, so a failure to start the first sessions
                // aborts the run; later feeds just end the failing session.
                await FeedJobs(true, cancellationToken);
                await CommandCycle(cancellationToken);
                Log.LogDebug("Total schedule time: {totalTime}", TotalTime.Elapsed);
            }
            catch (Exception ex)
            {
                EndAllSessions(ex);
                // When some sessions already produced results, the exception is swallowed and
                // those partial results are returned.
                if (Results.Count == 0)
                    throw;
            }

            //Disconnect from the download manager unless cancelled
            if (!cancellationToken.IsCancellationRequested && TrueDownloadManager != null)
            {
                var command = Tools.Garvevex.DeviceMessaging.Requests.SendCommand.InternalCommand(TrueDownloadManager, ManagerClientDisconnectCommand);
                // Errors from the disconnect command are ignored so they cannot replace the
                // collected results.
                command.ErrorHandler = Tools.Garvevex.DeviceMessaging.Requests.SendCommand.IgnoreErrorHandler;
                await Bus.Submit(command, cancellationToken);
            }
            await Task.WhenAll(FinalTasks);

            return Results;
        }

        internal static Queue<List<DownloadManagerJob>> MakePrioritizedListQueue(IEnumerable<DownloadManagerJob> jobs)
        {
            // GroupBy keeps input order inside each group, so priorities 1, 3, 1, 2 give the lists
            // [3], [2], [1, 1] in that queue order.
            return new Queue<List<DownloadManagerJob>>(jobs.ToList().GroupBy(j => j.Priority).OrderByDescending(g => g.Key).Select(g => g.ToList()));
        }

        /// <summary>
        /// Load as many jobs as possible for the selected priority level without overlapping devices
        /// </summary>
        async Task FeedJobs(bool throwException, CancellationToken cancellationToken)
        {
            // An emptied list means the current priority level is done, so the next level is
            // taken; with no levels left there is nothing to feed.
            if (CurrentPendingList.Count == 0)
            {
                if (PendingJobsLists.Count > 0)
                    CurrentPendingList = PendingJobsLists.Dequeue();
                else
                    return;
            }

            var remaining = CurrentPendingList.Count;
            var current = Sessions.Count;

            if (current >= MaximumSimultaneousSessions)
                return;

            try
            {

                // All jobs in the current list share one priority, since the lists come from
                // grouping by priority.
                var priority = CurrentPendingList.First().Priority;
                var activeDeviceSet = new HashSet<RemoteFieldDevice>();

                foreach (var session in Sessions.Values)
                {
                    // Nothing of a lower priority starts while a higher-priority session is still
                    // active.
                    if (session.Job.Priority > priority)
                        return;

                    // A session spanning several devices runs alone, so no job is added next to
                    // it.
                    if (session.Devices.Count > 1)
                        return;

                    activeDeviceSet.UnionWith(session.Devices);
                }

                var submittedJobs = new List<DownloadManagerJob>(MaximumSimultaneousSessions);

                foreach (var job in CurrentPendingList)
                {
                    var upload = job.LoadType == DownloadManagerLoadType.Upload;

                    // A skipped job's devices are still marked busy, so a later job in the list
                    // for the same device cannot overtake it; multi-device jobs only start when no
                    // session is active.
                    if (job.Devices.Intersect(activeDeviceSet).Count() > 0 || (current > 0 && job.Devices.Count > 1))
                    {
                        activeDeviceSet.UnionWith(job.Devices);
                    }
                    else
                    {
                        // Marked before starting so the finally block removes it from the pending
                        // list even if it is skipped or fails to start.
                        job.MarkScheduled();

                        var session = CreateFileSession(job);
                        session.TransferRequestLogLevel = Request.TransferRequestLogLevel;
                        session.TransferResponseLogLevel = Request.TransferResponseLogLevel;

                        try
                        {
                            remaining--;


                            // A session with no devices left is ended at once, which records its
                            // result without contacting the manager.
                            if (session.Devices.Count == 0)
                            {
                                Log.LogInformation("Skipping a job because all devices had already failed ({files} transfer {direction} {devices})", string.Join(",", job.GetFileOids()), upload ? "from" : "to", string.Join(",", job.Devices.Select(x => x.DeviceFragment)));

                                EndSession(session);
                                continue;
                            }



                            // The returned session number is the key that trunk status entries are
                            // matched against.
                            var sessionID = await session.StartSession(InitialDownloadManager, cancellationToken);

                            submittedJobs.Add(session.Job);
                            activeDeviceSet.UnionWith(session.Devices);
                            Log.LogInformation("Session {sessionID} is beginning: {files} transfer {direction} {devices}", sessionID, string.Join(",", job.GetFileOids()), upload ? "from" : "to", string.Join(",", session.Devices.Select(x => x.DeviceFragment)));
                            TrueDownloadManager = session.TrueDownloadManager;

                            Sessions[sessionID] = session;

                            // Example: with a cap of 4 and 3 active sessions, one more start
                            // reaches 4 and stops the loop.
                            if (++current >= MaximumSimultaneousSessions)
                                break;

                            // A multi-device session that did start stops further feeding for the
                            // same reason as the checks above.
                            if (session.Devices.Count > 1)
                                break;

                        }
                        catch (Exception ex)
                        {
                            // The first feed rethrows here; the finally block still removes the
                            // jobs already marked scheduled.
                            if (throwException)
                            {
                                throw;
                            }

                            Log.LogError(ex, "Failed job during Start Session");
                            EndSession(session, ex);
                        }
                    }
                }

                if (submittedJobs.Count > 0)
                {
                    //Report that we have started some sessions to the caller
                    Request.ReportProgress(submittedJobs);
                    Log.LogDebug("Started {submittedJobs} jobs at once", submittedJobs.Count);
                }

                if (PendingJobsLists.Count > 0)
                    Log.LogInformation("{jobsRemaining} remaining jobs to submit in current priority, {prioritiesRemaining} priority levels remaining", remaining, PendingJobsLists.Count);

                else
                    Log.LogInformation("{jobsRemaining} remaining jobs to submit in current priority", remaining);
            }
            finally
            {
                // Runs even on exceptions and early returns, so jobs that were started, skipped or
                // failed are never fed twice.
                CurrentPendingList.RemoveAll(j => j.Scheduled);
            }
        }

        /// <summary>
        /// Loops until all sessions end, sending a download manager command each cycle
        /// </summary>
        async Task CommandCycle(CancellationToken cancellationToken)
        {
            // It is only set once a session has started, so a run where no job started cannot be
            // polled.
            if (TrueDownloadManager == null)
                throw new InvalidOperationException("The True Download Manager is unknown");

            var stopwatch = Stopwatch.StartNew();
            do
            {
                Log.LogTrace("Download Manager schedule at {time}", TotalTime.Elapsed);
                // After the limit of quiet changed-only checks, one full check of all devices is
                // requested instead.
                var checkAllDevices = DownloadManagerStuckBugCallCounter >= Request.DownloadManagerStuckBugCallLimit;

                if (checkAllDevices) Log.LogInformation("Download Manager possibly stuck (no changes in {checks} trunk checks), check all devices instead of just changed", DownloadManagerStuckBugCallCounter);

                var feedNow = await ProcessTrunkStatus(checkAllDevices, cancellationToken);

                //End finished sessions
                foreach (var session in Sessions.ToList())
                {
                    // Sessions that stopped are ended and removed here; a removed session frees
                    // its devices and a slot for FeedJobs.
                    if (!session.Value.InProgress)
                    {
                        Log.LogInformation("Session {sessionID} is done", session.Key);
                        feedNow = true;
                        EndSession(session.Value);
                        Sessions.Remove(session.Key);
                    }
                }
                //If any session ended, load more jobs
                if (feedNow)
                {
                        await FeedJobs(false, cancellationToken);
                        // Keeps feeding while nothing is active but jobs remain, such as when
                        // every job of a priority level was skipped or failed to start, so the
                        // loop condition below does not end the run early.
                        while (Sessions.Count == 0 && (CurrentPendingList.Count > 0 || PendingJobsLists.Count > 0))
                            await FeedJobs(false, cancellationToken);
                }
                else if ((ActivityWatch.ElapsedMilliseconds/1000) >= Request.InactivityTimeout)
                {
                    //If we have done everything possible then cleanup
                    Log.LogError("Ending all sessions because no activity has been recorded in {timeout} seconds, we are stuck or the Download Manager gave up", Request.InactivityTimeout);
                    EndAllSessions(null);

                    break;
                }

                cancellationToken.ThrowIfCancellationRequested();

                // Each cycle waits what is left of the poll interval: with an interval of 1000 ms
                // and 300 ms spent, it waits 700 ms; with 1200 ms spent it does not wait.
                await Task.Delay((int)Math.Max(0, Request.PollInterval - stopwatch.ElapsedMilliseconds), cancellationToken);
                stopwatch.Restart();
            } while (Sessions.Count > 0);
            Log.LogInformation("No sessions remain");
        }

        async Task<bool> ProcessTrunkStatus(bool allDevices, CancellationToken cancellationToken)
        {
            var anySessionUpdated = false;
            var anySessionFinishedData = false;

            // The boolean argument selects whether status for all devices or only changed ones is
            // returned.
            var command = Tools.Garvevex.DeviceMessaging.Requests.SendCommand.InternalCommand(TrueDownloadManager, GetTrunkStatusCommand, new DataTypes.Boolean(allDevices));

            var add = await Bus.Submit(command, cancellationToken);

            if (add.Count <= 0)
                throw new UnexpectedDataException(add, "No command data returned for Trunk Status");

            var msg = add[0];

            // The reply must be a list of per-session lists whose first element is the session
            // number.
            if (!(msg is DataTypes.List results))
                throw new UnexpectedDataException(add, "Command data returned for Trunk Status was not a list");

            for (int i = 0; i < results.Count; i++)
            {
                if (!(results[i] is DataTypes.List currentState))
                    throw new UnexpectedDataException(results[i], "Device data returned for Trunk Status was not a list");

                // The number arrives as an unsigned long and is cast to the uint session key.
                var sessionNum = (uint)DataTypes.Convert.ChangeType<DataTypes.UnsignedLong>(currentState[0]);

                if (Sessions.TryGetValue(sessionNum, out var session))
                {
                    try
                    {
                        // Captured before processing so the switch from more data to send to none
                        // can be seen; only that switch makes the caller feed more jobs.
                        var hadMoreDataBefore = session.MoreDataToSend;
                        var (progress, updated) = await session.ProcessTrunkStatus(currentState, cancellationToken);

                        //If we are processing all objects updated is true for any session, if we are only processing one device, updated is only true if there was any work on that device
                        if (allDevices)
                        {
                            if (updated)
                                anySessionUpdated = true;
                        }
                        else
                            anySessionUpdated = true;

                        if (hadMoreDataBefore && !session.MoreDataToSend)
                            anySessionFinishedData = true;

                        try
                        {
                            // A throwing progress handler is logged here so it does not end the
                            // session through the outer catch.
                            Request.FileProgress?.Report(progress);
                        }
                        catch (Exception ex)
                        {
                            Log.LogError(ex, "Progress report handler threw unhandled exception");
                        }
                    }
                    catch (Exception ex)
                    {
                        Log.LogError(ex, "Exception during ProcessTrunkStatus");
                        // A failure while processing one entry ends only that session; the other
                        // entries are still processed.
                        EndSession(session, ex);
                    }
                }
                else
                {
                    // Entries for sessions not in the dictionary, such as ones already ended, are
                    // only logged.
                    Log.LogWarning("Got Trunk Status for an unknown session {sessionID}", sessionNum);
                }
            }

            //Detect no changes in _n_ cycles to catch bugs in the download manager that seem to leave one device
            //unchecked preventing it from making forward progress (BUG-51884 comes to mind)
            if (!allDevices && !anySessionUpdated)
                DownloadManagerStuckBugCallCounter += 1;

            //Reset the counter when something has been updated
            if (anySessionUpdated || allDevices)
                DownloadManagerStuckBugCallCounter = 0;

            // Any update counts as activity and postpones the inactivity timeout.
            if (anySessionUpdated)
                ActivityWatch.Restart();

            return anySessionFinishedData;
        }

        void EndAllSessions(Exception ex)
        {
            // The exception is null when called for the inactivity timeout, so the sessions are
            // ended without an error.
            Log.LogError(ex, "Halting all sessions due to high level exception or condition");
            foreach (var session in Sessions)
            {
                EndSession(session.Value, ex);
            }
            // Cleared after ending every session, since ending does not remove a session from the
            // dictionary.
            Sessions.Clear();
        }


        void EndSession(DownloadManagerFileSession<T,U> session, Exception ex = null)
        {
            // Guards against recording a second result for a session that was already ended.
            if (session.Ended)
                return;

            foreach (var device in session.Devices)
            {
                var deviceJobs = JobsByDevice[device];

                deviceJobs.Remove(session.Job);

                // A device whose last update was not Complete, or any device of a session ended
                // with an exception, is marked failed; a successful device is reported complete
                // only after its last pending job ends.
                if (session.LastDeviceUpdates[device].Status != FileProgressUpdate.FileProgressStatus.Complete || ex != null)
                    CompleteDevice(session, device, addToFailed: true);
                else if (deviceJobs.Count == 0)
                    CompleteDevice(session, device);
            }



            // Every ended session, successful, skipped or failed, adds exactly one result.
            Results.Add(CreateJobResult(session, ex));
            session.Dispose();
        }

        void CompleteDevice(DownloadManagerFileSession<T,U> session, RemoteFieldDevice device, bool addToFailed = false)
        {
            // The returned progress is reported to the request's progress handler, and its device
            // is the one recorded as failed.
            var progress = session.RecordDeviceComplete(device);
            Request.FileProgress?.Report(progress);

            if (addToFailed)
                FailedDevices.Add(progress.Device);
        }
        #endregion
    }
}
