/*
 * Builds a lookup table from FunctionId to FunctionItem, where each item pairs an id with a
 * factory delegate for the IRequest type that serves it. The constructor fills the whole table in
 * one pass, and afterwards it is only read through GetFunction. Three groups are registered:
 * message-conversion requests, synchronization agent requests and communication requests, and each
 * group shares one delegate. Registration ignores an id that is already present, so the first
 * group to claim an id keeps it.
 */
using System;
using System.Collections.Generic;

using SolreTra.Garvevex.DataAccess.Communication;
using SolreTra.Garvevex.DataAccess.LocalRequests;
using SolreTra.Garvevex.DataAccess.RequestManagement;
using SolreTra.Garvevex.DataAccess.Synchronization;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
   /// <summary>
   /// Constains the functionTable containing the binding of <see cref="FunctionId" /> to <see cref="IRequest" />
   /// </summary>
   internal class FunctionList
   {
      /// <summary>
      /// Initializes a new instance of the <see cref="FunctionList"/> class.
      /// </summary>
      internal FunctionList()
      {
         // The functionTable field initializer has already run before this body, so the dictionary
         // exists when loading starts.
         this.LoadFunctionTable();
      }

      /// <summary>
      /// Loads the function table.
      /// </summary>
      private void LoadFunctionTable()
      {
         ////MCE = Message Conversion and Message Routing Engines
         this.AddMceFunctions();

         // Group order matters because duplicate ids are skipped: an id listed in both this group
         // and the communication group would resolve to SynchronizationAgent.
         this.AddSyncAgentFunctions();

         this.AddCommFunctions();
      }

      private void AddMceFunctions()
      {
         // One delegate instance serves every id in this group, and each invocation of it
         // constructs a new MceRequest.
         Func<IRequest> requestSupplier = () => new MceRequest();
         this.Add(FunctionId.SingleObjectPropertyValueRead, requestSupplier);
         this.Add(FunctionId.MultipleObjectPropertyValueRead, requestSupplier);
         this.Add(FunctionId.MultipleObjectPropertyValueWrite, requestSupplier);
         this.Add(FunctionId.SendCommand, requestSupplier);
         this.Add(FunctionId.Synchronize, requestSupplier);
      }

      private void AddCommFunctions()
      {
         Func<IRequest> requestSupplier = () => new CommunicationRequest();
         this.Add(FunctionId.ResetDevice, requestSupplier);
         this.Add(FunctionId.DataPointCommandRequest, requestSupplier);
         this.Add(FunctionId.DataPointStatusPolling, requestSupplier);
         this.Add(FunctionId.ControllerTimeSynchronization, requestSupplier);
         this.Add(FunctionId.ControllerStatus, requestSupplier);
         this.Add(FunctionId.RefreshNaeObject, requestSupplier);
         this.Add(FunctionId.AlarmAcknowledge, requestSupplier);
         this.Add(FunctionId.EnableDisableNetworkGroup, requestSupplier);
         this.Add(FunctionId.ManuallyBufferTrendLog, requestSupplier);
         this.Add(FunctionId.ExportAlarms, requestSupplier);
         this.Add(FunctionId.ExportEvents, requestSupplier);
         this.Add(FunctionId.NetworkGroupAttributeRead, requestSupplier);
         this.Add(FunctionId.NetworkGroupAttributeWrite, requestSupplier);
         this.Add(FunctionId.NamedSourceExportEvents, requestSupplier);
         // The remaining communication ids are registered by looping over an array, which has the
         // same effect as the individual Add calls above.
         foreach (FunctionId function in new[] { FunctionId.Connect, FunctionId.Disconnect, FunctionId.GetConnectionStatus,
            FunctionId.GetDeviceList, FunctionId.GetDownloadActions, FunctionId.GetControllerInfo, FunctionId.StartDeviceDiscovery,
            FunctionId.CancelDeviceDiscovery, FunctionId.GetDiscoveredList, FunctionId.GetSupervisorList, FunctionId.GetSupervisorListNew,
            FunctionId.ConnectToEthernetWithLogin, FunctionId.GetApplicationIncompatibilities, FunctionId.GetBACnetSCOperationalCertificates })
         {
            this.Add(function, requestSupplier);
         }
      }

      private void AddSyncAgentFunctions()
      {
         // Each invocation constructs a new SynchronizationAgent, shared as a factory by all ids
         // in this group.
         Func<IRequest> requestSupplier = () => new SynchronizationAgent();
         this.Add(FunctionId.HourlySync, requestSupplier);
         this.Add(FunctionId.DailySync, requestSupplier);
         this.Add(FunctionId.HistozationDownload, requestSupplier);
         this.Add(FunctionId.HistozationAgent, requestSupplier);
         this.Add(FunctionId.EventHandler, requestSupplier);
         this.Add(FunctionId.AlarmHandler, requestSupplier);
         this.Add(FunctionId.HistoricalAlarmHandler, requestSupplier);
         this.Add(FunctionId.AuditHandler, requestSupplier);
         this.Add(FunctionId.UserRequestHandler, requestSupplier);
         this.Add(FunctionId.SyncAgentAuditAction, requestSupplier);
         foreach (FunctionId function in new[] { FunctionId.SubmitNewCommand, FunctionId.GetCommandStatus, FunctionId.ChangeCommandState,
            FunctionId.GetDevicePackageFileInformation, FunctionId.GetRadioPackageFileInformation, FunctionId.UpdateDeviceCache,
            FunctionId.PopulateMapDownloadData, FunctionId.GetControllerPackageData, FunctionId.GetProvisioningPackageNecessity,
            FunctionId.GetSabProvisioning })
         {
            this.Add(function, requestSupplier);
         }
      }

      /// <summary>
      /// Adds the function.
      /// </summary>
      /// <param name="function">The function.</param>
      /// <param name="requestSupplier">The function to supply an IRequest related to the function.</param>
      private void Add(FunctionId function, Func<IRequest> requestSupplier)
      {
         // Wraps the id and delegate in a FunctionItem and hands it to the overload that guards
         // against duplicates.
         this.Add(new FunctionItem(function, requestSupplier));
      }

      /// <summary>
      /// Adds the function.
      /// </summary>
      /// <param name="function">The function.</param>
      private void Add(FunctionItem function)
      {
         // Dictionary.Add throws ArgumentException on a repeated key, so checking first lets a
         // later registration be dropped silently instead of overwriting the earlier one.
         if (!this.functionTable.ContainsKey(function.FunctionId))
         {
            this.functionTable.Add(function.FunctionId, function);
         }
      }

      /// <summary>
      /// Gets the function considering that the function specified exists in the FunctionList.
      /// </summary>
      /// <param name="functionId">The function id.</param>
      /// <returns>The FunctionItem.</returns>
      internal FunctionItem GetFunction(FunctionId functionId)
      {
         // The indexer throws KeyNotFoundException for an id that no Add call registered, so
         // callers must pass only ids known to be in the table.
         return this.functionTable[functionId];
      }

      /// <summary>
      /// The function collection.
      /// </summary>
      private readonly Dictionary<FunctionId, FunctionItem> functionTable = new Dictionary<FunctionId, FunctionItem>();
   }
}
