using System.Diagnostics;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Secure class wrapper for the Diagnostics Service. 
    /// </summary>
    public class SecureDiagnostics : SecureWebServiceProtocol
    {
        /// <summary>
        /// Web Service reference.
        /// </summary>
        WebReferences.Diagnostics ws;

        /// <summary>
        /// Contructor for the Wrapper class. Sets up Wrapper configuration.
        /// </summary>
        public SecureDiagnostics()
            : this(string.Empty)
        {
        }

        /// <summary>
        /// Contructor for the Wrapper class. Sets up Wrapper configuration.
        /// </summary>
        /// <param name="hostName">Hostname of the remote.</param>
        public SecureDiagnostics(string hostName)
            :base(new WebReferences.Diagnostics())
        {
            // Hostname is set before the cast. The parameterless constructor passes an empty
            // string.
            Hostname = hostName;
            ws = (WebReferences.Diagnostics) proxyClass;
        }

        /// <summary>
        /// Sets the trace level.
        /// </summary>
        /// <param name="traceSwitchName">Name of trace switch to look for in diagnostics config file.</param>
        /// <param name="newLevel">New trace level to use.</param>
        public void SetTraceLevel(string traceSwitchName, System.Diagnostics.TraceLevel newLevel)
        {
            AddSoapHeader();
            // The switch name is forwarded unchanged; nothing here checks that it exists in the
            // diagnostics config.
            ws.SetTraceLevel(traceSwitchName,newLevel); 
        }

        /// <summary>
        /// Query a given mms task for the given query expression.
        /// </summary>
        /// <param name="task">Name of mms task.</param>
        /// <param name="queryExpression">Query to use.</param>
        /// <returns></returns>
        public UnprocessedXml QueryTask(MMSTaskId task, string queryExpression)
        {
            AddSoapHeader();
            // Takes the same arguments as QueryTaskForString but returns the reply as
            // UnprocessedXml instead of a string.
            return ws.QueryTask(task,queryExpression);
        }

        /// <summary>
        /// Query a given mms task for the given query expression.
        /// </summary>
        /// <param name="task">Name of mms task.</param>
        /// <param name="queryExpression">Query to use.</param>
        /// <returns></returns>
        public string QueryTaskForString(MMSTaskId task, string queryExpression)
        {
            AddSoapHeader();
            return ws.QueryTaskForString(task, queryExpression);
        }
    }
}
