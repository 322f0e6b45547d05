/*
 * Exposes the data access layer to COM clients through string-only calls. Start traces the build
 * details from assembly metadata and passes the configuration strings to DataAccess.Start, and
 * Stop ends it. Request turns a <Request> XML string into a FunctionInstance and hands it to the
 * shared RequestQueue. It then returns the result, or a StatusResult when something fails, inside
 * a <Response> element. The static isEngineStarted flag is shared by all instances.
 */
using System.Diagnostics;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.InteropServices;
using System;
using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.DataSourceAddressResolution;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.UIBridge;

namespace SolreTra.Garvevex.DataAccess.UIBridge
{
    /// <summary>
    /// ALDERIX library compiled for COM interop.
    /// </summary>
    [ComVisible(true)]
    [Guid("C1CBE8F1-8A6C-4EC8-94BE-4EBCF26F41AB")]
    public class DataAccessBridge : IDataAccessBridge
    {
        private static bool isEngineStarted = false;

        /// <summary>
        /// Constructor
        /// </summary>
        public DataAccessBridge()
        {
            // Because the flag is static, each new instance flips the shared value: it is true
            // after an odd number of constructions.
            isEngineStarted = !isEngineStarted;
        }  // constructor

        /// <summary>
        /// Tester function
        /// </summary>
        /// <param name="text">returns this parameter</param>
        /// <returns>web service parameter</returns>
        [ComVisible(true)]
        public string Echo(string text)
        {
            // Hands the input straight back, so a COM client can check that calls reach the
            // bridge.
            return text;
        }  // Echo()

        /// <summary>
        /// Stops the communication with the database.
        /// </summary>
        public void Stop()
        {
            // Delegates to the static DataAccess, so the stop acts on the shared engine and not on
            // this instance.
            DataAccess.Stop();
        }  // Stop()

        /// <summary>
        /// Initializes deserialization procedure by creating appropriate XmlReader.
        /// </summary>
        /// <param name="xmlRepresentation"></param>
        /// <returns></returns>
        private XmlTextReader InitDeserialize(string xmlRepresentation)
        {
            XmlTextReader reader = new XmlTextReader(new StringReader(xmlRepresentation));
            // Whitespace-only nodes are skipped, so the reading loop in DeserializeRequest only
            // meets elements, text and end tags.
            reader.WhitespaceHandling = WhitespaceHandling.None;
            return reader;
        }  // InitDeserialize()

        /// <summary>
        /// Extracts Request element and calls appropriate deserialization procedures for expected function parsing.
        /// </summary>
        /// <param name="xmlRepresentation">Request element in XML representation</param>
        /// <param name="function">out parameter of FunctionInstance type</param>
        private void DeserializeRequest(string xmlRepresentation, out
            SolreTra.Garvevex.DataAccess.DataTypes.FunctionInstance function)
        {
            // The out value starts as null and stays null when <Request> has no <Function> child.
            // Request then gets a NullReferenceException and reports MissingParameters.
            XmlTextReader reader = InitDeserialize(xmlRepresentation);
            function = null;

            try
            {
                // Verify that <Request> is the current node.
                if (!reader.IsStartElement("Request"))
                {
                    throw new ApplicationException(
                        "The root element of the XML string passed to this method is expected to be <Request>", null);
                }

                // check wether the root element is not empty
                if (!reader.IsEmptyElement)
                {
                    // Reads node by node until the </Request> end tag. If several <Function>
                    // elements appear, the last one parsed is kept.
                    while (reader.Read())
                    {
                        if (reader.IsStartElement("Function"))
                        {
                            try
                            {
                                function = SolreTra.Garvevex.DataAccess.DataTypes.FunctionInstance.Deserialize(
                                    reader);
                            }
                            catch (XmlException ex)
                            {
                                throw new ApplicationException(ex.Message);
                            }
                        }

                        // Moves past non-content nodes so the end-tag check below sees the next
                        // real node.
                        reader.MoveToContent(); // sets pointer to the beginning of a node
                        if ((reader.NodeType == XmlNodeType.EndElement) && (reader.LocalName == "Request"))
                        {
                            // sets resulting pointer to the end </Request>
                            reader.ReadEndElement();
                            break;
                        }
                    }
                }
            }
            catch (XmlException e)
            {
                // wrap an ex in an Xml exception
                throw new XmlException("This is not valid Request XML.", e);
            }
            catch (ApplicationException e)
            {
                // Both XML errors and ApplicationException reach the caller as XmlException, so
                // Request only handles one kind of parse failure.
                throw new XmlException(e.Message);
            }
        }

