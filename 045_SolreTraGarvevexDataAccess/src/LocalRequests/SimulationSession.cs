using System;
using System.Collections;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Globalization;
using System.Security;
using System.Xml;
using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.Garvevex.DataAccess.Fdb;
using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Singleton Class that handles interacting with the MCE-based simulation, and knows how to stop it & apply any changes
    /// made during simulation back to the FDB.
    /// </summary>
    internal class SimulationSession
    {
        #region Declarations

        private const string className = "SimulationSession";
        private static SimulationSession instance;
        private const string nsCore2002 = "http://solretra.com/GarvevexIII/2002/3/Core";

        const char lastWrittenValuesKeySeparator = ':';

        // These limits determine how far down the object hierarchy of the site to be simulated will be retained during simulation
        // 3,000 BACnet OIDs would give almost instant response to RP
        // 7,000 LON/N2/Modbus/UNT OIDs would produce LAR of < 1 sec for most controllers. (N30 increases to 5,000. LTB had 3,500. LONWORKS Boilers could be 9,999.)
        // 325k should allow for all CAL+LON Controllers & XTEC 100 in 8.5x22 format based on size of today's FDB.
        // Any hard references to the Uxx controller model creation command will have another 325,000 objects added.
        const ushort MAX_BACNET_OID_COUNT = 3000, MAX_CONTROLLER_OID_COUNT = 7000;
        const uint MAX_SIM_MEMORY_OBJECT_COUNT = 1300000, MAX_CONTROLLER_MEMORY_OBJECT_COUNT = 325000;

        // state members
        private bool isStarted;
        private string systemId;
        private string csId;
        private HybridDictionary lastWrittenValues;

        // functional components
        private CCTMceAdapter mceInstance;
        readonly System.Collections.Concurrent.ConcurrentDictionary<string, string> refLookup = new System.Collections.Concurrent.ConcurrentDictionary<string, string>(1, 64);
        #endregion

        #region c'tor

        private SimulationSession()
        {

        }

        #endregion

        #region Properties
        internal static SimulationSession Instance
        {
            get
            {
                // Created on first access, and again after Stop has cleared the field.
                return instance ?? (instance = new SimulationSession());
            }
        }

        string SendAndLogCommand(string reference, Command command)
        {
            // Starts at long.MaxValue so the variable is assigned when tracing is off. The finally
            // block only reads it when TraceVerbose is set.
            long startTicks = long.MaxValue;
            string response = string.Empty;
            string request = string.Empty;

            try
            {
                if (CCTConfiguration.TraceVerbose)
                {
                    startTicks = PerformanceTimer.CurrentTicks;
                }
                request = command.Serialize();
                response = mceInstance.SendCommand(reference, request);
            }
            finally
            {
                // Runs even when SendCommand throws, so the failed request is still logged, with
                // an empty response.
                if (CCTConfiguration.TraceVerbose)
                {
                    double elapsedMs = PerformanceTimer.ComputeTickDelta(startTicks, PerformanceTimer.CurrentTicks) / 1000d;
                    string message = string.Format("Sent {1} to {2}\n{3}\n\tCompleted in {0} ms.\tReceived:\n{4}",
                        elapsedMs.ToString("#####.#"), (CommandId)command.UserID, reference, request, response);
                    Trace.WriteLine(TraceLevel.Verbose, message, className, "SendAndLogCommand");
                }
            }

            return response;
        }

        /// <summary>
        /// Only "object" elements are counted, but every matched node is removed from its parent,
        /// whatever its type.
        /// </summary>
        int PruneSelectedNodes(XmlDocument doc, XmlNamespaceManager nsMgr, string query)
        {
            int numPruned = 0;
            XmlNodeList matches = doc.SelectNodes(query, nsMgr);
            foreach (XmlNode match in matches)
            {
                if (match.NodeType == XmlNodeType.Element && match.Name == "object")
                {
                    numPruned++;
                }
                match.ParentNode.RemoveChild(match);
            }
            return numPruned;
        }
        #endregion

        #region Public Methods
        internal StatusResult Stop(bool saveRetainedValuesToFdb, FdbStoredProcWrapper procs)
        {
            StatusResult writingValuesToFdbStatus = new StatusResult(Status.NoError);

            try
            {
                // Values go to the FDB before the MCE is stopped. If the write fails, its status
                // is returned but the MCE is still stopped.
                if (saveRetainedValuesToFdb && lastWrittenValues.Count > 0)
                {
                    // Apply values written during simulation to the FDB
                    GarvevexObjects changedValuesToWrite = new GarvevexObjects(lastWrittenValues.Count);
                    AttributeInstance valueAttribute;

                    foreach (DictionaryEntry de in lastWrittenValues)
                    {
                        // Each key has the form "reference:attributeId", so part 0 is the object
                        // reference and part 1 the numeric attribute ID. For example, "R1:85"
                        // writes value to attribute 85 of R1.
                        string[] refAndKeys = ((string)de.Key).Split(lastWrittenValuesKeySeparator);

                        valueAttribute = new AttributeInstance((ClassAttr)Convert.ToUInt16(refAndKeys[1], CultureInfo.InvariantCulture), de.Value);
                        changedValuesToWrite.Add(new ObjectInstance(refAndKeys[0], new AttributeInstance[] { valueAttribute }));
                    }

                    XmlDocument propsDoc = new XmlDocument();
                    propsDoc.LoadXml(changedValuesToWrite.Serialize());
                    writingValuesToFdbStatus = procs.WritePropertyMultiple(propsDoc.DocumentElement);

                    if (writingValuesToFdbStatus.Code != Status.NoError)
                    {
                        // Keeps the original note after the explanation so the underlying cause is
                        // not lost.
                        writingValuesToFdbStatus.Note = "There was a problem applying the changes made during Simulation to the CAF.\n" + writingValuesToFdbStatus.Note;
                    }
                }

                CCTMceAdapter.Instance.Stop();
            }
            finally
            {
                // These resets are in finally so that a failed FDB write or MCE stop still ends
                // the session. The next Instance access then builds a new object with an empty
                // refLookup.
                isStarted = false;
                instance = null; // clear out instance so it will be created fresh next time
                csId = null;
                systemId = null;

                Trace.WriteLine(TraceLevel.Info, string.Format(CultureInfo.InvariantCulture, "refLookup cache had {0} entries", refLookup.Count), className, "Stop");
                refLookup.Clear();
            }

            return writingValuesToFdbStatus;
        }

        /// <summary>
        /// Only the first numObjsToWrite objects are retained, so zero records nothing. A later
        /// write to the same reference and attribute replaces the earlier value, so only the last
        /// one is applied at Stop.
        /// </summary>
        internal void RetainAttributeValues(int numObjsToWrite, params ObjectInstance[] objsToHold)
        {
            if (numObjsToWrite > objsToHold.Length)
            {
                throw new ArgumentOutOfRangeException("numObjsToWrite", numObjsToWrite,
                    "Must be less than or equal to objsToHold.Length (" + objsToHold.Length + ").");
            }

            for (int i = 0; i < numObjsToWrite; i++)
            {
                foreach (AttributeInstance attr in objsToHold[i].Attributes)
                {
                    string key = objsToHold[i].ReferenceString + lastWrittenValuesKeySeparator + attr.IdNumber;
                    if (lastWrittenValues.Contains(key))
                    {
                        lastWrittenValues[key] = attr.Value;
                    }
                    else
                    {
                        lastWrittenValues.Add(key, attr.Value);
                    }
                }
            }
        }

        internal string ResolveItem2Ref(string itemId, FdbStoredProcWrapper procs)
        {
            // The system ID is swapped for the companion server ID before the cache lookup, so
            // both IDs share one cache entry.
            if (itemId == this.systemId)
            {
                // When sending EnableShutdown or DisableShutdown, config tool specifies the system for the target, instead of the Companion Server
                // But the Repair Controller response expects the Companion Server Uri, even though only the item2 part is examined (mrclrv00030549)
                itemId = this.csId;
            }
            string reference = null;

            // Cached results last until Stop clears the cache. A reference that changes in the FDB
            // during the session is not re-read.
            if (this.refLookup.TryGetValue(itemId, out reference))
                return reference;

            XmlDocument doc = new XmlDocument();
            ((IFdbStoredProcedures)procs).FDBReadAttributes(itemId, new ushort[] { 32527 }, doc);
            GarvevexObjects mos = GarvevexObjects.Deserialize(new XmlNodeReader(doc.DocumentElement));
            ObjectInstance oi = mos[0];

            // The reference is taken from the first attribute of the first object returned for the
            // single requested attribute.
            reference = (string)oi.Attributes[0].Value;

            this.refLookup[itemId] = reference;
            return reference;
        }

        /// <summary>
        /// Overwrites, in place, the values of attributes already present on the given objects.
        /// Retained attributes the objects do not carry are not added.
        /// </summary>
        internal void CoalesceSimulationValues(GarvevexObjects lmeBlockObjs)
        {
            if (lastWrittenValues.Count == 0)
            {
                return;
            }

            foreach (ObjectInstance oi in lmeBlockObjs)
            {
                foreach (AttributeInstance ai in oi.Attributes)
                {
                    string key = oi.ReferenceString + lastWrittenValuesKeySeparator + ai.IdNumber;
                    if (lastWrittenValues.Contains(key))
                    {
                        ai.Value = lastWrittenValues[key];
                    }
                }
            }
        }

        #endregion

    }
}
