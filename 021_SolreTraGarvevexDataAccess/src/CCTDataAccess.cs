/*
 * Starts and stops the data-access layer around the state machine engine. Start loads name*value
 * strings into CCTConfiguration and stops with a failure status when a required parameter is
 * unset. Otherwise it starts the engine, copies trace settings into the engine and the data-access
 * Trace class, registers the RequestServer singleton, refreshes ReleaseModeCache and installs a
 * process-wide certificate check. Stop only stops the engine.
 */
using System;
using System.Diagnostics;
using SolreTra.Garvevex.DataAccess.Packages;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.Common;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.StateMachineEngine;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex;
using System.Net;
using System.Net.Security;

namespace SolreTra.Garvevex.DataAccess
{
    public class CCTDataAccess
    {
        #region Members

        private static readonly char[] ConfigurationParameterDelimiters = { '*' };

        #endregion

        #region Public Methods

        public static StatusResult Start(string[] configParams, int threadCount)
        {
            // Passes null as the communication bridge to the full overload.
            return Start(null, configParams, threadCount);
        }

        public static StatusResult Start(ICommunication communicationBridge, string[] configParams, int threadCount)
        {
            // Extract configuration parameters
            foreach (string param in configParams)
            {
                if (param != null)
                {
                    // Splits at the first * only, so a*b*c gives the name a and the value b*c. An
                    // entry without * yields one element, and reading parameter[1] throws
                    // IndexOutOfRangeException.
                    string[] parameter = param.Split(ConfigurationParameterDelimiters, 2);
                    CCTConfiguration.setProperty(parameter[0], parameter[1]);
                }
            }

            // Check to make sure all required parameters are available
            string errMsg;
            // Runs after every parameter is stored and before the engine starts, so a failure
            // returns without starting anything.
            if (!CCTConfiguration.RequiredParametersSet(out errMsg))
            {
                return new StatusResult(Status.cctStartProcessFailed, errMsg);
            }

            Engine.Instance.StartStateMachineEngine(communicationBridge, threadCount);

            // Set the tracing features
            if (CCTConfiguration.TraceVerbose)
            {
                Engine.Instance.TraceLevel = TraceLevel.Verbose;
                Engine.Instance.LogEnabled = true;
            }

            SolreTra.Garvevex.DataAccess.Trace.ErrorLogFile = CCTConfiguration.ErrorLogFile;
            SolreTra.Garvevex.DataAccess.Trace.MaxLogFileSize = CCTConfiguration.MaxLogFileSize;
            SolreTra.Garvevex.DataAccess.Trace.TraceLevel = CCTConfiguration.TraceLevel;

            // Register well-known state machines
            // Each of the following state machines was added because:
            // + RequestServer instance - handles all the multithreaded stuff
            Engine.Instance.RegisterWellKnownStateMachine(RequestServer.Instance, "RequestServer");

            ReleaseModeCache.Instance.Refresh();

            // Log certificate errors and accept only valid certificates
            ServicePointManager.ServerCertificateValidationCallback =
             delegate (object sender, System.Security.Cryptography.X509Certificates.X509Certificate cert,
             System.Security.Cryptography.X509Certificates.X509Chain chain, SslPolicyErrors errors)
                {
                    // ServicePointManager's callback is process-wide, so this replaces any earlier
                    // callback for HTTPS connections made through it. Certificates with any SSL
                    // policy error are logged and rejected.
                    if (errors == SslPolicyErrors.None)
                    {
                        return true;
                    }
                    Trace.WriteLine(TraceLevel.Warning, $"The certificate {cert} had these errors: {errors}", "CCTDataAccess", "Start");
                    return false;
                };
            return new StatusResult(Status.NO_ERROR);
        }

        public static void Stop()
        {
            Engine.Instance.StopStateMachineEngine();
        }
        #endregion

    }
}