        /// <summary>
        /// Wrapper function, invokes DataAccess.Start(..).
        /// Allows configuration parameters in a string format passed as an array.
        /// </summary>
        /// <param name="configParams">An array of strings that will be passed config</param>
        /// <returns>outcome of the processing, returns 0 for success</returns>
        [ComVisible(true)]
        public string Start(string[] configParams)
        {
            string commitId = "";
            string buildTimestamp = "";
            var assemblyObject = System.Reflection.Assembly.GetExecutingAssembly();
            string buildVersion = assemblyObject.GetName().Version.ToString();
            // Keys that are missing leave commitId and buildTimestamp empty, and the trace line
            // still shows their labels.
            var assemblyMetadatas = assemblyObject.GetCustomAttributes(typeof(System.Reflection.AssemblyMetadataAttribute), false);
            foreach (System.Reflection.AssemblyMetadataAttribute metadata in assemblyMetadatas)
            {
                if (metadata.Key is "SourceControlVersion")
                {
                    commitId = metadata.Value;
                }
                if (metadata.Key is "BuildTimeStamp")
                {
                    buildTimestamp = metadata.Value;
                }
            }
            string message = "Build Number: " + buildVersion + ", Git Commit: " + commitId + ", Build Timestamp: " + buildTimestamp;
            Trace.WriteLine(TraceLevel.Verbose, message, "DataAccessBridge", "Start");

            try
            {
                // The second argument is passed as null.
                StatusResult result = SolreTra.Garvevex.DataAccess.DataAccess.Start(configParams, null);
                // The reply is the numeric code, a space and the note; for example a code of 0
                // with note N gives "0 N".
                return result.CodeNumber.ToString() + " " + result.Note;
            }
            catch (ApplicationException e)
            {
                // Only ApplicationException is turned into an InternalError reply; other
                // exceptions from Start reach the COM caller.
                return (new StatusResult(Status.InternalError, e.ToString())).ToString();
            }
        } // Start()

        /// <summary>
        /// Accepts and identifiies a function.
        /// </summary>
        /// <returns>function results wrapped in XML</returns>
        [ComVisible(true)]
        public string Request(string requestXML)
        {
            FunctionInstance requestedFunction = null;
            StringWriter writer = new StringWriter();
            XmlTextWriter response = new XmlTextWriter(writer);
            // Writing an empty raw string first makes the writer skip the XML declaration, so the
            // reply begins with <Response>.
            response.WriteRaw(string.Empty);

            response.WriteStartElement("Response");

            StatusResult status = null;

            try
            {
                if (Configuration.TraceVerbose)
                {
                    // Hide passwords in log file
                    var modifiedRequest = requestXML;
                    // Masking runs only when the Function with Id 84 starts after index 0 of the
                    // request text.
                    int apphashIndex = requestXML.IndexOf("<Function Id=\"84\"");
                    if (apphashIndex > 0)
                    {
                        int strIndex = apphashIndex;
                        // Searches three times for "<string", the first search starting 9
                        // characters after the match, so strIndex lands on the third <string>
                        // found.
                        for (int j = 0; j < 3; j++)
                        {
                            strIndex = requestXML.IndexOf("<string", strIndex + 9);
                            if (strIndex < 0)
                            {
                                break;
                            }
                        }

                        if (strIndex > 0)
                        {
                            int strEndIndex = requestXML.LastIndexOf("</string>") + "</string>".Length;
                            // Everything from that third <string> up to the end of the last
                            // </string> in the request is replaced by two masked string elements;
                            // the real request is still the one parsed.
                            modifiedRequest = requestXML.Substring(0, strIndex) + "<string><!--****--></string><string><!--****--></string>" + requestXML.Substring(strEndIndex);
                        }
                    }

                    Trace.WriteLine(TraceLevel.Verbose, "Received Request:\n" + modifiedRequest, "DataAccessBridge", "DeserializeRequest");
                }

                this.DeserializeRequest(requestXML, out requestedFunction);

                // status code will be 0 if not initialized, RequestType None
                if (requestedFunction.Id != FunctionId.None &&
                    requestedFunction.Ref != null)
                {
                    // The queued request's result is written into <Response> by
                    // CustomSerializableObject.
                    CustomSerializableObject.SerializeGarvevexValue(RequestQueue.Instance.CreateRequest(
                        requestedFunction.Id, DataReference.Parse(requestedFunction.Ref), requestedFunction.Parameters), response);
                }
                else
                {
                    status = new StatusResult(Status.MissingParameters, "Missing parameters for the request");
                }
            }
            catch (Exception ex)
            {
                // Any failure in masking, parsing or queuing is reported to the caller as
                // MissingParameters with the exception message.
                status = new StatusResult(Status.MissingParameters, ex.Message);
                Trace.WriteLine(TraceLevel.Warning, ex.ToString(), "DataAccessBridge", "Request");
            }

            if (status != null)
            {
                XmlSerializer statusSerializer = new XmlSerializer(typeof(StatusResult));
                statusSerializer.Serialize(response, status);
            }

            response.Flush();
            // Closing the writer also closes the still open <Response> element, so the returned
            // string is complete XML.
            response.Close();
            string responseString = writer.ToString();

            if (Configuration.TraceVerbose)
            {
                Trace.WriteLine(TraceLevel.Verbose, "Sending Response:\n" + responseString, "DataAccessBridge", "Request");
            }

            return responseString;
        } // Request()
    }

}
